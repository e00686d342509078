Imports System.Data.Common
Imports System.IO
Imports SQLTools = TeldaRix.clsDataSQLTools

''' <summary>
''' A fresh copy of the example database (examples/009_TeldaRix.Example/db/Example.sql), built the
''' way the example builds it: an empty file, opened as Access database, and the script run with
''' ExecuteSQLScript.
''' </summary>
Public Module ExampleDb

    Public ReadOnly Property SchemaPath As String
        Get
            Return Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "db", "Example.sql")
        End Get
    End Property

    Public Function NewTempPath(strExt As String) As String
        Return Path.Combine(Path.GetTempPath(), "TeldaRixTest-" & Guid.NewGuid().ToString("N") & strExt)
    End Function

    Public Function Create(Optional ByRef intCmdCount As Integer = 0) As DbConnection
        Dim strFile As String = NewTempPath(".mdb")
        File.WriteAllBytes(strFile, New Byte() {})
        Dim cnn As DbConnection = SQLTools.CreateCnn(SQLTools.DBSysEnum.MSAccess, "", strFile, "", "")
        intCmdCount = New SQLTools().ExecuteSQLScript(cnn, SchemaPath)
        Return cnn
    End Function

End Module
