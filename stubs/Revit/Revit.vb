' Stand-in for Revit, the CAD host, which is not rebuilt. "Revit.exe <model file> [<command>]" opens a
' plain-text model (see ModelFile.vb) as the active document, reads [ExternalCommands] from the
' Revit.ini beside Revit.exe, and lists the commands, or runs the one asked for (by number or by
' name) and then lists the document's elements.
Imports System.IO
Imports Autodesk.Revit

Module Host
    <STAThread>
    Function Main(ByVal args() As String) As Integer
        If args.Length < 1 Then
            Console.WriteLine("Usage: Revit.exe <model file> [<command number or name>]")
            Return 1
        End If
        Dim app As New Application
        app.ActiveDocument = ModelFile.Open(args(0))

        Dim ini As String = Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "Revit.ini")
        Dim commands As Dictionary(Of String, String) = ReadExternalCommands(ini)
        Dim count As Integer = Val(Lookup(commands, "ECCount"))
        If args.Length < 2 Then
            For n As Integer = 1 To count
                Console.WriteLine(n & ": " & Lookup(commands, "ECName" & n))
            Next
            Return 0
        End If

        For n As Integer = 1 To count
            If args(1) = CStr(n) OrElse args(1) = Lookup(commands, "ECName" & n) Then
                Dim command As IExternalCommand = Reflection.Assembly.LoadFrom(Lookup(commands, "ECAssembly" & n)) _
                    .CreateInstance(Lookup(commands, "ECClassName" & n))
                Dim message As String = ""
                ' The set passed as elements is the active document's selection, so a command
                ' finds the selected elements in it; in Revit that argument comes to the command
                ' empty, for it to fill with elements to highlight when it fails.
                Dim result As IExternalCommand.Result = command.Execute(app, message, app.ActiveDocument.Selection.Elements)
                Console.WriteLine("Result: " & result.ToString() & "  Message: " & message)
                ListElements(app.ActiveDocument)
                Return 0
            End If
        Next
        Console.WriteLine("No command " & args(1) & " in " & ini)
        Return 1
    End Function

    Private Function Lookup(ByVal entries As Dictionary(Of String, String), ByVal key As String) As String
        Dim value As String = ""
        entries.TryGetValue(key, value)
        Return value
    End Function

    ''' <summary>The key=value lines of [ExternalCommands] in the UTF-16 Revit.ini.</summary>
    Private Function ReadExternalCommands(ByVal ini As String) As Dictionary(Of String, String)
        Dim entries As New Dictionary(Of String, String)
        If Not File.Exists(ini) Then Return entries
        Dim inSection As Boolean
        For Each line As String In File.ReadAllLines(ini, New System.Text.UnicodeEncoding)
            If line.Trim().StartsWith("[") Then
                inSection = (line.Trim().ToUpper() = "[EXTERNALCOMMANDS]")
            ElseIf inSection AndAlso line.Contains("=") Then
                entries(line.Substring(0, line.IndexOf("=")).Trim()) = line.Substring(line.IndexOf("=") + 1).Trim()
            End If
        Next
        Return entries
    End Function

    Private Function Text(ByVal p As Geometry.XYZ) As String
        Return "(" & p.xyz(0) & "," & p.xyz(1) & "," & p.xyz(2) & ")"
    End Function

    Private Sub ListElements(ByVal doc As Document)
        Dim items As IEnumerator = doc.Elements
        While items.MoveNext()
            Dim e As Element = items.Current
            Dim line As String = e.Id.Value & " " & e.GetType().Name & " """ & e.Name & """"
            If TypeOf e Is Elements.FamilyInstance Then
                Dim fi As Elements.FamilyInstance = e
                line &= " " & fi.Symbol.Family.Name & "/" & fi.Symbol.Name & " " & fi.StructuralType.ToString()
                Dim frame As Structural.AnalyticalModelFrame = TryCast(fi.AnalyticalModel, Structural.AnalyticalModelFrame)
                If frame IsNot Nothing AndAlso frame.Curve IsNot Nothing Then
                    line &= " " & Text(frame.Curve.StartPoint) & "-" & Text(frame.Curve.EndPoint)
                ElseIf fi.Location.xyz IsNot Nothing Then
                    line &= " " & Text(fi.Location)
                End If
            End If
            Console.WriteLine(line)
        End While
    End Sub
End Module
