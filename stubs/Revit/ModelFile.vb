' Part of the Revit stand-in: reads the plain-text model file that Revit.exe opens
' (stubs/Revit/sample.rvt is one) into a document.
'
' One element a line: its kind, then blank-separated fields; a name with blanks goes in double
' quotes. Points are x,y,z in feet. "#" starts a comment, a leading "*" marks the element
' selected, and ids are 1, 2, 3... in the file's order.
'
'   level       <name> <elevation>
'   grid        <name> <curve>
'   material    <name> <type> [<built-in id>=<value> ...]
'   symbol      <family> <name> [<parameter>=<value> ...]
'   beam | column | footing  <family> <symbol> [<curve>]    an instance with its analytical curve
'   wall        <name> <width> [loop <curve>]...             no loop: no analytical model
'   floor       <name> [layer <thickness> <material>]... loop <curve> [loop <curve>]...
'   loadcase    <name> <category>
'   combination <name> <case>:<factor> ...
'   pointload   <case> <point> <force> <moment>
'   lineload    <case> <start> <end> <force1> <force2> <moment1> <moment2>
'   areaload    <case> <force1> <force2> <force3> [ref <p1> <p2> <p3>] loop <curve> [loop <curve>]...
'
' A curve is a list of points joined by straight segments; a "(x,y,z)" between two points makes
' that segment an arc about that center. A loop closes back to its first point. Any element takes
' parameters before its loops: <built-in id>=<value> (a negative number) or <name>=<value>.
Imports System.Globalization
Imports System.IO
Imports System.Text.RegularExpressions
Imports Autodesk.Revit
Imports Autodesk.Revit.Elements
Imports Autodesk.Revit.Geometry
Imports Autodesk.Revit.Structural

