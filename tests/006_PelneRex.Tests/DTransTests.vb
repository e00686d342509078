Imports Xunit
Imports PelneRex

Public Class DTransTests

    ''' <summary>
    ''' Context 1 is the one that the test database maps to Artikel and its ArtID field, as
    ''' ExtSysAndContextHelpers checks.
    ''' </summary>
    Private Const conArtikel As PelneRexEnums.clsDTrans.DTransContextEnum = CType(1, PelneRexEnums.clsDTrans.DTransContextEnum)

    <Fact>
    Public Sub SetDTransVal_InsertsUpdatesAndIsFoundBothWays()
        Using db As New TestDb, box As New MsgBoxCatcher
            Dim intID As Integer = clsDTrans.SetDTransVal(db.Cnn, 2, conArtikel, "X1", "1", "Schere extern")
            Assert.True(intID > 0)
            Assert.Equal("1", clsDTrans.GetDTransValIntID(db.Cnn, 2, conArtikel, "X1"))
            Assert.Equal("X1", clsDTrans.GetDTransValExtID(db.Cnn, 2, conArtikel, "1"))
            ' An unknown external ID gives the key string "$NotFound$" rather than an ID.
            Assert.Equal("$NotFound$", clsDTrans.GetDTransValIntID(db.Cnn, 2, conArtikel, "X9", False))
            ' The application of the sender comes from Ext_Sys.
            Assert.Equal(2, CInt(db.Query("SELECT ExtApplID FROM DTransVal").Rows(0)(0)))

            ' Setting the same external ID again changes the internal one of that record.
            Assert.Equal(intID, clsDTrans.SetDTransVal(db.Cnn, 2, conArtikel, "X1", "2"))
            Assert.Equal("2", clsDTrans.GetDTransValIntID(db.Cnn, 2, conArtikel, "X1"))
            ' An update fills ChangeDate.
            Assert.False(IsDBNull(db.Query("SELECT ChangeDate FROM DTransVal").Rows(0)(0)))
            Assert.Empty(box.Texts)

            ' Without permission to update, a different internal ID is refused.
            Assert.Equal(-1, clsDTrans.SetDTransVal(db.Cnn, 2, conArtikel, "X1", "1", , , , False))
            Assert.Equal("2", clsDTrans.GetDTransValIntID(db.Cnn, 2, conArtikel, "X1"))
            Assert.NotEmpty(box.Texts)
        End Using
    End Sub

    <Fact>
    Public Sub GetDTransValIntID_FallsBackToTheApplicationLevel()
        Using db As New TestDb
            db.Execute("INSERT INTO DTransVal (ExtApplID, ExtSysID, ContextID, ExtID, IntID) VALUES (2, 0, 1, 'A7', '1')")
            ' Passed by reference; the lookup sets it to the level where the value was found, 2
            ' for the application level.
            Dim intLevel As Integer = 0
            Assert.Equal("1", clsDTrans.GetDTransValIntID(db.Cnn, 2, conArtikel, "A7", True, "$NotFound$", "$NULL$", Nothing, intLevel))
            Assert.Equal(2, intLevel)
            Assert.Equal("$NotFound$", clsDTrans.GetDTransValIntID(db.Cnn, 2, conArtikel, "A7", False))
        End Using
    End Sub

    <Fact>
    Public Sub ExtSysAndContextHelpers_ReadTheirTables()
        Using db As New TestDb
            Assert.True(clsDTrans.ExtSysIDExists(db.Cnn, 2))
            Assert.False(clsDTrans.ExtSysIDExists(db.Cnn, 9))
            Assert.Equal(2, clsDTrans.GetExtApplID_FromExtSysID(db.Cnn, 2))
            Assert.Equal(db.ImpDfnFile, clsDTrans.GetImpDfnFilePathOnExtSysID(db.Cnn, 2, "Artikel"))
            Assert.Equal("", clsDTrans.GetImpDfnFilePathOnExtSysID(db.Cnn, 2, "Andere"))
            Assert.Equal("Artikel", clsDTrans.GetTblNameFromDTransContextID(db.Cnn, conArtikel))
            Assert.Equal("ArtID", clsDTrans.GetFldNameFromDTransContextID(db.Cnn, conArtikel))
            Assert.Equal(conArtikel, clsDTrans.GetDTransContextIDFromTblName(db.Cnn, "Artikel"))
            ' A table without a context gives None.
            Assert.Equal(PelneRexEnums.clsDTrans.DTransContextEnum.None, clsDTrans.GetDTransContextIDFromTblName(db.Cnn, "Ext_Sys"))
        End Using
    End Sub

    <Fact>
    Public Sub DeleteDTransValOnNotExistingContextRecords_RemovesOnlyOrphans()
        Using db As New TestDb, box As New MsgBoxCatcher
            db.Execute("INSERT INTO DTransVal (ExtApplID, ExtSysID, ContextID, ExtID, IntID) VALUES (2, 2, 1, 'K1', '1')")
            db.Execute("INSERT INTO DTransVal (ExtApplID, ExtSysID, ContextID, ExtID, IntID) VALUES (2, 2, 1, 'K9', '999')")
            Assert.Equal(1, clsDTrans.DeleteDTransValOnNotExistingContextRecords(db.Cnn, conArtikel, 2))
            Dim dt As DataTable = db.Query("SELECT ExtID FROM DTransVal")
            Assert.Equal(1, dt.Rows.Count)
            Assert.Equal("K1", dt.Rows(0)(0))
            Assert.Empty(box.Texts)

            ' The inbox manager's button with no context and no system chosen (its dialogs closed).
            db.Execute("INSERT INTO DTransVal (ExtApplID, ExtSysID, ContextID, ExtID, IntID) VALUES (2, 2, 1, 'K8', '998')")
            Using frm As New frmInboxMgr
                frm.cnn = db.Cnn
                frm.Show()
                frm.TabControl1.SelectedTab = frm.tpTools
                frm.btnDeleteDTransValOnNotExistRecords.PerformClick()
            End Using
            Assert.Contains("1 Einträge gefunden und gelöscht!", box.AllText)
            ' Single fails unless K1 alone is left.
            Assert.Equal("K1", db.Query("SELECT ExtID FROM DTransVal").Rows.Cast(Of DataRow).Single()(0))
        End Using
    End Sub

    <Fact>
    Public Sub OpenDTransValEditor_ShowsTheMappingsOfTheCriteria()
        Using db As New TestDb, box As New MsgBoxCatcher
            clsDTrans.SetDTransVal(db.Cnn, 2, conArtikel, "X1", "1")
            clsDTrans.SetDTransVal(db.Cnn, 2, conArtikel, "X2", "2")
            ' The criteria filter DTransVal, so of the two mappings only the row for X2 comes
            ' back.
            Dim frm As TeldaRix.frmDataGridEditorBasic = clsDTrans.OpenDTransValEditor(db.Cnn, "ExtSysID=2 AND ExtID='X2'")
            Try
                Assert.Equal(1, frm.DataMgr.MyDataTable.Rows.Count)
                Assert.Equal("2", frm.DataMgr.MyDataTable.Rows(0)("IntID"))
            Finally
                ' The editor is returned open, so the test has to close it.
                frm.Close()
            End Try
            Assert.Empty(box.Texts)
        End Using
    End Sub

End Class
