''' <summary>
''' Holds a log path and an ini path, each set by its own setup call and resolved against the
''' current directory, which must run before the path is used. getLocalData returns the text after
''' the first "key=" line inside the named section, or an empty string when there is none. For
''' example, key DBNAME in section LOCAL of "[LOCAL]", "DBNAME=Data Source=main.db" gives "Data
''' Source=main.db". WriteErrorLog appends a timestamped line, prefixed with class and procedure
''' when a class name is given.
''' </summary>
Public Module modCommon
    Dim logFile As String
    Dim iniFile As String

    Public Sub InitApplicationPrep(ByVal prdname As String)
        logFile = Path.GetFullPath(prdname & ".log")
    End Sub

    Public Sub initializeConnectionObject(ByVal prdname As String)
        iniFile = Path.GetFullPath(prdname & ".ini")
    End Sub

    Public Function getLocalData(ByVal key As String, ByVal section As String) As String
        Dim inSection As Boolean
        For Each line As String In File.ReadAllLines(iniFile)
            If line.StartsWith("[") Then inSection = line.Trim() = "[" & section & "]"
            If inSection AndAlso line.StartsWith(key & "=") Then Return line.Substring(key.Length + 1)
        Next
        Return ""
    End Function

    Public Sub WriteErrorLog(ByVal msg As String, ByVal option1 As Boolean, ByVal className As String, ByVal procName As String, ByVal option2 As Boolean)
        If className <> "" Then msg = className & "." & procName & ": " & msg
        File.AppendAllText(logFile, Now.ToString("s") & " " & msg & vbLf)
    End Sub
End Module
