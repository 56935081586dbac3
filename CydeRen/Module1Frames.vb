Option Strict Off
Option Explicit On
Imports Autodesk
Imports Autodesk.Revit
Imports Microsoft.VisualBasic.Compatibility.VB6

''' <summary>
''' The rest of Module1: where ETABS lies and how it is run, reading frames, footings and their
''' sections from the model, and writing returned sections back into it.
''' </summary>
Partial Module Module1
    Public ETABSPath As String
    Public ETABSPathAvailable As Boolean

#Region "ETABS"

    ''' <summary>
    ''' ETABS lies beside the add-in; starting it is offered only when it is there.
    ''' </summary>
    Public Function FindETABSPath()
        ETABSPath = GetPath() & "\ETABS.exe"
        ETABSPathAvailable = System.IO.File.Exists(ETABSPath)
    End Function

    ''' <summary>
    ''' Runs the command line and returns once the program has ended.
    ''' </summary>
    Public Function ExecuteAndWait(ByVal CommandLine As String)
        Shell(CommandLine, AppWinStyle.NormalFocus, True)
    End Function

#End Region

#Region "Frames and Footings"

    ''' <summary>
    ''' Reads one family instance whose analytical model is a frame: its end points in inches (feet
    ''' x 12) and its section from the symbol.
    ''' </summary>
    Private Function ImportOneFrameModel(ByRef Elem As Revit.Element, ByRef FamInst As Revit.Elements.FamilyInstance, ByRef frameModel As Revit.Structural.AnalyticalModelFrame)
        If TypeOf (FamInst.AnalyticalModel) Is Revit.Structural.AnalyticalModelFrame Then
            frameModel = FamInst.AnalyticalModel
            System.Windows.Forms.Application.DoEvents()

            NumberRevitLines = NumberRevitLines + 1
            Try
                ' import frame data into temp array
                With RevitLines(NumberRevitLines)
                    .ID = Elem.Id.Value
                    .Name = FamInst.Name
                    .StartX = frameModel.Curve.StartPoint.xyz(0) * 12
                    .StartY = frameModel.Curve.StartPoint.xyz(1) * 12
                    .StartZ = frameModel.Curve.StartPoint.xyz(2) * 12
                    .EndX = frameModel.Curve.EndPoint.xyz(0) * 12
                    .EndY = frameModel.Curve.EndPoint.xyz(1) * 12
                    .EndZ = frameModel.Curve.EndPoint.xyz(2) * 12
                    ImportOneSectionParameters(.Section, FamInst.Symbol)
                End With
            Catch ex As Exception
                MsgBox(ex.Message + " For " + CStr(Elem.Id.Value))
            End Try

            ' update status to user
            sForm.lstActivity.Items(4) = "  Total Frames Processed...(" + Trim(Str(NumberRevitLines)) + "/" + Trim(Str(MaxRevitLines)) + ")"
            sForm.lstActivity.Refresh()
        End If
    End Function

    ''' <summary>
    ''' Reads one footing, an instance that the counting pass counts as one: a frame whose
    ''' structural type is Footing. Its one point is the curve's start, in feet; Width, Length and
    ''' Depth stay 0 where the symbol has no parameter of that name.
    ''' </summary>
    Private Function ImportOneFootingModel(ByRef Elem As Revit.Element, ByRef FamInst As Revit.Elements.FamilyInstance, ByRef footingModel As Revit.Structural.AnalyticalModelLocation)
        If TypeOf (FamInst.AnalyticalModel) Is Revit.Structural.AnalyticalModelFrame _
            AndAlso FamInst.StructuralType = Revit.Structural.Enums.Type.Footing Then
            Dim frameModel As Revit.Structural.AnalyticalModelFrame
            Dim Param As Revit.Parameter
            frameModel = FamInst.AnalyticalModel

            NumberRevitFootings = NumberRevitFootings + 1
            Try
                With RevitFootings(NumberRevitFootings)
                    .ID = Elem.Id.Value
                    .Name = FamInst.Name
                    .NumberPoints = 1
                    ReDim .X(1)
                    ReDim .y(1)
                    ReDim .z(1)
                    .X(1) = frameModel.Curve.StartPoint.xyz(0)
                    .y(1) = frameModel.Curve.StartPoint.xyz(1)
                    .z(1) = frameModel.Curve.StartPoint.xyz(2)
                    Param = FamInst.Symbol.Parameter("Width")
                    If Not Param Is Nothing Then .Width = Param.AsDouble
                    Param = FamInst.Symbol.Parameter("Length")
                    If Not Param Is Nothing Then .Length = Param.AsDouble
                    Param = FamInst.Symbol.Parameter("Depth")
                    If Not Param Is Nothing Then .Depth = Param.AsDouble
                End With
            Catch ex As Exception
                MsgBox(ex.Message + " For " + CStr(Elem.Id.Value))
            End Try

            ' update status to user
            sForm.lstActivity.Items(7) = "  Total Footings Processed...(" + Trim(Str(NumberRevitFootings)) + "/" + Trim(Str(MaxRevitFootings)) + ")"
            sForm.lstActivity.Refresh()
        End If
    End Function

    ''' <summary>
    ''' Returns the document's symbol of that family and name; the family name is compared without
    ''' case, since Section.Type is upper case. Nothing when there is none.
    ''' </summary>
    Private Function FindFamilySymbol(ByRef Doc As Revit.Document, ByVal FamilyName As String, ByVal SymbolName As String) As Revit.Symbols.FamilySymbol
        Dim Iter As System.Collections.IEnumerator
        Dim famSym As Revit.Symbols.FamilySymbol
        Iter = Doc.Elements
        While Iter.MoveNext()
            If TypeOf (Iter.Current) Is Revit.Symbols.FamilySymbol Then
                famSym = Iter.Current
                If UCase(Trim(famSym.Family.Name)) = UCase(Trim(FamilyName)) And famSym.Name = SymbolName Then
                    FindFamilySymbol = famSym
                    Exit Function
                End If
            End If
        End While
    End Function

    ''' <summary>
    ''' Finds the line read back for this instance by its ID and, when its section differs from
    ''' the instance's symbol, gives the instance the symbol of that section where the document
    ''' has one. NewFI counts the instances found.
    ''' </summary>
    Private Function UpdateOneFrameModel(ByRef Doc As Revit.Document, ByRef FamInst As Revit.Elements.FamilyInstance, ByRef NewFI As Integer, ByRef firstOne As Boolean)
        Dim i As Integer
        Dim Fs As Revit.Symbols.FamilySymbol
        For i = 1 To NumberRevitLines
            If RevitLines(i).ID = FamInst.Id.Value Then
                NewFI = NewFI + 1
                With RevitLines(i).Section
                    If .Type <> Trim(UCase(FamInst.Symbol.Family.Name)) Or .Name <> FamInst.Symbol.Name Then
                        Fs = FindFamilySymbol(Doc, .Type, .Name)
                        If Not Fs Is Nothing Then
                            FamInst.Symbol = Fs
                        End If
                    End If
                End With

                ' update status to user
                sForm.lstActivity.Items(4) = "  Total Frames Updated...(" + Trim(Str(NewFI)) + "/" + Trim(Str(NumberRevitLines)) + ")"
                sForm.lstActivity.Refresh()
                Exit For
            End If
        Next i
    End Function

#End Region

#Region "Sections"

    ''' <summary>
    ''' Stores each named dimension parameter that the symbol holds, in the order given, at
    ''' Section.Parameters(1..NumberParameters).
    ''' </summary>
    Private Function ImportOneSectionNamedParameters(ByRef Section As rvtSection, ByRef famSym As Revit.Symbols.FamilySymbol, ByVal ParamArray Names() As String)
        Dim Param As Revit.Parameter
        Dim i As Integer
        Section.NumberParameters = 0
        ReDim Section.Parameters(Names.Length)
        For i = 0 To Names.Length - 1
            Param = famSym.Parameter(Names(i))
            If Not Param Is Nothing Then
                Section.NumberParameters = Section.NumberParameters + 1
                Section.Parameters(Section.NumberParameters).Name = Names(i)
                Section.Parameters(Section.NumberParameters).DValue = Param.AsDouble
            End If
        Next i
    End Function

    Private Function ImportOneSectionConcreteRectangularParameters(ByRef Section As rvtSection, ByRef famSym As Revit.Symbols.FamilySymbol)
        ImportOneSectionNamedParameters(Section, famSym, "b", "h")
    End Function

    Private Function ImportOneSectionConcreteRoundParameters(ByRef Section As rvtSection, ByRef famSym As Revit.Symbols.FamilySymbol)
        ImportOneSectionNamedParameters(Section, famSym, "b")
    End Function

    Private Function ImportOneSectionConcreteSquareParameters(ByRef Section As rvtSection, ByRef famSym As Revit.Symbols.FamilySymbol)
        ImportOneSectionNamedParameters(Section, famSym, "b")
    End Function

    Private Function ImportOneSectionPrecastRectangularParameters(ByRef Section As rvtSection, ByRef famSym As Revit.Symbols.FamilySymbol)
        ImportOneSectionNamedParameters(Section, famSym, "b", "h")
    End Function

    Private Function ImportOneSectionPrecastDoubleTeeParameters(ByRef Section As rvtSection, ByRef famSym As Revit.Symbols.FamilySymbol)
        ImportOneSectionNamedParameters(Section, famSym, "Width", "Depth", "Stem Width", "Stem Spacing", "Flange Depth")
    End Function

    Private Function ImportOneSectionPrecastInvertedTeeParameters(ByRef Section As rvtSection, ByRef famSym As Revit.Symbols.FamilySymbol)
        ImportOneSectionNamedParameters(Section, famSym, "b", "h", "Ledge Width", "Ledge Depth")
    End Function

    Private Function ImportOneSectionPrecastLShapedBeamParameters(ByRef Section As rvtSection, ByRef famSym As Revit.Symbols.FamilySymbol)
        ImportOneSectionNamedParameters(Section, famSym, "b", "h", "Ledge Width", "Ledge Depth")
    End Function

    Private Function ImportOneSectionPrecastSingleTeeParameters(ByRef Section As rvtSection, ByRef famSym As Revit.Symbols.FamilySymbol)
        ImportOneSectionNamedParameters(Section, famSym, "Width", "Depth", "Stem Width", "Flange Depth")
    End Function

    Private Function ImportOneSectionWoodParameters(ByRef Section As rvtSection, ByRef famSym As Revit.Symbols.FamilySymbol)
        ImportOneSectionNamedParameters(Section, famSym, "b", "d")
    End Function

    Private Function ImportOneSectionWoodOpenWebJoistParameters(ByRef Section As rvtSection, ByRef famSym As Revit.Symbols.FamilySymbol)
        ImportOneSectionNamedParameters(Section, famSym, "Depth", "Chord Width", "Chord Depth")
    End Function

#End Region

End Module
