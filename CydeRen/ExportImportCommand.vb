Imports System.Array
Imports VB = Microsoft.VisualBasic
Imports VB6 = Microsoft.VisualBasic.Compatibility.VB6
Imports System.Windows.Forms
Imports System.Runtime.InteropServices
Imports System.Drawing
Imports System.Math


Public Class ExportImportCommand
    Implements Autodesk.Revit.IExternalCommand
    Public Function Execute(ByVal application As Autodesk.Revit.Application, _
                            ByRef message As String, _
                            ByVal elements As Autodesk.Revit.ElementSet) As  _
    Autodesk.Revit.IExternalCommand.Result Implements Autodesk.Revit.IExternalCommand.Execute

        ' The k-prefixed counts hold the raw numbers reported by the GetRevit* helpers and, in
        ' mode 0, the numbers read back from the exchange file, before any user filtering.
        Dim kTotalNumberLevels As Integer
        Dim kTotalNumberLines As Integer
        Dim kTotalNumberWalls As Integer
        Dim kTotalNumberGrids As Integer
        Dim kTotalNumberFloors As Integer
        Dim kTotalNumberFootings As Integer
        Dim kTotalNumberArcs As Integer
        Dim kTotalNumberMaterials As Integer
        Dim kTotalNumberLoadCases As Integer
        Dim kTotalNumberLoadCombos As Integer
        Dim kTotalNumberPointLoads As Integer
        Dim kTotalNumberLineLoads As Integer
        Dim kTotalNumberAreaLoads As Integer

        Dim FileName As String
        Dim F As Integer
        Dim CommandLine As String
        Dim I As Integer

        'Model data
        Dim AreaLoads() As rvtAreaLoads
        ' Each array is filled by its GetRevit* or read-back loop and is read from index 1 up to
        ' its count, so slot 0 is never copied here.
        Dim Arcs() As rvtArcs
        Dim Floors() As rvtFloors
        Dim Footings() As rvtFloors
        Dim Grids() As rvtGrids
        Dim Levels() As rvtLevels
        Dim LineLoads() As rvtLineLoads
        Dim Lines() As rvtLines
        Dim LoadCases() As rvtLoadCases
        Dim LoadCombos() As rvtLoadCombos
        Dim Materials() As rvtMaterials
        Dim PointLoads() As rvtPointLoads
        Dim Walls() As rvtWalls

        ' Counts after the user's category choices: zero when a category is switched off, which
        ' makes its ReDim, copy loop and SetRevit* call do nothing.
        Dim TotalNumberAreaLoads As Integer
        Dim TotalNumberArcs As Integer
        Dim TotalNumberFloors As Integer
        Dim TotalNumberFootings As Integer
        Dim TotalNumberGrids As Integer
        Dim TotalNumberLevels As Integer
        Dim TotalNumberLineLoads As Integer
        Dim TotalNumberLines As Integer
        Dim TotalNumberLoadCases As Integer
        Dim TotalNumberLoadCombos As Integer
        Dim TotalNumberMaterials As Integer
        Dim TotalNumberPointLoads As Integer
        Dim TotalNumberWalls As Integer

        ' DoingExport stays False through the first pass and is set True only after the external
        ' program returns, before the second options dialog.
        DoingExport = False
        ' ETABSPath, used to build the command line in mode 0, is expected to be set here, and
        ' AutoDeskModel is initialised before any field of it is assigned below.
        FindETABSPath()
        IntializeAutoDeskModel()

        Dim sPathName As String
        sPathName = application.ActiveDocument.PathName
        ' The extension test is case-insensitive, so C:\Proj\Tower.rvt becomes C:\Proj\Tower.EXR;
        ' a document path not ending in .rvt, such as an unsaved model with an empty path, gives
        ' an empty string.
        If UCase(Right(sPathName, 4)) = ".RVT" Then
            sPathName = Mid(sPathName, 1, Len(sPathName) - 4) & ".EXR"
        Else
            sPathName = ""
        End If

        ' The Revit application must be registered before any GetRevit* call reads from the
        ' document.
        SetRevitApplication(application)

        Dim elems As Autodesk.Revit.ElementSet
        elems = application.ActiveDocument.Selection.Elements

        ' Records whether the user had elements selected when the command started, as a global
        ' flag that other code can read.
        If elems.Size > 0 Then
            RevitSelectionAvailable = True
        Else
            RevitSelectionAvailable = False
        End If

        '*************************************************************************** 
        '*************************************************************************** 
        'Import
        '*************************************************************************** 
        '*************************************************************************** 
        sForm = New FrmStatus
        ' The status form is modal, so execution resumes only after it closes; FormCancelled, set
        ' while it was open, is checked on the next line.
        sForm.ShowDialog()
        sForm.Dispose()

        If FormCancelled = True Then Return Autodesk.Revit.IExternalCommand.Result.Cancelled

        Dim UseKips As Boolean
        UseKips = False
        ' Called with False before reading the Revit data, and again with True after the external
        ' program's results are read back.
        ConvertForceUnitsToKipAndFt(UseKips)


        ' Each helper returns its count and its array ByRef; the count is the highest filled index
        ' and bounds every copy loop that follows.
        GetRevitLevels(kTotalNumberLevels, Levels)
        GetRevitGrids(kTotalNumberGrids, Grids)
        GetRevitLines(kTotalNumberLines, Lines)
        GetRevitWalls(kTotalNumberWalls, Walls)
        GetRevitFloors(kTotalNumberFloors, Floors)
        GetRevitFootings(kTotalNumberFootings, Footings)
        GetRevitArcs(kTotalNumberArcs, Arcs)
        GetRevitMaterials(kTotalNumberMaterials, Materials)
        GetRevitLoadCases(kTotalNumberLoadCases, LoadCases)
        GetRevitLoadCombos(kTotalNumberLoadCombos, LoadCombos)
        GetRevitPointLoads(kTotalNumberPointLoads, PointLoads)
        GetRevitLineLoads(kTotalNumberLineLoads, LineLoads)
        GetRevitAreaLoads(kTotalNumberAreaLoads, AreaLoads)

        ' The raw counts are published to the Number* globals before frmOptions opens, in the same
        ' order used again after the read-back.
        NumberLevels = kTotalNumberLevels
        NumberGrids = kTotalNumberGrids
        NumberFrames = kTotalNumberLines
        NumberWalls = kTotalNumberWalls
        NumberFloors = kTotalNumberFloors
        NumberFootings = kTotalNumberFootings
        NumberLoadCases = kTotalNumberLoadCases
        NumberLoadCombos = kTotalNumberLoadCombos
        NumberPointLoads = kTotalNumberPointLoads
        NumberLineLoads = kTotalNumberLineLoads
        NumberAreaLoads = kTotalNumberAreaLoads
        NumberMaterials = kTotalNumberMaterials


        ' Only the creation and display of the options form are guarded; an exception is shown in
        ' a message box and execution continues to the Dispose and the cancel check.
        Try
            oForm = New frmOptions
            oForm.ShowDialog()
        Catch myException As Exception
            MsgBox(myException.Message)
        End Try

        oForm.Dispose()
        If FormCancelled = True Then Return Autodesk.Revit.IExternalCommand.Result.Cancelled

        ' Levels, arcs, materials and load cases always pass through; every other category is
        ' zeroed when its Import flag is False. For example, with 12 walls and ImportWalls False,
        ' TotalNumberWalls is 0, so RevitWalls is not resized and its copy loop is skipped.
        TotalNumberLevels = kTotalNumberLevels

        If ImportWalls = False Then
            TotalNumberWalls = 0
        Else
            TotalNumberWalls = kTotalNumberWalls
        End If

        If ImportFrames = False Then
            TotalNumberLines = 0
        Else
            TotalNumberLines = kTotalNumberLines
        End If

        If ImportGrids = False Then
            TotalNumberGrids = 0
        Else
            TotalNumberGrids = kTotalNumberGrids
        End If

        If ImportFloors = False Then
            TotalNumberFloors = 0
        Else
            TotalNumberFloors = kTotalNumberFloors
        End If

        If ImportFootings = False Then
            TotalNumberFootings = 0
        Else
            TotalNumberFootings = kTotalNumberFootings
        End If

        TotalNumberArcs = kTotalNumberArcs
        TotalNumberMaterials = kTotalNumberMaterials
        TotalNumberLoadCases = kTotalNumberLoadCases

        If ImportLoadCombos = False Then
            TotalNumberLoadCombos = 0
        Else
            TotalNumberLoadCombos = kTotalNumberLoadCombos
        End If

        If ImportPointLoads = False Then
            TotalNumberPointLoads = 0
        Else
            TotalNumberPointLoads = kTotalNumberPointLoads
        End If

        If ImportLineLoads = False Then
            TotalNumberLineLoads = 0
        Else
            TotalNumberLineLoads = kTotalNumberLineLoads
        End If

        If ImportAreaLoads = False Then
            TotalNumberAreaLoads = 0
        Else
            TotalNumberAreaLoads = kTotalNumberAreaLoads
        End If

        'FILE NAME
        If ETABSImportMode = 0 Then
            If sPathName = "" Then
                EtabsImportFileName = VB6.GetPath & "\CydeRen.EXR"
            Else
                EtabsImportFileName = VB6.GetPath & "\CydeRen.EXR"
            End If
        End If
        ' No name: the exchange-file dialog was cancelled.
        If EtabsImportFileName = "" Then Return Autodesk.Revit.IExternalCommand.Result.Cancelled

        ' Only modes 0 and 1 build and save the exchange file; any other mode skips all the work
        ' below and falls through to the end of the function.
        If ETABSImportMode = 1 Or ETABSImportMode = 0 Then
            ' Header fields are stored with the model; the Number* fields assigned next are the
            ' filtered totals, not the raw k counts.
            AutoDeskModel.VersionNo = 1
            AutoDeskModel.Version = ProgramVersion
            AutoDeskModel.IsRevitModelAvailable = True
            AutoDeskModel.ModelAvailable = True
            AutoDeskModel.NumberRevitLevels = TotalNumberLevels
            AutoDeskModel.NumberRevitLines = TotalNumberLines
            AutoDeskModel.NumberRevitWalls = TotalNumberWalls
            AutoDeskModel.NumberRevitGrids = TotalNumberGrids
            AutoDeskModel.NumberRevitFloors = TotalNumberFloors
            AutoDeskModel.NumberRevitFootings = TotalNumberFootings
            AutoDeskModel.NumberRevitArcs = TotalNumberArcs
            AutoDeskModel.NumberRevitMaterials = TotalNumberMaterials
            AutoDeskModel.NumberRevitLoadCases = TotalNumberLoadCases
            AutoDeskModel.NumberRevitLoadCombos = TotalNumberLoadCombos
            AutoDeskModel.NumberRevitPointLoads = TotalNumberPointLoads
            AutoDeskModel.NumberRevitLineLoads = TotalNumberLineLoads
            AutoDeskModel.NumberRevitAreaLoads = TotalNumberAreaLoads

            'LEVELS
            If TotalNumberLevels > 0 Then
                ' ReDim with N creates indices 0 to N, so N records fit at 1..N. The matching
                ' ObjectNo array is sized alongside and left at its default values. With a count
                ' of zero, neither array is resized.
                ReDim AutoDeskModel.RevitLevels(TotalNumberLevels)
                ReDim AutoDeskModel.StoryObjectNo(TotalNumberLevels)
            End If
            For I = 1 To TotalNumberLevels
                AutoDeskModel.RevitLevels(I) = Levels(I)
            Next I

            'FRAMES
            If TotalNumberLines > 0 Then
                ReDim AutoDeskModel.RevitLines(TotalNumberLines)
                ReDim AutoDeskModel.LineObjectNo(TotalNumberLines)
            End If
            For I = 1 To TotalNumberLines
                AutoDeskModel.RevitLines(I) = Lines(I)
            Next I

            'WALLS
            If TotalNumberWalls > 0 Then
                ReDim AutoDeskModel.RevitWalls(TotalNumberWalls)
                ReDim AutoDeskModel.WallAreaObjectNo(TotalNumberWalls)
            End If
            For I = 1 To TotalNumberWalls
                AutoDeskModel.RevitWalls(I) = Walls(I)
            Next I

            'Grids
            If TotalNumberGrids > 0 Then
                ReDim AutoDeskModel.RevitGrids(TotalNumberGrids)
                ReDim AutoDeskModel.GridObjectNo(TotalNumberGrids)
            End If
            For I = 1 To TotalNumberGrids
                AutoDeskModel.RevitGrids(I) = Grids(I)
            Next I

            'Floors
            If TotalNumberFloors > 0 Then
                ReDim AutoDeskModel.RevitFloors(TotalNumberFloors)
                ReDim AutoDeskModel.FloorAreaObjectNo(TotalNumberFloors)
            End If
            For I = 1 To TotalNumberFloors
                AutoDeskModel.RevitFloors(I) = Floors(I)
            Next I

            'footings
            If TotalNumberFootings > 0 Then
                ReDim AutoDeskModel.RevitFootings(TotalNumberFootings)
                ReDim AutoDeskModel.FootingAreaObjectNo(TotalNumberFootings)
            End If
            For I = 1 To TotalNumberFootings
                AutoDeskModel.RevitFootings(I) = Footings(I)
            Next I

            'ARCS
            If TotalNumberArcs > 0 Then ReDim AutoDeskModel.RevitArcs(TotalNumberArcs)
            For I = 1 To TotalNumberArcs
                AutoDeskModel.RevitArcs(I) = Arcs(I)
            Next I

            'MATERIALS
            If TotalNumberMaterials > 0 Then
                ReDim AutoDeskModel.RevitMaterials(TotalNumberMaterials)
                ReDim AutoDeskModel.MaterialObjectNo(TotalNumberMaterials)
            End If
            For I = 1 To TotalNumberMaterials
                AutoDeskModel.RevitMaterials(I) = Materials(I)
            Next I

            'LOAD CASES
            If TotalNumberLoadCases > 0 Then
                ReDim AutoDeskModel.RevitLoadCases(TotalNumberLoadCases)
                ReDim AutoDeskModel.LoadCaseObjectNo(TotalNumberLoadCases)
            End If
            For I = 1 To TotalNumberLoadCases
                AutoDeskModel.RevitLoadCases(I) = LoadCases(I)
            Next I


            'LOAD COMBOS
            If TotalNumberLoadCombos > 0 Then
                ReDim AutoDeskModel.RevitLoadCombos(TotalNumberLoadCombos)
                ReDim AutoDeskModel.LoadComboObjectNo(TotalNumberLoadCombos)
            End If
            For I = 1 To TotalNumberLoadCombos
                AutoDeskModel.RevitLoadCombos(I) = LoadCombos(I)
            Next I

            'POINT LOADS
            If TotalNumberPointLoads > 0 Then
                ReDim AutoDeskModel.RevitPointLoads(TotalNumberPointLoads)
                ReDim AutoDeskModel.PointLoadObjectNo(TotalNumberPointLoads)
            End If
            For I = 1 To TotalNumberPointLoads
                AutoDeskModel.RevitPointLoads(I) = PointLoads(I)
            Next I

            'LINE LOADS
            If TotalNumberLineLoads > 0 Then
                ReDim AutoDeskModel.RevitLineLoads(TotalNumberLineLoads)
                ReDim AutoDeskModel.LineLoadObjectNo(TotalNumberLineLoads)
            End If
            For I = 1 To TotalNumberLineLoads
                AutoDeskModel.RevitLineLoads(I) = LineLoads(I)
            Next I

            'AREA LOADS
            If TotalNumberAreaLoads > 0 Then
                ReDim AutoDeskModel.RevitAreaLoads(TotalNumberAreaLoads)
                ReDim AutoDeskModel.AreaLoadObjectNo(TotalNumberAreaLoads)
            End If
            For I = 1 To TotalNumberAreaLoads
                AutoDeskModel.RevitAreaLoads(I) = AreaLoads(I)
            Next I

            FileName = EtabsImportFileName
            ' FreeFile supplies an unused file number. The file is opened in binary mode with
            ' writes locked to other processes, fully written by SaveAutoDeskModel, and closed
            ' before the external program is started.
            F = FreeFile()
            FileOpen(F, FileName, OpenMode.Binary, OpenAccess.ReadWrite, OpenShare.LockWrite)
            SaveAutoDeskModel(F)
            FileClose(F)
        End If

        If ETABSImportMode = 0 Then
            ' The file name is appended straight after -R with no space; for a file
            ' C:\Addin\CydeRen.EXR the argument is -RC:\Addin\CydeRen.EXR.
            CommandLine = ETABSPath & " -R" & EtabsImportFileName
            ' The read-back below opens this same file, so it relies on the external program
            ' having finished and left its output there.
            ExecuteAndWait(CommandLine)
            ' From here on DoingExport is True, which covers the second options dialog and the
            ' SetRevit* calls.
            DoingExport = True
            If Len(EtabsImportFileName) > 4 Then
                ' Drops the last four characters (the extension) and appends the suffix, so
                ' C:\Addin\CydeRen.EXR gives C:\Addin\CydeRenSharedParametersFile.txt. Names of
                ' four characters or fewer fall back to the application folder.
                SharedParametersFileName = Mid(EtabsImportFileName, 1, Len(EtabsImportFileName) - 4) & "SharedParametersFile.txt"
            Else
                SharedParametersFileName = VB6.GetPath() & "\SharedParametersFile.txt"
            End If

            F = FreeFile()
            ' The Finally block closes the file number even when OpenAutoDeskModel throws, so a
            ' failed read does not leave the file open.
            FileOpen(F, EtabsImportFileName, OpenMode.Binary, OpenAccess.ReadWrite, OpenShare.LockWrite)
            Try
                OpenAutoDeskModel(F)
            Finally
                FileClose(F)
            End Try

            ' Counts now come from the file the external program returned, so they can differ from
            ' the totals that were sent.
            kTotalNumberLevels = AutoDeskModel.NumberRevitLevels
            kTotalNumberLines = AutoDeskModel.NumberRevitLines
            kTotalNumberWalls = AutoDeskModel.NumberRevitWalls
            kTotalNumberGrids = AutoDeskModel.NumberRevitGrids
            kTotalNumberFloors = AutoDeskModel.NumberRevitFloors
            kTotalNumberFootings = AutoDeskModel.NumberRevitFootings
            kTotalNumberArcs = AutoDeskModel.NumberRevitArcs
            kTotalNumberMaterials = AutoDeskModel.NumberRevitMaterials
            kTotalNumberLoadCases = AutoDeskModel.NumberRevitLoadCases
            kTotalNumberLoadCombos = AutoDeskModel.NumberRevitLoadCombos
            kTotalNumberPointLoads = AutoDeskModel.NumberRevitPointLoads
            kTotalNumberLineLoads = AutoDeskModel.NumberRevitLineLoads
            kTotalNumberAreaLoads = AutoDeskModel.NumberRevitAreaLoads

            'LEVELS
            If kTotalNumberLevels > 0 Then
                ' The local arrays are resized to the returned counts and their ObjectNo arrays
                ' are reset. With a count of zero, an array keeps its contents from the first
                ' pass, but no loop reads past index 0.
                ReDim Levels(kTotalNumberLevels)
                ReDim AutoDeskModel.StoryObjectNo(kTotalNumberLevels)
            End If

            For I = 1 To kTotalNumberLevels
                Levels(I) = AutoDeskModel.RevitLevels(I)
            Next I

            'FRAMES
            If kTotalNumberLines > 0 Then
                ReDim Lines(kTotalNumberLines)
                ReDim AutoDeskModel.LineObjectNo(kTotalNumberLines)
            End If
            For I = 1 To kTotalNumberLines
                Lines(I) = AutoDeskModel.RevitLines(I)
            Next I

            'WALLS
            If kTotalNumberWalls > 0 Then
                ReDim Walls(kTotalNumberWalls)
                ReDim AutoDeskModel.WallAreaObjectNo(kTotalNumberWalls)
            End If
            For I = 1 To kTotalNumberWalls
                Walls(I) = AutoDeskModel.RevitWalls(I)
            Next I

            'Grids
            If kTotalNumberGrids > 0 Then
                ReDim Grids(kTotalNumberGrids)
                ReDim AutoDeskModel.GridObjectNo(kTotalNumberGrids)
            End If
            For I = 1 To kTotalNumberGrids
                Grids(I) = AutoDeskModel.RevitGrids(I)
            Next I

            'Floors
            If kTotalNumberFloors > 0 Then
                ReDim Floors(kTotalNumberFloors)
                ReDim AutoDeskModel.FloorAreaObjectNo(kTotalNumberFloors)
            End If
            For I = 1 To kTotalNumberFloors
                Floors(I) = AutoDeskModel.RevitFloors(I)
            Next I

            'footings
            If kTotalNumberFootings > 0 Then
                ReDim Footings(kTotalNumberFootings)
                ReDim AutoDeskModel.FootingAreaObjectNo(kTotalNumberFootings)
            End If
            For I = 1 To kTotalNumberFootings
                Footings(I) = AutoDeskModel.RevitFootings(I)
            Next I


            'ARCS
            If kTotalNumberArcs > 0 Then
                ReDim Arcs(kTotalNumberArcs)
            End If
            ' Arcs are read back into the local array only; no ObjectNo array is reset for them.
            For I = 1 To kTotalNumberArcs
                Arcs(I) = AutoDeskModel.RevitArcs(I)
            Next I

            'MATERIALS
            If kTotalNumberMaterials > 0 Then
                ReDim Materials(kTotalNumberMaterials)
                ReDim AutoDeskModel.MaterialObjectNo(kTotalNumberMaterials)
            End If
            For I = 1 To kTotalNumberMaterials
                Materials(I) = AutoDeskModel.RevitMaterials(I)
            Next I

            'LOAD CASES
            If kTotalNumberLoadCases > 0 Then
                ReDim LoadCases(kTotalNumberLoadCases)
                ReDim AutoDeskModel.LoadCaseObjectNo(kTotalNumberLoadCases)
            End If
            For I = 1 To kTotalNumberLoadCases
                LoadCases(I) = AutoDeskModel.RevitLoadCases(I)
            Next I

            'LOAD COMBOS
            If kTotalNumberLoadCombos > 0 Then
                ReDim LoadCombos(kTotalNumberLoadCombos)
                ReDim AutoDeskModel.LoadComboObjectNo(kTotalNumberLoadCombos)
            End If
            For I = 1 To kTotalNumberLoadCombos
                LoadCombos(I) = AutoDeskModel.RevitLoadCombos(I)
            Next I

            'POINT LOADS
            If kTotalNumberPointLoads > 0 Then
                ReDim PointLoads(kTotalNumberPointLoads)
                ReDim AutoDeskModel.PointLoadObjectNo(kTotalNumberPointLoads)
            End If
            For I = 1 To kTotalNumberPointLoads
                PointLoads(I) = AutoDeskModel.RevitPointLoads(I)
            Next I

            'LINE LOADS
            If kTotalNumberLineLoads > 0 Then
                ReDim LineLoads(kTotalNumberLineLoads)
                ReDim AutoDeskModel.LineLoadObjectNo(kTotalNumberLineLoads)
            End If
            For I = 1 To kTotalNumberLineLoads
                LineLoads(I) = AutoDeskModel.RevitLineLoads(I)
            Next I

            'AREA LOADS
            If kTotalNumberAreaLoads > 0 Then
                ReDim AreaLoads(kTotalNumberAreaLoads)
                ReDim AutoDeskModel.AreaLoadObjectNo(kTotalNumberAreaLoads)
            End If
            For I = 1 To kTotalNumberAreaLoads
                AreaLoads(I) = AutoDeskModel.RevitAreaLoads(I)
            Next I

            UseKips = True
            ' The second call passes True, after the returned data is in the local arrays and
            ' before those arrays are written to Revit.
            ConvertForceUnitsToKipAndFt(UseKips)

            ' The Number* globals are refreshed with the returned counts before the second options
            ' dialog. NumberArcs is set here too, which the first pass did not do.
            NumberLevels = kTotalNumberLevels
            NumberGrids = kTotalNumberGrids
            NumberFrames = kTotalNumberLines
            NumberWalls = kTotalNumberWalls
            NumberFloors = kTotalNumberFloors
            NumberFootings = kTotalNumberFootings
            NumberLoadCases = kTotalNumberLoadCases
            NumberLoadCombos = kTotalNumberLoadCombos
            NumberPointLoads = kTotalNumberPointLoads
            NumberLineLoads = kTotalNumberLineLoads
            NumberAreaLoads = kTotalNumberAreaLoads
            NumberArcs = kTotalNumberArcs
            NumberMaterials = kTotalNumberMaterials

            ' The second options dialog has no exception handler; a cancel here returns before
            ' anything is written to Revit.
            oForm = New frmOptions
            oForm.ShowDialog()
            oForm.Dispose()
            If FormCancelled = True Then Return Autodesk.Revit.IExternalCommand.Result.Cancelled

            ' The Export* flags filter categories the same way the Import* flags did. Levels,
            ' arcs, materials and load cases again pass through unchanged.
            TotalNumberLevels = kTotalNumberLevels

            If ExportWalls = False Then
                TotalNumberWalls = 0
            Else
                TotalNumberWalls = kTotalNumberWalls
            End If

            If ExportFrames = False Then
                TotalNumberLines = 0
            Else
                TotalNumberLines = kTotalNumberLines
            End If

            If ExportGrids = False Then
                TotalNumberGrids = 0
            Else
                TotalNumberGrids = kTotalNumberGrids
            End If

            If ExportFloors = False Then
                TotalNumberFloors = 0
            Else
                TotalNumberFloors = kTotalNumberFloors
            End If

            If ExportFootings = False Then
                TotalNumberFootings = 0
            Else
                TotalNumberFootings = kTotalNumberFootings
            End If

            TotalNumberArcs = kTotalNumberArcs
            TotalNumberMaterials = kTotalNumberMaterials
            TotalNumberLoadCases = kTotalNumberLoadCases

            If ExportLoadCombos = False Then
                TotalNumberLoadCombos = 0
            Else
                TotalNumberLoadCombos = kTotalNumberLoadCombos
            End If

            If ExportPointLoads = False Then
                TotalNumberPointLoads = 0
            Else
                TotalNumberPointLoads = kTotalNumberPointLoads
            End If

            If ExportLineLoads = False Then
                TotalNumberLineLoads = 0
            Else
                TotalNumberLineLoads = kTotalNumberLineLoads
            End If

            If ExportAreaLoads = False Then
                TotalNumberAreaLoads = 0
            Else
                TotalNumberAreaLoads = kTotalNumberAreaLoads
            End If


            ' The application is registered again before any SetRevit* call writes into the
            ' document.
            SetRevitApplication(application)

            ' Levels, grids, lines, walls, floors and footings are written first, then load cases,
            ' combinations and the three load kinds, and arcs and materials last. A count of zero
            ' hands the helper an empty range.
            SetRevitLevels(TotalNumberLevels, Levels)
            SetRevitGrids(TotalNumberGrids, Grids)
            SetRevitLines(TotalNumberLines, Lines)
            SetRevitWalls(TotalNumberWalls, Walls)
            SetRevitFloors(TotalNumberFloors, Floors)
            SetRevitFootings(TotalNumberFootings, Footings)

            SetRevitLoadCases(TotalNumberLoadCases, LoadCases)
            SetRevitLoadCombos(TotalNumberLoadCombos, LoadCombos)
            SetRevitPointLoads(TotalNumberPointLoads, PointLoads)
            SetRevitLineLoads(TotalNumberLineLoads, LineLoads)
            SetRevitAreaLoads(TotalNumberAreaLoads, AreaLoads)
            SetRevitArcs(TotalNumberArcs, Arcs)
            SetRevitMaterials(TotalNumberMaterials, Materials)

            ' A final modal status form closes the command; its cancel flag is not checked
            ' afterwards.
            sForm = New FrmStatus
            sForm.ShowDialog()
            sForm.Dispose()
        End If
    End Function

End Class
