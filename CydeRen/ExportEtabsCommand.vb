' Runs as a Revit external command that reads a model through a user-chosen export file, copies
' each object group out of the shared AutoDeskModel into local 1-based arrays, converts forces to
' kips and feet, and then hands the groups to the SetRevit setters. State travels through
' module-level variables. The file dialog fills ETABSExportFileName, OpenAutoDeskModel fills
' AutoDeskModel, and the options dialog is followed by reads of FormCancelled and the Export
' flags. The order matters: counts are read only after the model is opened, and the setters run
' only after the options are chosen.
Imports Autodesk.Revit
Imports Microsoft.VisualBasic.Compatibility.VB6

Public Class ExportEtabsCommand

    Implements Autodesk.Revit.IExternalCommand

    Dim revitApp As Autodesk.Revit.Application

    ''' <summary>
    ''' Returns Cancelled when either the file dialog or the options dialog is dismissed; otherwise
    ''' it runs on through the setters to the status dialog.
    ''' </summary>
    Public Function Execute(ByVal application As Autodesk.Revit.Application, ByRef message As String, _
                            ByVal elements As Autodesk.Revit.ElementSet) _
                            As Autodesk.Revit.IExternalCommand.Result _
        Implements Autodesk.Revit.IExternalCommand.Execute

        Dim i As Integer
        Dim FileNum As Integer
        Dim ExportFileName As String
        Dim NumberOfLevels As Integer
        Dim NumberOfLines As Integer
        Dim NumberOfWalls As Integer
        Dim NumberOfGrids As Integer
        Dim NumberOfFloors As Integer
        Dim NumberOfFootings As Integer
        Dim NumberOfArcs As Integer
        Dim NumberOfMaterials As Integer
        Dim NumberOfLoadCases As Integer
        Dim NumberOfLoadCombos As Integer
        Dim NumberOfPointLoads As Integer
        Dim NumberOfLineLoads As Integer
        Dim NumberOfAreaLoads As Integer
        Dim RevitSelection As ElementSet
        Dim Lvls() As rvtLevels
        Dim Material() As rvtMaterials
        Dim Lns() As rvtLines
        Dim Arcs() As rvtArcs
        Dim LoadCases() As rvtLoadCases
        Dim LoadCombos() As rvtLoadCombos
        Dim PointLoads() As rvtPointLoads
        Dim LineLoads() As rvtLineLoads
        Dim AreaLoads() As rvtAreaLoads
        Dim Wallz() As rvtWalls
        Dim Grids() As rvtGrids
        Dim Floors() As rvtFloors
        Dim Footings() As rvtFloors
        Dim UseKips As Boolean

        ' Module-level flags are reset on each run so values left by a previous command do not
        ' carry over.
        DoingExport = True
        DoRevitSelectedItemsOnly = False
        RevitSelectionAvailable = False

        'Get a count of any selected objects
        RevitSelection = application.ActiveDocument.Selection.Elements
        ' Only whether something is selected is recorded; the selected elements themselves are not
        ' used further in this method.
        If RevitSelection.Size > 0 Then
            RevitSelectionAvailable = True
        Else
            RevitSelectionAvailable = False
        End If

        ' Open a file dialog to export to an ETABS file
        ETABSExportFileName = ""
        ' ExportETABSDialog reports its choice through ETABSExportFileName, so the name is cleared
        ' first and an empty value afterwards means no file was chosen.
        opForm = New frmOpenFile
        ExportETABSDialog()
        If ETABSExportFileName = "" Then
            'dialog box was cancelled, simply exit this subroutine
            Return IExternalCommand.Result.Cancelled
        End If

        ' Set file name, objects, and variables
        ExportFileName = ETABSExportFileName
        ' FreeFile returns a file number not currently in use, and FileOpen and OpenAutoDeskModel
        ' then share that number.
        FileNum = FreeFile()

        ' The shared parameters file sits beside the export file and is named from the export path
        ' minus its last four characters, so C:\jobs\tower.abc gives
        ' C:\jobs\towerSharedParametersFile.txt. The length test keeps Mid's length positive, and
        ' paths of four characters or fewer fall back to the GetPath folder.
        If Len(ETABSExportFileName) > 4 Then
            SharedParametersFileName = Mid(ETABSExportFileName, 1, Len(ETABSExportFileName) - 4) & "SharedParametersFile.txt"
        Else
            SharedParametersFileName = GetPath() & "\" & "SharedParametersFile.txt"
        End If
        ' Open the file to export to
        FileOpen(FileNum, ExportFileName, OpenMode.Binary, OpenAccess.ReadWrite, OpenShare.LockWrite)
        ' OpenAutoDeskModel reads through FileNum, so it must run while the file is open. The file
        ' is locked against other writers until it is closed right after, even when reading fails.
        Try
            OpenAutoDeskModel(FileNum)
        Finally
            FileClose(FileNum)
        End Try
        ' These counts are meaningful only after OpenAutoDeskModel has filled AutoDeskModel from
        ' the file above.
        NumberOfLevels = AutoDeskModel.NumberRevitLevels
        NumberOfLines = AutoDeskModel.NumberRevitLines
        NumberOfWalls = AutoDeskModel.NumberRevitWalls
        NumberOfGrids = AutoDeskModel.NumberRevitGrids
        NumberOfFloors = AutoDeskModel.NumberRevitFloors
        NumberOfFootings = AutoDeskModel.NumberRevitFootings
        NumberOfArcs = AutoDeskModel.NumberRevitArcs
        NumberOfLoadCases = AutoDeskModel.NumberRevitLoadCases
        NumberOfLoadCombos = AutoDeskModel.NumberRevitLoadCombos
        NumberOfPointLoads = AutoDeskModel.NumberRevitPointLoads
        NumberOfLineLoads = AutoDeskModel.NumberRevitLineLoads
        NumberOfAreaLoads = AutoDeskModel.NumberRevitAreaLoads
        NumberOfMaterials = AutoDeskModel.NumberRevitMaterials

        ' Initialize Object Matrixes
        If NumberOfLevels > 0 Then
            ' ReDim with upper bound N makes indexes 0 to N, and the copy loops use 1 to N, so
            ' index 0 stays unused. With a count of 3, Lvls gets four slots and slots 1 to 3 are
            ' filled. A zero count leaves the array unallocated, which the loop tolerates because
            ' its body never runs. The matching ObjectNo array on AutoDeskModel is resized to the
            ' same bound, discarding its old contents.
            ReDim Lvls(NumberOfLevels)
            ReDim AutoDeskModel.StoryObjectNo(NumberOfLevels)
        End If
        For i = 1 To NumberOfLevels
            Lvls(i) = AutoDeskModel.RevitLevels(i)
        Next
        If NumberOfLines > 0 Then
            ReDim Lns(NumberOfLines)
            ReDim AutoDeskModel.LineObjectNo(NumberOfLines)
        End If
        For i = 1 To NumberOfLines
            Lns(i) = AutoDeskModel.RevitLines(i)
        Next
        If NumberOfWalls > 0 Then
            ReDim Wallz(NumberOfWalls)
            ReDim AutoDeskModel.WallAreaObjectNo(NumberOfWalls)
        End If
        For i = 1 To NumberOfWalls
            Wallz(i) = AutoDeskModel.RevitWalls(i)
        Next
        If NumberOfGrids > 0 Then
            ReDim Grids(NumberOfGrids)
            ReDim AutoDeskModel.GridObjectNo(NumberOfGrids)
        End If
        For i = 1 To NumberOfGrids
            Grids(i) = AutoDeskModel.RevitGrids(i)
        Next
        If NumberOfFloors > 0 Then
            ReDim Floors(NumberOfFloors)
            ReDim AutoDeskModel.FloorAreaObjectNo(NumberOfFloors)
        End If
        For i = 1 To NumberOfFloors
            Floors(i) = AutoDeskModel.RevitFloors(i)
        Next
        If NumberOfFootings > 0 Then
            ReDim Footings(NumberOfFootings)
            ReDim AutoDeskModel.FootingAreaObjectNo(NumberOfFootings)
        End If
        For i = 1 To NumberOfFootings
            Footings(i) = AutoDeskModel.RevitFootings(i)
        Next
        ' Arcs are the one group copied without a matching ObjectNo array being resized on
        ' AutoDeskModel.
        If NumberOfArcs > 0 Then
            ReDim Arcs(NumberOfArcs)
        End If
        For i = 1 To NumberOfArcs
            Arcs(i) = AutoDeskModel.RevitArcs(i)
        Next
        If NumberOfMaterials > 0 Then
            ReDim Material(NumberOfMaterials)
            ReDim AutoDeskModel.MaterialObjectNo(NumberOfMaterials)
        End If
        For i = 1 To NumberOfMaterials
            Material(i) = AutoDeskModel.RevitMaterials(i)
        Next
        If NumberOfLoadCases > 0 Then
            ReDim LoadCases(NumberOfLoadCases)
            ReDim AutoDeskModel.LoadCaseObjectNo(NumberOfLoadCases)
        End If
        For i = 1 To NumberOfLoadCases
            LoadCases(i) = AutoDeskModel.RevitLoadCases(i)
        Next
        If NumberOfLoadCombos > 0 Then
            ReDim LoadCombos(NumberOfLoadCombos)
            ReDim AutoDeskModel.LoadComboObjectNo(NumberOfLoadCombos)
        End If
        For i = 1 To NumberOfLoadCombos
            LoadCombos(i) = AutoDeskModel.RevitLoadCombos(i)
        Next
        If NumberOfPointLoads > 0 Then
            ReDim PointLoads(NumberOfPointLoads)
            ReDim AutoDeskModel.PointLoadObjectNo(NumberOfPointLoads)
        End If
        For i = 1 To NumberOfPointLoads
            PointLoads(i) = AutoDeskModel.RevitPointLoads(i)
        Next
        If NumberOfLineLoads > 0 Then
            ReDim LineLoads(NumberOfLineLoads)
            ReDim AutoDeskModel.LineLoadObjectNo(NumberOfLineLoads)
        End If
        For i = 1 To NumberOfLineLoads
            LineLoads(i) = AutoDeskModel.RevitLineLoads(i)
        Next
        If NumberOfAreaLoads > 0 Then
            ReDim AreaLoads(NumberOfAreaLoads)
            ReDim AutoDeskModel.AreaLoadObjectNo(NumberOfAreaLoads)
        End If
        For i = 1 To NumberOfAreaLoads
            AreaLoads(i) = AutoDeskModel.RevitAreaLoads(i)
        Next

        ' Convert force units to kips and feet
        UseKips = True
        ' Unit conversion runs after every group has been copied and before the counts are
        ' published and the setters are called.
        ConvertForceUnitsToKipAndFt(UseKips)

        'set object qties for cleaner code
        NumberLevels = NumberOfLevels
        NumberGrids = NumberOfGrids
        NumberFrames = NumberOfLines
        NumberWalls = NumberOfWalls
        NumberFloors = NumberOfFloors
        NumberFootings = NumberOfFootings
        NumberArcs = NumberOfArcs
        NumberMaterials = NumberOfMaterials
        NumberLoadCases = NumberOfLoadCases
        NumberLoadCombos = NumberOfLoadCombos
        NumberPointLoads = NumberOfPointLoads
        NumberLineLoads = NumberOfLineLoads
        NumberAreaLoads = NumberOfAreaLoads

        '***GET OPTIONS NEEDED FOR EXPORT
        oForm = New frmOptions
        oForm.ShowDialog()
        oForm.Dispose()

        'Check if user cancelled the export and return if so
        If FormCancelled = True Then
            Return IExternalCommand.Result.Cancelled
        End If

        ' Set number of objects in each group of objects to import
        Dim NumStories As Integer
        Dim NumGrids As Integer
        Dim NumFames As Integer
        Dim NumWalls As Integer
        Dim NumFootings As Integer
        Dim NumFloors As Integer
        Dim NumArcs As Integer
        Dim NumMaterials As Integer
        Dim NumLoadCases As Integer
        Dim NumLoadCombos As Integer
        Dim NumPointLoads As Integer
        Dim NumLineLoads As Integer
        Dim NumAreaLoads As Integer

        ' Stories, arcs, materials and load cases are always passed in full. Every other group
        ' gets a zero count when its Export flag is off, while its array is still passed; for
        ' example, 12 walls with ExportWalls False lead to SetRevitWalls(0, Wallz).
        NumStories = NumberOfLevels
        If ExportWalls = True Then
            NumWalls = NumberOfWalls
        Else
            NumWalls = 0
        End If
        If ExportFrames = True Then
            NumFames = NumberOfLines
        Else
            NumFames = 0
        End If
        If ExportGrids = True Then
            NumGrids = NumberOfGrids
        Else
            NumGrids = 0
        End If
        If ExportFloors = True Then
            NumFloors = NumberOfFloors
        Else
            NumFloors = 0
        End If
        If ExportFootings = True Then
            NumFootings = NumberOfFootings
        Else
            NumFootings = 0
        End If
        NumArcs = NumberOfArcs
        NumMaterials = NumberOfMaterials
        NumLoadCases = NumberOfLoadCases
        If ExportLoadCombos = True Then
            NumLoadCombos = NumberOfLoadCombos
        Else
            NumLoadCombos = 0
        End If
        If ExportPointLoads = True Then
            NumPointLoads = NumberOfPointLoads
        Else
            NumPointLoads = 0
        End If
        If ExportLineLoads = True Then
            NumLineLoads = NumberOfLineLoads
        Else
            NumLineLoads = 0
        End If
        If ExportAreaLoads = True Then
            NumAreaLoads = NumberOfAreaLoads
        Else
            NumAreaLoads = 0
        End If
        ' Each setter receives a count with its 1-based array, so the array must hold at least
        ' that many filled slots; passing either the full count or zero keeps this true.
        SetRevitApplication(application)
        SetRevitLevels(NumStories, Lvls)
        SetRevitGrids(NumGrids, Grids)
        SetRevitLines(NumFames, Lns)
        SetRevitWalls(NumWalls, Wallz)
        SetRevitFloors(NumFloors, Floors)
        SetRevitFootings(NumFootings, Footings)
        SetRevitArcs(NumArcs, Arcs)
        SetRevitLoadCases(NumLoadCases, LoadCases)
        SetRevitLoadCombos(NumLoadCombos, LoadCombos)
        SetRevitPointLoads(NumPointLoads, PointLoads)
        SetRevitLineLoads(NumLineLoads, LineLoads)
        SetRevitAreaLoads(NumAreaLoads, AreaLoads)
        SetRevitMaterials(NumMaterials, Material)


        'Show a ZENLELIX export Status dialog box here
        sForm = New FrmStatus
        sForm.ShowDialog()
        sForm.Dispose()

    End Function
End Class
