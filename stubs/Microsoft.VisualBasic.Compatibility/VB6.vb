' Stand-in for the VB6 compatibility library (Microsoft.VisualBasic.Compatibility.VB6), which can't
' be had here: only the members that CydeRen's files call.
Imports System.ComponentModel
Imports System.Windows.Forms

Namespace Microsoft.VisualBasic.Compatibility.VB6

    Public Module Support
        Private Const TwipsPerInch As Double = 1440

        ''' <summary>The folder of the assembly that calls it, without a trailing separator.</summary>
        <System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.NoInlining)>
        Public Function GetPath() As String
            Return System.IO.Path.GetDirectoryName(System.Reflection.Assembly.GetCallingAssembly().Location)
        End Function

        ''' <summary>A copy of the array (its elements copied as values are), or Nothing for Nothing.</summary>
        Public Function CopyArray(ByVal source As Array) As Array
            If source Is Nothing Then Return Nothing
            Return CType(source.Clone(), Array)
        End Function

        Private Function ScreenDpi(ByVal horizontal As Boolean) As Double
            Using g As System.Drawing.Graphics = System.Drawing.Graphics.FromHwnd(IntPtr.Zero)
                Return If(horizontal, g.DpiX, g.DpiY)
            End Using
        End Function

        Public Function PixelsToTwipsX(ByVal pixels As Double) As Double
            Return pixels * TwipsPerInch / ScreenDpi(True)
        End Function

        Public Function PixelsToTwipsY(ByVal pixels As Double) As Double
            Return pixels * TwipsPerInch / ScreenDpi(False)
        End Function

        Public Function TwipsToPixelsX(ByVal twips As Double) As Double
            Return twips * ScreenDpi(True) / TwipsPerInch
        End Function

        Public Function TwipsToPixelsY(ByVal twips As Double) As Double
            Return twips * ScreenDpi(False) / TwipsPerInch
        End Function
    End Module

    ''' <summary>A control array of menu items: each item kept at its index.</summary>
    Public Class MenuItemArray
        Inherits Component
        Implements ISupportInitialize

        Private ReadOnly items As New Dictionary(Of Short, MenuItem)

        Public Sub New(ByVal container As IContainer)
            container.Add(Me)
        End Sub

        Public Sub SetIndex(ByVal item As MenuItem, ByVal index As Short)
            items(index) = item
        End Sub

        Public Sub BeginInit() Implements ISupportInitialize.BeginInit
        End Sub

        Public Sub EndInit() Implements ISupportInitialize.EndInit
        End Sub
    End Class

End Namespace
