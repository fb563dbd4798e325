''' <summary>
''' Runs SQL through one connection that every call shares: getCommand binds the query, the timeout
''' and any parameters to it, and opens it only if it is not already open. GetDataTable uses a
''' 30-second timeout and closes the connection in every case. On any error it writes the message to
''' the log and returns Nothing. ExecuteQry and GetValueFromTbl let errors propagate and close the
''' connection only when asked, so later calls reuse it until one of them closes it.
''' </summary>
Public Class classConnection
    Dim cn As SqlConnection

    Public Sub New(ByVal conStr As String)
        cn = New SqlConnection(conStr)
    End Sub

    Private Function getCommand(ByVal qry As String, ByVal params() As SqlParameter, ByVal timeout As Integer) As SqlCommand
        Dim cmd As New SqlCommand(qry, cn)
        cmd.CommandTimeout = timeout
        If params IsNot Nothing Then Array.ForEach(params, Sub(p) cmd.Parameters.Add(p))
        If cn.State <> ConnectionState.Open Then cn.Open()
        Return cmd
    End Function

    Public Function GetDataTable(ByVal qry As String, ByVal params() As SqlParameter) As DataTable
        Dim dt As New DataTable
        Try
            dt.Load(getCommand(qry, params, 30).ExecuteReader())
            Return dt
        Catch ex As Exception
            WriteErrorLog(ex.Message, False, "classConnection", "GetDataTable", False)
            Return Nothing
        Finally
            cn.Close()
        End Try
    End Function

    Public Sub ExecuteQry(ByVal qry As String, ByVal closeConnection As Boolean, ByVal params() As SqlParameter, ByVal timeout As Integer)
        getCommand(qry, params, timeout).ExecuteNonQuery()
        If closeConnection Then cn.Close()
    End Sub

    Public Function GetValueFromTbl(ByVal qry As String, ByVal closeConnection As Boolean, ByVal params() As SqlParameter, ByVal timeout As Integer) As Object
        GetValueFromTbl = getCommand(qry, params, timeout).ExecuteScalar()
        If closeConnection Then cn.Close()
    End Function

End Class
