' Stand-in for ETABS, the structural analysis program, which is not rebuilt. "ETABS.exe -R<file>"
' takes the exchange file the add-in wrote and hands it back as it came: the analysis itself is
' not done.
Module ETABS
    Function Main(ByVal args() As String) As Integer
        Dim exchangeFile As String = ""
        For Each arg As String In args
            If arg.StartsWith("-R") Then exchangeFile = arg.Substring(2)
        Next
        If exchangeFile = "" Then
            Console.WriteLine("ETABS: no exchange file given (-R<file>)")
            Return 1
        End If
        If Not System.IO.File.Exists(exchangeFile) Then
            Console.WriteLine("ETABS: exchange file not found: " & exchangeFile)
            Return 1
        End If
        Console.WriteLine("ETABS: " & exchangeFile & " (" & New System.IO.FileInfo(exchangeFile).Length & " bytes) returned as it came")
        Return 0
    End Function
End Module
