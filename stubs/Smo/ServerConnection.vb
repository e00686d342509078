' Stand-in for SQL Server Management Objects (SMO), Microsoft.SqlServer.Management.Common:
' the members that 008_WeldaTec calls. The served SMO package needs Microsoft.Data.SqlClient,
' which fails under Mono; this one does its work with T-SQL over System.Data.SqlClient.
Imports System.Collections.Specialized
Imports System.Data.SqlClient
Imports System.Text.RegularExpressions

Namespace Global.Microsoft.SqlServer.Management.Common

    Public Enum SqlExecutionModes
        ExecuteSql = 1
        CaptureSql = 2
        ExecuteAndCaptureSql = 3
    End Enum

    Public Enum DatabaseEngineType
        Unknown = 0
        Standalone = 1
        SqlAzureDatabase = 2
    End Enum

    ''' <summary>
    ''' A connection to a server, wrapping the SqlConnection it is given.
    ''' </summary>
    Public Class ServerConnection

        Public Sub New(sqlConnection As SqlConnection)
            Me.SqlConnectionObject = sqlConnection
            Me.SqlExecutionModes = SqlExecutionModes.ExecuteSql
            Me.CapturedSql = New StringCollection
        End Sub

        Public ReadOnly Property SqlConnectionObject As SqlConnection

        Public Property SqlExecutionModes As SqlExecutionModes

        Public ReadOnly Property CapturedSql As StringCollection

        Public Sub Connect()
            If SqlConnectionObject.State <> Data.ConnectionState.Open Then SqlConnectionObject.Open()
        End Sub

        Public Sub Disconnect()
            SqlConnectionObject.Close()
        End Sub

        ''' <summary>
        ''' Runs a script whose batches are separated by lines holding only GO. Returns the sum of
        ''' the rows the batches affected (-1 when none reported a count).
        ''' </summary>
        Public Function ExecuteNonQuery(sqlCommand As String) As Integer
            Dim intRet As Integer = -1
            For Each strBatch As String In SplitBatches(sqlCommand)
                If (SqlExecutionModes And SqlExecutionModes.CaptureSql) <> 0 Then CapturedSql.Add(strBatch)
                If (SqlExecutionModes And SqlExecutionModes.ExecuteSql) = 0 Then Continue For
                Dim blnOpened As Boolean = (SqlConnectionObject.State <> Data.ConnectionState.Open)
                If blnOpened Then SqlConnectionObject.Open()
                Try
                    Using cmd As SqlCommand = SqlConnectionObject.CreateCommand
                        cmd.CommandText = strBatch
                        cmd.CommandTimeout = 0
                        Dim intRows As Integer = cmd.ExecuteNonQuery
                        If intRows >= 0 Then intRet = Math.Max(intRet, 0) + intRows
                    End Using
                Finally
                    If blnOpened Then SqlConnectionObject.Close()
                End Try
            Next
            Return intRet
        End Function

        ''' <summary>
        ''' Runs a query and returns its first column of the first row (Nothing for no row or NULL).
        ''' </summary>
        Public Function ExecuteScalar(sqlCommand As String) As Object
            Dim blnOpened As Boolean = (SqlConnectionObject.State <> Data.ConnectionState.Open)
            If blnOpened Then SqlConnectionObject.Open()
            Try
                Using cmd As SqlCommand = SqlConnectionObject.CreateCommand
                    cmd.CommandText = sqlCommand
                    Dim objRet As Object = cmd.ExecuteScalar
                    If TypeOf objRet Is DBNull Then Return Nothing
                    Return objRet
                End Using
            Finally
                If blnOpened Then SqlConnectionObject.Close()
            End Try
        End Function

        Friend Shared Function SplitBatches(strScript As String) As List(Of String)
            Dim lst As New List(Of String)
            For Each strPart As String In Regex.Split(strScript, "^[ \t]*GO[ \t]*;?[ \t]*\r?$", RegexOptions.Multiline Or RegexOptions.IgnoreCase)
                If strPart.Trim.Length > 0 Then lst.Add(strPart.Trim)
            Next
            Return lst
        End Function

    End Class

End Namespace
