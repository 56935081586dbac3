' Collects structural data from the active Revit document into module-level arrays of plain
' structures, and can write frame members back into that document. FillDataFromRevitApplication
' counts the elements by type to size the arrays. It then walks the same enumerator again and
' hands each element to ImportOne routines, which test its type, fill the next 1-based slot and
' rewrite one fixed line of the status list. Walls and floors are split into closed boundary
' loops, arcs and materials are stored once and referenced by index, and area loads become
' per-vertex forces through a linear fit. The Get/Set pairs move these arrays in and out,
' ConvertForceUnitsToKipAndFt rescales loads in place, and SaveAutoDeskModel and OpenAutoDeskModel
' write and read a separate model structure in one fixed field order.
Option Strict Off
Option Explicit On
Imports Autodesk
Imports Autodesk.Revit
Imports Microsoft.VisualBasic.Compatibility.VB6
Imports System.IO
Imports System.Math

Partial Module Module1
    Public Const RevitRelease As String = "2.0"
    Public Const RevitBuild As String = "20051017_2000"
    Public Const ProgramVersion As String = "ETABS 9.0.1"

    Public Const PROGRAMFORRELEASE As Boolean = True

    Private Const ToMetricUnitWeight As Double = 0.010764
    Private Const ToMetricStress As Double = 0.334554
    Private Const ToImperialUnitWeight As Double = 6.365827
    Private Const ChangedUnitWeight As Double = 14.5

    ''' <summary>
    ''' The document handle read by every import, update, shared-parameter and library-path routine.
    ''' It is assigned only through SetRevitApplication, so that call must come first; member access
    ''' through Nothing raises an exception.
    ''' </summary>
    Private pApplication As Autodesk.Revit.Application
    ''' <summary>
    ''' These working arrays are filled by FillDataFromRevitApplication and used from index 1. ReDim
    ''' x(n) makes slots 0 to n, and each import routine raises its counter before writing, so slot
    ''' 0 keeps default values. Footings reuse the floor structure.
    ''' </summary>
    Private RevitLevels() As rvtLevels
    Private RevitLines() As rvtLines
    Private RevitWalls() As rvtWalls
    Private RevitGrids() As rvtGrids
    Private RevitFloors() As rvtFloors
    Private RevitFootings() As rvtFloors
    Private RevitArcs() As rvtArcs
    Private RevitLoadCases() As rvtLoadCases
    Private RevitLoadCombos() As rvtLoadCombos
    Private RevitPointLoads() As rvtPointLoads
    Private RevitLineLoads() As rvtLineLoads
    Private RevitAreaLoads() As rvtAreaLoads
    Private RevitMaterials() As rvtMaterials

    ''' <summary>
    ''' Each Number field counts the filled slots of the matching array, while each Max field below
    ''' holds the size chosen by the counting pass. Walls and floors can end below their Max,
    ''' because elements without a usable analytical model are counted but skipped on import. The
    ''' arc and material maxima grow in steps of 100 as records are added.
    ''' </summary>
    Private NumberRevitLevels As Integer
    Private NumberRevitLines As Integer
    Private NumberRevitWalls As Integer
    Private NumberRevitGrids As Integer
    Private NumberRevitFloors As Integer
    Private NumberRevitFootings As Integer
    Private NumberRevitArcs As Integer
    Private NumberRevitLoadCases As Integer
    Private NumberRevitLoadCombos As Integer
    Private NumberRevitPointLoads As Integer
    Private NumberRevitLineLoads As Integer
    Private NumberRevitAreaLoads As Integer
    Private NumberRevitMaterials As Integer

    ' counter
    Private MaxRevitLevels As Integer
    Private MaxRevitLines As Integer
    Private MaxRevitWalls As Integer
    Private MaxRevitGrids As Integer
    Private MaxRevitFloors As Integer
    Private MaxRevitFootings As Integer
    Private MaxRevitArcs As Integer
    Private MaxRevitLoadCases As Integer
    Private MaxRevitLoadCombos As Integer
    Private MaxRevitPointLoads As Integer
    Private MaxRevitLineLoads As Integer
    Private MaxRevitAreaLoads As Integer
    Private MaxRevitMaterials As Integer

    '*****************************************************
    ' connectors given to ZENLELIX
    '*****************************************************
    Public NumberLevels As Integer
    Public NumberWalls As Integer
    Public NumberFloors As Integer
    Public NumberGrids As Integer
    Public NumberFrames As Integer
    Public NumberFootings As Integer
    Public NumberArcs As Integer
    Public NumberLoadCases As Integer
    Public NumberLoadCombos As Integer
    Public NumberLineLoads As Integer
    Public NumberPointLoads As Integer
    Public NumberAreaLoads As Integer
    Public NumberMaterials As Integer
    Public ImportWalls As Boolean
    Public ImportGrids As Boolean
    Public ImportFrames As Boolean
    Public ImportFloors As Boolean
    Public ImportFootings As Boolean
    Public ImportLoadCombos As Boolean
    Public ImportPointLoads As Boolean
    Public ImportLineLoads As Boolean
    Public ImportAreaLoads As Boolean
    Public ExportWalls As Boolean
    Public ExportGrids As Boolean
    Public ExportFrames As Boolean
    Public ExportFloors As Boolean
    Public ExportFootings As Boolean
    Public ExportLoadCombos As Boolean
    Public ExportPointLoads As Boolean
    Public ExportLineLoads As Boolean
    Public ExportAreaLoads As Boolean

    Public ETABSImportMode As Integer
    ''' <summary>
    ''' EtabsImportFileName is set by the save-dialog function near the end of the module, and
    ''' ETABSExportFileName by the open-dialog function.
    ''' </summary>
    Public EtabsImportFileName As String
    Public ETABSExportFileName As String
    Public SharedParametersFileName As String

    ''' <summary>
    ''' DoFormOK clears this flag after closing a form.
    ''' </summary>
    Public FormCancelled As Boolean
    Public DoingExport As Boolean
    Public RevitSelectionAvailable As Boolean
    ''' <summary>
    ''' When True, both FillDataFromRevitApplication and UpDateDataToRevitApplication walk only the
    ''' active document's selection instead of all its elements. IntializeAutoDeskModel resets it to
    ''' False.
    ''' </summary>
    Public DoRevitSelectedItemsOnly As Boolean

#Region "Forms"
    ''' <summary>
    ''' sForm.lstActivity serves as a fixed-layout progress display. Item 0 is the file name and
    ''' item 1 the title, later overwritten with running progress. Items 2 to 12 hold one line per
    ''' element type, in the order FillDataFromRevitApplication adds them. The import routines
    ''' overwrite those items by index, so the add order and the indices used in each routine must
    ''' change together.
    ''' </summary>
    Public sForm As FrmStatus       'Status form
    Public oForm As frmOptions      'import form
    Public aForm As frmAbout        'about form
    Public opForm As frmOpenFile    'open form
#End Region

#Region "ZENLELIX and AutoDesk Model"

    ''' <summary>
    ''' This model is written and read by SaveAutoDeskModel and OpenAutoDeskModel. The module-level
    ''' Revit arrays above are separate fields, and neither of those two functions reads them.
    ''' </summary>
    Public AutoDeskModel As S_AutoDeskModel
    ''' <summary>
    ''' Maps each material element's ID value to the element. It is cleared and refilled during
    ''' every counting pass in InitializeForMaxNumberOfEntities.
    ''' </summary>
    Public AllMaterialMap As New System.Collections.Hashtable()

#Region "ZENLELIX and AutoDesk Structure"

    ''' <summary>
    ''' Holds a self-contained model for saving and loading: counts, one record array per element
    ''' type, and a parallel ObjectNo array of Integers for every type except arcs.
    ''' SaveAutoDeskModel and OpenAutoDeskModel walk these fields in one fixed order, so adding or
    ''' moving a field means changing both routines the same way.
    ''' </summary>
    Public Structure S_AutoDeskModel
        Dim VersionNo As Integer
        Dim Version As String

        Dim ModelAvailable As Integer
        Dim IsRevitModelAvailable As Integer

        Dim NumberRevitLevels As Integer
        Dim NumberRevitLines As Integer
        Dim NumberRevitWalls As Integer
        Dim NumberRevitGrids As Integer
        Dim NumberRevitFloors As Integer
        Dim NumberRevitFootings As Integer
        Dim NumberRevitArcs As Integer
        Dim NumberRevitMaterials As Integer
        Dim NumberRevitLoadCases As Integer
        Dim NumberRevitLoadCombos As Integer
        Dim NumberRevitPointLoads As Integer
        Dim NumberRevitLineLoads As Integer
        Dim NumberRevitAreaLoads As Integer

        Dim RevitLevels() As rvtLevels
        Dim RevitLines() As rvtLines
        Dim RevitWalls() As rvtWalls
        Dim RevitGrids() As rvtGrids
        Dim RevitFloors() As rvtFloors
        Dim RevitFootings() As rvtFloors
        Dim RevitArcs() As rvtArcs
        Dim RevitMaterials() As rvtMaterials

        Dim RevitLoadCases() As rvtLoadCases
        Dim RevitLoadCombos() As rvtLoadCombos
        Dim RevitPointLoads() As rvtPointLoads
        Dim RevitLineLoads() As rvtLineLoads
        Dim RevitAreaLoads() As rvtAreaLoads
        ' ProgramArrays
        Dim StoryObjectNo() As Integer
        Dim LineObjectNo() As Integer
        Dim GridObjectNo() As Integer
        Dim FloorAreaObjectNo() As Integer
        Dim WallAreaObjectNo() As Integer
        Dim FootingAreaObjectNo() As Integer
        Dim LoadCaseObjectNo() As Integer
        Dim LoadComboObjectNo() As Integer
        Dim PointLoadObjectNo() As Integer
        Dim LineLoadObjectNo() As Integer
        Dim AreaLoadObjectNo() As Integer

        Dim MaterialObjectNo() As Integer
    End Structure

    ''' <summary>
    ''' Holds one named value as a double, an integer or a string; rvtSection keeps an array of
    ''' these, with NumberParameters as its count.
    ''' </summary>
    Public Structure rvtParameter
        Dim DValue As Double
        Dim LValue As Integer
        Dim SValue As String
        Dim Name As String
    End Structure

    ''' <summary>
    ''' Holds one material record, filled by ImportOneMaterialFromFloor. The four per-direction
    ''' arrays are Nothing until InitializeStructure sizes them 0 to 3, and the importer fills
    ''' indices 0 to 2. The concrete fields are set only for material type 1 and the steel fields
    ''' only for type 2; the others stay 0.
    ''' </summary>
    Public Structure rvtMaterials
        Dim ID As Integer
        Dim MaterialName As String
        Dim MaterialType As Integer
        Dim YoungsModulus() As Double
        Dim PoissonModulus() As Double
        Dim ShearModulus() As Double
        Dim ThermalExpCoeff() As Double
        Dim UnitWeight As Double
        Dim DampingRatio As Double
        Dim BendingReinforcement As Double
        Dim ShearReinforcement As Double
        Dim ResistanceCalcStrength As Double
        Dim Behaviour As Integer
        Dim ConcreteCompression As Double
        Dim ConcreteLightWeight As Double
        Dim ConcreteShearStrengthReduction As Double
        Dim SteelMinimumYieldStress As Double
        Dim SteelMinimumTensileStrength As Double
        Dim SteelReductionFactor As Double
        Public Sub InitializeStructure()
            ReDim YoungsModulus(3)
            ReDim PoissonModulus(3)
            ReDim ShearModulus(3)
            ReDim ThermalExpCoeff(3)
        End Sub
    End Structure

    ''' <summary>
    ''' Holds cross-section data. For floors, NumberLayers, LayerThickness and LayerMaterialID are
    ''' filled from the floor type's compound structure, 1-based. LayerMaterialID stores the
    ''' material element's ID value, not an index into RevitMaterials.
    ''' </summary>
    Public Structure rvtSection
        Dim Name As String
        Dim Type As String
        Dim ID As Integer
        Dim NumberParameters As Integer
        Dim Parameters() As rvtParameter

        Dim MatNo As Integer
        Dim NumberLayers As Integer
        Dim LayerThickness() As Double
        Dim LayerMaterialID() As Integer
    End Structure

    Public Structure rvtLevels
        Dim ID As Integer
        Dim Name As String
        Dim Elevation As Double
    End Structure

    Public Structure rvtLines
        Dim ID As Integer
        Dim Name As String
        Dim StartX As Double
        Dim EndX As Double
        Dim StartY As Double
        Dim EndY As Double
        Dim StartZ As Double
        Dim EndZ As Double
        Dim OrientationAngle As Double
        Dim IR() As Integer         ' used to determine moment releases
        Dim NumberAutoSections As Integer
        Dim AutoSectionNames() As String
        Dim Section As rvtSection
        Dim AutoSections() As rvtSection
        Dim RigidLinkI As rvtRigidLink
        Dim RigidLinkJ As rvtRigidLink
        Dim CamberSize As Double
        Dim NumberOfstuds As Double
        Dim MaximumShearI As Double
        Dim MaximumShearJ As Double
        Dim MatNo As Integer
    End Structure

    ''' <summary>
    ''' X, y and z hold the start point of each analytical curve, 1-based, one per curve. Areas
    ''' splits those same points into closed loops, starting a new loop whenever a curve ends back
    ''' on the first point of the current one. isFooting is True when the z values stay within the
    ''' tolerance tested in ImportOneWall.
    ''' </summary>
    Public Structure rvtWalls
        Dim ID As Integer
        Dim Name As String
        Dim NumberPoints As Integer
        Dim X() As Double
        Dim y() As Double
        Dim z() As Double
        Dim Thickness As Double
        Dim Section As rvtSection
        Dim NumberAreas As Integer
        Dim Areas() As rvtPlaneArea
        Dim isFooting As Boolean
        Dim MatNo As Integer
        Dim IsOpening As Byte
    End Structure

    ''' <summary>
    ''' arcNo is 0 for a straight grid; otherwise it is the index of the grid's arc in RevitArcs,
    ''' written by ImportOneArc.
    ''' </summary>
    Public Structure rvtGrids
        Dim ID As Integer
        Dim Name As String
        Dim OriginX As Double
        Dim OriginY As Double
        Dim OriginZ As Double
        Dim normalX As Double
        Dim normalY As Double
        Dim normalZ As Double
        Dim StartPointX As Double
        Dim StartPointY As Double
        Dim StartPointZ As Double
        Dim EndPointX As Double
        Dim EndPointY As Double
        Dim EndPointZ As Double
        Dim arcNo As Integer
        Dim IsCurved As Byte
    End Structure

    ''' <summary>
    ''' ImportOneArc stores each distinct arc once. AddOneRevitArc derives ClockWise only from the
    ''' sign of normalZ. WallIDNo is the wall ID passed by ImportOneWall and is 0 for arcs first
    ''' stored from grids or floors.
    ''' </summary>
    Public Structure rvtArcs
        Dim ID As Integer
        Dim Name As String
        Dim radius As Double
        Dim centerX As Double
        Dim centerY As Double
        Dim centerZ As Double
        Dim startPtX As Double
        Dim startPtY As Double
        Dim startPtZ As Double
        Dim endPtX As Double
        Dim endPtY As Double
        Dim endPtZ As Double
        Dim WallIDNo As Integer
        Dim ClockWise As Boolean
        Dim normalX As Double
        Dim normalY As Double
        Dim normalZ As Double
    End Structure

    ''' <summary>
    ''' Used for both floors and footings. The points and Areas follow the same loop splitting as
    ''' walls. ImportOneFloor sets Length from a parameter when one is present and leaves Width and
    ''' Depth untouched.
    ''' </summary>
    Public Structure rvtFloors
        Dim ID As Integer
        Dim Name As String
        Dim NumberPoints As Integer
        Dim X() As Double
        Dim y() As Double
        Dim z() As Double
        Dim Thickness As Double
        Dim Section As rvtSection
        Dim NumberAreas As Integer
        Dim Areas() As rvtPlaneArea
        Dim Width As Double
        Dim Length As Double
        Dim Depth As Double
        Dim MatNo As Integer
    End Structure

    ''' <summary>
    ''' Holds one closed boundary loop, 1-based. arcNo(k) is 0 when the curve starting at point k is
    ''' straight; otherwise it is that arc's index in RevitArcs.
    ''' </summary>
    Public Structure rvtPlaneArea
        Dim NumberPoints As Integer
        Dim Ptx() As Double
        Dim Pty() As Double
        Dim Ptz() As Double
        Dim arcNo() As Integer
    End Structure

    Public Structure rvtRigidLink
        Dim x1 As Double
        Dim x2 As Double
        Dim y1 As Double
        Dim y2 As Double
        Dim z1 As Double
        Dim z2 As Double
        Dim alive As Boolean
    End Structure

    Public Structure rvtLoadCases
        Dim ID As Integer
        Dim Name As String
        Dim Category As Integer
    End Structure

    ''' <summary>
    ''' LoadCases and Factors are parallel 1-based arrays of NumberLoadCases entries, so Factors(i)
    ''' applies to the case named in LoadCases(i). ImportOneLoadCombo does not fill LoadCaseNos.
    ''' </summary>
    Public Structure rvtLoadCombos
        Dim ID As Integer
        Dim Name As String
        Dim NumberLoadCases As Integer
        Dim LoadCases() As String
        Dim LoadCaseNos() As String
        Dim Factors() As Double
    End Structure

    ''' <summary>
    ''' ImportOnePointLoad fills the ID, the load-case name, and the position, force and moment
    ''' components. LoadCaseNo stays 0 there.
    ''' </summary>
    Public Structure rvtPointLoads
        Dim ID As Integer
        Dim LoadCaseName As String
        Dim LoadCaseNo As Integer
        Dim X As Double
        Dim y As Double
        Dim z As Double
        Dim Fx As Double
        Dim Fy As Double
        Dim Fz As Double
        Dim mx As Double
        Dim my As Double
        Dim mz As Double
    End Structure

    ''' <summary>
    ''' ImportOneLineLoad fills the i-end and j-end fields: points, forces and moments at each end.
    ''' The single-point fields from X to mz stay 0 there.
    ''' </summary>
    Public Structure rvtLineLoads
        Dim ID As Integer
        Dim LoadCaseName As String
        Dim LoadCaseNo As Integer
        Dim ProjectedLoad As Byte
        Dim X As Double
        Dim y As Double
        Dim z As Double
        Dim Fx As Double
        Dim Fy As Double
        Dim Fz As Double
        Dim mx As Double
        Dim my As Double
        Dim mz As Double
        Dim xi As Double
        Dim yi As Double
        Dim zi As Double
        Dim xj As Double
        Dim yj As Double
        Dim zj As Double
        Dim Fxi As Double
        Dim Fyi As Double
        Dim Fzi As Double
        Dim Fxj As Double
        Dim Fyj As Double
        Dim Fzj As Double
        Dim Mxi As Double
        Dim Myi As Double
        Dim Mzi As Double
        Dim Mxj As Double
        Dim Myj As Double
        Dim Mzj As Double
    End Structure

    ''' <summary>
    ''' After ImportOneAreaLoad, the CurvePoint arrays hold the polygon vertices of every loop
    ''' chained together. ForceX, ForceY and ForceZ hold one force per vertex, area holds the
    ''' polygon area, and LoadX, LoadY and LoadZ hold the plain mean of the vertex forces. All
    ''' arrays are used from index 1.
    ''' </summary>
    Public Structure rvtAreaLoads
        Dim ID As Integer
        Dim LoadCaseName As String
        Dim LoadCaseNo As Integer
        Dim NumberRefPoints As Integer
        Dim NumberCurvePoints As Integer
        ' used to define the global coordinate system for linear loading
        Dim RefPointX() As Double
        Dim RefPointY() As Double
        Dim RefPointZ() As Double
        ' the following are the points that define the edge of the area object
        Dim CurvePointX() As Double
        Dim CurvePointY() As Double
        Dim CurvePointz() As Double
        ' the following are the forces that was applied to the end points
        Dim ForceX() As Double
        Dim ForceY() As Double
        Dim ForceZ() As Double
        ' the following are the forces that were applied to the reference point
        Dim Force1x As Double
        Dim Force2x As Double
        Dim Force3x As Double
        Dim Force1y As Double
        Dim Force2y As Double
        Dim Force3y As Double
        Dim Force1z As Double
        Dim Force2z As Double
        Dim Force3z As Double
        ' the area of the equivalent plane polygon 
        Dim area As Double
        Dim LoadX As Double
        Dim LoadY As Double
        Dim LoadZ As Double
    End Structure

