' Audits the active document's analytical model in two passes over one element enumerator. The
' first pass counts walls that have an analytical model and family instances whose analytical
' model is a frame. The second pass, after Reset, touches each wall's analytical curves and each
' frame's curve, and reports failures in message boxes with the element id. The counts stay in
' local variables, and a final message signals the end.
Imports Autodesk.Revit
Imports Autodesk.Revit.Elements
Imports Autodesk.Revit.Geometry
Imports Autodesk.Revit.Structural

Public Class ModelAuditCommand

    Implements IExternalCommand
    Public Function Execute(ByVal application As Autodesk.Revit.Application, ByRef message As String, ByVal elements As Autodesk.Revit.ElementSet) As Autodesk.Revit.IExternalCommand.Result Implements Autodesk.Revit.IExternalCommand.Execute
        Dim e As Autodesk.Revit.Element
        Dim w As Autodesk.Revit.Elements.Wall
        Dim Z As Autodesk.Revit.Structural.AnalyticalModel
        Dim c As Autodesk.Revit.Geometry.Curve
        Dim NumCrvs As Long
        Dim FamInst As Autodesk.Revit.Elements.FamilyInstance
        Dim f As Autodesk.Revit.Structural.AnalyticalModelFrame
        Dim wm As Autodesk.Revit.Structural.AnalyticalModelWall
        Dim NumWalls As Long
        Dim NumFrames As Long
        '***How many walls and frames are there?
        Dim Iter As System.Collections.IEnumerator = application.ActiveDocument.Elements
        ' DoEvents inside both loops lets the window keep processing messages during a long
        ' enumeration.
        While Iter.MoveNext

            e = Iter.Current

            If TypeOf Iter.Current Is Autodesk.Revit.Elements.Wall Then

                w = Iter.Current
                System.Windows.Forms.Application.DoEvents()
                ' A wall without an analytical model jumps past the count. The FamilyInstance test
                ' after the label still runs, but it cannot match a Wall.
                If w.AnalyticalModel Is Nothing Then GoTo NEXTSTEP
                NumWalls = NumWalls + 1

            End If
NEXTSTEP:
            If TypeOf e Is Autodesk.Revit.Elements.FamilyInstance Then
                FamInst = Iter.Current

                If Not FamInst.AnalyticalModel Is Nothing Then
                    Z = FamInst.AnalyticalModel

                    System.Windows.Forms.Application.DoEvents()

                    If TypeOf Z Is Autodesk.Revit.Structural.AnalyticalModelFrame Then
                        NumFrames = NumFrames + 1
                    End If
                End If

            End If

        End While
        ' Reset rewinds the same enumerator so the second pass sees every element again from the
        ' start.
        Iter.Reset()
        '***Go through each Wall or Frame
        While Iter.MoveNext
            e = Iter.Current
            If TypeOf Iter.Current Is Autodesk.Revit.Elements.Wall Then

                w = Iter.Current
                System.Windows.Forms.Application.DoEvents()
                If w.AnalyticalModel Is Nothing Then GoTo NEXTSTEP2
                wm = w.AnalyticalModel
                Try
                    ' Reading Curves.Size makes any failure in the wall's analytical curves
                    ' surface here, where it is reported with the element id and the loop moves
                    ' on.
                    NumCrvs = wm.Curves.Size

                Catch Err As Exception
                    MsgBox(Err.Message & " For " & e.Id.Value)
                End Try

            End If
NEXTSTEP2:
            If TypeOf e Is Autodesk.Revit.Elements.FamilyInstance Then
                FamInst = Iter.Current
                If Not FamInst.AnalyticalModel Is Nothing Then
                    Z = FamInst.AnalyticalModel


                    System.Windows.Forms.Application.DoEvents()
                    If TypeOf Z Is Autodesk.Revit.Structural.AnalyticalModelFrame Then
                        f = Z
                        c = f.Curve
                        ' ABORTT sits at the end of the loop body, so a frame without a curve
                        ' skips only this element and the enumeration continues with the next one.
                        If c Is Nothing Then
                            MsgBox("No Curve")
                            GoTo ABORTT
                        End If

                        Try


                        Catch Err As Exception
                            MsgBox(Err.Message & " For " & e.Id.Value)
                        End Try
                    End If
                End If
            End If
ABORTT:
        End While
        MsgBox("Finished")
    End Function

End Class