Public Module ModelFile
    Public Function Open(ByVal fileName As String) As Document
        Dim doc As Document = Read(File.ReadAllLines(fileName))
        doc.PathName = Path.GetFullPath(fileName)
        doc.Title = Path.GetFileName(fileName)
        Return doc
    End Function

    Public Function Read(ByVal lines() As String) As Document
        Dim doc As New Document
        Dim symbols As New Dictionary(Of String, Symbols.FamilySymbol)
        Dim materials As New Dictionary(Of String, MaterialElement)
        For Each raw As String In lines
            Dim line As String = raw.Split("#"c)(0).Trim()
            If line = "" Then Continue For
            Dim selected As Boolean = line.StartsWith("*")
            Dim tokens As New List(Of String)
            For Each m As Match In Regex.Matches(line.TrimStart("*"c), "(?:""[^""]*""|[^\s""])+")
                tokens.Add(m.Value.Replace("""", ""))
            Next

            ' Fields in order; parameters, layers, reference points and loops by their marks.
            Dim f As New List(Of String), params As New List(Of String), refs As New List(Of String)
            Dim layers As New List(Of String()), loops As New List(Of List(Of String))
            Dim i As Integer = 1
            While i < tokens.Count
                If tokens(i) = "loop" Then
                    loops.Add(New List(Of String))
                ElseIf tokens(i) = "layer" Then
                    layers.Add({tokens(i + 1), tokens(i + 2)})
                    i += 2
                ElseIf tokens(i) = "ref" Then
                    refs.AddRange(tokens.GetRange(i + 1, 3))
                    i += 3
                ElseIf loops.Count > 0 Then
                    loops(loops.Count - 1).Add(tokens(i))
                ElseIf tokens(i).Contains("=") Then
                    params.Add(tokens(i))
                Else
                    f.Add(tokens(i))
                End If
                i += 1
            End While

            Dim e As Element
            Select Case tokens(0)
                Case "level"
                    e = New Level With {.Elevation = Num(f(1))}
                Case "grid"
                    e = New Grid With {.Curve = Curves(f.Skip(1), False)(0)}
                Case "material"
                    e = New MaterialElement
                    params.Add("-1140350=" & f(1))
                    materials(f(0)) = e
                Case "symbol"
                    Dim symbol As New Symbols.FamilySymbol
                    symbol.Family.Name = f(0)
                    symbols(f(0) & "/" & f(1)) = symbol
                    e = symbol
                    f.RemoveAt(0)
                Case "beam", "column", "footing"
                    Dim curve As Curve = Curves(f.Skip(2), False).FirstOrDefault()
                    e = New FamilyInstance With {.Symbol = symbols(f(0) & "/" & f(1)), .Location = If(curve Is Nothing, Nothing, curve.StartPoint),
                        .StructuralType = [Enum].Parse(GetType(Enums.Type), tokens(0), True),
                        .AnalyticalModel = New AnalyticalModelFrame With {.Curve = curve}}
                    f.RemoveAt(0)
                Case "wall"
                    Dim wall As New Wall With {.Width = Num(f(1))}
                    If loops.Count > 0 Then
                        Dim model As New AnalyticalModelWall
                        AppendLoops(model.Curves, loops)
                        wall.AnalyticalModel = model
                    End If
                    e = wall
                Case "floor"
                    Dim floor As New Floor With {.FloorType = New Symbols.FloorType}
                    For Each layer As String() In layers
                        Dim material As MaterialElement = Nothing
                        materials.TryGetValue(layer(1), material)
                        floor.FloorType.CompoundStructure.Layers().Insert(New CompoundStructureLayer With {.Thickness = Num(layer(0)), .Material = material})
                    Next
                    Dim model As New AnalyticalModelFloor
                    AppendLoops(model.Curves, loops)
                    floor.AnalyticalModel = model
                    e = floor
                Case "loadcase"
                    e = New LoadCase
                    params.Add("-1015253=" & f(1))
                Case "combination"
                    Dim combination As New LoadCombination
                    For Each part As String In f.Skip(1)
                        combination.CaseNames.Add(part.Substring(0, part.LastIndexOf(":")))
                        combination.Factors.Add(Num(part.Substring(part.LastIndexOf(":") + 1)))
                    Next
                    e = combination
                Case "pointload"
                    e = New PointLoad With {.Point = Point(f(1)), .Force = Point(f(2)), .Moment = Point(f(3))}
                Case "lineload"
                    e = New LineLoad With {.StartPoint = Point(f(1)), .EndPoint = Point(f(2)), .Force1 = Point(f(3)),
                        .Force2 = Point(f(4)), .Moment1 = Point(f(5)), .Moment2 = Point(f(6))}
                Case "areaload"
                    Dim area As New AreaLoad With {.Force1 = Point(f(1)), .Force2 = Point(f(2)), .Force3 = Point(f(3))}
                    For Each r As String In refs
                        area.RefPoints.Add(Point(r))
                    Next
                    For Each curveLoop As List(Of String) In loops
                        Dim curves As New CurveArray
                        AppendLoops(curves, {curveLoop})
                        area.Loops.Add(curves)
                    Next
                    e = area
                Case Else
                    Throw New InvalidDataException("Unknown element kind: " & tokens(0))
            End Select
            e.Name = f(0)
            If TypeOf e Is LoadBase Then CType(e, LoadBase).LoadCaseName = f(0)
            For Each p As String In params
                Dim key As String = p.Substring(0, p.LastIndexOf("="))
                Dim value As String = p.Substring(p.LastIndexOf("=") + 1)
                Dim number As Double
                e.Parameters.Add(New Parameter With {.Name = key, .BuiltInId = If(Integer.TryParse(key, 0), CInt(key), 0),
                    .Value = If(Double.TryParse(value, NumberStyles.Float, CultureInfo.InvariantCulture, number), CObj(number), value)})
            Next
            doc.Add(e)
            If selected Then doc.Selection.Elements.Insert(e)
        Next
        Return doc
    End Function

    Private Function Num(ByVal text As String) As Double
        Return Double.Parse(text, CultureInfo.InvariantCulture)
    End Function

    Private Function Point(ByVal text As String) As XYZ
        Dim v() As String = text.Trim("("c, ")"c).Split(","c)
        Return New XYZ(Num(v(0)), Num(v(1)), Num(v(2)))
    End Function

    Private Sub AppendLoops(ByVal target As CurveArray, ByVal loops As IEnumerable(Of List(Of String)))
        For Each curveLoop As List(Of String) In loops
            For Each c As Curve In Curves(curveLoop, True)
                target.Insert(c)
            Next
        Next
    End Sub

    ''' <summary>The segments between the points in order, closed back to the first when asked.</summary>
    Private Function Curves(ByVal tokens As IEnumerable(Of String), ByVal closed As Boolean) As List(Of Curve)
        Dim points As New List(Of XYZ), centers As New Dictionary(Of Integer, XYZ)
        For Each t As String In tokens
            If t.StartsWith("(") Then centers(points.Count - 1) = Point(t) Else points.Add(Point(t))
        Next
        Dim result As New List(Of Curve)
        For k As Integer = 0 To If(closed, points.Count - 1, points.Count - 2)
            Dim s As XYZ = points(k), e As XYZ = points((k + 1) Mod points.Count)
            If centers.ContainsKey(k) Then
                result.Add(MakeArc(s, e, centers(k)))
            Else
                result.Add(New Line(s, e))
            End If
        Next
        Return result
    End Function

    ''' <summary>The arc from s to e about c; its normal follows the turn from s to e.</summary>
    Private Function MakeArc(ByVal s As XYZ, ByVal e As XYZ, ByVal c As XYZ) As Arc
        Dim a() As Double = {s.xyz(0) - c.xyz(0), s.xyz(1) - c.xyz(1), s.xyz(2) - c.xyz(2)}
        Dim b() As Double = {e.xyz(0) - c.xyz(0), e.xyz(1) - c.xyz(1), e.xyz(2) - c.xyz(2)}
        Dim n() As Double = {a(1) * b(2) - a(2) * b(1), a(2) * b(0) - a(0) * b(2), a(0) * b(1) - a(1) * b(0)}
        Dim size As Double = Math.Sqrt(n(0) ^ 2 + n(1) ^ 2 + n(2) ^ 2)
        Return New Arc With {.StartPoint = s, .EndPoint = e, .Center = c,
            .Radius = Math.Sqrt(a(0) ^ 2 + a(1) ^ 2 + a(2) ^ 2), .Normal = New XYZ(n(0) / size, n(1) / size, n(2) / size)}
    End Function
End Module
