Imports System.ComponentModel
Imports System.Configuration.Install

''' <summary>
''' Marks the class so installer tooling runs it when this assembly is installed.
''' </summary>
<RunInstallerAttribute(True)> _
Public Class Installer1
    Inherits System.Configuration.Install.Installer

    Public Sub New()
        MyBase.New()
        On Error Resume Next

        'This call is required by the Component Designer.
        InitializeComponent()

        'Add initialization code after the call to InitializeComponent

    End Sub

    'Installer overrides Dispose to clean up the component list.
    Protected Overloads Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing Then
            If Not (components Is Nothing) Then
                components.Dispose()
            End If
        End If
        MyBase.Dispose(disposing)
    End Sub

    'Required by the Component Designer
    Private components As System.ComponentModel.IContainer

    'NOTE: The following procedure is required by the Component Designer
    'It can be modified using the Component Designer.  Do not modify it
    'using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
    End Sub
    ''' <summary>
    ''' "assemblypath" holds the full path of this assembly; the form reads it through ETABSPath, so
    ''' it is set before ShowDialog. The modal dialog holds the install until it is closed.
    ''' </summary>
    Public Overrides Sub Install(ByVal stateSaver As System.Collections.IDictionary)
        MyBase.Install(stateSaver)
        ETABSPath = Context.Parameters("assemblypath")
        Dim newfrm As frmRevitIni
        newfrm = New frmRevitIni

        newfrm.ShowDialog()
        newfrm.Dispose()
    End Sub
End Class
