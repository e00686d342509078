Imports System.IO
Imports Mono.Data.Sqlite

''' <summary>
''' Builds the receiver database of a test from the shipped schema 006_PelneRex/db/PelneRex.sql in a
''' fresh folder, with a copy of the shipped import definition that Ext_Sys 2 points at.
''' </summary>
Friend Class TestDb
    Implements IDisposable

    ''' <summary>
    ''' Each instance gets its own folder under the temp path, and Dispose deletes it with
    ''' everything written there.
    ''' </summary>
    Public ReadOnly Dir As String
    Public ReadOnly DBFile As String
    Public ReadOnly ImpDfnFile As String
    Public ReadOnly Cnn As System.Data.Common.DbConnection

    ''' <summary>
    ''' Walks up from the test binaries' folder, one parent at a time, until the relative path
    ''' exists there. This works at any output depth; FileNotFoundException is thrown once the root
    ''' has been passed.
    ''' </summary>
    Public Shared Function RepoFile(ByVal strRelPath As String) As String
        Dim d As New DirectoryInfo(AppDomain.CurrentDomain.BaseDirectory)
        While d IsNot Nothing
            Dim f As String = Path.Combine(d.FullName, strRelPath)
            If File.Exists(f) Then Return f
            d = d.Parent
        End While
        Throw New FileNotFoundException(strRelPath)
    End Function

    Public Sub New()
        Dir = Path.Combine(Path.GetTempPath(), "PelneRexTest-" & Guid.NewGuid().ToString("N"))
        Directory.CreateDirectory(Dir)
        DBFile = Path.Combine(Dir, "PelneRex.db")
        ImpDfnFile = Path.Combine(Dir, "PelneRex.ImpDfn.xml")
        File.Copy(RepoFile("006_PelneRex/db/PelneRex.ImpDfn.xml"), ImpDfnFile)
        Execute(File.ReadAllText(RepoFile("006_PelneRex/db/PelneRex.sql")))
        ' Runs after the schema script. It points system 2's parameter XML at this test's copy of
        ' the import definition, so edits a test makes to ImpDfnFile reach the import. Single
        ' quotes in the path are doubled for the SQL literal.
        Execute("UPDATE Ext_Sys SET ExtSysParamXML=replace(ExtSysParamXML, '006_PelneRex/db/PelneRex.ImpDfn.xml', '" & ImpDfnFile.Replace("'", "''") & "') WHERE ExtSysID=2")
        ' Cnn is the connection handed to the code under test. Execute and Query instead open
        ' their own Sqlite connection on the file for each call.
        Cnn = TeldaRix.clsDataSQLTools.CreateCnn(TeldaRix.clsDataSQLTools.DBSysEnum.MSAccess, "", DBFile, "", "")
    End Sub

    ''' <summary>Runs SQL directly on the database file (setup and checks).</summary>
    Public Sub Execute(ByVal strSQL As String)
        Using c As New SqliteConnection("Data Source=" & DBFile)
            c.Open()
            Using cmd As SqliteCommand = c.CreateCommand()
                cmd.CommandText = strSQL
                cmd.ExecuteNonQuery()
            End Using
        End Using
    End Sub

    Public Function Query(ByVal strSQL As String) As DataTable
        Dim dt As New DataTable
        Using c As New SqliteConnection("Data Source=" & DBFile)
            c.Open()
            Using cmd As SqliteCommand = c.CreateCommand()
                cmd.CommandText = strSQL
                ' Load reads all rows before the connection is disposed.
                dt.Load(cmd.ExecuteReader())
            End Using
        End Using
        Return dt
    End Function

    ''' <summary>Copies a shipped file into the test folder (or a sub folder of it).</summary>
    Public Function CopyIn(ByVal strRelPath As String, Optional ByVal strSubDir As String = "") As String
        Dim d As String = Path.Combine(Dir, strSubDir)
        Directory.CreateDirectory(d)
        Dim f As String = Path.Combine(d, Path.GetFileName(strRelPath))
        ' Overwrite is allowed, so copying the same name into one folder twice replaces the file,
        ' while different sub folders keep separate copies.
        File.Copy(RepoFile(strRelPath), f, True)
        Return f
    End Function

    ''' <summary>
    ''' Closes Cnn before deleting the folder, since an open database file can block the delete. Any
    ''' cleanup error is swallowed so it cannot fail the test.
    ''' </summary>
    Public Sub Dispose() Implements IDisposable.Dispose
        Try
            If Cnn.State <> ConnectionState.Closed Then Cnn.Close()
            Directory.Delete(Dir, True)
        Catch
        End Try
    End Sub

End Class