#End Region
#End Region

#Region "ZENLELIX and AutoDesk Manipulation"

    ''' <summary>
    ''' Stores the application object. It must run before FillDataFromRevitApplication,
    ''' UpDateDataToRevitApplication and the shared-parameter and library routines, all of which
    ''' read pApplication.
    ''' </summary>
    Public Function SetRevitApplication(ByRef pApp As Revit.Application)
        pApplication = pApp
    End Function

    ''' <summary>
    ''' Each setter stores the given count exactly as passed, together with the result of CopyArray
    ''' on the given array. The count and the array must therefore agree: later code reads slots 1
    ''' to the count, and an array shorter than that raises an index error.
    ''' </summary>
    Public Function SetRevitLevels(ByRef NoLevels As Integer, ByRef Levels() As rvtLevels)
        NumberRevitLevels = NoLevels
        RevitLevels = CopyArray(Levels)
    End Function

    Public Function SetRevitWalls(ByRef NoWalls As Integer, ByRef Walls() As rvtWalls)
        NumberRevitWalls = NoWalls
        RevitWalls = CopyArray(Walls)
    End Function


    Public Function SetRevitLines(ByRef NoLines As Integer, ByRef Lines() As rvtLines)
        NumberRevitLines = NoLines
        RevitLines = CopyArray(Lines)
    End Function

    Public Function SetRevitGrids(ByRef NoGrids As Integer, ByRef Grids() As rvtGrids)
        NumberRevitGrids = NoGrids
        RevitGrids = CopyArray(Grids)
    End Function

    Public Function SetRevitFloors(ByRef NoFloors As Integer, ByRef Floors() As rvtFloors)
        NumberRevitFloors = NoFloors
        RevitFloors = CopyArray(Floors)
    End Function

    Public Function SetRevitFootings(ByRef NoFootings As Integer, ByRef Footings() As rvtFloors)
        NumberRevitFootings = NoFootings
        RevitFootings = CopyArray(Footings)
    End Function


    Public Function SetRevitArcs(ByRef NoArcs As Integer, ByRef Arcs() As rvtArcs)
        NumberRevitArcs = NoArcs
        RevitArcs = CopyArray(Arcs)
    End Function

    Public Function SetRevitLoadCases(ByRef NoLoadCases As Integer, ByRef LoadCases() As rvtLoadCases)
        NumberRevitLoadCases = NoLoadCases
        RevitLoadCases = CopyArray(LoadCases)
    End Function

    Public Function SetRevitPointLoads(ByRef NoPointLoads As Integer, ByRef PointLoads() As rvtPointLoads)
        NumberRevitPointLoads = NoPointLoads
        RevitPointLoads = CopyArray(PointLoads)
    End Function

    Public Function SetRevitLineLoads(ByRef NoLineLoads As Integer, ByRef LineLoads() As rvtLineLoads)
        NumberRevitLineLoads = NoLineLoads
        RevitLineLoads = CopyArray(LineLoads)
    End Function

    Public Function SetRevitAreaLoads(ByRef NoAreaLoads As Integer, ByRef AreaLoads() As rvtAreaLoads)
        NumberRevitAreaLoads = NoAreaLoads
        RevitAreaLoads = CopyArray(AreaLoads)
    End Function

    Public Function SetRevitLoadCombos(ByRef NoLoadCombos As Integer, ByRef LoadCombos() As rvtLoadCombos)
        NumberRevitLoadCombos = NoLoadCombos
        RevitLoadCombos = CopyArray(LoadCombos)
    End Function

    Public Function SetRevitMaterials(ByRef NoMaterials As Integer, ByRef Materials() As rvtMaterials)
        NumberRevitMaterials = NoMaterials
        RevitMaterials = CopyArray(Materials)
    End Function

    ''' <summary>
    ''' Each getter returns the current count and the result of CopyArray on the module array. The
    ''' array keeps an unused slot 0 and can be longer than the count, because it was sized to the
    ''' Max total. Callers should therefore loop from 1 to the returned count rather than to the
    ''' array bound.
    ''' </summary>
    Public Function GetRevitLevels(ByRef NoLevels As Integer, ByRef Levels() As rvtLevels)
        NoLevels = NumberRevitLevels
        Levels = CopyArray(RevitLevels)
    End Function

    Public Function GetRevitWalls(ByRef NoWalls As Integer, ByRef Walls() As rvtWalls)
        NoWalls = NumberRevitWalls
        Walls = CopyArray(RevitWalls)
    End Function

    Public Function GetRevitLines(ByRef NoLines As Integer, ByRef Lines() As rvtLines)
        NoLines = NumberRevitLines
        Lines = CopyArray(RevitLines)
    End Function

    Public Function GetRevitGrids(ByRef NoGrids As Integer, ByRef Grids() As rvtGrids)
        NoGrids = NumberRevitGrids
        Grids = CopyArray(RevitGrids)
    End Function

    Public Function GetRevitFloors(ByRef NoFloors As Integer, ByRef Floors() As rvtFloors)
        NoFloors = NumberRevitFloors
        Floors = CopyArray(RevitFloors)
    End Function

    Public Function GetRevitFootings(ByRef NoFootings As Integer, ByRef Footings() As rvtFloors)
        NoFootings = NumberRevitFootings
        Footings = CopyArray(RevitFootings)
    End Function

    Public Function GetRevitArcs(ByRef NoArcs As Integer, ByRef Arcs() As rvtArcs)
        NoArcs = NumberRevitArcs
        Arcs = CopyArray(RevitArcs)
    End Function

    Public Function GetRevitLoadCases(ByRef NoLoadCases As Integer, ByRef LoadCases() As rvtLoadCases)
        NoLoadCases = NumberRevitLoadCases
        LoadCases = CopyArray(RevitLoadCases)
    End Function

    Public Function GetRevitPointLoads(ByRef NoPointLoads As Integer, ByRef PointLoads() As rvtPointLoads)
        NoPointLoads = NumberRevitPointLoads
        PointLoads = CopyArray(RevitPointLoads)
    End Function

    Public Function GetRevitLineLoads(ByRef NoLineLoads As Integer, ByRef LineLoads() As rvtLineLoads)
        NoLineLoads = NumberRevitLineLoads
        LineLoads = CopyArray(RevitLineLoads)
    End Function

    Public Function GetRevitAreaLoads(ByRef NoAreaLoads As Integer, ByRef AreaLoads() As rvtAreaLoads)
        NoAreaLoads = NumberRevitAreaLoads
        AreaLoads = CopyArray(RevitAreaLoads)
    End Function

    Public Function GetRevitLoadCombos(ByRef NoLoadCombos As Integer, ByRef LoadCombos() As rvtLoadCombos)
        NoLoadCombos = NumberRevitLoadCombos
        LoadCombos = CopyArray(RevitLoadCombos)
    End Function

    Public Function GetRevitMaterials(ByRef NoMaterials As Integer, ByRef Materials() As rvtMaterials)
        NoMaterials = NumberRevitMaterials
        Materials = CopyArray(RevitMaterials)
    End Function

    '------------------------------------------------------------------------------------------------------------
    ' transfer data from RevitApplication
    '------------------------------------------------------------------------------------------------------------
    Public Function FillDataFromRevitApplication()
        ' need to open up to allow for several connectors from ZENLELIX
        NumberRevitArcs = 0
        ' Before a new read, every count returns to 0 and every array to slots 0 and 1, so records
        ' from an earlier run never mix in. A type the counting pass finds none of keeps this
        ' size-1 array. Arcs always start from here and grow through AddOneRevitArc, because the
        ' counting pass leaves MaxRevitArcs at 0.
        ReDim RevitArcs(1)
        NumberRevitLevels = 0
        ReDim RevitLevels(1)
        NumberRevitLines = 0
        ReDim RevitLines(1)
        NumberRevitWalls = 0
        ReDim RevitWalls(1)
        NumberRevitGrids = 0
        ReDim RevitGrids(1)
        NumberRevitFloors = 0
        ReDim RevitFloors(1)
        NumberRevitFootings = 0
        ReDim RevitFootings(1)
        NumberRevitMaterials = 0
        ReDim RevitMaterials(1)
        NumberRevitLoadCases = 0
        ReDim RevitLoadCases(1)
        NumberRevitPointLoads = 0
        ReDim RevitPointLoads(1)
        NumberRevitLineLoads = 0
        ReDim RevitLineLoads(1)
        NumberRevitAreaLoads = 0
        ReDim RevitAreaLoads(1)
        NumberRevitLoadCombos = 0
        ReDim RevitLoadCombos(1)

        ' revit objects
        ' Figure out which elements to process. If selection is
        ' available on the Revit end, go ahead and process only
        ' those elements.
        Dim Element As Revit.Element
        Dim rvtFI As Revit.Elements.FamilyInstance
        Dim Floor As Revit.Elements.Floor
        Dim floorModel As Revit.Structural.AnalyticalModelFloor
        Dim frameModel As Revit.Structural.AnalyticalModelFrame
        Dim Grid As Revit.Elements.Grid
        Dim Iter As System.Collections.IEnumerator
        Dim loadCase As Revit.Elements.LoadCase
        Dim footingModel As Revit.Structural.AnalyticalModelLocation
        Dim Wall As Revit.Elements.Wall
        Dim WallModel As Revit.Structural.AnalyticalModelWall
        Dim elementsToProcess As Revit.ElementSet
        Dim NoEntities As Integer
        Dim EntityCounter As Integer

        ' get elements to process, either all or selection only
        If DoRevitSelectedItemsOnly Then
            ' With the selection option set, the walk covers the selection's elements through
            ' their forward iterator; otherwise the document's Elements serves as the enumerator.
            ' Both the counting pass and the import pass below reuse this one enumerator.
            elementsToProcess = pApplication.ActiveDocument.Selection.Elements
            Iter = elementsToProcess.ForwardIterator
        Else
            Iter = pApplication.ActiveDocument.Elements
        End If

        ' write info for the project to the activity window
        sForm.lstActivity.Items.Clear()
        ' These two lines are shown before counting. The counting pass overwrites item 1 with its
        ' running total, so at least two items must exist by then.
        sForm.lstActivity.Items.Add("File name = " + pApplication.ActiveDocument.PathName)
        sForm.lstActivity.Items.Add("Title = " + pApplication.ActiveDocument.Title)
        sForm.lstActivity.Refresh()

        ' before we read stuff let us define the sizes of arrays to establish good memory management
        InitializeForMaxNumberOfEntities(Iter, NoEntities)

        ' write info for the project to the activity window
        sForm.lstActivity.Items.Clear()
        sForm.lstActivity.Items.Add("File name = " + pApplication.ActiveDocument.PathName)
        sForm.lstActivity.Items.Add("Title = " + pApplication.ActiveDocument.Title)
        ' Str puts a leading space before non-negative numbers, so Trim removes it. For example,
        ' Str(5) gives " 5", and the line then reads "(0/5)".
        sForm.lstActivity.Items.Add("  Total Levels Processed...(" + Trim(Str(NumberRevitLevels)) + "/" + Trim(Str(MaxRevitLevels)) + ")")
        sForm.lstActivity.Items.Add("  Total Grids Processed...(" + Trim(Str(NumberRevitGrids)) + "/" + Trim(Str(MaxRevitGrids)) + ")")
        sForm.lstActivity.Items.Add("  Total Frames Processed...(" + Trim(Str(NumberRevitLines)) + "/" + Trim(Str(MaxRevitLines)) + ")")
        sForm.lstActivity.Items.Add("  Total Walls Processed...(" + Trim(Str(NumberRevitWalls)) + "/" + Trim(Str(MaxRevitWalls)) + ")")
        sForm.lstActivity.Items.Add("  Total Floors Processed...(" + Trim(Str(NumberRevitFloors)) + "/" + Trim(Str(MaxRevitFloors)) + ")")
        sForm.lstActivity.Items.Add("  Total Footings Processed...(" + Trim(Str(NumberRevitFootings)) + "/" + Trim(Str(MaxRevitFootings)) + ")")
        sForm.lstActivity.Items.Add("  Total Load Cases Processed...(" + Trim(Str(NumberRevitLoadCases)) + "/" + Trim(Str(MaxRevitLoadCases)) + ")")
        sForm.lstActivity.Items.Add("  Total Point Loads Processed...(" + Trim(Str(NumberRevitPointLoads)) + "/" + Trim(Str(MaxRevitPointLoads)) + ")")
        sForm.lstActivity.Items.Add("  Total Line Loads Processed...(" + Trim(Str(NumberRevitLineLoads)) + "/" + Trim(Str(MaxRevitLineLoads)) + ")")
        sForm.lstActivity.Items.Add("  Total Area Loads Processed...(" + Trim(Str(NumberRevitAreaLoads)) + "/" + Trim(Str(MaxRevitAreaLoads)) + ")")
        sForm.lstActivity.Items.Add("  Total Load Combos Processed...(" + Trim(Str(NumberRevitLoadCombos)) + "/" + Trim(Str(MaxRevitLoadCombos)) + ")")
        sForm.lstActivity.Refresh()

        ' The counting pass left Iter past its last element, so it is rewound here; without the
        ' Reset the import loop would not run at all.
        Iter.Reset()
        EntityCounter = 0
        While Iter.MoveNext()
            EntityCounter = EntityCounter + 1
            Element = Iter.Current

            ' if something changes on the Revit application, to still keep up with the progress
            sForm.lstActivity.Items(1) = "Processing...(" + Trim(Str(EntityCounter)) + "/" + Trim(Str(NoEntities)) + ")"
            sForm.lstActivity.Refresh()

            ' Each ImportOne routine tests the element's type itself and returns without effect
            ' when it does not match, so every routine is called for every element. Wall, Grid,
            ' Floor and their models are ByRef locals that the matching routine assigns.
            ImportOneLevel(Element, Iter)
            ImportOneWall(Element, Iter, Wall, WallModel)
            importOneGrid(Element, Iter, Grid)
            ImportOneFloor(Element, Iter, Floor, floorModel)

            ' Only family instances that carry an analytical model are handed to the frame and
            ' footing importers, and each such instance goes to both of them.
            If TypeOf (Iter.Current) Is Revit.Elements.FamilyInstance Then
                rvtFI = Iter.Current
                If Not rvtFI.AnalyticalModel Is Nothing Then
                    ImportOneFrameModel(Element, rvtFI, frameModel)
                    ImportOneFootingModel(Element, rvtFI, footingModel)
                End If
            End If

            ImportOneLoadCase(Element, Iter, loadCase)
            ImportOneLoadCombo(Element, Iter)
            ImportOneLoad(Element, Iter)
        End While

        ' mark import finished in status form
        sForm.lstActivity.Items.Add("Done...Press 'OK' to continue.")
    End Function

    ''' <summary>
    ''' Walks Iter to its end once and classifies each element with an If/ElseIf chain, so an
    ''' element raises at most one Max counter. The one exception is a family instance with a frame
    ''' analytical model whose structural type is Footing: it raises both MaxRevitLines and
    ''' MaxRevitFootings. Arrays are re-dimensioned only for counts above 0; otherwise the caller's
    ''' size-1 arrays remain.
    ''' </summary>
    Public Function InitializeForMaxNumberOfEntities(ByRef Iter As System.Collections.IEnumerator, ByRef NoEntities As Integer) As Boolean
        Dim Element As Revit.Element
        Dim rvtFI As Revit.Elements.FamilyInstance

        ' clear material mapping
        AllMaterialMap.Clear()

        ' find out the size of each type and initialize arrays
        MaxRevitLevels = 0
        MaxRevitLines = 0
        MaxRevitWalls = 0
        MaxRevitGrids = 0
        MaxRevitFloors = 0
        MaxRevitArcs = 0
        MaxRevitFootings = 0
        MaxRevitLoadCases = 0
        MaxRevitLoadCombos = 0
        MaxRevitPointLoads = 0
        MaxRevitLineLoads = 0
        MaxRevitAreaLoads = 0
        MaxRevitMaterials = 0

        ' get count
        NoEntities = 0
        ' NoEntities counts every element walked, whatever its type, so the progress line later
        ' shows the position out of all elements and not just the imported ones.
        While Iter.MoveNext()
            NoEntities = NoEntities + 1
            Element = Iter.Current

            ' if something changes on the Revit application, to still keep up with the progress
            sForm.lstActivity.Items(1) = "Counting entities..." + Trim(Str(NoEntities))
            sForm.lstActivity.Refresh()


            ' find out the size of each type and initialize arrays
            If TypeOf (Iter.Current) Is Revit.Elements.Level Then
                MaxRevitLevels += 1
            ElseIf TypeOf (Iter.Current) Is Revit.Elements.Wall Then
                MaxRevitWalls += 1
            ElseIf TypeOf (Iter.Current) Is Revit.Elements.Grid Then
                MaxRevitGrids += 1
            ElseIf TypeOf (Iter.Current) Is Revit.Elements.Floor Then
                MaxRevitFloors += 1
            ElseIf TypeOf (Iter.Current) Is Revit.Elements.FamilyInstance Then
                rvtFI = Iter.Current
                If Not rvtFI.AnalyticalModel Is Nothing Then
                    If TypeOf (rvtFI.AnalyticalModel) Is Revit.Structural.AnalyticalModelFrame Then
                        MaxRevitLines += 1
                        If rvtFI.StructuralType = Revit.Structural.Enums.Type.Footing Then
                            MaxRevitFootings += 1
                        End If
                    End If
                End If
            ElseIf TypeOf (Iter.Current) Is Revit.Elements.LoadCase Then
                MaxRevitLoadCases += 1
            ElseIf TypeOf (Iter.Current) Is Revit.Elements.LoadCombination Then
                MaxRevitLoadCombos += 1
            ElseIf TypeOf (Iter.Current) Is Revit.Elements.PointLoad Then
                MaxRevitPointLoads += 1
            ElseIf TypeOf (Iter.Current) Is Revit.Elements.LineLoad Then
                MaxRevitLineLoads += 1
            ElseIf TypeOf (Iter.Current) Is Revit.Elements.AreaLoad Then
                MaxRevitAreaLoads += 1
            ElseIf TypeOf (Iter.Current) Is Revit.Elements.MaterialElement Then
                MaxRevitMaterials += 1
                Dim Material As Revit.Elements.MaterialElement
                Material = Iter.Current
                ' Material elements are collected into the map here. RevitMaterials itself is
                ' filled only from floor layers during import, although MaxRevitMaterials still
                ' sizes it from this count.
                AllMaterialMap.Add(Material.Id.Value, Material)
            End If

        End While
        ' A ReDim with upper bound Max gives slots 0 to Max, which is enough for 1-based writes up
        ' to Max. For example, three levels give RevitLevels(0 to 3), and the import pass writes
        ' slots 1 to 3.
        If MaxRevitLevels > 0 Then
            ReDim RevitLevels(MaxRevitLevels)
        End If

        If MaxRevitLines > 0 Then
            ReDim RevitLines(MaxRevitLines)
        End If

        If MaxRevitWalls > 0 Then
            ReDim RevitWalls(MaxRevitWalls)
        End If

        If MaxRevitGrids > 0 Then
            ReDim RevitGrids(MaxRevitGrids)
        End If

        If MaxRevitFloors > 0 Then
            ReDim RevitFloors(MaxRevitFloors)
        End If

        If MaxRevitFootings > 0 Then
            ReDim RevitFootings(MaxRevitFootings)
        End If

        If MaxRevitArcs > 0 Then
            ReDim RevitArcs(MaxRevitArcs)
        End If

        If MaxRevitLoadCases > 0 Then
            ReDim RevitLoadCases(MaxRevitLoadCases)
        End If

        If MaxRevitPointLoads > 0 Then
            ReDim RevitPointLoads(MaxRevitPointLoads)
        End If

        If MaxRevitLineLoads > 0 Then
            ReDim RevitLineLoads(MaxRevitLineLoads)
        End If

        If MaxRevitAreaLoads > 0 Then
            ReDim RevitAreaLoads(MaxRevitAreaLoads)
        End If

        If MaxRevitLoadCombos > 0 Then
            ReDim RevitLoadCombos(MaxRevitLoadCombos)
        End If

        If MaxRevitMaterials > 0 Then
            ReDim RevitMaterials(MaxRevitMaterials)
        End If
    End Function

    ''' <summary>
    ''' Handles LoadCase elements by raising NumberRevitLoadCases and filling that slot with the
    ''' element ID, the name, and a category. The category is the value of the ElementId held by the
    ''' first parameter looked up. The count is raised before the Try, so a failure still leaves a
    ''' counted slot holding whatever was set before the error, and the message box names the
    ''' element ID.
    ''' </summary>
    Private Function ImportOneLoadCase(ByRef Elem As Revit.Element, ByRef Iter As System.Collections.IEnumerator, ByRef LoadCase As Revit.Elements.LoadCase)
        Dim i As Integer
        If TypeOf (Iter.Current) Is Revit.Elements.LoadCase Then
            LoadCase = Iter.Current
            ' Lets the status form repaint and handle input between elements during a long walk
            ' over the document.
            System.Windows.Forms.Application.DoEvents()

            NumberRevitLoadCases = NumberRevitLoadCases + 1
            Dim Name As String
            Dim ParamElemID As Revit.ElementId
            Dim Param As Revit.Parameter
            Dim CatParam As Revit.Parameter
            Dim Category As Integer
            Try
                ' import load case data into temp array
                Param = LoadCase.Parameter(-1015253)
                CatParam = LoadCase.Parameter(-1015252)
                With RevitLoadCases(NumberRevitLoadCases)
                    .ID = Elem.Id.Value
                    .Name = LoadCase.Name
                    ' When the parameter is absent, Category keeps the 0 it had after the array
                    ' was re-dimensioned.
                    If Not Param Is Nothing Then
                        ParamElemID = Param.AsElementId
                        .Category = ParamElemID.Value
                    End If
                End With
            Catch excp As Exception
                MsgBox(excp.Message + " For " + CStr(Elem.Id.Value))
            End Try

            ' update status to user
            sForm.lstActivity.Items(8) = "  Total Loads Cases Processed...(" + Trim(Str(NumberRevitLoadCases)) + "/" + Trim(Str(MaxRevitLoadCases)) + ")"
            sForm.lstActivity.Refresh()
        End If

    End Function

    ''' <summary>
    ''' Converts the LoadBase to a point load and copies its load-case name, position, force and
    ''' moment, reading each vector's components from its xyz array at indices 0 to 2. Values are
    ''' stored as read; ConvertForceUnitsToKipAndFt rescales them later. The status line uses index
    ''' 9.
    ''' </summary>
    Private Function ImportOnePointLoad(ByRef Elem As Revit.Element, ByRef loadbase As Revit.Elements.LoadBase)
        Dim PointLoad As Revit.Elements.PointLoad
        PointLoad = loadbase
        System.Windows.Forms.Application.DoEvents()

        NumberRevitPointLoads = NumberRevitPointLoads + 1
        Dim Name As String
        Try
            ' import point load data into temp array
            With RevitPointLoads(NumberRevitPointLoads)
                .ID = Elem.Id.Value
                .LoadCaseName = PointLoad.LoadCaseName
                .X = PointLoad.Point.xyz(0)
                .y = PointLoad.Point.xyz(1)
                .z = PointLoad.Point.xyz(2)
                .Fx = PointLoad.Force.xyz(0)
                .Fy = PointLoad.Force.xyz(1)
                .Fz = PointLoad.Force.xyz(2)
                .mx = PointLoad.Moment.xyz(0)
                .my = PointLoad.Moment.xyz(1)
                .mz = PointLoad.Moment.xyz(2)
            End With
        Catch ex As Exception
            MsgBox(ex.Message + " For " + CStr(Elem.Id.Value))
        End Try

        ' update status to user
        sForm.lstActivity.Items(9) = "  Total Point Loads Processed...(" + Trim(Str(NumberRevitPointLoads)) + "/" + Trim(Str(MaxRevitPointLoads)) + ")"
        sForm.lstActivity.Refresh()
    End Function

    ''' <summary>
    ''' The load's start and end points go into the i and j fields. Force1 and Moment1 go to the i
    ''' end, Force2 and Moment2 to the j end, so a load that varies along its length keeps both end
    ''' values. The status line uses index 10.
    ''' </summary>
    Private Function ImportOneLineLoad(ByRef Elem As Revit.Element, ByRef loadbase As Revit.Elements.LoadBase)

        Dim LineLoadx As Revit.Elements.LineLoad
        LineLoadx = loadbase
        System.Windows.Forms.Application.DoEvents()

        NumberRevitLineLoads = NumberRevitLineLoads + 1
        Dim Name As String
        Try
            ' import line load data into temp array
            With RevitLineLoads(NumberRevitLineLoads)
                .ID = Elem.Id.Value
                .LoadCaseName = LineLoadx.LoadCaseName
                .xi = LineLoadx.StartPoint.xyz(0)
                .yi = LineLoadx.StartPoint.xyz(1)
                .zi = LineLoadx.StartPoint.xyz(2)
                .xj = LineLoadx.EndPoint.xyz(0)
                .yj = LineLoadx.EndPoint.xyz(1)
                .zj = LineLoadx.EndPoint.xyz(2)
                .Fxi = LineLoadx.Force1.xyz(0)
                .Fyi = LineLoadx.Force1.xyz(1)
                .Fzi = LineLoadx.Force1.xyz(2)
                .Mxi = LineLoadx.Moment1.xyz(0)
                .Myi = LineLoadx.Moment1.xyz(1)
                .Mzi = LineLoadx.Moment1.xyz(2)

                .Fxj = LineLoadx.Force2.xyz(0)
                .Fyj = LineLoadx.Force2.xyz(1)
                .Fzj = LineLoadx.Force2.xyz(2)
                .Mxj = LineLoadx.Moment2.xyz(0)
                .Myj = LineLoadx.Moment2.xyz(1)
                .Mzj = LineLoadx.Moment2.xyz(2)
            End With
        Catch ex As Exception
            MsgBox(ex.Message + " For " + CStr(Elem.Id.Value))
        End Try

        ' update status to user
        sForm.lstActivity.Items(10) = "  Total Line Loads Processed...(" + Trim(Str(NumberRevitLineLoads)) + "/" + Trim(Str(MaxRevitLineLoads)) + ")"
        sForm.lstActivity.Refresh()
    End Function

    ''' <summary>
    ''' Turns an area load into a polygon with one force per vertex. The boundary is gathered from
    ''' every loop. With exactly three reference points, the three reference forces are fitted to a
    ''' linear field and each vertex force is evaluated from it; LoadX, LoadY and LoadZ become the
    ''' vertex average. With any other number of reference points, the first force is used
    ''' everywhere. The status line uses index 11.
    ''' </summary>
    Private Function ImportOneAreaLoad(ByRef Elem As Revit.Element, ByRef loadbase As Revit.Elements.LoadBase)
        Dim AreaLoadx As Revit.Elements.AreaLoad
        AreaLoadx = loadbase
        System.Windows.Forms.Application.DoEvents()

        NumberRevitAreaLoads = NumberRevitAreaLoads + 1
        Dim Name As String

        Dim dX1, dX2, dX3 As Double
        Dim dY1, dY2, dY3 As Double
        Dim dZ1, dZ2, dZ3 As Double
        Dim xForce As Double, yForce As Double, zForce As Double
        Dim j As Integer, k As Integer
        Try
            ' import area load data into temp array
            With RevitAreaLoads(NumberRevitAreaLoads)
                .ID = Elem.Id.Value
                .LoadCaseName = AreaLoadx.LoadCaseName

                .NumberRefPoints = AreaLoadx.NumRefPoints()

                ' find out how many edge points we have
                For j = 1 To AreaLoadx.NumLoops
                    ReDim Preserve RevitAreaLoads(NumberRevitAreaLoads).CurvePointX(RevitAreaLoads(NumberRevitAreaLoads).NumberCurvePoints + AreaLoadx.NumCurves(j - 1))
                    ReDim Preserve RevitAreaLoads(NumberRevitAreaLoads).CurvePointY(RevitAreaLoads(NumberRevitAreaLoads).NumberCurvePoints + AreaLoadx.NumCurves(j - 1))
                    ReDim Preserve RevitAreaLoads(NumberRevitAreaLoads).CurvePointz(RevitAreaLoads(NumberRevitAreaLoads).NumberCurvePoints + AreaLoadx.NumCurves(j - 1))
                    For k = 1 To AreaLoadx.NumCurves(j - 1)
                        RevitAreaLoads(NumberRevitAreaLoads).CurvePointX(RevitAreaLoads(NumberRevitAreaLoads).NumberCurvePoints + k) = AreaLoadx.Curve(j - 1, k - 1).StartPoint.xyz(0)
                        RevitAreaLoads(NumberRevitAreaLoads).CurvePointY(RevitAreaLoads(NumberRevitAreaLoads).NumberCurvePoints + k) = AreaLoadx.Curve(j - 1, k - 1).StartPoint.xyz(1)
                        RevitAreaLoads(NumberRevitAreaLoads).CurvePointz(RevitAreaLoads(NumberRevitAreaLoads).NumberCurvePoints + k) = AreaLoadx.Curve(j - 1, k - 1).StartPoint.xyz(2)
                    Next k
                    RevitAreaLoads(NumberRevitAreaLoads).NumberCurvePoints = RevitAreaLoads(NumberRevitAreaLoads).NumberCurvePoints + AreaLoadx.NumCurves(j - 1)
                Next j

                ' generate force and reference points
                ReDim RevitAreaLoads(NumberRevitAreaLoads).RefPointX(RevitAreaLoads(NumberRevitAreaLoads).NumberRefPoints)
                ReDim RevitAreaLoads(NumberRevitAreaLoads).RefPointY(RevitAreaLoads(NumberRevitAreaLoads).NumberRefPoints)
                ReDim RevitAreaLoads(NumberRevitAreaLoads).RefPointZ(RevitAreaLoads(NumberRevitAreaLoads).NumberRefPoints)
                ReDim RevitAreaLoads(NumberRevitAreaLoads).ForceX(RevitAreaLoads(NumberRevitAreaLoads).NumberRefPoints)
                ReDim RevitAreaLoads(NumberRevitAreaLoads).ForceY(RevitAreaLoads(NumberRevitAreaLoads).NumberRefPoints)
                ReDim RevitAreaLoads(NumberRevitAreaLoads).ForceZ(RevitAreaLoads(NumberRevitAreaLoads).NumberRefPoints)
                ' Force1 to Force3 are kept per component so that x, y and z can each be fitted
                ' separately below.
                .Force1x = AreaLoadx.Force1.xyz(0)
                .Force1y = AreaLoadx.Force1.xyz(1)
                .Force1z = AreaLoadx.Force1.xyz(2)
                .Force2x = AreaLoadx.Force2.xyz(0)
                .Force2y = AreaLoadx.Force2.xyz(1)
                .Force2z = AreaLoadx.Force2.xyz(2)
                .Force3x = AreaLoadx.Force3.xyz(0)
                .Force3y = AreaLoadx.Force3.xyz(1)
                .Force3z = AreaLoadx.Force3.xyz(2)

                For j = 1 To RevitAreaLoads(NumberRevitAreaLoads).NumberRefPoints
                    .RefPointX(j) = AreaLoadx.RefPoint(j - 1).xyz(0)
                    .RefPointY(j) = AreaLoadx.RefPoint(j - 1).xyz(1)
                    .RefPointZ(j) = AreaLoadx.RefPoint(j - 1).xyz(2)
                Next

                ' modify the forces to include force information
                ReDim RevitAreaLoads(NumberRevitAreaLoads).ForceX(RevitAreaLoads(NumberRevitAreaLoads).NumberCurvePoints)
                ReDim RevitAreaLoads(NumberRevitAreaLoads).ForceY(RevitAreaLoads(NumberRevitAreaLoads).NumberCurvePoints)
                ReDim RevitAreaLoads(NumberRevitAreaLoads).ForceZ(RevitAreaLoads(NumberRevitAreaLoads).NumberCurvePoints)

                ' With three reference points the load varies linearly. For each component,
                ' SolveForLoadingCoeff finds a, b and c in h = a*x + b*y + c*z so that h takes the
                ' reference forces at the reference points. For example, points (1,0,0), (0,1,0)
                ' and (0,0,1) with Force1z to Force3z all -100 give C = F = Kc = -100, so a vertex
                ' at (0.5,0.5,0) gets 0.5*-100 + 0.5*-100 = -100.
                If RevitAreaLoads(NumberRevitAreaLoads).NumberRefPoints = 3 Then
                    dX1 = AreaLoadx.RefPoint(0).xyz(0)
                    dY1 = AreaLoadx.RefPoint(0).xyz(1)
                    dZ1 = AreaLoadx.RefPoint(0).xyz(2)

                    dX2 = AreaLoadx.RefPoint(1).xyz(0)
                    dY2 = AreaLoadx.RefPoint(1).xyz(1)
                    dZ2 = AreaLoadx.RefPoint(1).xyz(2)

                    dX3 = AreaLoadx.RefPoint(2).xyz(0)
                    dY3 = AreaLoadx.RefPoint(2).xyz(1)
                    dZ3 = AreaLoadx.RefPoint(2).xyz(2)

                    Dim A As Double, B As Double, C As Double, D As Double, E As Double, F As Double
                    Dim G As Double, H As Double, Kc As Double
                    ' The three calls pair up by component: A, D and G for x; B, E and H for y; C,
                    ' F and Kc for z. When the three reference points and the origin are coplanar,
                    ' the determinant is 0, the coefficients are not written, and they stay at
                    ' their starting 0, which gives zero vertex forces.
                    SolveForLoadingCoeff(dX1, dY1, dZ1, RevitAreaLoads(NumberRevitAreaLoads).Force1x, dX2, dY2, dZ2, RevitAreaLoads(NumberRevitAreaLoads).Force2x, dX3, dY3, dZ3, RevitAreaLoads(NumberRevitAreaLoads).Force3x, A, D, G)
                    SolveForLoadingCoeff(dX1, dY1, dZ1, RevitAreaLoads(NumberRevitAreaLoads).Force1y, dX2, dY2, dZ2, RevitAreaLoads(NumberRevitAreaLoads).Force2y, dX3, dY3, dZ3, RevitAreaLoads(NumberRevitAreaLoads).Force3y, B, E, H)
                    SolveForLoadingCoeff(dX1, dY1, dZ1, RevitAreaLoads(NumberRevitAreaLoads).Force1z, dX2, dY2, dZ2, RevitAreaLoads(NumberRevitAreaLoads).Force2z, dX3, dY3, dZ3, RevitAreaLoads(NumberRevitAreaLoads).Force3z, C, F, Kc)

                    ' Vertex forces are summed here and divided by the vertex count after the
                    ' loop, so each of LoadX, LoadY and LoadZ is the plain mean of the per-vertex
                    ' values, not weighted by area or edge length.
                    xForce = 0
                    yForce = 0
                    zForce = 0
                    For j = 1 To RevitAreaLoads(NumberRevitAreaLoads).NumberCurvePoints
                        .ForceX(j) = (RevitAreaLoads(NumberRevitAreaLoads).CurvePointX(j) * A + RevitAreaLoads(NumberRevitAreaLoads).CurvePointY(j) * D + RevitAreaLoads(NumberRevitAreaLoads).CurvePointz(j) * G)
                        .ForceY(j) = (RevitAreaLoads(NumberRevitAreaLoads).CurvePointX(j) * B + RevitAreaLoads(NumberRevitAreaLoads).CurvePointY(j) * E + RevitAreaLoads(NumberRevitAreaLoads).CurvePointz(j) * H)
                        .ForceZ(j) = (RevitAreaLoads(NumberRevitAreaLoads).CurvePointX(j) * C + RevitAreaLoads(NumberRevitAreaLoads).CurvePointY(j) * F + RevitAreaLoads(NumberRevitAreaLoads).CurvePointz(j) * Kc)
                        xForce = xForce + .ForceX(j)
                        yForce = yForce + .ForceY(j)
                        zForce = zForce + .ForceZ(j)
                    Next j
                    xForce = xForce / RevitAreaLoads(NumberRevitAreaLoads).NumberCurvePoints
                    yForce = yForce / RevitAreaLoads(NumberRevitAreaLoads).NumberCurvePoints
                    zForce = zForce / RevitAreaLoads(NumberRevitAreaLoads).NumberCurvePoints
                Else
                    ' Otherwise the load is treated as uniform: every vertex, and the LoadX, LoadY
                    ' and LoadZ intensity, take the Force1 components.
                    For j = 1 To RevitAreaLoads(NumberRevitAreaLoads).NumberCurvePoints
                        .ForceX(j) = RevitAreaLoads(NumberRevitAreaLoads).Force1x
                        .ForceY(j) = RevitAreaLoads(NumberRevitAreaLoads).Force1y
                        .ForceZ(j) = RevitAreaLoads(NumberRevitAreaLoads).Force1z
                    Next j
                    xForce = RevitAreaLoads(NumberRevitAreaLoads).Force1x
                    yForce = RevitAreaLoads(NumberRevitAreaLoads).Force1y
                    zForce = RevitAreaLoads(NumberRevitAreaLoads).Force1z
                End If


                ' The area comes from the boundary points alone. PolygonArea3D treats the points
                ' of all loops as one chained polygon, wrapping the last point back to the first.
                RevitAreaLoads(NumberRevitAreaLoads).area = PolygonArea3D(RevitAreaLoads(NumberRevitAreaLoads).NumberCurvePoints, RevitAreaLoads(NumberRevitAreaLoads).CurvePointX, RevitAreaLoads(NumberRevitAreaLoads).CurvePointY, RevitAreaLoads(NumberRevitAreaLoads).CurvePointz)

                ' Load specified as intensity
                RevitAreaLoads(NumberRevitAreaLoads).LoadX = xForce
                RevitAreaLoads(NumberRevitAreaLoads).LoadY = yForce
                RevitAreaLoads(NumberRevitAreaLoads).LoadZ = zForce


            End With
        Catch ex As Exception
            MsgBox(ex.Message + " For " + CStr(Elem.Id.Value))
        End Try

        ' update status to user
        sForm.lstActivity.Items(11) = "  Total Area Loads Processed...(" + Trim(Str(NumberRevitAreaLoads)) + "/" + Trim(Str(MaxRevitAreaLoads)) + ")"
        sForm.lstActivity.Refresh()
    End Function

    ''' <summary>
    ''' Dispatches a LoadBase element by its concrete type. The three tests are independent, so an
    ''' element that matches none of them is ignored without changing any count.
    ''' </summary>
    Private Function ImportOneLoad(ByRef Elem As Revit.Element, ByRef Iter As System.Collections.IEnumerator)
        If TypeOf (Iter.Current) Is Revit.Elements.LoadBase Then
            Dim Loadbase As Revit.Elements.LoadBase
            Loadbase = Iter.Current

            If TypeOf (Loadbase) Is Revit.Elements.PointLoad Then
                ImportOnePointLoad(Elem, Loadbase)
            End If

            If TypeOf (Loadbase) Is Revit.Elements.LineLoad Then
                ImportOneLineLoad(Elem, Loadbase)
            End If

            If TypeOf (Loadbase) Is Revit.Elements.AreaLoad Then
                ImportOneAreaLoad(Elem, Loadbase)
            End If

        End If
    End Function

    ''' <summary>
    ''' Copies the combination's name and its components. The 0-based Factor and CombinationCaseName
    ''' lists become the 1-based Factors and LoadCases arrays. For example, two components with
    ''' factors 1.2 and 1.6 give NumberLoadCases 2, Factors(1) = 1.2 and Factors(2) = 1.6. The
    ''' status line uses index 12.
    ''' </summary>
    Private Function ImportOneLoadCombo(ByRef Elem As Revit.Element, ByRef Iter As System.Collections.IEnumerator)
        Dim i As Integer
        If TypeOf (Iter.Current) Is Revit.Elements.LoadCombination Then
            Dim LoadCombo As Revit.Elements.LoadCombination
            LoadCombo = Iter.Current

            NumberRevitLoadCombos = NumberRevitLoadCombos + 1
            Dim Name As String
            Try
                ' import load combination data into temp array
                With RevitLoadCombos(NumberRevitLoadCombos)
                    .ID = Elem.Id.Value
                    .Name = LoadCombo.Name
                    ' load cases
                    .NumberLoadCases = LoadCombo.NumberOfComponents
                    ReDim .Factors(.NumberLoadCases)
                    ReDim .LoadCases(.NumberLoadCases)
                    For i = 1 To .NumberLoadCases
                        .Factors(i) = LoadCombo.Factor(i - 1)
                        .LoadCases(i) = LoadCombo.CombinationCaseName(i - 1)

                    Next i

                End With
            Catch ex As Exception
                MsgBox(ex.Message + " For " + CStr(Elem.Id.Value))
            End Try

            ' update status to user
            sForm.lstActivity.Items(12) = "  Total Load Combos Processed...(" + Trim(Str(NumberRevitLoadCombos)) + "/" + Trim(Str(MaxRevitLoadCombos)) + ")"
            sForm.lstActivity.Refresh()
        End If
    End Function

    ''' <summary>
    ''' Copies the element ID, name and elevation into the next level slot and updates status index
    ''' 2. The count is raised before the Try, so a failure still leaves a counted slot.
    ''' </summary>
    Private Function ImportOneLevel(ByRef Elem As Revit.Element, ByRef Iter As System.Collections.IEnumerator)
        If TypeOf (Iter.Current) Is Revit.Elements.Level Then
            Dim Level As Revit.Elements.Level
            Level = Iter.Current

            NumberRevitLevels = NumberRevitLevels + 1
            Dim Name As String
            Dim ParamElemID As Revit.ElementId
            Dim Param As Revit.Parameter
            Try
                ' import level data into temp array
                With RevitLevels(NumberRevitLevels)
                    .ID = Elem.Id.Value
                    .Name = Level.Name
                    .Elevation = Level.Elevation
                End With
            Catch ex As Exception
                MsgBox(ex.Message + " For " + CStr(Elem.Id.Value))
            End Try

            ' update status to user
            sForm.lstActivity.Items(2) = "  Total Level Processed...(" + Trim(Str(NumberRevitLevels)) + "/" + Trim(Str(MaxRevitLevels)) + ")"
            sForm.lstActivity.Refresh()
        End If
    End Function

    ''' <summary>
    ''' Imports walls that carry an analytical model; a wall without one jumps to NextThing, is not
    ''' counted and gets no status update. Each analytical curve contributes its start point, the
    ''' points are split into closed loops in Areas, arcs are registered through ImportOneArc, and
    ''' isFooting is set from the spread of z. The status line uses index 5.
    ''' </summary>
    Private Function ImportOneWall(ByRef Elem As Revit.Element, ByRef Iter As System.Collections.IEnumerator, ByRef Wallx As Revit.Elements.Wall, ByRef WallModel As Revit.Structural.AnalyticalModelWall)
        If TypeOf (Iter.Current) Is Revit.Elements.Wall Then
            Wallx = Iter.Current

            If Wallx.AnalyticalModel Is Nothing Then
                GoTo NextThing
            End If

            WallModel = Wallx.AnalyticalModel
            System.Windows.Forms.Application.DoEvents()

            NumberRevitWalls = NumberRevitWalls + 1
            Dim Name As String
            Try

                With RevitWalls(NumberRevitWalls)
                    .ID = Elem.Id.Value
                    .Name = Wallx.Name
                    .NumberPoints = WallModel.Curves.Size
                    ReDim .X(.NumberPoints)
                    ReDim .y(.NumberPoints)
                    ReDim .z(.NumberPoints)
                    Dim BoundaryX As Double
                    Dim BoundaryY As Double
                    Dim BoundaryZ As Double
                    Dim zmin, zmax As Double
                    .Thickness = Wallx.Width

                    Dim counters, countera As Integer
                    Dim i As Integer
                    Dim arc As Revit.Geometry.Arc
                    Dim Curvex As Revit.Geometry.Curve
                    counters = 0
                    countera = 0
                    ' Each curve's start point becomes one vertex, so NumberPoints equals the
                    ' curve count. zmin and zmax start from the first point and then track the
                    ' range of z.
                    For i = 1 To .NumberPoints
                        .X(i) = WallModel.Curves.Item(i - 1).StartPoint.xyz(0)
                        .y(i) = WallModel.Curves.Item(i - 1).StartPoint.xyz(1)
                        .z(i) = WallModel.Curves.Item(i - 1).StartPoint.xyz(2)
                        If i = 1 Then
                            zmin = .z(i)
                            zmax = .z(i)
                        Else
                            If .z(i) > zmax Then zmax = .z(i)
                            If .z(i) < zmin Then zmin = .z(i)
                        End If

                        ' do things for importing into areas
                        If countera = 0 Then
                            counters = counters + 1

                            ' Areas grows by one loop at a time, with Preserve so earlier loops
                            ' stay, and NumberAreas always equals the last index used.
                            ReDim Preserve .Areas(counters)
                            .NumberAreas = counters

                            ' set original reference points
                            BoundaryX = .X(i)
                            BoundaryY = .y(i)
                            BoundaryZ = .z(i)
                        End If
                        countera = countera + 1
                        .Areas(counters).NumberPoints = countera

                        ' Each point array of the current loop grows by one slot with Preserve,
                        ' keeping the earlier points and leaving slot 0 unused.
                        ReDim Preserve .Areas(counters).Ptx(countera)
                        ReDim Preserve RevitWalls(NumberRevitWalls).Areas(counters).Pty(countera)
                        ReDim Preserve RevitWalls(NumberRevitWalls).Areas(counters).Ptz(countera)
                        ReDim Preserve RevitWalls(NumberRevitWalls).Areas(counters).arcNo(countera)

                        .Areas(counters).Ptx(countera) = .X(i)
                        .Areas(counters).Pty(countera) = .y(i)
                        .Areas(counters).Ptz(countera) = .z(i)

                        Curvex = WallModel.Curves.Item(i - 1)
                        ' arcNo records, per vertex, the RevitArcs index of the arc starting
                        ' there; ImportOneArc writes it directly through its ByRef argument. The
                        ' wall's ID is also passed as WallIDNo, so a newly stored arc keeps it.
                        ' Straight curves record 0.
                        If TypeOf (Curvex) Is Revit.Geometry.Arc Then
                            arc = Curvex
                            Call ImportOneArc(arc, .Areas(counters).arcNo(countera), .ID, .Name, RevitWalls(NumberRevitWalls).ID)
                        Else
                            .Areas(counters).arcNo(countera) = 0
                        End If

                        ' When this curve ends on the loop's first point, within SamePoints'
                        ' 0.000001, the loop is closed and the next curve starts a new area. For
                        ' example, a rectangle of 4 curves followed by a 3-curve opening gives
                        ' Areas(1) with 4 points and Areas(2) with 3.
                        With WallModel.Curves.Item(i - 1).EndPoint
                            If SamePoints(BoundaryX, BoundaryY, BoundaryZ, .xyz(0), .xyz(1), WallModel.Curves.Item(i - 1).EndPoint.xyz(2)) Then
                                countera = 0
                            End If
                        End With

                    Next i

                    ' The z range, multiplied by 12, must exceed 0.1 for isFooting to be False.
                    ' For example, zmin 0 and zmax 0.005 give 0.06, so isFooting is True; a zmax
                    ' of 1 gives 12, so it is False.
                    If Abs(zmin - zmax) * 12 > 0.1 Then
                        .isFooting = False
                    Else
                        .isFooting = True
                    End If

                End With
            Catch ex As Exception
                MsgBox(ex.Message + " For " + CStr(Elem.Id.Value))
            End Try

            Dim WallType As Revit.Symbols.WallType
            WallType = Wallx.WallType
            ' Thickness is assigned again outside the Try, so it holds even when the block above
            ' stopped before its own assignment.
            RevitWalls(NumberRevitWalls).Thickness = Wallx.Width

            ' update status to user
            sForm.lstActivity.Items(5) = "  Total Walls Processed...(" + Trim(Str(NumberRevitWalls)) + "/" + Trim(Str(MaxRevitWalls)) + ")"
            sForm.lstActivity.Refresh()
        End If
