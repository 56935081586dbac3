' Registers two external command classes, CydeRen.ExportImportCommand and
' CydeRen.ExportEtabsCommand, in a UTF-16 ini file, pointing both at a given DLL path.
' ModifyRevitIniFile is the entry point: ReadRevitIniFile loads the file into a 1-based line array
' and finds where the [ExternalCommands] section starts and ends. ModifyExistingRevitIniFile then
' rewrites the file around a block built by MakeExternalCommandBlock, or WriteNewRevitIniFile
' creates a default file when none exists. The other helpers find the program-files drive, search
' a directory tree for a file and read a registry value. Installer1.Install stores the
' assemblypath parameter in ETABSPath before it shows frmRevitIni.
Option Strict Off
Option Explicit On

Imports Microsoft.Win32
Imports System.IO

Module modRevitIniFile
    ''' <summary>
    ''' Holds one command's four entries, each kept as a complete "key=value" line ready to write
    ''' back, not as a bare value.
    ''' </summary>
    Private Structure rvtINIExternalCommand
        Dim ECClassName As String
        Dim ECName As String
        Dim ECDiscription As String
        Dim ECAssembly As String
    End Structure
    Private Structure CsidlInfoType
        Dim Value As Long
        Dim Name As String
        Dim Description As String
        Dim Path As String
    End Structure

    ''' <summary>
    ''' Searches the directory tree under lpRoot for a file named lpInPath and writes the full path
    ''' it finds into the caller's lpOutPath buffer, which must be pre-sized.
    ''' </summary>
    Private Declare Function SearchTreeForFile Lib "ImageHlp.dll" (ByVal lpRoot _
            As String, ByVal lpInPath As String, ByVal lpOutPath As String) As Boolean

    ''' <summary>
    ''' Fills pszPath with the path of the shell folder whose identifier is csidl; the ANSI alias
    ''' matches the fixed-length String buffers passed here.
    ''' </summary>
    Private Declare Function SHGetSpecialFolderPath Lib "shell32.dll" _
        Alias "SHGetSpecialFolderPathA" _
        (ByVal hwnd As Int32, ByVal pszPath As String, _
        ByVal csidl As Int32, ByVal fCreate As Int32) As Boolean

    ''' <summary>
    ''' Buffer length for the path strings filled by the native calls above.
    ''' </summary>
    Private Const MAX_PATH As Integer = 260

    ''' <summary>
    ''' Shell folder identifiers accepted by SHGetSpecialFolderPath; GetSpecialFolderPath passes
    ''' CSIDL_PROGRAM_FILES.
    ''' </summary>
    Private Const CSIDL_ADMINTOOLS As Integer = &H30
    Private Const CSIDL_ALTSTARTUP As Integer = &H1D
    Private Const CSIDL_APPDATA As Integer = &H1A
    Private Const CSIDL_BITBUCKET As Integer = &HA
    Private Const CSIDL_COMMON_ADMINTOOLS As Integer = &H2F
    Private Const CSIDL_COMMON_ALTSTARTUP As Integer = &H1E
    Private Const CSIDL_COMMON_APPDATA As Integer = &H23
    Private Const CSIDL_COMMON_DESKTOPDIRECTORY As Integer = &H19
    Private Const CSIDL_COMMON_DOCUMENTS As Integer = &H2E
    Private Const CSIDL_COMMON_FAVORITES As Integer = &H1F
    Private Const CSIDL_COMMON_PROGRAMS As Integer = &H17
    Private Const CSIDL_COMMON_STARTMENU As Integer = &H16
    Private Const CSIDL_COMMON_STARTUP As Integer = &H18
    Private Const CSIDL_COMMON_TEMPLATES As Integer = &H2D
    Private Const CSIDL_CONTROLS As Integer = &H3
    Private Const CSIDL_COOKIES As Integer = &H21
    Private Const CSIDL_DESKTOP As Integer = &H0
    Private Const CSIDL_DESKTOPDIRECTORY As Integer = &H10
    Private Const CSIDL_DRIVES As Integer = &H11
    Private Const CSIDL_FAVORITES As Integer = &H6
    Private Const CSIDL_FONTS As Integer = &H14
    Private Const CSIDL_HISTORY As Integer = &H22
    Private Const CSIDL_INTERNET As Integer = &H1
    Private Const CSIDL_INTERNET_CACHE As Integer = &H20
    Private Const CSIDL_LOCAL_APPDATA As Integer = &H1C
    Private Const CSIDL_MYMUSIC As Integer = &HD
    Private Const CSIDL_MYPICTURES As Integer = &H27
    Private Const CSIDL_NETHOOD As Integer = &H13
    Private Const CSIDL_NETWORK As Integer = &H12
    Private Const CSIDL_PERSONAL As Integer = &H5
    Private Const CSIDL_PRINTERS As Integer = &H4
    Private Const CSIDL_PRINTHOOD As Integer = &H1B
    Private Const CSIDL_PROFILE As Integer = &H28
    Private Const CSIDL_PROGRAM_FILES As Integer = &H26
    Private Const CSIDL_PROGRAM_FILES_COMMON As Integer = &H2B
    Private Const CSIDL_PROGRAMS As Integer = &H2
    Private Const CSIDL_RECENT As Integer = &H8
    Private Const CSIDL_SENDTO As Integer = &H9
    Private Const CSIDL_STARTMENU As Integer = &HB
    Private Const CSIDL_STARTUP As Integer = &H7
    Private Const CSIDL_SYSTEM As Integer = &H25
    Private Const CSIDL_TEMPLATES As Integer = &H15
    Private Const CSIDL_WINDOWS As Integer = &H24

    Private m_CsidlInfo() As CsidlInfoType
    Private m_NumCsidlInfo As Integer

    ''' <summary>
    ''' Installer1.Install assigns this from the installer's assemblypath parameter before it shows
    ''' the form.
    ''' </summary>
    Public ETABSPath As String
    Public RevitPath As String
    Public RevitIniPath As String

    ''' <summary>
    ''' Asks the shell for the program-files folder and returns the buffer cut at its first null
    ''' character, or "???" when the call fails.
    ''' </summary>
    Private Function GetSpecialFolderPath(ByVal frm As Form, _
    ByVal folder_number As Long) As String
        Dim sFullPath As String

        ' The native call writes into this space-filled string, so it must already be MAX_PATH
        ' long.
        sFullPath = Space$(MAX_PATH)
        If SHGetSpecialFolderPath(0, sFullPath, CSIDL_PROGRAM_FILES, 0) Then
            GetSpecialFolderPath = _
                Left$(sFullPath, InStr(sFullPath, vbNullChar))
        Else
            GetSpecialFolderPath = "???"
        End If
    End Function

    ''' <summary>
    ''' Returns the first three characters of the program-files path, so "C:\Program Files" gives
    ''' "C:\". A path of three characters or fewer, including "???", gives "".
    ''' </summary>
    Public Function GetDriveName(ByVal frm As Form) As String
        Dim sFullPath As String

        sFullPath = GetSpecialFolderPath(frm, CSIDL_PROGRAM_FILES)

        If Len(sFullPath) > 3 Then
            GetDriveName = Left(sFullPath, 3)
        Else
            GetDriveName = ""
        End If
    End Function

    ''' <summary>
    ''' Wraps LocateFile for a UI caller. On failure it shows a message box and leaves Path
    ''' unchanged. Path is set only when the file is found.
    ''' </summary>
    Public Function GetFilePath(ByVal DriveName As String, ByVal FileName As String, ByRef Path As String) As Boolean
        Dim TempPath As String

        TempPath = LocateFile(FileName, DriveName)
        If TempPath = "" Then
            GetFilePath = False
            MsgBox(FileName & " not found!")
        Else
            GetFilePath = True
            Path = TempPath
        End If

    End Function

    ''' <summary>
    ''' Returns the full path of the first match for strFilename under strRootPath, or "" when the
    ''' search fails. Under Option Strict Off the Boolean result becomes -1 or 0, so any nonzero
    ''' status means found.
    ''' </summary>
    Public Function LocateFile(ByVal strFilename As String, ByVal strRootPath As String) As String
        Dim lngStatus As Long
        Dim strReturnPath As String
        Dim strBuffer As String

        strReturnPath = ""

        strBuffer = Space(MAX_PATH)
        lngStatus = SearchTreeForFile(strRootPath, strFilename, strBuffer)

        If lngStatus <> 0 Then
            If InStr(strBuffer, vbNullChar) > 0 Then
                ' Takes the text before the native null terminator, dropping it and the trailing
                ' padding spaces.
                strReturnPath = Left(strBuffer, InStr(strBuffer, vbNullChar) - 1)
            End If
        End If
        LocateFile = strReturnPath
    End Function

    ''' <summary>
    ''' Returns True after the file has been updated or created, and False when the DLL path is too
    ''' short or any step raises an error.
    ''' </summary>
    Public Function ModifyRevitIniFile(ByVal EtabsFilePath As String, _
        ByVal RevitFileName As String) As Boolean
        Dim start As Long
        Dim last As Long
        Dim Tot As Long
        Dim startFound As Boolean
        Dim endFound As Boolean
        Dim textlist() As String
        Dim ETABSDLLName As String

        On Error GoTo BadPath
        ' The path must be longer than the bare DLL name (11 characters), so an empty string or
        ' the name alone is refused before any file is touched.
        If Len(EtabsFilePath) > Len("CydeRen.dll") Then
            ETABSDLLName = EtabsFilePath
        Else
            ModifyRevitIniFile = False
            Exit Function
        End If

        Dim ret As Boolean
        ' Fills Tot, textlist and the section bounds by reference. These values are passed on
        ' unchanged to ModifyExistingRevitIniFile.
        ret = ReadRevitIniFile(RevitFileName, Tot, textlist, start, startFound, last, endFound)

        If ret = True Then
            Call ModifyExistingRevitIniFile(RevitFileName, Tot, textlist, start, startFound, last, endFound, ETABSDLLName)
        Else
            Call WriteNewRevitIniFile(RevitFileName, ETABSDLLName)
        End If

        ModifyRevitIniFile = True
        Exit Function

