Imports System.IO
Imports System.Text
Imports RevitIniFile
Imports Xunit

''' <summary>
''' xUnit creates a new instance for each test, so every test gets its own random temp folder and
''' its own Revit.ini path.
''' </summary>
Public Class RevitIniFileTests
    Private Const Dll As String = "/opt/addin/CydeRen.dll"
    Private ReadOnly Folder As String = Directory.CreateDirectory(Path.Combine(Path.GetTempPath(), Path.GetRandomFileName())).FullName
    Private ReadOnly Ini As String = Path.Combine(Folder, "Revit.ini")

    Private Sub WriteIni(ByVal ParamArray lines() As String)
        ' Written and read as UTF-16 through UnicodeEncoding, the encoding these tests expect
        ' ModifyRevitIniFile to read and write.
        File.WriteAllLines(Ini, lines, New UnicodeEncoding)
    End Sub

    Private Function ReadIni(Optional ByVal name As String = "Revit.ini") As String()
        Return File.ReadAllLines(Path.Combine(Folder, name), New UnicodeEncoding)
    End Function

    <Fact>
    Public Sub NewFileRegistersBothCommands()
        ' No file exists yet, so a new one starts with a [Revit.ini] line, and the section holds
        ' ECCount=2 plus four keys for each command, numbered 1 and 2.
        Assert.True(modRevitIniFile.ModifyRevitIniFile(Dll, Ini))
        Dim text = ReadIni()
        Assert.Equal("[Revit.ini]", text(0))
        Dim section = text.Skip(Array.IndexOf(text, "[ExternalCommands]") + 1).ToArray()
        Assert.Equal({"ECCount=2", "ECClassName1=CydeRen.ExportImportCommand", "ECName1=Send Model to ETABS...",
                      "ECDescription1=Export to ETABS...", "ECAssembly1=" & Dll, "ECClassName2=CydeRen.ExportEtabsCommand",
                      "ECName2=Update Model from ETABS...", "ECDescription2=Import from ETABS...", "ECAssembly2=" & Dll}, section)
    End Sub

    <Fact>
    Public Sub FileWithoutSectionKeepsItsLinesAndGetsTheSection()
        WriteIni("[Language]", "Select=ENU")
        Assert.True(modRevitIniFile.ModifyRevitIniFile(Dll, Ini))
        Dim text = ReadIni()
        ' Existing lines stay first and the section is appended. In text(8), the header is at 2,
        ' the count at 3, command 1 at 4 to 7, and then command 2 begins.
        Assert.Equal({"[Language]", "Select=ENU", "[ExternalCommands]", "ECCount=2"}, text.Take(4).ToArray())
        Assert.Equal("ECClassName2=CydeRen.ExportEtabsCommand", text(8))
    End Sub

    <Fact>
    Public Sub SectionHeaderOnTheLastLineGetsBothCommandsAndABackup()
        WriteIni("[Language]", "[ExternalCommands]")
        Assert.True(modRevitIniFile.ModifyRevitIniFile(Dll, Ini))
        ' Before a file that already exists is changed, its old text is kept as Revitold.ini in
        ' the same folder.
        Assert.Equal({"[Language]", "[ExternalCommands]"}, ReadIni("Revitold.ini"))
        Dim text = ReadIni()
        Assert.Equal({"[Language]", "[ExternalCommands]", "ECCount=2", "ECClassName1=CydeRen.ExportImportCommand"}, text.Take(4).ToArray())
        ' Two old lines, plus the count, plus four keys for each of two commands, give 11 lines.
        Assert.Equal(11, text.Length)
    End Sub

    <Fact>
    Public Sub ExistingSectionKeepsOtherCommandsAndIsNotAddedTwice()
        Dim original() As String = {"[Language]", "Select=ENU", "[ExternalCommands]", "ECCount=1", "ECClassName1=Other.Command",
                                    "ECName1=Other", "ECAssembly1=C:\Other.dll", "[Later]", "Key=1"}
        WriteIni(original)
        ' The first call uses an old path. The second call with Dll replaces those entries instead
        ' of adding more, so the result holds one pair numbered 2 and 3 after Other, ECCount 1 + 2
        ' = 3, and [Later] stays unchanged after the section.
        Assert.True(modRevitIniFile.ModifyRevitIniFile("/old/CydeRen.dll", Ini))
        Assert.Equal(original, ReadIni("Revitold.ini"))
        Assert.True(modRevitIniFile.ModifyRevitIniFile(Dll, Ini))
        Dim text = ReadIni()
        Assert.Equal({"[Language]", "Select=ENU", "[ExternalCommands]", "ECCount=3", "ECClassName1=Other.Command",
                      "ECName1=Other", "ECAssembly1=C:\Other.dll",
                      "ECClassName2=CydeRen.ExportImportCommand", "ECName2=Send Model to ETABS...",
                      "ECDescription2=Export to ETABS...", "ECAssembly2=" & Dll,
                      "ECClassName3=CydeRen.ExportEtabsCommand", "ECName3=Update Model from ETABS...",
                      "ECDescription3=Import from ETABS...", "ECAssembly3=" & Dll, "[Later]", "Key=1"}, text)
    End Sub

    <Fact>
    Public Sub ShortLibraryPathIsRefusedAndFileLeftAlone()
        WriteIni("[Language]")
        ' A bare file name with no folder returns False, and the file keeps its single line.
        Assert.False(modRevitIniFile.ModifyRevitIniFile("CydeRen.dll", Ini))
        Assert.Equal({"[Language]"}, ReadIni())
    End Sub
End Class
