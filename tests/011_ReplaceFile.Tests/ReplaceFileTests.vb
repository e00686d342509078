Imports System.IO
Imports Xunit

Public Class ReplaceFileTests

    <Fact>
    Public Sub ReplaceFile_PutsTheNewFileInPlaceOfTheOld()
        ' GetTempFileName creates an empty file; the replacement sits beside it with ".upd" added.
        Dim strOld As String = Path.GetTempFileName()
        Dim strNew As String = strOld & ".upd"
        File.WriteAllText(strOld, "old")
        File.WriteAllText(strNew, "new")
        Try
            ' On success the old path holds the new content and the .upd file is gone.
            Assert.True(Global.ReplaceFile.modMain.ReplaceFile(strOld, strNew, True, 5))
            Assert.Equal("new", File.ReadAllText(strOld))
            Assert.False(File.Exists(strNew))
        Finally
            File.Delete(strOld)
        End Try
    End Sub

    <Fact>
    Public Sub ReplaceFile_MissingNewFileGivesFalseAndKeepsTheOld()
        Dim strOld As String = Path.GetTempFileName()
        File.WriteAllText(strOld, "old")
        Try
            ' A missing new file gives False and leaves the old file's content as it was.
            Assert.False(Global.ReplaceFile.modMain.ReplaceFile(strOld, strOld & ".missing", True, 5))
            Assert.Equal("old", File.ReadAllText(strOld))
        Finally
            File.Delete(strOld)
        End Try
    End Sub

    <Fact>
    Public Sub ReplaceFile_OldFileInUseUntilTheTimeoutGivesFalse()
        Dim strOld As String = Path.GetTempFileName()
        Dim strNew As String = strOld & ".upd"
        File.WriteAllText(strNew, "new")
        Try
            ' FileShare.None locks the old file for the whole call, which is given a timeout of 1,
            ' so no replace can happen; the .upd file must still be there afterwards.
            Using fs As New FileStream(strOld, FileMode.Open, FileAccess.ReadWrite, FileShare.None)
                Assert.False(Global.ReplaceFile.modMain.ReplaceFile(strOld, strNew, True, 1))
            End Using
            Assert.True(File.Exists(strNew))
        Finally
            File.Delete(strOld)
            File.Delete(strNew)
        End Try
    End Sub

End Class
