''' <summary>
''' Form that collects the paths of the DLL and the executable, derives the INI path from the
''' executable path, and then hands both to ModifyRevitIniFile. The Load event fills the labels from
''' the shared ETABSPath value, and the two Edit buttons update the shared path variables from file
''' dialogs. The Start button checks these paths, calls the updater, shows the result and then
''' enables OK, which disposes the form.
''' </summary>
Public Class frmRevitIni

    Public Sub New()
        MyBase.New()

        'This call is required by the Windows Form Designer.
        InitializeComponent()

        'Add any initialization after the InitializeComponent() call

    End Sub

    Private Sub frmRevitIni_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        ' Centers the form on the primary screen: a 1920-pixel-wide screen and a 600-pixel form
        ' give Left = 660.
        Me.Left = (Screen.PrimaryScreen.Bounds.Width - Me.Width) / 2
        Me.Top = (Screen.PrimaryScreen.Bounds.Height - Me.Height) / 2

        Dim s1 As String = ""

        ' Replaces the last 16 characters of the stored path with the DLL file name, so a
        ' 30-character path keeps its first 14 characters. Otherwise the Edit button is shown so
        ' the user can pick the DLL.
        If ETABSPath <> "" And Len(ETABSPath) > 16 Then
            ETABSPath = Mid(ETABSPath, 1, Len(ETABSPath) - 16) & "CydeRen.dll"
            EtabsPathLabel.Text = "CydeRen File : " & Trim(ETABSPath)
        Else
            EtabsPathLabel.Text = "Revit File     : <Please specify Revit.EXE path>"
            btnEdit1.Visible = True
            EtabsPathLabel.Width = 440
        End If

        RevitPathLabel.Text = "Revit File     : <Please specify Revit.EXE path>"
    End Sub

    Private Sub btnEdit1_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnEdit1.Click
        Dim b1 As Boolean

        FileOpenDialog.DefaultExt = "dll"
        FileOpenDialog.Filter = "CydeRen.dll File (*.dll)|*.dll"
        FileOpenDialog.ShowDialog()

        If FileOpenDialog.FileNames.Length > 0 Then
            Dim s1 As String
            For Each s1 In FileOpenDialog.FileNames
                ' Matches the name suffix without regard to case. If several selected files match,
                ' the last one wins.
                If Strings.Right(UCase(s1), 11) = "CYDEREN.DLL" Then
                    b1 = True
                    ETABSPath = s1
                End If
            Next
        End If

        ' The path and label change only when a selected file matched, so a non-matching pick
        ' keeps the earlier path.
        If b1 Then
            EtabsPathLabel.Text = "CydeRen File : " & Trim(ETABSPath)
        End If
    End Sub

    Private Sub btnEdit2_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnEdit2.Click
        Dim b1 As Boolean

        FileOpenDialog.DefaultExt = "exe"
        FileOpenDialog.Filter = "Revit.exe File (*.exe)|*.exe"
        FileOpenDialog.ShowDialog()

        If FileOpenDialog.FileNames.Length > 0 Then
            Dim s1 As String
            For Each s1 In FileOpenDialog.FileNames
                If Strings.Right(UCase(s1), 9) = "REVIT.EXE" Then
                    b1 = True
                    RevitPath = s1
                    If Len(s1) > 3 Then
                        ' Swaps the trailing "exe" for "ini", so "C:\App\Revit.exe" becomes
                        ' "C:\App\Revit.ini".
                        RevitIniPath = Strings.Left(s1, Len(s1) - 3) & "ini"
                    End If
                End If
            Next
        End If

        If b1 Then
            RevitPathLabel.Text = "Revit File : " & Trim(RevitPath)
            RevitIniPathLabel.Text = "Revit INI File Path : " & Trim(RevitIniPath)
        End If
    End Sub

    Private Sub btnOK_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnOK.Click
        Dispose()
    End Sub

    Private Sub btnStart_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnStart.Click
        Dim b1 As Boolean = True
        Dim s1 As String
        ' The DLL check only adds a status line. A missing DLL does not stop the update.
        If ETABSPath <> "" Then
            If System.IO.File.Exists(ETABSPath) Then
                s1 &= "CydeRen.dll Exists ... OK. " & vbLf & vbCr
            End If
        End If
        ' The executable path must be set and the file must exist before the INI path is derived
        ' and written.
        If RevitPath = "" Then
            MsgBox("Please specify the Revit.exe path first.")
            Exit Sub
        Else
            If System.IO.File.Exists(RevitPath) Then
                s1 &= "Revit.exe Exists ... OK.  " & vbLf & vbCr
                If Len(RevitPath) > 3 Then
                    RevitIniPath = Mid(RevitPath, 1, Len(RevitPath) - 3) & "ini"
                Else
                    MsgBox("Please specify the Revit.exe path again.")
                    Exit Sub
                End If
            Else
                MsgBox("Please specify the Revit.exe path again.")
                Exit Sub
            End If
        End If

        ' The Boolean result of ModifyRevitIniFile chooses between the success and the error
        ' message.
        If ModifyRevitIniFile(ETABSPath, RevitIniPath) Then
            s1 &= "Revit.Ini file has been updated for ZenleLix products. Press 'OK' to continue."
        Else
            s1 &= "Error in writing Revit.Ini file. Please contact to ZENLELIX support for technical assistance."
        End If

        ResultTextBox.Text = s1

        ' Disabling Start stops the update from running a second time, and OK becomes the only way
        ' to close the form.
        btnStart.Enabled = False
        btnOK.Enabled = True
    End Sub
End Class
