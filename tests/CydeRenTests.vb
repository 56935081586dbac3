Imports System.IO
Imports Autodesk.Revit
Imports RevitHost
Imports Xunit

''' <summary>
''' The add-in's jobs through Module1, as the commands join it: the model comes from the Revit
''' stand-in's reader, and the status form is created but not shown. Module1 holds shared state,
''' so these tests stay in one class and run one at a time.
''' </summary>
Public Class CydeRenTests
    ''' <summary>
    ''' Resolved from the test run's base directory, one folder up and then into stubs/Revit, so the
    ''' sample model is found wherever the build output lands.
    ''' </summary>
    Private Shared ReadOnly Sample As String = Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "..", "stubs", "Revit", "sample.rvt")

    ''' <summary>
    ''' Resets each piece of Module1 state that these tests touch: a new application holding doc, a
    ''' new status form whose activity list starts empty, and the selection flag, which would
    ''' otherwise stay True after the selected-only test.
    ''' </summary>
    Private Function Open(ByVal doc As Document, Optional ByVal selectedOnly As Boolean = False) As Application
        Dim app As New Application With {.ActiveDocument = doc}
        Module1.SetRevitApplication(app)
        Module1.sForm = New FrmStatus
        Module1.DoRevitSelectedItemsOnly = selectedOnly
        Return app
    End Function

    ''' <summary>
    ''' Does the read half of sending a model: after Open, FillDataFromRevitApplication fills
    ''' Module1's lists, and the Get... calls below copy them out together with their counts.
    ''' </summary>
    Private Sub Send(ByVal doc As Document, Optional ByVal selectedOnly As Boolean = False)
        Open(doc, selectedOnly)
        Module1.FillDataFromRevitApplication()
    End Sub

    <Fact>
    Public Sub SendReadsEveryKindOfTheModel()
        ' The arrays returned by the Get... calls are read from index 1, so lines(1) is the first
        ' line and n is the count.
        Send(ModelFile.Open(Sample))
        Dim n As Integer
        Dim lines() As Module1.rvtLines, walls() As Module1.rvtWalls, floors() As Module1.rvtFloors
        Dim footings() As Module1.rvtFloors, materials() As Module1.rvtMaterials, combos() As Module1.rvtLoadCombos
        Dim levels() As Module1.rvtLevels, arcs() As Module1.rvtArcs
        Module1.GetRevitLevels(n, levels) : Assert.Equal(2, n)
        Module1.GetRevitArcs(n, arcs) : Assert.Equal(2, n)
        Module1.GetRevitLines(n, lines) : Assert.Equal(6, n)
        Assert.Equal({0.0, 0, 144, 480, 0, 144}, {lines(1).StartX, lines(1).StartY, lines(1).StartZ, lines(1).EndX, lines(1).EndY, lines(1).EndZ})
        Assert.Equal("W-WIDE FLANGE", lines(1).Section.Type)
        Assert.Equal("W12x26", lines(1).Section.Name)
        ' Parameter lists also count from 1: NumberParameters is 2, so Parameters(2), named h, is
        ' the last one.
        Assert.Equal(2, lines(5).Section.NumberParameters)
        Assert.Equal("h", lines(5).Section.Parameters(2).Name)
        Assert.Equal(2.0, lines(5).Section.Parameters(2).DValue)

        Module1.GetRevitFootings(n, footings) : Assert.Equal(1, n)
        Assert.Equal({0.0, 0, 0, 6, 4, 1.5}, {footings(1).X(1), footings(1).y(1), footings(1).z(1), footings(1).Width, footings(1).Length, footings(1).Depth})

        Module1.GetRevitWalls(n, walls) : Assert.Equal(2, n)
        Assert.Equal(2, walls(1).NumberAreas)
        Assert.Equal({4, 4}, {walls(1).Areas(1).NumberPoints, walls(1).Areas(2).NumberPoints})
        Assert.Equal(3.0, walls(1).Areas(2).Ptz(1))
        ' Five values are compared, so arcNo includes index 0; in wall 2's first area only entry 3
        ' refers to an arc, arc 2, and the others hold 0.
        Assert.Equal({0, 0, 0, 2, 0}, walls(2).Areas(1).arcNo)

        Module1.GetRevitFloors(n, floors) : Assert.Equal(2, n)
        Assert.Equal({0.5, 0.0625}, {floors(1).Section.LayerThickness(1), floors(1).Section.LayerThickness(2)})
        ' The layer material IDs 7 and 8 are the same IDs the material list returns below, which
        ' ties each floor layer to a material.
        Assert.Equal({7, 8}, {floors(1).Section.LayerMaterialID(1), floors(1).Section.LayerMaterialID(2)})
        Assert.Equal(40.0, floors(1).Length)
        Module1.GetRevitMaterials(n, materials) : Assert.Equal(2, n)
        Assert.Equal({7, 8}, {materials(1).ID, materials(2).ID})
        Assert.Equal(50000.0, materials(2).SteelMinimumYieldStress)

        Module1.GetRevitLoadCombos(n, combos) : Assert.Equal(1, n)
        ' A combo's cases and factors share the same index: Dead pairs with 1.2 and Live with 1.6.
        Assert.Equal({"Dead", "Live"}, {combos(1).LoadCases(1), combos(1).LoadCases(2)})
        Assert.Equal({1.2, 1.6}, {combos(1).Factors(1), combos(1).Factors(2)})
    End Sub

    <Fact>
    Public Sub SelectedObjectsOnlyReadsTheMarkedElements()
        Send(ModelFile.Open(Sample), selectedOnly:=True)
        Dim n As Integer
        Dim lines() As Module1.rvtLines, walls() As Module1.rvtWalls, materials() As Module1.rvtMaterials, levels() As Module1.rvtLevels
        Module1.GetRevitLines(n, lines) : Assert.Equal(2, n)
        Assert.Equal({15, 17}, {lines(1).ID, lines(2).ID})
        Module1.GetRevitWalls(n, walls) : Assert.Equal(1, n)
        Assert.Equal(22, walls(1).ID)
        Module1.GetRevitLevels(n, levels) : Assert.Equal(0, n)
        ' The floor's two materials are not selected, yet both are registered.
        Module1.GetRevitMaterials(n, materials) : Assert.Equal(2, n)
        Assert.Equal({7, 8}, {materials(1).ID, materials(2).ID})
    End Sub

    <Fact>
    Public Sub AreaLoadCornersFollowTheReferencePlaneOrTakeForce1()
        Send(ModelFile.Open(Sample))
        Dim n As Integer, loads() As Module1.rvtAreaLoads
        Module1.GetRevitAreaLoads(n, loads)
        ' Skip(1) drops index 0. The corner forces are -100, -200, -400 and -300, and LoadZ is
        ' their mean: (-100 - 200 - 400 - 300) / 4 = -250, checked to 9 places.
        Assert.Equal({-100.0, -200, -400, -300}, loads(1).ForceZ.Skip(1).ToArray())
        Assert.Equal(-250.0, loads(1).LoadZ, 9)

        ' Three forces and two loops, an outer one of 4 points and an inner one of 3, give 7 curve
        ' points; with this plane every corner takes the first force, -100, and so does LoadZ.
        Send(ModelFile.Read({"areaload Live 0,0,-100 0,0,-200 0,0,-300 loop 0,0,0 10,0,0 10,10,0 0,10,0 loop 2,2,0 4,2,0 4,4,0"}))
        Module1.GetRevitAreaLoads(n, loads)
        Assert.Equal(7, loads(1).NumberCurvePoints)
        Assert.All(loads(1).ForceZ.Skip(1), Sub(f) Assert.Equal(-100.0, f))
        Assert.Equal(-100.0, loads(1).LoadZ)
    End Sub

    <Fact>
    Public Sub SameArcIsStoredOnceAndTheReverseArcApart()
        ' R1 and R2 share start, midpoint and end, so both get arc 1; R3 runs the same curve with
        ' its ends swapped and is stored as a separate arc 2 with the opposite ClockWise flag.
        Send(ModelFile.Read({"grid R1 40,0,0 (25,15,0) 40,30,0", "grid R2 40,0,0 (25,15,0) 40,30,0", "grid R3 40,30,0 (25,15,0) 40,0,0"}))
        Dim n As Integer, grids() As Module1.rvtGrids, arcs() As Module1.rvtArcs
        Module1.GetRevitGrids(n, grids)
        Assert.Equal({1, 1, 2}, {grids(1).arcNo, grids(2).arcNo, grids(3).arcNo})
        Module1.GetRevitArcs(n, arcs)
        Assert.Equal(2, n)
        Assert.Equal({False, True}, {arcs(1).ClockWise, arcs(2).ClockWise})
    End Sub

    <Fact>
    Public Sub ExchangeFileGivesBackWhatWasSaved()
        Send(ModelFile.Open(Sample))
        ' Clears the exchange model and fills it from the same reads Send made; each ...ObjectNo
        ' array is sized to its list's count before saving.
        Module1.IntializeAutoDeskModel()
        With Module1.AutoDeskModel
            Module1.GetRevitLevels(.NumberRevitLevels, .RevitLevels)
            ReDim .StoryObjectNo(.NumberRevitLevels)
            Module1.GetRevitLines(.NumberRevitLines, .RevitLines)
            ReDim .LineObjectNo(.NumberRevitLines)
            Module1.GetRevitWalls(.NumberRevitWalls, .RevitWalls)
            ReDim .WallAreaObjectNo(.NumberRevitWalls)
            Module1.GetRevitFloors(.NumberRevitFloors, .RevitFloors)
            ReDim .FloorAreaObjectNo(.NumberRevitFloors)
            Module1.GetRevitArcs(.NumberRevitArcs, .RevitArcs)
            Module1.GetRevitLoadCombos(.NumberRevitLoadCombos, .RevitLoadCombos)
            ReDim .LoadComboObjectNo(.NumberRevitLoadCombos)
            Module1.GetRevitAreaLoads(.NumberRevitAreaLoads, .RevitAreaLoads)
            ReDim .AreaLoadObjectNo(.NumberRevitAreaLoads)
        End With
        ' GetTempFileName creates an empty file; SaveAutoDeskModel and OpenAutoDeskModel take the
        ' channel number that FreeFile returns, opened in Binary mode.
        Dim file As String = Path.GetTempFileName()
        Dim f As Integer = FreeFile()
        FileOpen(f, file, OpenMode.Binary, OpenAccess.ReadWrite, OpenShare.LockWrite)
        Module1.SaveAutoDeskModel(f)
        FileClose(f)

        ' Clearing the model again before the read means every value asserted below has to come
        ' from the file, not from what was left in memory.
        Module1.IntializeAutoDeskModel()
        f = FreeFile()
        FileOpen(f, file, OpenMode.Binary, OpenAccess.ReadWrite, OpenShare.LockWrite)
        Module1.OpenAutoDeskModel(f)
        FileClose(f)
        With Module1.AutoDeskModel
            ' Counts in order: levels, lines, walls, floors, arcs, load combos and area loads, the
            ' same totals the direct reads gave.
            Assert.Equal({2, 6, 2, 2, 2, 1, 1}, {.NumberRevitLevels, .NumberRevitLines, .NumberRevitWalls, .NumberRevitFloors, .NumberRevitArcs, .NumberRevitLoadCombos, .NumberRevitAreaLoads})
            Assert.Equal("Level 2", .RevitLevels(2).Name)
            Assert.Equal("W12x26", .RevitLines(1).Section.Name)
            Assert.Equal(480.0, .RevitLines(1).EndX)
            Assert.Equal(9.0, .RevitWalls(1).Areas(2).Ptz(3))
            Assert.Equal(2, .RevitWalls(2).Areas(1).arcNo(3))
            Assert.Equal(0.0625, .RevitFloors(1).Section.LayerThickness(2))
            Assert.Equal(20.0, .RevitArcs(2).centerX)
            Assert.Equal("Live", .RevitLoadCombos(1).LoadCases(2))
            Assert.Equal(-400.0, .RevitAreaLoads(1).ForceZ(3), 9)
        End With
    End Sub

    <Fact>
    Public Sub ForceUnitsConvertAndConvertBack()
        Send(ModelFile.Open(Sample))
        ' Passing False converts the loads; the expected point force, -10000 / 3.28084 /
        ' 4448.22162, comes to about -0.6852.
        Module1.ConvertForceUnitsToKipAndFt(False)
        Dim n As Integer, points() As Module1.rvtPointLoads, lines() As Module1.rvtLineLoads
        Module1.GetRevitPointLoads(n, points)
        Assert.Equal(-10000 / 3.28084 / 4448.22162, points(1).Fz, 9)
        ' Passing True converts back; the point and line loads return to -10000 and -2000 within 6
        ' places, so the round trip changes nothing beyond rounding.
        Module1.ConvertForceUnitsToKipAndFt(True)
        Module1.GetRevitPointLoads(n, points)
        Module1.GetRevitLineLoads(n, lines)
        Assert.Equal(-10000.0, points(1).Fz, 6)
        Assert.Equal(-2000.0, lines(1).Fzj, 6)
    End Sub

    <Fact>
    Public Sub UpdateGivesFramesTheReturnedSectionAndPlacesNewLines()
        ' Three symbols and then one beam; elements come back in this order, so the beam is all(3)
        ' below.
        Dim doc As Document = ModelFile.Read({"symbol ""W-Wide Flange"" W12x26", "symbol ""W-Wide Flange"" W14x30",
            "symbol ""W-Wide Flange-Column"" W10x33", "beam ""W-Wide Flange"" W12x26 0,0,12 40,0,12"})
        ' Open only, not Send: nothing is read from the document, and the lines to write are
        ' handed over directly through SetRevitLines.
        Open(doc)
        Dim lines(3) As Module1.rvtLines
        lines(1).ID = 4
        lines(1).Section.Type = "W-WIDE FLANGE"
        lines(1).Section.Name = "W14x30"
        lines(2).ID = -1
        lines(2).EndX = 120
        lines(3).ID = -1
        lines(3).StartX = 120
        lines(3).EndX = 120
        lines(3).EndZ = 144
        ' The exchanged list is left empty: new lines come from the lines handed over.
        Module1.IntializeAutoDeskModel()
        Module1.SetRevitLines(3, lines)

        Module1.UpDateDataToRevitApplication()

        Dim items = doc.Elements
        Dim all As New List(Of Element)
        While items.MoveNext()
            all.Add(items.Current)
        End While
        ' The symbols sit at 0 to 2, the updated beam at 3, and the two new lines are appended at
        ' 4 and 5, for six elements in all.
        Assert.Equal("W14x30", CType(all(3), Elements.FamilyInstance).Symbol.Name)
        ' Item 4 of the activity list reports one updated frame out of the three lines handed
        ' over.
        Assert.Equal("  Total Frames Updated...(1/3)", Module1.sForm.lstActivity.Items(4))
        Assert.Equal(6, all.Count)
        Dim beam As Elements.FamilyInstance = all(4), column As Elements.FamilyInstance = all(5)
        ' The new lines carried no section name, yet the level one comes back as a W12x26 beam and
        ' the vertical one as a W10x33 column.
        Assert.Equal({"W12x26", "W10x33"}, {beam.Symbol.Name, column.Symbol.Name})
        ' The column is placed at its start point, and X 120 arrives as 10, so the coordinates
        ' handed over are divided by 12 on the way in.
        Assert.Equal({10.0, 0, 0}, column.Location.xyz)
    End Sub
End Class