' Any runtime error in the read or either write lands here and is reported only as False.
BadPath:
        ModifyRevitIniFile = False
    End Function

    ''' <summary>
    ''' Reads one value from a subkey of the chosen hive and returns it as a string. ErrInfo
    ''' receives the exception message, or a fixed message when nothing was read.
    ''' </summary>
    Public Function RegValue( _
        ByVal Hive As RegistryHive, ByVal Key As String, _
        ByVal ValueName As String, _
        Optional ByRef ErrInfo As String = "") As String
        Dim rkHive As Microsoft.Win32.RegistryKey
        Dim rkSubKey As Microsoft.Win32.RegistryKey
        Dim Value As String
        Dim SubKeys(3), Values(3) As String

        ' Maps the enum to the matching static root key, because OpenSubKey needs a RegistryKey
        ' rather than a hive value.
        Select Case Hive
            Case RegistryHive.ClassesRoot
                rkHive = Registry.ClassesRoot
            Case RegistryHive.CurrentConfig
                rkHive = Registry.CurrentConfig
            Case RegistryHive.CurrentUser
                rkHive = Registry.CurrentUser
            Case RegistryHive.DynData
                rkHive = Registry.DynData
            Case RegistryHive.LocalMachine
                rkHive = Registry.LocalMachine
            Case RegistryHive.PerformanceData
                rkHive = Registry.PerformanceData
            Case RegistryHive.Users
                rkHive = Registry.Users
        End Select

        Try
            ' OpenSubKey with only a name opens the key read-only and returns Nothing when the key
            ' does not exist. Value then stays Nothing.
            rkSubKey = rkHive.OpenSubKey(Key)
            If Not rkSubKey Is Nothing Then
                Value = rkSubKey.GetValue(ValueName)
                SubKeys = rkSubKey.GetSubKeyNames
                Values = rkSubKey.GetValueNames
            End If
        Catch ex As Exception
            ErrInfo = ex.Message
        Finally
            If Not rkSubKey Is Nothing Then rkSubKey.Close()
            ' In VB, Nothing compares equal to "", so a missing key or value also sets this
            ' message unless an exception message is already there.
            If ErrInfo = "" And Value = "" Then
                ErrInfo = "No value found for requested registry key"
            End If
        End Try
        Return Value
    End Function

    ''' <summary>
    ''' Returns False without touching the ByRef arguments when the file does not exist. Otherwise
    ''' textList(1..Tot) holds the lines, and index 0 is unused.
    ''' </summary>
    Private Function ReadRevitIniFile(ByVal RevitFilename As String, ByRef Tot As Long, ByRef textList() As String, ByRef start As Long, ByRef startFind As Boolean, ByRef last As Long, ByRef endFind As Boolean) As Boolean
        Dim i As Long
        Dim sr As StreamReader


        If System.IO.File.Exists(RevitFilename) Then
            ReadRevitIniFile = True
            ' Uses the same UTF-16 encoding the writers use, so a file read and rewritten keeps
            ' its encoding.
            sr = New StreamReader(RevitFilename, New System.Text.UnicodeEncoding)
            Tot = 0
            Do While sr.Peek() <> -1
                Tot = Tot + 1
                ReDim Preserve textList(Tot)
                textList(Tot) = sr.ReadLine()
            Loop
            sr.Close()

            For i = 1 To Tot
                ' Matches the header case-insensitively and ignores surrounding spaces. If the
                ' header occurs twice, start ends at the later one.
                If Trim(UCase(textList(i))) = (UCase("[ExternalCommands]")) Then
                    start = i
                    startFind = True
                End If
                ' After the header, the first line longer than one character that starts with "["
                ' is the next section. Its index, not the line before it, goes into last.
                If startFind = True And Not start = i Then
                    If Len(textList(i)) > 1 Then
                        If Left(textList(i), 1) = "[" Then
                            last = i
                            endFind = True
                            Exit For
                        End If
                    End If
                End If
            Next i
            ' When the section runs to the end of the file, the loop leaves i at Tot+1. For
            ' example, with Tot=10, last=11, so the copy of trailing lines writes nothing.
            If endFind = False And startFind = True Then
                last = i
                endFind = True
            End If
        Else
            ReadRevitIniFile = False
        End If
    End Function

    ''' <summary>
    ''' Rewrites the file from the lines already held in memory, then writes those original lines to
    ''' a sibling file as a copy.
    ''' </summary>
    Private Function ModifyExistingRevitIniFile(ByVal RevitFilename As String, ByRef Tot As Long, ByRef textList() As String, ByRef start As Long, ByRef startFind As Boolean, ByRef last As Long, ByRef endFind As Boolean, ByVal ETABSDLLName As String) As Boolean
        Dim i As Long
        Dim sw As StreamWriter
        Dim newFilename As String

        ' Opening with append False empties the file at once, so every line written afterwards
        ' must come from textList.
        sw = New StreamWriter(Trim(RevitFilename), False, New System.Text.UnicodeEncoding)
        Try
            ' With no existing section, the whole file is copied unchanged and a fresh two-command
            ' section is added at its end.
            If startFind = False Then
                For i = 1 To Tot
                    sw.WriteLine(textList(i))
                Next

                sw.WriteLine("[ExternalCommands]")
                sw.WriteLine("ECCount=2")
                sw.WriteLine("ECClassName1=CydeRen.ExportImportCommand")
                sw.WriteLine("ECName1=Send Model to ETABS...")
                sw.WriteLine("ECDescription1=Export to ETABS...")
                sw.WriteLine("ECAssembly1=" & ETABSDLLName)
                sw.WriteLine("ECClassName2=CydeRen.ExportEtabsCommand")
                sw.WriteLine("ECName2=Update Model from ETABS...")
                sw.WriteLine("ECDescription2=Import from ETABS...")
                sw.WriteLine("ECAssembly2=" & ETABSDLLName)
                sw.Close()
                Exit Function
            End If

            Dim outText() As String
            Dim totOutText As Long

            ' Copies only the lines before the header. The header line itself is written again
            ' below.
            For i = 1 To start - 1
                sw.WriteLine(textList(i))
            Next
            If MakeExternalCommandBlock(Tot, textList, start, last, ETABSDLLName, totOutText, outText) = True Then
                sw.WriteLine("[ExternalCommands]")
                For i = 1 To totOutText
                    sw.WriteLine(outText(i))
                Next
            Else
                sw.WriteLine("[ExternalCommands]")
                sw.WriteLine("ECCount=2")
                sw.WriteLine("ECClassName1=CydeRen.ExportImportCommand")
                sw.WriteLine("ECName1=Send Model to ETABS...")
                sw.WriteLine("ECDescription1=Export to ETABS...")
                sw.WriteLine("ECAssembly1=" & ETABSDLLName)
                sw.WriteLine("ECClassName2=CydeRen.ExportEtabsCommand")
                sw.WriteLine("ECName2=Update Model from ETABS...")
                sw.WriteLine("ECDescription2=Import from ETABS...")
                sw.WriteLine("ECAssembly2=" & ETABSDLLName)
            End If

            ' last points at the next section header (or past the end), so this copies that header
            ' and everything after it.
            For i = last To Tot
                sw.WriteLine(textList(i))
            Next
        Finally
            ' Closed on an error too, so the file is not left open.
            sw.Close()
        End Try

        Dim line As StreamWriter


        ' Builds the copy name by replacing the last four characters, so "Revit.ini" becomes
        ' "Revitold.ini". It holds the file's contents as they were before the rewrite.
        If Len(RevitFilename) > 4 Then
            newFilename = Left(RevitFilename, Len(RevitFilename) - 4) & "old.ini"
            line = New StreamWriter(Trim(newFilename), False, New System.Text.UnicodeEncoding)

            For i = 1 To Tot
                line.WriteLine(textList(i))
            Next i
            line.Close()
        End If

    End Function

    ''' <summary>
    ''' Builds the lines that follow the header in outText(1..totOutText). Slot 1 is reserved for
    ''' the ECCount line, which is filled last. Existing commands keep their numbers, and the two
    ''' classes are added only when absent.
    ''' </summary>
    Private Function MakeExternalCommandBlock(ByVal tot As Long, _
ByVal textlist() As String, ByVal start As Long, ByVal last As Long, _
            ByVal ETABSDLLname As String, ByRef totOutText As Long, ByRef outText() As String) As Boolean

        Dim temp As String
        Dim i As Long
        Dim ECStr As String
        Dim chk1 As Boolean
        Dim chk2 As Boolean
        Dim j As Integer
        Dim NumECs As Long

        Dim tmpECClassName As String
        Dim tmpECName As String
        Dim tmpECDiscription As String
        Dim tmpECAssembly As String
        Dim rvtECInfo() As rvtINIExternalCommand

        Dim ECClassNameStr As String
        Dim ECNameStr As String
        Dim ECDiscriptionStr As String
        Dim ECAssemblyStr As String

        ' ECCount is read only from the line right after the header; if it is elsewhere, not
        ' numeric or the header is the file's last line, NumECs is 0, no existing command is kept,
        ' and both commands become 1 and 2.
        If start < tot Then NumECs = Val(GetStringValue(textlist(start + 1), "ECCount"))
        totOutText = 0
        ReDim outText(totOutText)
        ' With NumECs at 0 the array is never allocated, but the loops over 1..NumECs then do not
        ' run.
        If NumECs > 0 Then ReDim rvtECInfo(NumECs)


        For i = 1 To NumECs
            ECClassNameStr = "ECClassName" & Trim(Str(i))
            ' The search covers start+2 to last-1, skipping the header and the count line and
            ' staying inside the section. The first line matching the key wins.
            For j = start + 2 To last - 1

                tmpECClassName = GetStringValue(textlist(j), ECClassNameStr)
                If tmpECClassName <> "" Then
                    rvtECInfo(i).ECClassName = ECClassNameStr & "=" & Trim(tmpECClassName)
                    Exit For
                End If
            Next j
            ECNameStr = "ECName" & Trim(Str(i))
            For j = start + 2 To last - 1

                tmpECName = GetStringValue(textlist(j), ECNameStr)
                If tmpECName <> "" Then
                    rvtECInfo(i).ECName = ECNameStr & "=" & Trim(tmpECName)
                    Exit For
                End If
            Next j
            ECDiscriptionStr = "ECDescription" & Trim(Str(i))
            For j = start + 2 To last - 1

                tmpECDiscription = GetStringValue(textlist(j), ECDiscriptionStr)
                If tmpECDiscription <> "" Then
                    rvtECInfo(i).ECDiscription = ECDiscriptionStr & "=" & Trim(tmpECDiscription)
                    Exit For
                End If
            Next j
            ECAssemblyStr = "ECAssembly" & Trim(Str(i))
            For j = start + 2 To last - 1

                tmpECAssembly = GetStringValue(textlist(j), ECAssemblyStr)
                If tmpECAssembly <> "" Then
                    rvtECInfo(i).ECAssembly = ECAssemblyStr & "=" & Trim(tmpECAssembly)
                    Exit For
                End If
            Next j
        Next i

        ' Restarts outText with one empty slot, kept for the ECCount line written at the end.
        totOutText = totOutText + 1
        ReDim outText(totOutText)
        For i = 1 To NumECs
            j = i
            ECStr = "ECClassName" & Trim(Str(i))
            ' Recovers the bare class name from the stored "key=value" line so it can be compared
            ' with the two known classes.
            temp = GetStringValue(rvtECInfo(j).ECClassName, ECStr)
            If Trim(temp) = "CydeRen.ExportImportCommand" Then
                chk1 = True
                ' An existing entry for this class keeps its number but has its assembly line
                ' replaced with the new DLL path.
                rvtECInfo(j).ECAssembly = "ECAssembly" & Trim(Str(i)) & "=" & ETABSDLLname
            End If
            If Trim(temp) = "CydeRen.ExportEtabsCommand" Then
                chk2 = True
                rvtECInfo(j).ECAssembly = "ECAssembly" & Trim(Str(i)) & "=" & ETABSDLLname
            End If
            ' A field that was not found stays empty and is left out, so a command with missing
            ' entries is written back with fewer than four lines.
            If rvtECInfo(j).ECClassName <> "" Then
                totOutText = totOutText + 1
                ReDim Preserve outText(totOutText)
                outText(totOutText) = rvtECInfo(j).ECClassName
            End If
            If rvtECInfo(j).ECName <> "" Then
                totOutText = totOutText + 1
                ReDim Preserve outText(totOutText)
                outText(totOutText) = rvtECInfo(j).ECName
            End If
            If rvtECInfo(j).ECDiscription <> "" Then
                totOutText = totOutText + 1
                ReDim Preserve outText(totOutText)
                outText(totOutText) = rvtECInfo(j).ECDiscription
            End If
            If rvtECInfo(j).ECAssembly <> "" Then
                totOutText = totOutText + 1
                ReDim Preserve outText(totOutText)
                outText(totOutText) = rvtECInfo(j).ECAssembly
            End If


        Next i
        ' Missing classes are appended after the existing ones with the next numbers. Example:
        ' ECCount=3 with neither present gives ExportImportCommand as 4, ExportEtabsCommand as 5 and ECCount=5.
        If chk1 = False Then
            NumECs = NumECs + 1
            totOutText = totOutText + 4
            ReDim Preserve outText(totOutText)
            outText(totOutText - 3) = "ECClassName" & Trim(Str(NumECs)) & "=CydeRen.ExportImportCommand"
            outText(totOutText - 2) = "ECName" & Trim(Str(NumECs)) & "=Send Model to ETABS..."
            outText(totOutText - 1) = "ECDescription" & Trim(Str(NumECs)) & "=Export to ETABS..."
            outText(totOutText) = "ECAssembly" & Trim(Str(NumECs)) & "=" & ETABSDLLname
        End If
        If chk2 = False Then
            NumECs = NumECs + 1
            totOutText = totOutText + 4
            ReDim Preserve outText(totOutText)
            outText(totOutText - 3) = "ECClassName" & Trim(Str(NumECs)) & "=CydeRen.ExportEtabsCommand"
            outText(totOutText - 2) = "ECName" & Trim(Str(NumECs)) & "=Update Model from ETABS..."
            outText(totOutText - 1) = "ECDescription" & Trim(Str(NumECs)) & "=Import from ETABS..."
            outText(totOutText) = "ECAssembly" & Trim(Str(NumECs)) & "=" & ETABSDLLname
        End If
        ' Example: ECCount=2, with command 1 being ExportImportCommand and command 2 another
        ' class. Command 1 gets the new assembly, ExportEtabsCommand is appended as 3, totOutText
        ' reaches 13 and this line becomes ECCount=3.
        outText(1) = "ECCount=" & Trim(Str(NumECs))
        MakeExternalCommandBlock = True
    End Function
    ''' <summary>
    ''' Returns the text after the first "=" when InString occurs anywhere in MainString. It returns
    ''' "" for an empty line, no match, no "=" or nothing after it. For example, "ECCount=2" with
    ''' "ECCount" gives "2". The match is case-sensitive.
    ''' </summary>
    Private Function GetStringValue(ByVal MainString As String, ByVal InString As String) As String
        Dim CharLen As Integer
        Dim OutPos As Integer
        Dim EqualPos As Integer
        Dim outS As String

        CharLen = Len(MainString)
        If CharLen = 0 Then
            Exit Function
        End If

        OutPos = InStr(1, MainString, InString)

        If OutPos > 0 Then
            ' The value split uses the first "=" in the whole line, not the position of the match,
            ' so a value that itself contains "=" is kept whole.
            EqualPos = InStr(1, MainString, "=")
            If EqualPos <> 0 Then
                If CharLen > EqualPos Then
                    outS = Mid(MainString, EqualPos + 1, CharLen - EqualPos)
                End If
            End If
        End If
        GetStringValue = outS
    End Function
    ''' <summary>
    ''' Creates or overwrites the file with a default set of sections, followed by the same
    ''' two-command block used elsewhere, in UTF-16 like the other writers.
    ''' </summary>
    Private Function WriteNewRevitIniFile(ByVal RevitFilename As String, ByVal EtabsDLLName As String)
        Dim sw As StreamWriter

        sw = New StreamWriter(Trim(RevitFilename), False, New System.Text.UnicodeEncoding)

        sw.WriteLine("[Revit.ini]")
        sw.WriteLine("[DesignPane]")
        sw.WriteLine("Basics=1")
        sw.WriteLine("View=1")
        sw.WriteLine("Modeling=0")
        sw.WriteLine("Drafting=1")
        sw.WriteLine("Rendering=0")
        sw.WriteLine("Site=1")
        sw.WriteLine("Massing=0")
        sw.WriteLine("AreaAnalysis=0")
        sw.WriteLine("Structural=1")
        sw.WriteLine("Construction=0")
        sw.WriteLine("Mechanical=0")
        sw.WriteLine("Electrical=0")
        sw.WriteLine("[Language]")
        sw.WriteLine("Select=ENU")
        sw.WriteLine("[Applications]")
        sw.WriteLine("Structural=1")
        sw.WriteLine("[ExternalCommands]")
        sw.WriteLine("ECCount=2")
        sw.WriteLine("ECClassName1=CydeRen.ExportImportCommand")
        sw.WriteLine("ECName1=Send Model to ETABS...")
        sw.WriteLine("ECDescription1=Export to ETABS...")
        sw.WriteLine("ECAssembly1=" & EtabsDLLName)
        sw.WriteLine("ECClassName2=CydeRen.ExportEtabsCommand")
        sw.WriteLine("ECName2=Update Model from ETABS...")
        sw.WriteLine("ECDescription2=Import from ETABS...")
        sw.WriteLine("ECAssembly2=" & EtabsDLLName)
        sw.Close()

    End Function
End Module
