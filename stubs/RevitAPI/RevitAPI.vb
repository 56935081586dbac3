' Stand-in for Revit's API assembly (RevitAPI). Revit, the CAD host, is not rebuilt: these are plain
' classes holding what a model holds, with only the types and members that CydeRen's files use, and
' what the host's stand-in (stubs/Revit) needs to build a document.

Namespace Autodesk.Revit

    Public Interface IExternalCommand
        Enum Result
            Succeeded
            Cancelled
        End Enum
        Function Execute(ByVal application As Application, ByRef message As String, ByVal elements As ElementSet) As Result
    End Interface

    Public Class Application
        Public ActiveDocument As Document
        Public ReadOnly Create As New ApplicationCreation
        Public ReadOnly Options As New Options
        Private sharedParameters As Parameters.DefinitionFile

        Public Function OpenSharedParameterFile() As Parameters.DefinitionFile
            ' The first call makes an empty definition file held by this application, and later
            ' calls return that same one, so no shared parameter file name has to be set; Revit
            ' gives Nothing when no shared parameter file is set or found.
            If sharedParameters Is Nothing Then sharedParameters = New Parameters.DefinitionFile
            Return sharedParameters
        End Function
    End Class

    ''' <summary>Application.Create: makes objects that belong to no document.</summary>
    Public Class ApplicationCreation
        ''' <summary>The unbound line through origin along direction, held by two of its points.</summary>
        Public Function NewLineUnbound(ByVal origin As Geometry.XYZ, ByVal direction As Geometry.XYZ) As Geometry.Line
            ' Revit's unbound line has no ends; here it is a bound Line from origin to origin plus
            ' direction, so from (2,3,0) along (1,0,0) it runs to (3,3,0), and its length is the
            ' direction's length.
            Return New Geometry.Line(origin, New Geometry.XYZ(origin.xyz(0) + direction.xyz(0), origin.xyz(1) + direction.xyz(1), origin.xyz(2) + direction.xyz(2)))
        End Function

        Public Function NewCategorySet() As CategorySet
            Return New CategorySet
        End Function

        Public Function NewInstanceBinding(ByVal categories As CategorySet) As Parameters.InstanceBinding
            Return New Parameters.InstanceBinding With {.Categories = categories}
        End Function
    End Class

    Public Class Options
        Public LibraryPaths As New Collections.StringStringMap
    End Class

    Public Class Document
        Public PathName As String = ""
        Public Title As String = ""
        Public ReadOnly Selection As New Selection
        Public ReadOnly Settings As New Settings
        Public ReadOnly ParameterBindings As New BindingMap
        Public ReadOnly Create As DocumentCreation
        Private ReadOnly all As New List(Of Element)

        Public Sub New()
            Create = New DocumentCreation(Me)
        End Sub

        ''' <summary>Every element of the document; Reset starts it again.</summary>
        Public ReadOnly Property Elements() As IEnumerator
            Get
                Return all.GetEnumerator()
            End Get
        End Property

        ''' <summary>Adds an element, giving it the next id.</summary>
        Public Function Add(ByVal item As Element) As Element
            all.Add(item)
            item.Id = New ElementId With {.Value = all.Count}
            Return item
        End Function
    End Class

    ''' <summary>Document.Create: makes elements in its document.</summary>
    Public Class DocumentCreation
        Private ReadOnly doc As Document

        Public Sub New(ByVal owner As Document)
            doc = owner
        End Sub

        Public Function NewFamilyInstance(ByVal location As Geometry.XYZ, ByVal symbol As Symbols.FamilySymbol) As Elements.FamilyInstance
            Dim instance As New Elements.FamilyInstance With {.Symbol = symbol, .Location = location}
            If symbol IsNot Nothing Then instance.Name = symbol.Name
            Return doc.Add(instance)
        End Function
    End Class

    Public Class Selection
        Public ReadOnly Elements As New ElementSet
    End Class

    Public Class Settings
        Public ReadOnly Categories As New NamedItems(Of Category)
    End Class

    ''' <summary>Items kept by name; a name that is not there gives Nothing.</summary>
    Public Class NamedItems(Of T As Class)
        Protected ReadOnly items As New Dictionary(Of String, T)

        Default Public ReadOnly Property Item(ByVal name As String) As T
            Get
                Dim found As T = Nothing
                items.TryGetValue(name, found)
                Return found
            End Get
        End Property

        Public Function Insert(ByVal name As String, ByVal value As T) As T
            items(name) = value
            Return value
        End Function
    End Class

    ''' <summary>Items kept in order, read by a 0-based index.</summary>
    Public Class ItemArray(Of T)
        Protected ReadOnly items As New List(Of T)

        Public ReadOnly Property Size() As Integer
            Get
                Return items.Count
            End Get
        End Property

        Default Public ReadOnly Property Item(ByVal index As Integer) As T
            Get
                Return items(index)
            End Get
        End Property

        Public Function Insert(ByVal value As T) As Boolean
            items.Add(value)
            Return True
        End Function
    End Class

    ''' <summary>
    ''' ElementSet inherits ItemArray.Insert, which appends an element already held and always
    ''' returns True; Revit's ElementSet keeps each element once and gives False for one already in
    ''' it. CategorySet gets the same Insert.
    ''' </summary>
    Public Class ElementSet
        Inherits ItemArray(Of Element)

        Public Function ForwardIterator() As IEnumerator
            Return items.GetEnumerator()
        End Function
    End Class

    Public Class ElementId
        Public Value As Integer
    End Class

    Public Class Category
        Public Name As String
    End Class

    Public Class CategorySet
        Inherits ItemArray(Of Category)
    End Class

    Public Class BindingMap
        Private ReadOnly bindings As New Dictionary(Of Parameters.Definition, Parameters.InstanceBinding)

        Public Function Insert(ByVal key As Parameters.Definition, ByVal item As Parameters.InstanceBinding) As Boolean
            ' A definition that is already bound has its binding replaced, and True is returned;
            ' Revit's Insert leaves an existing binding as it is and gives False, with ReInsert
            ' for replacing.
            bindings(key) = item
            Return True
        End Function
    End Class

    Public Class Element
        Public Id As New ElementId
        Public Name As String = ""
        Public Category As Category
        Public ReadOnly Parameters As New List(Of Parameter)

        ''' <summary>The parameter of that built-in id, or Nothing.</summary>
        Public ReadOnly Property Parameter(ByVal builtInId As Integer) As Parameter
            Get
                Return Parameters.Find(Function(p) p.BuiltInId = builtInId)
            End Get
        End Property

        Public ReadOnly Property Parameter(ByVal name As String) As Parameter
            Get
                Return Parameters.Find(Function(p) p.Name = name)
            End Get
        End Property

        Public ReadOnly Property Parameter(ByVal definition As Parameters.Definition) As Parameter
            Get
                Return Parameter(definition.Name)
            End Get
        End Property
    End Class

    Public Class Parameter
        Public BuiltInId As Integer
        Public Name As String
        Public Value As Object

        Public Function AsDouble() As Double
            Return CDbl(Value)
        End Function

        Public Function AsInteger() As Integer
            Return CInt(Value)
        End Function

        Public Function AsElementId() As ElementId
            Return New ElementId With {.Value = CInt(Value)}
        End Function

        Public Function [Set](ByVal newValue As Object) As Boolean
            ' Any object is stored as it is, with no check of its type against the parameter and
            ' no refusal of read-only parameters; Revit's Set has one overload for each storage
            ' type and fails for a parameter that can't be written.
            Value = newValue
            Return True
        End Function
    End Class

End Namespace

Namespace Autodesk.Revit.Geometry

    Public Structure XYZ
        Public xyz() As Double

        Public Sub New(ByVal x As Double, ByVal y As Double, ByVal z As Double)
            xyz = New Double() {x, y, z}
        End Sub
    End Structure

    Public MustInherit Class Curve
        Public StartPoint As XYZ
        Public EndPoint As XYZ
    End Class

    Public Class Line
        Inherits Curve

        Public Sub New(ByVal startPoint As XYZ, ByVal endPoint As XYZ)
            Me.StartPoint = startPoint
            Me.EndPoint = endPoint
        End Sub
    End Class

    Public Class Arc
        Inherits Curve
        Public Center As XYZ
        Public Radius As Double
        Public Normal As XYZ
    End Class

    Public Class CurveArray
        Inherits ItemArray(Of Curve)
    End Class

    Public Class Reference
    End Class

End Namespace

Namespace Autodesk.Revit.Structural

    Public MustInherit Class AnalyticalModel
    End Class

    Public Class AnalyticalModelFrame
        Inherits AnalyticalModel
        Public Curve As Geometry.Curve
    End Class

    Public Class AnalyticalModelWall
        Inherits AnalyticalModel
        Public ReadOnly Curves As New Geometry.CurveArray
    End Class

    Public Class AnalyticalModelFloor
        Inherits AnalyticalModel
        Public ReadOnly Curves As New Geometry.CurveArray
    End Class

    Public Class AnalyticalModelLocation
        Inherits AnalyticalModel
    End Class

    Public Class CompoundStructure
        Private ReadOnly layerArray As New CompoundStructureLayerArray

        Public Function Layers() As CompoundStructureLayerArray
            Return layerArray
        End Function
    End Class

    Public Class CompoundStructureLayerArray
        Inherits ItemArray(Of CompoundStructureLayer)
    End Class

    Public Class CompoundStructureLayer
        Public Thickness As Double
        Public Material As Elements.MaterialElement
    End Class

End Namespace

Namespace Autodesk.Revit.Structural.Enums

    Public Enum [Type]
        Beam
        Column
        Footing
    End Enum

End Namespace

Namespace Autodesk.Revit.Elements

    Public Class Level
        Inherits Element
        Public Elevation As Double
    End Class

    Public Class Grid
        Inherits Element
        Public Curve As Geometry.Curve

        Public ReadOnly Property IsCurved() As Boolean
            Get
                Return TypeOf Curve Is Geometry.Arc
            End Get
        End Property
    End Class

    Public Class Wall
        Inherits Element
        Public Width As Double
        Public WallType As Symbols.WallType
        Public AnalyticalModel As Structural.AnalyticalModel
    End Class

    Public Class Floor
        Inherits Element
        Public FloorType As Symbols.FloorType
        Public AnalyticalModel As Structural.AnalyticalModel
    End Class

    Public Class Family
        Inherits Element
    End Class

    Public Class FamilyInstance
        Inherits Element
        Public Symbol As Symbols.FamilySymbol
        Public StructuralType As Structural.Enums.Type
        Public AnalyticalModel As Structural.AnalyticalModel
        Public Location As Geometry.XYZ
    End Class

    Public Class MaterialElement
        Inherits Element
    End Class

    Public Class LoadCase
        Inherits Element
    End Class

    Public Class LoadCombination
        Inherits Element
        Public ReadOnly CaseNames As New List(Of String)
        Public ReadOnly Factors As New List(Of Double)

        Public ReadOnly Property NumberOfComponents() As Integer
            Get
                Return CaseNames.Count
            End Get
        End Property

        Public Function Factor(ByVal index As Integer) As Double
            Return Factors(index)
        End Function

        Public Function CombinationCaseName(ByVal index As Integer) As String
            Return CaseNames(index)
        End Function
    End Class

    Public MustInherit Class LoadBase
        Inherits Element
        Public LoadCaseName As String
    End Class

    Public Class PointLoad
        Inherits LoadBase
        Public Point As Geometry.XYZ
        Public Force As Geometry.XYZ
        Public Moment As Geometry.XYZ
    End Class

    Public Class LineLoad
        Inherits LoadBase
        Public StartPoint As Geometry.XYZ
        Public EndPoint As Geometry.XYZ
        Public Force1 As Geometry.XYZ
        Public Force2 As Geometry.XYZ
        Public Moment1 As Geometry.XYZ
        Public Moment2 As Geometry.XYZ
    End Class

    Public Class AreaLoad
        Inherits LoadBase
        Public ReadOnly Loops As New List(Of Geometry.CurveArray)
        Public ReadOnly RefPoints As New List(Of Geometry.XYZ)
        Public Force1 As Geometry.XYZ
        Public Force2 As Geometry.XYZ
        Public Force3 As Geometry.XYZ

        Public Function NumRefPoints() As Integer
            Return RefPoints.Count
        End Function

        Public Function RefPoint(ByVal index As Integer) As Geometry.XYZ
            Return RefPoints(index)
        End Function

        Public Function NumLoops() As Integer
            Return Loops.Count
        End Function

        Public Function NumCurves(ByVal loopIndex As Integer) As Integer
            Return Loops(loopIndex).Size
        End Function

        Public Function Curve(ByVal loopIndex As Integer, ByVal curveIndex As Integer) As Geometry.Curve
            Return Loops(loopIndex).Item(curveIndex)
        End Function
    End Class

End Namespace

Namespace Autodesk.Revit.Symbols

    Public Class FamilySymbol
        Inherits Element
        Public Family As New Elements.Family
    End Class

    Public Class WallType
        Inherits Element
    End Class

    Public Class FloorType
        Inherits Element
        Public ReadOnly CompoundStructure As New Structural.CompoundStructure
    End Class

End Namespace

Namespace Autodesk.Revit.Parameters

    Public Enum [Type]
        [String]
    End Enum

    Public Class DefinitionFile
        Public ReadOnly Groups As New DefinitionGroups
    End Class

    Public Class DefinitionGroups
        Inherits NamedItems(Of DefinitionGroup)

        Public Function Create(ByVal name As String) As DefinitionGroup
            Return Insert(name, New DefinitionGroup With {.Name = name})
        End Function
    End Class

    Public Class DefinitionGroup
        Public Name As String
        Public ReadOnly Definitions As New Definitions
    End Class

    Public Class Definitions
        Inherits NamedItems(Of Definition)

        Public Function Create(ByVal name As String, ByVal parameterType As [Type], ByVal visible As Integer) As Definition
            ' The visible argument is ignored here, so a definition made here keeps only its name
            ' and type.
            Return Insert(name, New Definition With {.Name = name, .ParameterType = parameterType})
        End Function
    End Class

    Public Class Definition
        Public Name As String
        Public ParameterType As [Type]
    End Class

    Public Class InstanceBinding
        Public Categories As CategorySet
    End Class

End Namespace

Namespace Autodesk.Revit.Collections

    Public Class StringStringMap
        Inherits NamedItems(Of String)

        Public Function ForwardIterator() As StringStringMapIterator
            Return New StringStringMapIterator(items.Values.GetEnumerator())
        End Function
    End Class

    ''' <summary>Walks the map's values.</summary>
    Public Class StringStringMapIterator
        Implements IEnumerator
        Private inner As IEnumerator

        Public Sub New(ByVal values As IEnumerator)
            inner = values
        End Sub

        Public ReadOnly Property Current() As Object Implements IEnumerator.Current
            Get
                Return inner.Current
            End Get
        End Property

        Public Function MoveNext() As Boolean Implements IEnumerator.MoveNext
            Return inner.MoveNext()
        End Function

        Public Sub Reset() Implements IEnumerator.Reset
            inner.Reset()
        End Sub
    End Class

End Namespace