NextThing:
    End Function

    ''' <summary>
    ''' Maps two direction words and two angles to a Boolean. An angle counts as 90 or 270 when it
    ''' lies within 0.1 of it, and any combination not listed leaves the default False. For example,
    ''' "up", "down", 90, 90 returns True, while "down", "up", 90, 90 returns False. Within each
    ''' Case the listed conditions do not overlap, so at most one of them fires.
    ''' </summary>
    Private Function DetermineArcDirection(ByRef Direction1 As String, ByRef Direction2 As String, ByRef Angle1 As Double, ByRef Angle2 As Double) As Boolean
        Select Case Direction1
            Case "up"
                Select Case Direction2
                    Case "up"
                        If (Abs(90 - Angle1) < 0.1 And Abs(270 - Angle2) < 0.1) Then DetermineArcDirection = False
                        If (Abs(270 - Angle1) < 0.1 And Abs(90 - Angle2) < 0.1) Then DetermineArcDirection = True
                    Case "down"
                        If (Abs(90 - Angle1) < 0.1 And Abs(90 - Angle2) < 0.1) Then DetermineArcDirection = True
                        If (Abs(270 - Angle1) < 0.1 And Abs(90 - Angle2) < 0.1) Then DetermineArcDirection = False
                        If (Abs(270 - Angle1) < 0.1 And Abs(270 - Angle2) < 0.1) Then DetermineArcDirection = False
                End Select
            Case "down"
                Select Case Direction2
                    Case "up"
                        If (Abs(90 - Angle1) < 0.1 And Abs(90 - Angle2) < 0.1) Then DetermineArcDirection = False
                        If (Abs(270 - Angle1) < 0.1 And Abs(90 - Angle2) < 0.1) Then DetermineArcDirection = True
                        If (Abs(270 - Angle1) < 0.1 And Abs(270 - Angle2) < 0.1) Then DetermineArcDirection = True
                    Case "down"
                        If (Abs(90 - Angle1) < 0.1 And Abs(270 - Angle2) < 0.1) Then DetermineArcDirection = True
                        If (Abs(270 - Angle1) < 0.1 And Abs(90 - Angle2) < 0.1) Then DetermineArcDirection = False
                End Select
        End Select
    End Function

    ''' <summary>
    ''' Builds local axes: the plane normal as z, the global vertical as y, and their cross product
    ''' as x. Points 1 and 3 are projected relative to point 2, each gets its angle from
    ''' CalCulateAngle, and the counter-clockwise sweep from point 1 to point 3 is returned in
    ''' degrees, from 0 up to but not including 360. It returns 0 early when the points give no
    ''' plane, when points 2 and 3 coincide, or when the normal is vertical, which makes the cross
    ''' product vanish.
    ''' </summary>
    Private Function AngleInPlaneFor3DPoints(ByRef x1 As Double, ByRef y1 As Double, ByRef z1 As Double, ByRef x2 As Double, ByRef Y2 As Double, ByRef z2 As Double, ByRef x3 As Double, ByRef y3 As Double, ByRef z3 As Double) As Double
        ' the code below calculates the angle at point 2 from point 1 to point 3,
        ' measured in the plane of the three points.

        Dim Beta11, Beta22 As Double
        Dim TempX1, TempY1, TempZ1 As Double
        Dim TempX2, TempY2, TempZ2 As Double
        Dim TempX3, TempY3, TempZ3 As Double

        Dim Pi As Double
        Dim fPlane As Double
        Dim VerticalX, VerticalY, VerticalZ As Double
        Dim cosAlpha, cosBeta, cosGamma As Double
        Dim A11, B11, C11, D11 As Double
        Pi = 4 * Atan(1)


        ' ***********************************************
        '  Step 1
        '  Calculate the direction cosines of the normal
        '  to the plane of the three points
        ' ***********************************************
        If Not PlaneUnitNormals(x2, Y2, z2, x3, y3, z3, x1, y1, z1, cosAlpha, cosBeta, cosGamma) Then
            Exit Function
        End If
        fPlane = Sqrt(cosAlpha ^ 2 + cosBeta ^ 2 + cosGamma ^ 2)
        If fPlane = 0.0# Then Exit Function
        cosAlpha = cosAlpha / fPlane : cosBeta = cosBeta / fPlane : cosGamma = cosGamma / fPlane
        ' ***********************************************
        '  Step 2
        '  Check that points 2 and 3 do not coincide
        ' ***********************************************
        fPlane = Sqrt((x2 - x3) ^ 2 + (Y2 - y3) ^ 2 + (z2 - z3) ^ 2)
        If fPlane = 0.0# Then Exit Function
        ' ***********************************************
        '  Step 3
        '  Construct the local axes: the vertical axis and
        '  the cross product of the normal with it
        ' ***********************************************
        VerticalX = 0.0#
        VerticalY = 0.0#
        VerticalZ = 1.0#
        A11 = cosBeta * VerticalZ - cosGamma * VerticalY
        B11 = -(cosAlpha * VerticalZ - cosGamma * VerticalX)
        C11 = cosAlpha * VerticalY - cosBeta * VerticalX
        D11 = Sqrt(A11 ^ 2 + B11 ^ 2 + C11 ^ 2)
        If D11 = 0.0# Then Exit Function
        A11 = A11 / D11
        B11 = B11 / D11
        C11 = C11 / D11
        ' ***********************************************
        '  Step 4
        '  Local coordinates of the points relative to point 2
        ' ***********************************************
        TempX1 = A11 * (x1 - x2) + B11 * (y1 - Y2) + C11 * (z1 - z2)
        TempY1 = VerticalX * (x1 - x2) + VerticalY * (y1 - Y2) + VerticalZ * (z1 - z2)
        TempZ1 = cosAlpha * (x1 - x2) + cosBeta * (y1 - Y2) + cosGamma * (z1 - z2)
        TempX2 = 0.0#
        TempY2 = 0.0#
        TempZ2 = 0.0#
        TempX3 = A11 * (x3 - x2) + B11 * (y3 - Y2) + C11 * (z3 - z2)
        TempY3 = VerticalX * (x3 - x2) + VerticalY * (y3 - Y2) + VerticalZ * (z3 - z2)
        TempZ3 = cosAlpha * (x3 - x2) + cosBeta * (y3 - Y2) + cosGamma * (z3 - z2)
        ' find the angle of each point in the local plane
        Beta11 = CalCulateAngle(TempX1, TempY1) * 180 / Pi
        Beta22 = CalCulateAngle(TempX3, TempY3) * 180 / Pi
        ' get difference between two angles
        If Beta22 < Beta11 Then Beta22 = Beta22 + 360
        AngleInPlaneFor3DPoints = Beta22 - Beta11

    End Function

    ''' <summary>
    ''' The axis cases are handled first, which avoids dividing by zero. Otherwise Atan gives the
    ''' reference angle and the quadrant picks the offset. For example, (-1, 1) gives Atan(-1) =
    ''' -Pi/4, and the second-quadrant rule yields Pi - Pi/4 = 3Pi/4. The origin (0, 0) returns Pi/2
    ''' through the first branch.
    ''' </summary>
    Private Function CalCulateAngle(ByRef xDiff As Double, ByRef ydiff As Double) As Double
        ' this assumes the angle measured is from the x-axis counter clockwise
        ' the angle will range from 0 to 2 Pi
        Dim Pi As Double
        Dim Angle As Double
        Pi = 4 * Atan(1)
        If xDiff = 0 Then
            If ydiff >= 0 Then
                CalCulateAngle = Pi / 2
            Else
                CalCulateAngle = 3 * Pi / 2
            End If
            Exit Function
        End If
        If ydiff = 0 Then
            If xDiff >= 0 Then
                CalCulateAngle = 0
            Else
                CalCulateAngle = Pi
            End If
            Exit Function
        End If

        If Not (xDiff = 0) And Not (ydiff = 0) Then
            Angle = Atan(ydiff / xDiff)
            If xDiff > 0 And ydiff > 0 Then Angle = Abs(Angle)
            If xDiff < 0 And ydiff > 0 Then Angle = Pi - Abs(Angle)
            If xDiff < 0 And ydiff < 0 Then Angle = Pi + Abs(Angle)
            If xDiff > 0 And ydiff < 0 Then Angle = 2 * Pi - Abs(Angle)
        End If
        CalCulateAngle = Angle
    End Function

    ''' <summary>
    ''' Normalizes P1P2 and P1P3 before taking their cross product, then normalizes the product,
    ''' giving the unit normal in the direction of (P2-P1) x (P3-P1). Every failure, whether a
    ''' zero-length vector or three points on one line, returns False with the normal set to (0, 0,
    ''' 1). For example, P1 (0,0,0), P2 (1,0,0) and P3 (0,1,0) give (0, 0, 1) and True.
    ''' </summary>
    Private Function PlaneUnitNormals(ByRef x1 As Double, ByRef y1 As Double, ByRef z1 As Double, ByRef x2 As Double, ByRef Y2 As Double, ByRef z2 As Double, ByRef x3 As Double, ByRef y3 As Double, ByRef z3 As Double, ByRef cosAlpha As Double, ByRef cosBeta As Double, ByRef cosGamma As Double) As Boolean
        ' Let P1, P2, P3 be three points in 3d space, then the direction
        ' cosines of the unit Normal to the plane defined by P1, P2, et P3 have values
        ' given by the following expressions.
        ' Note that the both the negative and positive values of the Normal unit vector are solutions to this code

        Dim T11, T22 As Double, d, e As Double, i, j, k, l As Double, m, n, o, p, q, r As Double
        ' ***********************************************
        '  Step 1
        '  Define unit vector in P1P2 Direction
        '   * Assume P1, P2 and P3 are the Member I, J and Closure end in that order
        ' ***********************************************
        T11 = Sqrt((x2 - x1) ^ 2 + (Y2 - y1) ^ 2 + (z2 - z1) ^ 2)
        ' Vector P1P2 has zero length, so it provides no information to unit normal of plane
        If T11 = 0.0# Then
            cosAlpha = 0.0#
            cosBeta = 0.0#
            cosGamma = 1.0#
            PlaneUnitNormals = False
            Exit Function
        End If
        d = (x2 - x1) / T11
        e = (Y2 - y1) / T11
        q = (z2 - z1) / T11
        ' ***********************************************
        '  Step 2
        '  Define a unit vector in P1 - P3 direction
        ' ***********************************************
        T22 = Sqrt((x3 - x1) ^ 2 + (y3 - y1) ^ 2 + (z3 - z1) ^ 2)
        ' Vector P1P3 has zero length, so it provides no information to unit normal of plane
        If T22 = 0.0# Then
            cosAlpha = 0.0#
            cosBeta = 0.0#
            cosGamma = 1.0#
            PlaneUnitNormals = False
            Exit Function
        End If
        i = (x3 - x1) / T22
        j = (y3 - y1) / T22
        l = (z3 - z1) / T22
        ' ***********************************************
        '  Step 3
        '  Obtain the local axis by taking the cross product of 2to3 and 2to1
        '  The resulting unit vector is the z-axis
        ' ***********************************************
        m = e * l - q * j
        n = -(d * l - q * i)
        o = d * j - e * i
        p = Sqrt(m ^ 2 + n ^ 2 + o ^ 2)
        If Not p = 0.0# Then
            cosAlpha = m / p
            cosBeta = n / p
            cosGamma = o / p
        Else
            ' not a plane
            cosAlpha = 0.0#
            cosBeta = 0.0#
            cosGamma = 1.0#
            PlaneUnitNormals = False
            Exit Function
        End If
        PlaneUnitNormals = True
    End Function

    ''' <summary>
    ''' Copies the end points of the grid's curve. For an arc, the curve is registered through
    ''' ImportOneArc, which writes its RevitArcs index into arcNo; otherwise arcNo is 0. No WallIDNo
    ''' is passed, so an arc first stored here keeps 0 there. The status line uses index 3.
    ''' </summary>
    Private Function importOneGrid(ByRef Elem As Revit.Element, ByRef Iter As System.Collections.IEnumerator, ByRef Grid As Revit.Elements.Grid)
        If TypeOf (Iter.Current) Is Revit.Elements.Grid Then
            Grid = Iter.Current


            NumberRevitGrids = NumberRevitGrids + 1
            Dim Name As String
            Dim ParamElemID As Revit.ElementId
            Dim Param As Revit.Parameter
            Dim theCurve As Revit.Geometry.Curve
            Try
                ' import grid data into temp array
                With RevitGrids(NumberRevitGrids)
                    .ID = Elem.Id.Value
                    .Name = Grid.Name
                    .IsCurved = Grid.IsCurved
                    .StartPointX = Grid.Curve.StartPoint.xyz(0)
                    .StartPointY = Grid.Curve.StartPoint.xyz(1)
                    .StartPointZ = Grid.Curve.StartPoint.xyz(2)
                    .EndPointX = Grid.Curve.EndPoint.xyz(0)
                    .EndPointY = Grid.Curve.EndPoint.xyz(1)
                    .EndPointZ = Grid.Curve.EndPoint.xyz(2)

                    theCurve = Grid.Curve
                    If TypeOf (theCurve) Is Revit.Geometry.Arc Then
                        Dim arc As Revit.Geometry.Arc
                        arc = theCurve
                        Call ImportOneArc(arc, .arcNo, .ID, .Name)
                    Else
                        .arcNo = 0
                    End If
                End With
            Catch ex As Exception
                MsgBox(ex.Message + " For " + CStr(Elem.Id.Value))
            End Try

            ' update status to user
            sForm.lstActivity.Items(3) = "  Total Grids Processed...(" + Trim(Str(NumberRevitGrids)) + "/" + Trim(Str(MaxRevitGrids)) + ")"
            sForm.lstActivity.Refresh()
        End If
    End Function

    ''' <summary>
    ''' Imports floors whose analytical model is an AnalyticalModelFloor; others are skipped and not
    ''' counted. Boundary points and loops are gathered the same way as in ImportOneWall. The floor
    ''' type's compound-structure layers then fill the section's thickness and material arrays, and
    ''' each layer's material is passed to ImportOneMaterialFromFloor. The status line uses index 6.
    ''' </summary>
    Private Function ImportOneFloor(ByRef Elem As Revit.Element, ByRef Iter As System.Collections.IEnumerator, ByRef Floor As Revit.Elements.Floor, ByRef FloorModel As Revit.Structural.AnalyticalModelFloor)
        If TypeOf (Iter.Current) Is Revit.Elements.Floor Then
            Floor = Iter.Current

            If Floor.AnalyticalModel Is Nothing Then
                GoTo NextThing
            End If

            If TypeOf (Floor.AnalyticalModel) Is Revit.Structural.AnalyticalModelFloor Then
                FloorModel = Floor.AnalyticalModel
                System.Windows.Forms.Application.DoEvents()

                NumberRevitFloors = NumberRevitFloors + 1
                Dim Name As String
                Dim layers As Revit.Structural.CompoundStructureLayerArray
                Dim layer As Revit.Structural.CompoundStructureLayer
                Dim matID As Long
                ' The layer list is read before the Try, so an exception here is not handled in
                ' this routine and leaves it with NumberRevitFloors already raised.
                layers = Floor.FloorType.CompoundStructure.Layers()
                Dim i As Integer
                Dim countl As Long
                countl = layers.Size
                Try

                    With RevitFloors(NumberRevitFloors)
                        .ID = Elem.Id.Value
                        .Name = Floor.Name
                        .NumberPoints = FloorModel.Curves.Size
                        ReDim .X(.NumberPoints)
                        ReDim .y(.NumberPoints)
                        ReDim .z(.NumberPoints)
                        Dim BoundaryX As Double
                        Dim BoundaryY As Double
                        Dim BoundaryZ As Double

                        Dim counters, countera As Integer
                        Dim arc As Revit.Geometry.Arc
                        Dim Curvex As Revit.Geometry.Curve
                        counters = 0
                        countera = 0
                        For i = 1 To FloorModel.Curves.Size
                            .X(i) = FloorModel.Curves.Item(i - 1).StartPoint.xyz(0)
                            .y(i) = FloorModel.Curves.Item(i - 1).StartPoint.xyz(1)
                            .z(i) = FloorModel.Curves.Item(i - 1).StartPoint.xyz(2)

                            ' do things for importing into areas
                            If countera = 0 Then
                                counters = counters + 1

                                ReDim Preserve .Areas(counters)
                                .NumberAreas = counters

                                ' set original reference points
                                BoundaryX = .X(i)
                                BoundaryY = .y(i)
                                BoundaryZ = .z(i)
                            End If
                            countera = countera + 1
                            .Areas(counters).NumberPoints = countera

                            ReDim Preserve .Areas(counters).Ptx(countera)
                            ReDim Preserve RevitFloors(NumberRevitFloors).Areas(counters).Pty(countera)
                            ReDim Preserve RevitFloors(NumberRevitFloors).Areas(counters).Ptz(countera)
                            ReDim Preserve RevitFloors(NumberRevitFloors).Areas(counters).arcNo(countera)

                            .Areas(counters).Ptx(countera) = .X(i)
                            .Areas(counters).Pty(countera) = .y(i)
                            .Areas(counters).Ptz(countera) = .z(i)

                            Curvex = FloorModel.Curves.Item(i - 1)
                            If TypeOf (Curvex) Is Revit.Geometry.Arc Then
                                arc = Curvex
                                ' Unlike the wall importer, this call passes no WallIDNo, so an
                                ' arc first stored from a floor keeps 0 there.
                                Call ImportOneArc(arc, .Areas(counters).arcNo(countera), .ID, .Name)
                            Else
                                .Areas(counters).arcNo(countera) = 0
                            End If

                            With FloorModel.Curves.Item(i - 1).EndPoint
                                If SamePoints(BoundaryX, BoundaryY, BoundaryZ, .xyz(0), .xyz(1), FloorModel.Curves.Item(i - 1).EndPoint.xyz(2)) Then
                                    countera = 0
                                End If
                            End With

                        Next i

                        ' With no layers, the arrays still get slots 0 and 1, and the loop below
                        ' does nothing. Otherwise layer i from the 0-based list goes to slot i +
                        ' 1; for example, three layers fill slots 1 to 3.
                        .Section.NumberLayers = countl
                        If .Section.NumberLayers > 0 Then
                            ReDim .Section.LayerMaterialID(countl)
                            ReDim .Section.LayerThickness(countl)
                        Else
                            ReDim .Section.LayerMaterialID(1)
                            ReDim .Section.LayerThickness(1)
                        End If
                        For i = 0 To countl - 1
                            layer = layers(i)
                            .Section.LayerThickness(i + 1) = layer.Thickness
                            ' A layer without a material keeps LayerMaterialID 0. Otherwise the
                            ' material's element ID is stored here, and ImportOneMaterialFromFloor
                            ' adds the material to RevitMaterials at most once per ID.
                            If Not layer.Material Is Nothing Then
                                .Section.LayerMaterialID(i + 1) = layer.Material.Id.Value
                                ImportOneMaterialFromFloor(layer.Material, matID)
                            End If
                        Next i

                    End With
                Catch ex As Exception
                    MsgBox(ex.Message + " For " + CStr(Elem.Id.Value))
                End Try


                ' update status to user
                sForm.lstActivity.Items(6) = "  Total Floors Processed...(" + Trim(Str(NumberRevitFloors)) + "/" + Trim(Str(MaxRevitFloors)) + ")"
                sForm.lstActivity.Refresh()

                Dim Length As Revit.Parameter
                ' Length is read outside the Try, from a parameter looked up by its numeric id;
                ' when the floor lacks that parameter, Length stays 0.
                Length = Floor.Parameter(-1001955)
                If Not Length Is Nothing Then
                    RevitFloors(NumberRevitFloors).Length = Length.AsDouble
                End If

            End If
        End If
NextThing:
    End Function

    ''' <summary>
    ''' Sets Type to the family name, trimmed and upper-cased, and Name to the symbol name, then
    ''' picks a parameter reader by exact match on Type. Case Else leaves only those two fields set.
    ''' "CONCRETE-RECTANGULAR BEAM" appears in two Case lists; Select Case takes the first match,
    ''' and both lists call the same reader.
    ''' </summary>
    Private Function ImportOneSectionParameters(ByRef Section As rvtSection, ByRef famSym As Revit.Symbols.FamilySymbol)
        Dim Count As Integer
        Dim total As Integer
        ' first set the type and the name
        Section.Type = Trim(UCase(famSym.Family.Name))
        Section.Name = famSym.Name
        Select Case Section.Type
            Case "CONCRETE-RECTANGULAR-COLUMN", "CONCRETE-RECTANGULAR BEAM"
                ImportOneSectionConcreteRectangularParameters(Section, famSym)

            Case "CONCRETE-ROUND-COLUMN"
                ImportOneSectionConcreteRoundParameters(Section, famSym)

            Case "CONCRETE-SQUARE-COLUMN"
                ImportOneSectionConcreteSquareParameters(Section, famSym)

            Case "PRECAST-RECTANGULAR COLUMN"
                ImportOneSectionPrecastRectangularParameters(Section, famSym)

            Case "PRECAST-DOUBLE TEE"
                ImportOneSectionPrecastDoubleTeeParameters(Section, famSym)

            Case "PRECAST-INVERTED TEE"
                ImportOneSectionPrecastInvertedTeeParameters(Section, famSym)

            Case "PRECAST-L SHAPED BEAM"
                ImportOneSectionPrecastLShapedBeamParameters(Section, famSym)

            Case "PRECAST-RECTANGULAR BEAM", "CONCRETE-RECTANGULAR BEAM"
                ImportOneSectionConcreteRectangularParameters(Section, famSym)

            Case "PRECAST-SINGLE TEE"
                ImportOneSectionPrecastSingleTeeParameters(Section, famSym)

            Case "DIMENSION LUMBER-COLUMN", "GLULAM-SOUTHERN PINE-COLUMN", "GLULAM-WESTERN SPECIES-COLUMN", "PSL-PARALLEL STRAND LUMBER-COLUMN", "TIMBER-COLUMN"
                ImportOneSectionWoodParameters(Section, famSym)

            Case "DIMENSION LUMBER", "GLULAM-SOUTHERN PINE", "GLULAM-WESTERN SPECIES", "LVL-LAMINATED VENEER LUMBER", "TIMBER"
                ImportOneSectionWoodParameters(Section, famSym)

            Case "OPEN WEB JOIST", "PLYWOOD WEB JOIST"
                ImportOneSectionWoodOpenWebJoistParameters(Section, famSym)

            Case Else
        End Select
    End Function

    ''' <summary>
    ''' Rescales load values in place. Going forward, each force and moment is divided by 3.28084,
    ''' then by 4.44822162, then by 1000; DoReverse multiplies by the same factors. For example,
    ''' 1000 becomes about 0.0685 forward. Line-load moments are also multiplied by 3.28084, so they
    ''' end up divided only by 4.44822162 and 1000, and positions are never changed. Because the
    ''' change happens in place, forward and reverse calls must alternate.
    ''' </summary>
    Public Function ConvertForceUnitsToKipAndFt(Optional ByRef DoReverse As Boolean = False)
        Dim ii As Integer, kk As Integer, jj As Integer, i As Integer, ll As Integer, mm As Integer

        If Not DoReverse Then
            For ii = 1 To NumberRevitPointLoads
                With RevitPointLoads(ii)
                    ' convert everything to kips and Ft
                    .Fx = .Fx / 3.28084 / 4.44822162 / 1000
                    .Fy = .Fy / 3.28084 / 4.44822162 / 1000
                    .Fz = .Fz / 3.28084 / 4.44822162 / 1000
                    .mx = .mx / 3.28084 / 4.44822162 / 1000
                    .my = .my / 3.28084 / 4.44822162 / 1000
                    .mz = .mz / 3.28084 / 4.44822162 / 1000
                End With
            Next ii
            For ii = 1 To NumberRevitLineLoads
                With RevitLineLoads(ii)
                    .Fxi = .Fxi / 3.28084 / 4.44822162 / 1000
                    .Fyi = .Fyi / 3.28084 / 4.44822162 / 1000
                    .Fzi = .Fzi / 3.28084 / 4.44822162 / 1000
                    .Mxi = .Mxi / 3.28084 / 4.44822162 / 1000 * 3.28084
                    .Myi = .Myi / 3.28084 / 4.44822162 / 1000 * 3.28084
                    .Mzi = .Mzi / 3.28084 / 4.44822162 / 1000 * 3.28084
                    .Fxj = .Fxj / 3.28084 / 4.44822162 / 1000
                    .Fyj = .Fyj / 3.28084 / 4.44822162 / 1000
                    .Fzj = .Fzj / 3.28084 / 4.44822162 / 1000
                    .Mxj = .Mxj / 3.28084 / 4.44822162 / 1000 * 3.28084
                    .Myj = .Myj / 3.28084 / 4.44822162 / 1000 * 3.28084
                    .Mzj = .Mzj / 3.28084 / 4.44822162 / 1000 * 3.28084
                End With
            Next ii
            For ii = 1 To NumberRevitAreaLoads
                With RevitAreaLoads(ii)
                    ' Area loads are scaled both per vertex and in the averaged LoadX, LoadY and
                    ' LoadZ, so the average still matches its vertices; the area and the
                    ' coordinates are left as they were.
                    For kk = 1 To .NumberCurvePoints
                        .ForceX(kk) = .ForceX(kk) / 3.28084 / 4.44822162 / 1000
                        .ForceY(kk) = .ForceY(kk) / 3.28084 / 4.44822162 / 1000
                        .ForceZ(kk) = .ForceZ(kk) / 3.28084 / 4.44822162 / 1000
                    Next kk
                    .LoadX = .LoadX / 3.28084 / 4.44822162 / 1000
                    .LoadY = .LoadY / 3.28084 / 4.44822162 / 1000
                    .LoadZ = .LoadZ / 3.28084 / 4.44822162 / 1000
                End With
            Next ii
        Else
            For ii = 1 To NumberRevitPointLoads
                With RevitPointLoads(ii)
                    ' convert everything back from kips and Ft
                    .Fx = .Fx * 3.28084 * 4.44822162 * 1000
                    .Fy = .Fy * 3.28084 * 4.44822162 * 1000
                    .Fz = .Fz * 3.28084 * 4.44822162 * 1000
                    .mx = .mx * 3.28084 * 4.44822162 * 1000
                    .my = .my * 3.28084 * 4.44822162 * 1000
                    .mz = .mz * 3.28084 * 4.44822162 * 1000
                End With
            Next ii
            For ii = 1 To NumberRevitLineLoads
                With RevitLineLoads(ii)
                    .Fxi = .Fxi * 3.28084 * 4.44822162 * 1000
                    .Fyi = .Fyi * 3.28084 * 4.44822162 * 1000
                    .Fzi = .Fzi * 3.28084 * 4.44822162 * 1000
                    .Mxi = .Mxi * 3.28084 * 4.44822162 * 1000 / 3.28084
                    .Myi = .Myi * 3.28084 * 4.44822162 * 1000 / 3.28084
                    .Mzi = .Mzi * 3.28084 * 4.44822162 * 1000 / 3.28084
                    .Fxj = .Fxj * 3.28084 * 4.44822162 * 1000
                    .Fyj = .Fyj * 3.28084 * 4.44822162 * 1000
                    .Fzj = .Fzj * 3.28084 * 4.44822162 * 1000
                    .Mxj = .Mxj * 3.28084 * 4.44822162 * 1000 / 3.28084
                    .Myj = .Myj * 3.28084 * 4.44822162 * 1000 / 3.28084
                    .Mzj = .Mzj * 3.28084 * 4.44822162 * 1000 / 3.28084
                End With
            Next ii
            For ii = 1 To NumberRevitAreaLoads
                With RevitAreaLoads(ii)
                    For kk = 1 To .NumberCurvePoints
                        .ForceX(kk) = .ForceX(kk) * 3.28084 * 4.44822162 * 1000
                        .ForceY(kk) = .ForceY(kk) * 3.28084 * 4.44822162 * 1000
                        .ForceZ(kk) = .ForceZ(kk) * 3.28084 * 4.44822162 * 1000
                    Next kk
                    .LoadX = .LoadX * 3.28084 * 4.44822162 * 1000
                    .LoadY = .LoadY * 3.28084 * 4.44822162 * 1000
                    .LoadZ = .LoadZ * 3.28084 * 4.44822162 * 1000
                End With
            Next ii
        End If
    End Function

    ''' <summary>
    ''' Shows the save dialog with the EXR filter and stores the first chosen name in
    ''' EtabsImportFileName. The dialog's result is not checked, and the error handler is set only
    ''' after ShowDialog, so it covers only the read of FileNames(0). When that read raises, control
    ''' reaches BadDialog and the function returns its default False.
    ''' </summary>
    Public Function ImportETABSDialog() As Boolean
        oForm.sfdFile.DefaultExt = ""
        oForm.sfdFile.Title = "SAVE EXR File"
        oForm.sfdFile.Filter = "Etabs Revit Exchange Files (*.EXR)|*.EXR"
        oForm.sfdFile.ShowDialog()
        On Error GoTo BadDialog
        EtabsImportFileName = oForm.sfdFile.FileNames(0)
        Return True
BadDialog:
    End Function

    ''' <summary>
    ''' Shows the open dialog with the EXR filter and stores FileName in ETABSExportFileName. Here
    ''' the handler also covers ShowDialog. True is returned whenever neither call raises, whichever
    ''' way the dialog was closed.
    ''' </summary>
    Public Function ExportETABSDialog() As Boolean
        opForm.ofdFile.DefaultExt = ""
        opForm.ofdFile.Title = "Open EXR File"
        opForm.ofdFile.Filter = "Etabs Revit Exchange Files (*.EXR)|*.EXR"
        On Error GoTo BadDialog
        opForm.ofdFile.ShowDialog()
        ETABSExportFileName = opForm.ofdFile.FileName
        Return True
BadDialog:
    End Function

    ''' <summary>
    ''' Writes frame data back into the document in two steps. First, each existing family instance
    ''' carrying an analytical model is passed to UpdateOneFrameModel, with firstOne True only for
    ''' the first such instance. Then every RevitLines entry whose ID is -1 gets a new family
    ''' instance at its start point. The status lines are appended rather than cleared, and item 1
    ''' is overwritten with progress, so the list must already hold two items.
    ''' </summary>
    Public Function UpDateDataToRevitApplication()

        Dim k As Integer
        Dim Alpha, Beta, Gamma As Double
        Dim i As Integer
        Dim V1(3), V2(3), V3(3), V4(3) As Double
        Dim s1 As Revit.Geometry.Line
        Dim rvtFi As Revit.Elements.FamilyInstance
        Dim Fs As Revit.Symbols.FamilySymbol
        Dim thisElement As Revit.Element
        Dim rvtFIx As Revit.Elements.FamilyInstance
        Dim CountLevel, CountGrid, NewFI, NewWall, CountFloor, CountFooting As Integer
        Dim NewPL, newLL, newAL, NewLC, CountLoadCase As Integer

        sForm.lstActivity.Items.Add(pApplication.ActiveDocument.Elements.ToString)

        sForm.lstActivity.Items.Add("  Total Levels Updated...(" + Trim(Str(CountLevel)) + "/" + Trim(Str(NumberRevitLevels)) + ")")
        sForm.lstActivity.Items.Add("  Total Grids Updated...(" + Trim(Str(CountGrid)) + "/" + Trim(Str(NumberRevitGrids)) + ")")
        sForm.lstActivity.Items.Add("  Total Frames Updated...(" + Trim(Str(NewFI)) + "/" + Trim(Str(NumberRevitLines)) + ")")
        sForm.lstActivity.Items.Add("  Total Walls Updated...(" + Trim(Str(NewWall)) + "/" + Trim(Str(NumberRevitWalls)) + ")")
        sForm.lstActivity.Items.Add("  Total Floors Updated...(" + Trim(Str(CountFloor)) + "/" + Trim(Str(NumberRevitFloors)) + ")")
        sForm.lstActivity.Items.Add("  Total Footings Updated...(" + Trim(Str(CountFooting)) + "/" + Trim(Str(NumberRevitFootings)) + ")")
        sForm.lstActivity.Items.Add("  Total Load Cases Updated...(" + Trim(Str(CountLoadCase)) + "/" + Trim(Str(NumberRevitLoadCases)) + ")")
        sForm.lstActivity.Items.Add("  Total Point Loads Updated...(" + Trim(Str(NewPL)) + "/" + Trim(Str(NumberRevitPointLoads)) + ")")
        sForm.lstActivity.Items.Add("  Total Line Loads Updated...(" + Trim(Str(newLL)) + "/" + Trim(Str(NumberRevitLineLoads)) + ")")
        sForm.lstActivity.Items.Add("  Total Area Loads Updated...(" + Trim(Str(newAL)) + "/" + Trim(Str(NumberRevitAreaLoads)) + ")")
        sForm.lstActivity.Items.Add("  Total Load Combos Updated...(" + Trim(Str(NewLC)) + "/" + Trim(Str(NumberRevitLoadCombos)) + ")")

        ' Figure out which elements to process. If selection is
        ' available on the Revit end, go ahead and process only
        ' those elements.
        Dim Iter As System.Collections.IEnumerator
        Dim elementsToProcess As Revit.ElementSet

        ' get elements to process, either all or selection only
        If DoRevitSelectedItemsOnly Then
            elementsToProcess = pApplication.ActiveDocument.Selection.Elements
            Iter = elementsToProcess.ForwardIterator
        Else
            Iter = pApplication.ActiveDocument.Elements
        End If


        ' first get total number of entities
        Dim EntityCount As Integer
        Dim EntityCounter As Integer
        Dim UpdateCount As Integer

        EntityCount = 0
        UpdateCount = 0
        ' EntityCount counts every element walked and feeds the progress line. UpdateCount counts
        ' only the family instances handed to UpdateOneFrameModel, and it alone decides firstOne.
        While Iter.MoveNext()
            EntityCount = EntityCount + 1
            thisElement = Iter.Current

            ' if something changes on the Revit application, to still keep up with the progress
            sForm.lstActivity.Items(1) = "Processing " + thisElement.Name + "..." + Trim(Str(EntityCount))
            sForm.lstActivity.Refresh()

            If TypeOf (Iter.Current) Is Revit.Elements.FamilyInstance Then
                rvtFIx = Iter.Current

                ' if this has no analytical model, ignore and GOTO next element in Revit
                If rvtFIx.AnalyticalModel Is Nothing Then
                    GoTo ProceedToNextElement
                End If

                ' if this is a line
                UpdateCount = UpdateCount + 1

                Dim firstOne As Boolean
                If UpdateCount = 1 Then
                    firstOne = True
                Else
                    firstOne = False
                End If
                UpdateOneFrameModel(pApplication.ActiveDocument, rvtFIx, NewFI, firstOne)
                thisElement = rvtFIx

            End If
ProceedToNextElement:
        End While

        ' add new families to the list
        Dim m As Integer, Foundgrid As Boolean
        Dim loc As Revit.Geometry.XYZ
        Dim ptEnd As Revit.Geometry.XYZ
        Dim pObjectReference As Revit.Geometry.Reference
        Dim l As Double, mm As Double, n As Double
        For i = 1 To NumberRevitLines
            ' Only lines whose ID is -1 get a new instance. Their coordinates are divided by 12,
            ' both for the insertion point and for the direction cosines.
            If RevitLines(i).ID = -1 Then

                ReDim loc.xyz(2)
                loc.xyz(0) = RevitLines(i).StartX / 12
                loc.xyz(1) = RevitLines(i).StartY / 12
                loc.xyz(2) = RevitLines(i).StartZ / 12
                If DirectionCosines(RevitLines(i).StartX / 12, RevitLines(i).StartY / 12, RevitLines(i).StartZ / 12, RevitLines(i).EndX / 12, RevitLines(i).EndY / 12, RevitLines(i).EndZ / 12, _
                                l, mm, n) Then
                    ' The symbol is chosen from the z direction cosine: only n exactly 1, pointing
                    ' straight up from start to end, uses the column symbol, and every other value
                    ' uses the beam symbol. For example, (0,0,0) to (0,0,120) gives n = 1 and a
                    ' column, while (0,0,0) to (120,0,120) gives n of about 0.707 and a beam.
                    If n = 0 Then
                        Fs = FindFamilySymbol(pApplication.ActiveDocument, "W-Wide Flange", "W12x26")
                        rvtFi = pApplication.ActiveDocument.Create.NewFamilyInstance(loc, Fs)
                    ElseIf n = 1 Then
                        Fs = FindFamilySymbol(pApplication.ActiveDocument, "W-Wide Flange-Column", "W10x33")
                        rvtFi = pApplication.ActiveDocument.Create.NewFamilyInstance(loc, Fs)
                    Else
                        Fs = FindFamilySymbol(pApplication.ActiveDocument, "W-Wide Flange", "W12x26")
                        rvtFi = pApplication.ActiveDocument.Create.NewFamilyInstance(loc, Fs)
                    End If
                    ' An unbound line is built through the start point along (l, mm, n), the
                    ' member's unit direction.
                    If Not rvtFi Is Nothing Then
                        ReDim ptEnd.xyz(2)
                        ptEnd.xyz(0) = l
                        ptEnd.xyz(1) = mm
                        ptEnd.xyz(2) = n
                        s1 = pApplication.Create.NewLineUnbound(loc, ptEnd)
                    End If
                End If
            End If
        Next i

        ' mark import finished in status form
        sForm.lstActivity.Items.Add("Done...Press 'OK' to continue.")

    End Function

    ''' <summary>
    ''' For example, (0,0,0) to (3,4,0) has length 5 and gives l = 0.6, m = 0.8 and n = 0. A
    ''' zero-length pair returns False with all three left at 0, and UpDateDataToRevitApplication
    ''' then creates nothing for that line.
    ''' </summary>
    Private Function DirectionCosines(ByVal x1 As Double, ByVal y1 As Double, ByVal z1 As Double, ByVal x2 As Double, ByVal y2 As Double, ByVal z2 As Double, ByRef l As Double, ByRef m As Double, ByRef n As Double) As Boolean
        ' sets the direction cosines of local 1 axis.
        Dim Leng As Double
        l = 0 : m = 0 : n = 0
        ' length of vector from (x1,y1,z1) to (x2,y2,z2)
        Leng = Sqrt((x2 - x1) ^ 2 + (y2 - y1) ^ 2 + (z2 - z1) ^ 2)
        ' Check to make sure element has length
        If Leng > 0.0# Then
            l = (x2 - x1) / Leng : m = (y2 - y1) / Leng : n = (z2 - z1) / Leng
            DirectionCosines = True
        End If
    End Function

    ''' <summary>
    ''' Example: 5.4 ft gives 5 feet and 0.4 ft = 4.8 in, so "5' - 4.8"". Values under 1
    ''' foot give only the inch part, and exactly zero gives "0" with no inch mark. 5.6 ft gives
    ''' "5' - 7.2"": the feet are the whole part, never rounded up.
    ''' </summary>
    Private Function ConvertToArchitectUnits(ByVal InValueInFt As Double) As String
        Dim InFeet As String
        Dim TotalFraction, InInches As Double
        Dim IValue As Long

        ' whole feet, and the remainder in inches to a tenth of an inch
        IValue = Int(InValueInFt)
        TotalFraction = InValueInFt - IValue

        InInches = TotalFraction * 12
        InInches = Round(InInches, 1)

        InFeet = ""
        If IValue > 0 Then InFeet = CStr(IValue) + "' - "
        InFeet = InFeet + CStr(InInches) + """"

        ' The check uses the rounded inches. For example, 0.004 ft is 0.048 inches, which rounds
        ' to 0, so the result is also "0".
        If InInches = 0 And IValue = 0 Then InFeet = "0"

        ConvertToArchitectUnits = InFeet
    End Function

    ''' <summary>
    ''' Computes a 3x3 determinant by cofactor expansion along the first row, with rows
    ''' (a11,a12,a13), (b21,b22,b23) and (c31,c32,c33). For example, the identity gives 1, and rows
    ''' (1,2,3), (4,5,6), (7,8,9) give 1*(45-48) - 2*(36-42) + 3*(32-35) = -3 + 12 - 9 = 0.
    ''' </summary>
    Private Function FindDeterminant(ByRef a11 As Double, ByRef a12 As Double, ByRef a13 As Double, _
                                    ByRef b21 As Double, ByRef b22 As Double, ByRef b23 As Double, _
                                    ByRef c31 As Double, ByRef c32 As Double, ByRef c33 As Double) As Double
        Dim tempvalue As Double = 0
        tempvalue = tempvalue + a11 * (b22 * c33 - b23 * c32)
        tempvalue = tempvalue - a12 * (b21 * c33 - b23 * c31)
        tempvalue = tempvalue + a13 * (b21 * c32 - b22 * c31)
        FindDeterminant = tempvalue
    End Function

    ''' <summary>
    ''' Each coefficient is a determinant of the point coordinates with a column of ones, and D is
    ''' the negated determinant of the coordinates. For example, (0,0,0), (1,0,0) and (0,1,0) give A
    ''' = 0, B = 0, C = 1 and D = 0, which is the plane z = 0. Collinear points give all four
    ''' coefficients 0.
    ''' </summary>
    Private Function FindEquationOfAPlane(ByRef xi As Double, ByRef yi As Double, ByRef zi As Double, _
                                          ByRef xj As Double, ByRef yj As Double, ByRef zj As Double, _
                                          ByRef xk As Double, ByRef yk As Double, ByRef zk As Double, _
                                          ByRef coeffA As Double, ByRef CoeffB As Double, ByRef CoeffC As Double, _
                                          ByRef CoeffD As Double)

        ' finds the equation Ax + By + Cz + D = 0
        coeffA = FindDeterminant(yi, zi, 1, yj, zj, 1, yk, zk, 1)
        CoeffB = FindDeterminant(zi, xi, 1, zj, xj, 1, zk, xk, 1)
        CoeffC = FindDeterminant(xi, yi, 1, xj, yj, 1, xk, yk, 1)
        CoeffD = -FindDeterminant(xi, yi, zi, xj, yj, zj, xk, yk, zk)

    End Function

    ''' <summary>
    ''' The sign flip makes the result the same whichever sign the plane equation was written with,
    ''' as long as d is not 0. For example, the point (0,0,8) with z - 5 = 0 (d = -5) gives 3, and
    ''' with -z + 5 = 0 (d = 5) gives -3 / -1 = 3. When a, b and c are all 0, the result is 0.
    ''' </summary>
    Private Function FindDistanceBetweenPointAndPlane(ByRef X As Double, ByRef y As Double, ByRef z As Double, _
                                                       ByRef a As Double, ByRef b As Double, ByRef c As Double, ByRef d As Double) As Double
        ' finds distance from X, Y, Z to Plane ax + by + cz + d = 0
        ' A negative sign is inserted if D > 0
        Dim tempvalue As Double = 0
        Dim dist As Double = 0
        Dim result As Double = 0
        tempvalue = a * X + b * y + c * z + d
        dist = Sqrt(a ^ 2 + b ^ 2 + c ^ 2)
        If dist > 0 Then
            If d > 0 Then
                result = tempvalue / -dist ' want negative sign if D>0
            Else
                result = tempvalue / dist
            End If
        End If
        FindDistanceBetweenPointAndPlane = result
    End Function

    ''' <summary>
    ''' Uses Cramer's rule: each coefficient is the determinant with its column replaced by the h
    ''' values, divided by the determinant of the coordinates. When that determinant is 0, meaning
    ''' the three points and the origin are coplanar, a, b and c are not written and keep the
    ''' caller's values.
    ''' </summary>
    Private Function SolveForLoadingCoeff(ByRef xi As Double, ByRef yi As Double, ByRef zi As Double, ByRef hi As Double, _
                                          ByRef xj As Double, ByRef yj As Double, ByRef zj As Double, ByRef hj As Double, _
                                          ByRef xk As Double, ByRef yk As Double, ByRef zk As Double, ByRef hk As Double, _
                                          ByRef a As Double, ByRef b As Double, ByRef c As Double)

        ' for a polynomial h(xyz) = ax + by + cz where we have ni as values for x = xi, y= yi, z =zi
        ' for three nonparallel, nonlinear points i, j, k, solves for A, B and C in terms of nodal
        ' or Gauss point values of x, y, z.
        Dim dtorm, dtorma, dtormb, dtormc As Double
        dtorm = FindDeterminant(xi, yi, zi, xj, yj, zj, xk, yk, zk)
        If dtorm = 0 Then
            GoTo endf
        End If
        dtorma = FindDeterminant(hi, yi, zi, hj, yj, zj, hk, yk, zk)
        dtormb = FindDeterminant(xi, hi, zi, xj, hj, zj, xk, hk, zk)
        dtormc = FindDeterminant(xi, yi, hi, xj, yj, hj, xk, yk, hk)
        a = dtorma / dtorm
        b = dtormb / dtorm
        c = dtormc / dtorm
endf:
    End Function
    ''' <summary>
    ''' Sums the cross products of consecutive vertices, wrapping the last back to the first, and
    ''' returns half the length of the sum. For example, the unit square (0,0,0), (1,0,0), (1,1,0),
    ''' (0,1,0) sums to (0,0,2), so the area is 1. V is then scaled to a unit normal, or set to
    ''' (1,0,0) when the sum is zero, but only L1 reaches the result. Points are read from index 1
    ''' to n.
    ''' </summary>
    Private Function PolygonArea3D(ByRef n As Integer, ByRef X() As Double, ByRef y() As Double, ByRef z() As Double) As Double
        ' The purpose of this function is to determine the area of a polygon in 3-dimensional space.
        Dim V(3) As Double, L1 As Double
        Dim x1, y1, z1 As Double
        Dim x2, y2, z2 As Double
        Dim Ax, Ay, Az As Double
        ' first find the area by taking the cross products.
        Dim j As Integer, k As Integer
        V(1) = 0 : V(2) = 0 : V(3) = 0
        For j = 1 To n
            x1 = X(j) : y1 = y(j) : z1 = z(j)
            If j < n Then
                k = j + 1
            Else
                k = 1
            End If
            x2 = X(k) : y2 = y(k) : z2 = z(k)
            cross3D(x1, y1, z1, x2, y2, z2, Ax, Ay, Az)
            V(1) = V(1) + Ax
            V(2) = V(2) + Ay
            V(3) = V(3) + Az
        Next j
        L1 = Sqrt(V(1) ^ 2 + V(2) ^ 2 + V(3) ^ 2)
        If L1 <> 0 Then
            V(1) = V(1) / L1
            V(2) = V(2) / L1
            V(3) = V(3) / L1
        Else
            V(1) = 1
            V(2) = 0
            V(3) = 0
        End If
        PolygonArea3D = 0.5 * L1
    End Function
    ''' <summary>
    ''' Writes the cross product (x1,y1,z1) x (x2,Y2,z2) into x3, y3 and z3 through ByRef. For
    ''' example, (1,0,0) x (0,1,0) gives (0,0,1).
    ''' </summary>
    Private Function cross3D(ByRef x1 As Double, ByRef y1 As Double, ByRef z1 As Double, ByRef x2 As Double, ByRef Y2 As Double, ByRef z2 As Double, ByRef x3 As Double, ByRef y3 As Double, ByRef z3 As Double)
        x3 = y1 * z2 - z1 * Y2
        y3 = z1 * x2 - x1 * z2
        z3 = x1 * Y2 - y1 * x2
    End Function

    ''' <summary>
    ''' Resets both selection flags and empties AutoDeskModel: every count goes to 0, and each
    ''' record array and ObjectNo array it sizes gets slots 0 and 1. The material in slot 1 is
    ''' initialized so its per-direction arrays exist before anything indexes them.
    ''' </summary>
    Public Function IntializeAutoDeskModel()
        Dim i As Integer
        DoRevitSelectedItemsOnly = False
        RevitSelectionAvailable = False
        With AutoDeskModel
            .ModelAvailable = 0
            .IsRevitModelAvailable = 0
            .NumberRevitArcs = 0
            .NumberRevitLevels = 0
            .NumberRevitLines = 0
            .NumberRevitWalls = 0
            .NumberRevitGrids = 0
            .NumberRevitFloors = 0
            .NumberRevitFootings = 0
            .NumberRevitLoadCases = 0
            .NumberRevitLoadCombos = 0
            .NumberRevitPointLoads = 0
            .NumberRevitLineLoads = 0
            .NumberRevitAreaLoads = 0
            .NumberRevitMaterials = 0
            ReDim .RevitArcs(1)
            ReDim .RevitLevels(1)
            ReDim .RevitLines(1)
            ReDim .RevitWalls(1)
            ReDim .RevitGrids(1)
            ReDim .RevitFloors(1)
            ReDim .RevitFootings(1)
            ReDim .RevitLoadCases(1)
            ReDim .RevitLoadCombos(1)
            ReDim .RevitPointLoads(1)
            ReDim .RevitLineLoads(1)
            ReDim .RevitAreaLoads(1)
            ReDim .RevitMaterials(1)
            .RevitMaterials(1).InitializeStructure()

            ReDim .StoryObjectNo(1)
            ReDim .LineObjectNo(1)
            ReDim .GridObjectNo(1)
            ReDim .FloorAreaObjectNo(1)
            ReDim .WallAreaObjectNo(1)
            ReDim .FootingAreaObjectNo(1)
            ReDim .LoadCaseObjectNo(1)
            ReDim .LoadComboObjectNo(1)
            ReDim .PointLoadObjectNo(1)
            ReDim .LineLoadObjectNo(1)
            ReDim .AreaLoadObjectNo(1)
        End With
    End Function

    ''' <summary>
    ''' Writes AutoDeskModel to an open file number with FilePut. First come VersionNo, the two
    ''' flags and all thirteen counts; then, per type, each record followed by its ObjectNo entry,
    ''' from index 1 to the count. OpenAutoDeskModel reads back in exactly this order, so any change
    ''' here must be mirrored there. Arcs have no ObjectNo entry, and each ObjectNo array must reach
    ''' the type's count.
    ''' </summary>
    Public Function SaveAutoDeskModel(ByRef fn As Integer)
        Dim i As Integer
        With AutoDeskModel
            FilePut(fn, AutoDeskModel.VersionNo)
            FilePut(fn, .ModelAvailable)
            FilePut(fn, .IsRevitModelAvailable)
            FilePut(fn, .NumberRevitLevels)
            FilePut(fn, .NumberRevitLines)
            FilePut(fn, .NumberRevitWalls)
            FilePut(fn, .NumberRevitGrids)
            FilePut(fn, .NumberRevitFloors)
            FilePut(fn, .NumberRevitFootings)
            FilePut(fn, .NumberRevitArcs)
            FilePut(fn, .NumberRevitMaterials)
            FilePut(fn, .NumberRevitLoadCases)
            FilePut(fn, .NumberRevitLoadCombos)
            FilePut(fn, .NumberRevitPointLoads)
            FilePut(fn, .NumberRevitLineLoads)
            FilePut(fn, .NumberRevitAreaLoads)
            ' save each level
            For i = 1 To .NumberRevitLevels
                FilePut(fn, .RevitLevels(i))
                FilePut(fn, .StoryObjectNo(i))
            Next i

            ' save each line
            For i = 1 To .NumberRevitLines
                FilePut(fn, .RevitLines(i))
                FilePut(fn, .LineObjectNo(i))
            Next i

            ' save each wall
            For i = 1 To .NumberRevitWalls
                FilePut(fn, .RevitWalls(i))
                FilePut(fn, .WallAreaObjectNo(i))
            Next i

            ' save each grid
            For i = 1 To .NumberRevitGrids
                FilePut(fn, .RevitGrids(i))
                FilePut(fn, .GridObjectNo(i))
            Next i

            ' save each floor
            For i = 1 To .NumberRevitFloors
                FilePut(fn, .RevitFloors(i))
                FilePut(fn, .FloorAreaObjectNo(i))
            Next i

            ' save each footing
            For i = 1 To .NumberRevitFootings
                FilePut(fn, .RevitFootings(i))
                FilePut(fn, .FootingAreaObjectNo(i))
            Next i

            ' save each Arc
            For i = 1 To .NumberRevitArcs
                FilePut(fn, .RevitArcs(i))
            Next i

            ' save each material
            For i = 1 To .NumberRevitMaterials
                FilePut(fn, .RevitMaterials(i))
                FilePut(fn, .MaterialObjectNo(i))
            Next i

            ' save each load case
            For i = 1 To .NumberRevitLoadCases
                FilePut(fn, .RevitLoadCases(i))
                FilePut(fn, .LoadCaseObjectNo(i))
            Next i

            ' save each load combos
            For i = 1 To .NumberRevitLoadCombos
                FilePut(fn, .RevitLoadCombos(i))
                FilePut(fn, .LoadComboObjectNo(i))
            Next i

            ' save each point load
            For i = 1 To .NumberRevitPointLoads
                FilePut(fn, .RevitPointLoads(i))
                FilePut(fn, .PointLoadObjectNo(i))
            Next i

            ' save each Line load
            For i = 1 To .NumberRevitLineLoads
                FilePut(fn, .RevitLineLoads(i))
                FilePut(fn, .LineLoadObjectNo(i))
            Next i

            ' save each area load
            For i = 1 To .NumberRevitAreaLoads
                FilePut(fn, .RevitAreaLoads(i))
                FilePut(fn, .AreaLoadObjectNo(i))
            Next i

        End With
    End Function

    ''' <summary>
    ''' Reads the header in the same order SaveAutoDeskModel wrote it, then sizes each record array
    ''' and its ObjectNo array to the count read, and finally reads the records. A count of 0 skips
    ''' both the ReDim and the read loop, leaving the arrays as they were. The file number must
    ''' already be open through FileOpen in a mode that FileGet accepts.
    ''' </summary>
    Public Function OpenAutoDeskModel(ByRef fn As Integer)
        Dim i As Integer

        With AutoDeskModel
            ' get number of parts
            FileGet(fn, .VersionNo)
            FileGet(fn, .ModelAvailable)
            FileGet(fn, .IsRevitModelAvailable)
            FileGet(fn, .NumberRevitLevels)
            FileGet(fn, .NumberRevitLines)
            FileGet(fn, .NumberRevitWalls)
            FileGet(fn, .NumberRevitGrids)
            FileGet(fn, .NumberRevitFloors)
            FileGet(fn, .NumberRevitFootings)
            FileGet(fn, .NumberRevitArcs)
            FileGet(fn, .NumberRevitMaterials)
            FileGet(fn, .NumberRevitLoadCases)
            FileGet(fn, .NumberRevitLoadCombos)
            FileGet(fn, .NumberRevitPointLoads)
            FileGet(fn, .NumberRevitLineLoads)
            FileGet(fn, .NumberRevitAreaLoads)

            If .NumberRevitLevels > 0 Then
                ReDim .RevitLevels(.NumberRevitLevels)
                ReDim .StoryObjectNo(.NumberRevitLevels)
            End If
            If .NumberRevitLines > 0 Then
                ReDim .RevitLines(.NumberRevitLines)
                ReDim .LineObjectNo(.NumberRevitLines)
            End If
            If .NumberRevitWalls > 0 Then
                ReDim .RevitWalls(.NumberRevitWalls)
                ReDim .WallAreaObjectNo(.NumberRevitWalls)
            End If
            If .NumberRevitGrids > 0 Then
                ReDim .RevitGrids(.NumberRevitGrids)
                ReDim .GridObjectNo(.NumberRevitGrids)
            End If
            If .NumberRevitFloors > 0 Then
                ReDim .RevitFloors(.NumberRevitFloors)
                ReDim .FloorAreaObjectNo(.NumberRevitFloors)
            End If
            If .NumberRevitFootings > 0 Then
                ReDim .RevitFootings(.NumberRevitFootings)
                ReDim .FootingAreaObjectNo(.NumberRevitFootings)
            End If
            If .NumberRevitArcs > 0 Then
                ReDim .RevitArcs(.NumberRevitArcs)
            End If
            If .NumberRevitMaterials > 0 Then
                ReDim .RevitMaterials(.NumberRevitMaterials)
                ReDim .MaterialObjectNo(.NumberRevitMaterials)
            End If
            If .NumberRevitLoadCases > 0 Then
                ReDim .RevitLoadCases(.NumberRevitLoadCases)
                ReDim .LoadCaseObjectNo(.NumberRevitLoadCases)
            End If
            If .NumberRevitLoadCombos > 0 Then
                ReDim .RevitLoadCombos(.NumberRevitLoadCombos)
                ReDim .LoadComboObjectNo(.NumberRevitLoadCombos)
            End If
            If .NumberRevitPointLoads > 0 Then
                ReDim .RevitPointLoads(.NumberRevitPointLoads)
                ReDim .PointLoadObjectNo(.NumberRevitPointLoads)
            End If
            If .NumberRevitLineLoads > 0 Then
                ReDim .RevitLineLoads(.NumberRevitLineLoads)
                ReDim .LineLoadObjectNo(.NumberRevitLineLoads)
            End If
            If .NumberRevitAreaLoads > 0 Then
                ReDim .RevitAreaLoads(.NumberRevitAreaLoads)
                ReDim .AreaLoadObjectNo(.NumberRevitAreaLoads)
            End If

            ' read each level
            For i = 1 To .NumberRevitLevels
                FileGet(fn, .RevitLevels(i))
                FileGet(fn, .StoryObjectNo(i))
            Next i

            ' read each line
            For i = 1 To .NumberRevitLines
                FileGet(fn, .RevitLines(i))
                FileGet(fn, .LineObjectNo(i))
            Next i

            ' read each wall
            For i = 1 To .NumberRevitWalls
                FileGet(fn, .RevitWalls(i))
                FileGet(fn, .WallAreaObjectNo(i))
            Next i

            ' read each grid
            For i = 1 To .NumberRevitGrids
                FileGet(fn, .RevitGrids(i))
                FileGet(fn, .GridObjectNo(i))
            Next i

            ' read each floor
            For i = 1 To .NumberRevitFloors
                FileGet(fn, .RevitFloors(i))
                FileGet(fn, .FloorAreaObjectNo(i))
            Next i

            ' read each footing
            For i = 1 To .NumberRevitFootings
                FileGet(fn, .RevitFootings(i))
                FileGet(fn, .FootingAreaObjectNo(i))
            Next i

            ' read each Arc
            For i = 1 To .NumberRevitArcs
                FileGet(fn, .RevitArcs(i))
            Next i

            ' read each material
            For i = 1 To .NumberRevitMaterials
                FileGet(fn, .RevitMaterials(i))
                FileGet(fn, .MaterialObjectNo(i))
            Next i

            ' read each load case
            For i = 1 To .NumberRevitLoadCases
                FileGet(fn, .RevitLoadCases(i))
                FileGet(fn, .LoadCaseObjectNo(i))
            Next i

            ' read each load combos
            For i = 1 To .NumberRevitLoadCombos
                FileGet(fn, .RevitLoadCombos(i))
                FileGet(fn, .LoadComboObjectNo(i))
            Next i

            ' read each point load
            For i = 1 To .NumberRevitPointLoads
                FileGet(fn, .RevitPointLoads(i))
                FileGet(fn, .PointLoadObjectNo(i))
            Next i

            ' read each Line load
            For i = 1 To .NumberRevitLineLoads
                FileGet(fn, .RevitLineLoads(i))
                FileGet(fn, .LineLoadObjectNo(i))
            Next i

            ' read each area load
            For i = 1 To .NumberRevitAreaLoads
                FileGet(fn, .RevitAreaLoads(i))
                FileGet(fn, .AreaLoadObjectNo(i))
            Next i

        End With
    End Function

#End Region
#Region "General Routines"

    ''' <summary>
    ''' Centers the form on the primary screen. Apart from rounding, the twips conversions cancel
    ''' out, so each coordinate is half of the screen size minus the form size in pixels. For
    ''' example, a 1920-pixel screen and a 400-pixel form give Left = 760.
    ''' </summary>
    Public Sub CenterForm(ByRef X As Form)
        X.Left = TwipsToPixelsX((PixelsToTwipsX(Screen.PrimaryScreen.Bounds.Width) - PixelsToTwipsX(X.Width)) / 2)
        X.Top = TwipsToPixelsY((PixelsToTwipsY(Screen.PrimaryScreen.Bounds.Height) - PixelsToTwipsY(X.Height)) / 2)
    End Sub

#End Region

#Region "Arcs"

    ''' <summary>
    ''' Returns through ArcNumber the RevitArcs index of an arc equal to this one, adding the arc
    ''' when none matches. A stored arc matches when its radius is exactly equal, its center, start
    ''' and end each lie within SamePoints' 0.000001, and each normal component differs by less than
    ''' 0.00001. Start and end are compared in order, so the same arc stored with its ends swapped
    ''' counts as a different arc.
    ''' </summary>
    Public Function ImportOneArc(ByRef arc As Revit.Geometry.Arc, ByRef ArcNumber As Integer, _
                                 ByRef ID As Integer, ByRef Name As String, Optional ByRef WallIDNo As Integer = 0)
        Dim X0 As Double
        Dim Y0 As Double
        Dim Z0 As Double
        Dim centerAdded As Boolean
        Dim radiusAdded As Boolean
        Dim StartPAdded As Boolean
        Dim EndPAdded As Boolean
        Dim X1 As Double
        Dim Y1 As Double
        Dim Z1 As Double
        Dim i As Integer
        Dim X2 As Double
        Dim Y2 As Double
        Dim Z2 As Double
        Dim Rad As Double
        Dim AddThisArc As Boolean
        Dim normx As Double
        Dim normy As Double
        Dim normz As Double
        X0 = arc.Center.xyz(0)
        Y0 = arc.Center.xyz(1)
        Z0 = arc.Center.xyz(2)
        X1 = arc.StartPoint.xyz(0)
        Y1 = arc.StartPoint.xyz(1)
        Z1 = arc.StartPoint.xyz(2)
        X2 = arc.EndPoint.xyz(0)
        Y2 = arc.EndPoint.xyz(1)
        Z2 = arc.EndPoint.xyz(2)
        Rad = arc.Radius

        normx = arc.Normal.xyz(0)
        normy = arc.Normal.xyz(1)
        normz = arc.Normal.xyz(2)

        '*****************************************************
        ' move to next point and check if the specified arc is
        ' already stored
        '*****************************************************

        AddThisArc = False
        For i = 1 To NumberRevitArcs
            radiusAdded = False
            centerAdded = False
            StartPAdded = False
            EndPAdded = False
            ' first check if radius is same
            If Rad = RevitArcs(i).radius Then
                radiusAdded = True
                If SamePoints(RevitArcs(i).centerX, RevitArcs(i).centerY, RevitArcs(i).centerZ, X0, Y0, Z0) Then
                    centerAdded = True
                    If SamePoints(RevitArcs(i).startPtX, RevitArcs(i).startPtY, RevitArcs(i).startPtZ, X1, Y1, Z1) Then
                        StartPAdded = True
                        If SamePoints(RevitArcs(i).endPtX, RevitArcs(i).endPtY, RevitArcs(i).endPtZ, X2, Y2, Z2) Then
                            EndPAdded = True
                            ' reuse the stored arc only if it lies in the same Normal Plane
                            If Abs(RevitArcs(i).normalX - normx) < 0.00001 AndAlso Abs(RevitArcs(i).normalY - normy) < 0.00001 AndAlso _
                               Abs(RevitArcs(i).normalZ - normz) < 0.00001 Then
                                AddThisArc = True
                                ArcNumber = i
                            End If
                            Exit For
                        End If
                    End If
                End If

            End If
        Next i

        ' ID, Name and WallIDNo are stored only when the arc is new; a reused arc keeps the values
        ' of the element that first added it.
        If AddThisArc Then
        Else
            Call AddOneRevitArc(ID, Name, Rad, X0, Y0, Z0, X1, Y1, Z1, X2, Y2, Z2, WallIDNo, normx, normy, normz)
            ArcNumber = NumberRevitArcs
        End If

    End Function
    ''' <summary>
    ''' Returns whether two points lie closer than 0.000001 in straight-line distance. The function
    ''' is declared without a return type, so under Option Strict Off the Boolean comes back as
    ''' Object.
    ''' </summary>
    Private Function SamePoints(ByRef x1 As Double, ByRef y1 As Double, ByRef z1 As Double, ByRef x2 As Double, ByRef Y2 As Double, ByRef z2 As Double)
        Dim d As Double
        d = Sqrt((x2 - x1) ^ 2 + (Y2 - y1) ^ 2 + (z2 - z1) ^ 2)
        If d < 0.000001 Then
            SamePoints = True
        Else
            SamePoints = False
        End If
    End Function

    ''' <summary>
    ''' Appends one arc, growing RevitArcs to 100 slots beyond the new count whenever the count
    ''' passes MaxRevitArcs. For example, with MaxRevitArcs at 0 the first arc sets it to 101, and
    ''' the next growth happens at arc 102, raising it to 202. ClockWise is False only when normalZ
    ''' is positive, so a normal with z exactly 0 is marked clockwise.
    ''' </summary>
    Private Function AddOneRevitArc(ByRef ID As Integer, ByRef Name As String, ByRef radius As Double, ByRef centerX As Double, ByRef centerY As Double, ByRef centerZ As Double, ByRef startPtX As Double, ByRef startPtY As Double, ByRef startPtZ As Double, ByRef endPtX As Double, ByRef endPtY As Double, ByRef endPtZ As Double, ByRef WallIDNo As Integer, ByRef normalX As Double, ByRef normalY As Double, ByRef normalZ As Double)
        NumberRevitArcs = NumberRevitArcs + 1
        If NumberRevitArcs > MaxRevitArcs Then
            MaxRevitArcs = NumberRevitArcs + 100
            ReDim Preserve RevitArcs(MaxRevitArcs)
        End If
        Dim i As Integer
        Dim AngleR As Double
        With RevitArcs(NumberRevitArcs)
            .ID = ID
            .Name = Name
            .radius = radius
            .centerX = centerX
            .centerY = centerY
            .centerZ = centerZ
            .startPtX = startPtX
            .startPtY = startPtY
            .startPtZ = startPtZ
            .endPtX = endPtX
            .endPtY = endPtY
            .endPtZ = endPtZ
            .WallIDNo = WallIDNo
            .normalX = normalX
            .normalY = normalY
            .normalZ = normalZ
            ' assume counter clock-wise and increases
            If .normalZ > 0 Then
                .ClockWise = False
            Else
                .ClockWise = True
            End If

            Exit Function
        End With
    End Function
#End Region

#Region "Form SetUp"

    ''' <summary>
    ''' Closes the given form, then clears FormCancelled.
    ''' </summary>
    Public Sub DoFormOK(ByRef FormName As Form)
        FormName.Close()
        FormCancelled = False
    End Sub

    ''' <summary>
    ''' Dims the status form to 25 percent opacity and shows a new about form modally over it,
    ''' disposing the about form afterwards. Opacity is restored after the Try, so the status form
    ''' returns to full opacity even when showing the about form fails.
    ''' </summary>
    Public Sub LoadAboutForm()
        ' show the splash screen in this form.
        Try
            sForm.Opacity = 0.25

            sForm.Refresh()

            aForm = New frmAbout
            aForm.ShowDialog(sForm)
            aForm.Dispose()
        Catch ex As Exception
            MsgBox(ex.Message)
        End Try
        sForm.Opacity = 1.0

    End Sub
#End Region

#Region "Materials"
    ''' <summary>
    ''' Builds a material record from numbered parameters and passes it to ImportOneMaterial.
    ''' Nothing is added when the material is Nothing or lacks the type parameter. When the type
    ''' value is 0 or below, the record keeps its defaults, including ID 0, and is still passed on,
    ''' so all such materials share one entry. Type 1 adds the concrete fields and type 2 the steel
    ''' fields.
    ''' </summary>
    Private Sub ImportOneMaterialFromFloor(ByVal material As Revit.Elements.MaterialElement, Optional ByRef MaterialNumber As Long = 0)
        ' import material set from concrete layers from the floor/ceiling
        If material Is Nothing Then
            Exit Sub
        End If
        Dim myMaterial As rvtMaterials
        Dim MatTypeParam As Revit.Parameter
        MatTypeParam = material.Parameter(-1140350)
        If MatTypeParam Is Nothing Then
            Exit Sub
        End If
        With myMaterial
            .InitializeStructure()

            If MatTypeParam.AsInteger > 0 Then
                .ID = material.Id.Value
                .MaterialName = material.Name
                .MaterialType = MatTypeParam.AsInteger

                ' get general parameters
                .YoungsModulus(0) = material.Parameter(-1140300).AsDouble
                .YoungsModulus(1) = material.Parameter(-1140301).AsDouble
                .YoungsModulus(2) = material.Parameter(-1140302).AsDouble
                .PoissonModulus(0) = material.Parameter(-1140303).AsDouble
                .PoissonModulus(1) = material.Parameter(-1140304).AsDouble
                .PoissonModulus(2) = material.Parameter(-1140305).AsDouble
                .ShearModulus(0) = material.Parameter(-1140306).AsDouble
                .ShearModulus(1) = material.Parameter(-1140307).AsDouble
                .ShearModulus(2) = material.Parameter(-1140308).AsDouble
                .ThermalExpCoeff(0) = material.Parameter(-1140310).AsDouble
                .ThermalExpCoeff(1) = material.Parameter(-1140311).AsDouble
                .ThermalExpCoeff(2) = material.Parameter(-1140312).AsDouble
                .UnitWeight = material.Parameter(-1140309).AsDouble
                .DampingRatio = material.Parameter(-1140313).AsDouble
                .BendingReinforcement = material.Parameter(-1140315).AsDouble
                .ShearReinforcement = material.Parameter(-1140316).AsDouble
                .ResistanceCalcStrength = material.Parameter(-1140321).AsDouble
                .Behaviour = material.Parameter(-1140322).AsInteger

                ' get concrete parameters
                If MatTypeParam.AsInteger = 1 Then
                    .ConcreteCompression = material.Parameter(-1140314).AsDouble
                    .ConcreteLightWeight = material.Parameter(-1140323).AsDouble
                    .ConcreteShearStrengthReduction = material.Parameter(-1140317).AsDouble
                ElseIf MatTypeParam.AsInteger = 2 Then
                    ' get steel parameters
                    .SteelMinimumYieldStress = material.Parameter(-1140318).AsDouble
                    .SteelMinimumTensileStrength = material.Parameter(-1140319).AsDouble
                    .SteelReductionFactor = material.Parameter(-1140320).AsDouble
                End If
            End If

        End With

        ' check for data
        ImportOneMaterial(myMaterial, MaterialNumber)
    End Sub

    ''' <summary>
    ''' Looks Mat up by ID among slots 1 to NumberRevitMaterials. On a match, MaterialNumber gets
    ''' that slot; the loop does not stop early, so with repeated IDs it gets the last one.
    ''' Otherwise the array is grown if needed and Mat is stored in slot i. After the loop, i equals
    ''' NumberRevitMaterials + 1, which is the same slot that the raised count names.
    ''' </summary>
    Private Function ImportOneMaterial(ByVal Mat As rvtMaterials, ByRef MaterialNumber As Long)
        Dim HasMaterial As Boolean
        Dim i As Long
        HasMaterial = False
        For i = 1 To NumberRevitMaterials
            If RevitMaterials(i).ID = Mat.ID Then
                HasMaterial = True
                MaterialNumber = i
            End If
        Next i
        If HasMaterial Then
        Else
            Call MemoryPreserveMaterial(1)
            NumberRevitMaterials = NumberRevitMaterials + 1
            MaterialNumber = NumberRevitMaterials
            RevitMaterials(i) = Mat
        End If
    End Function

    ''' <summary>
    ''' Grows RevitMaterials by 100 slots, keeping its contents, when adding Increment records would
    ''' pass MaxRevitMaterials. For example, a Max of 3 with 3 stored and an Increment of 1 grows it
    ''' to 103. A single growth step covers Increment values only up to 100.
    ''' </summary>
    Private Function MemoryPreserveMaterial(ByVal Increment As Long)
        If NumberRevitMaterials + Increment > MaxRevitMaterials Then
            MaxRevitMaterials = MaxRevitMaterials + 100
            ReDim Preserve RevitMaterials(MaxRevitMaterials)
        End If
    End Function
#End Region

#Region "File Creation and Assignments"

    ' Open the shared parameters file for ZENLELIX
    Private Function CreateSharedFileForZENLELIX(ByVal SharedFileName As String, ByRef SharedFileDefined As Boolean) As Revit.Parameters.DefinitionFile
        ' Asks the application for its shared parameter file. SharedFileDefined reports whether
        ' that call completed; after an exception, the returned file is Nothing.
        Dim UserSelectedFile As Revit.Parameters.DefinitionFile
        Dim ex As Exception
        Try
            UserSelectedFile = pApplication.OpenSharedParameterFile()
            SharedFileDefined = True
        Catch ex
            ' no file name
            SharedFileDefined = False
        End Try
        CreateSharedFileForZENLELIX = UserSelectedFile
    End Function

    ''' <summary>
    ''' Uses a get-or-create pattern: it returns the named group from the file and creates it only
    ''' when the lookup gives Nothing, so repeated calls yield the same group.
    ''' </summary>
    Private Function CreateGroupInSharedParameterFile(ByVal SharedParametersFile As Revit.Parameters.DefinitionFile, ByVal GroupName As String) As Revit.Parameters.DefinitionGroup
        Dim sharedParameterGroup As Revit.Parameters.DefinitionGroup

        ' create group
        sharedParameterGroup = SharedParametersFile.Groups(GroupName)
        If sharedParameterGroup Is Nothing Then
            sharedParameterGroup = SharedParametersFile.Groups.Create(GroupName)
        End If
        CreateGroupInSharedParameterFile = sharedParameterGroup

    End Function

    ''' <summary>
    ''' Applies the same get-or-create pattern to a definition in the group. A new definition is
    ''' created with the String parameter type and -1 as the last argument, while an existing one is
    ''' returned whatever its type.
    ''' </summary>
    Private Function CreateGroupParameter(ByVal sharedParameterGroup As Revit.Parameters.DefinitionGroup, ByVal ParameterName As String) As Revit.Parameters.Definition
        Dim sharedParameterDefinition As Revit.Parameters.Definition

        ' create definition within the group
        sharedParameterDefinition = sharedParameterGroup.Definitions(ParameterName)
        If sharedParameterDefinition Is Nothing Then
            sharedParameterDefinition = sharedParameterGroup.Definitions.Create(ParameterName, Revit.Parameters.Type.String, -1)
        End If

        CreateGroupParameter = sharedParameterDefinition
    End Function

    ''' <summary>
    ''' Builds a set holding the single category found by this name in the document's settings.
    ''' </summary>
    Private Function CreateCategorySetForCategory(ByVal CategoryName As String) As Revit.CategorySet
        ' Add a category to the category set
        Dim categories As Revit.CategorySet = pApplication.Create.NewCategorySet()
        Dim currentCategory As Revit.Category = pApplication.ActiveDocument.Settings.Categories(CategoryName)
        categories.Insert(currentCategory)
        CreateCategorySetForCategory = categories
    End Function

    ''' <summary>
    ''' Binds the definition as an instance parameter to every category in the set, by inserting the
    ''' binding into the document's parameter bindings.
    ''' </summary>
    Private Function BindCategory(ByVal categories As Revit.CategorySet, ByVal sharedParameterDefinition As Revit.Parameters.Definition)
        ' bind the definition to the category
        Dim binding As Revit.Parameters.InstanceBinding = pApplication.Create.NewInstanceBinding(categories)
        pApplication.ActiveDocument.ParameterBindings.Insert(sharedParameterDefinition, binding)
    End Function

    ''' <summary>
    ''' Runs the whole chain in one routine. It opens the shared parameter file, gets or creates the
    ''' group and the string definition under fixed names, and binds the definition as an instance
    ''' parameter to the named category.
    ''' </summary>
    Private Function AddSharedParameterToFrameModel(ByVal CategoryName As String)
        ' open the shared parameter file
        Dim file As Revit.Parameters.DefinitionFile = pApplication.OpenSharedParameterFile()
        Dim group As Revit.Parameters.DefinitionGroup = file.Groups("RevitParameters")

        If group Is Nothing Then
            group = file.Groups.Create("RevitParameters")
        End If

        ' create definition within the group
        Dim definition As Revit.Parameters.Definition
        definition = group.Definitions("APIParameter")

        If definition Is Nothing Then
            definition = group.Definitions.Create("APIParameter", Revit.Parameters.Type.String, -1)
        End If

        ' Add the category. Note: you can add multiple categories
        Dim categories As Revit.CategorySet = pApplication.Create.NewCategorySet()
        Dim currentCategory As Revit.Category = pApplication.ActiveDocument.Settings.Categories(CategoryName)
        categories.Insert(currentCategory)

        ' bind the definition to the category
        Dim binding As Revit.Parameters.InstanceBinding = pApplication.Create.NewInstanceBinding(categories)
        pApplication.ActiveDocument.ParameterBindings.Insert(definition, binding)

    End Function

    ''' <summary>
    ''' Sets a string value on the element's shared parameter, found through the file, group and
    ''' definition names. This happens only when the element has a category whose name equals
    ''' CategoryName exactly. An element that lacks the bound parameter is left unchanged.
    ''' </summary>
    Private Function AssignSharedParameter(ByVal Element As Revit.Elements.FamilyInstance, ByVal CategoryName As String, ByVal GroupName As String, ByVal ParameterName As String, ByVal ParameterValue As String)
        Dim file As Revit.Parameters.DefinitionFile = pApplication.OpenSharedParameterFile()
        Dim group As Revit.Parameters.DefinitionGroup = file.Groups(GroupName)
        Dim definition As Revit.Parameters.Definition = group.Definitions(ParameterName)
        If (Not Element.Category Is Nothing) _
        AndAlso (Element.Category.Name = CategoryName) Then

            ' read the element's shared parameter
            Dim param As Revit.Parameter = Element.Parameter(definition)
            If Not param Is Nothing Then
                ' set the value of the shared parameter
                Dim setTest As Integer
                setTest = param.Set(ParameterValue)
            End If

        End If
    End Function

#End Region

#Region "Library Paths and Templates"

    ''' <summary>
    ''' Reads the application's library path map; a failure to read it is shown in a message box and
    ''' ends the function. Each entry from the map's iterator is appended to libraries, which grows
    ''' by one with Preserve and fills from index 1.
    ''' </summary>
    Public Function ReadLibraryPaths() As String
        ' Reading Library Paths
        Dim libraries() As String
        Dim currentPath As String
        Dim aIterator As System.Collections.IEnumerator
        Dim myPathMap As Revit.Collections.StringStringMap
        Try
            myPathMap = pApplication.Options.LibraryPaths
        Catch exc As Exception
            MsgBox(exc.Message)
            Exit Function
        End Try

        aIterator = myPathMap.ForwardIterator()
        Dim CurrentPathCaption As String
        Dim i As Long
        While aIterator.MoveNext()
            i = i + 1
            ReDim Preserve libraries(i)
            libraries(i) = aIterator.Current
        End While
    End Function

    ''' <summary>
    ''' Adds one caption-to-path entry to the library path map and writes the map back through the
    ''' LibraryPaths property.
    ''' </summary>
    Public Function CreateLibraryPath(ByVal PathCaption As String, ByVal Path As String)

        ' Adding New Library Paths
        Dim myPathMap As Revit.Collections.StringStringMap = pApplication.Options.LibraryPaths
        myPathMap.Insert(PathCaption, Path)
        pApplication.Options.LibraryPaths = myPathMap

    End Function

#End Region

End Module
