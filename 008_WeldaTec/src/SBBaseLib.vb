' Members of the main program's base library (SBBaseLib) that this migration tool calls.
Imports System.Data.SqlClient

Namespace Global.SBBaseLib

    Public Class clsUnits

        ''' <summary>
        ''' Unit IDs as stored in the unit columns (ST.STStdUnit, ZubDet.DosUnit, UnitCalc).
        ''' </summary>
        Public Enum UnitIDEnum As Integer
            Undefined = 0
            mg = 1
            g = 2
            ml = 3
        End Enum

    End Class

    Public Class clsPatient

        ''' <summary>
        ''' Adds one row to the patient's dose history: the amount of a substance in the given unit,
        ''' dated now. Returns the number of rows written.
        ''' </summary>
        Public Function AddPatDosHist(cnn As SqlConnection, intPatID As Integer, intSTID As Integer, dblDosAbs As Double,
                                      UnitID As clsUnits.UnitIDEnum, Optional trn As SqlTransaction = Nothing) As Integer
            Dim blnOpened As Boolean = (cnn.State <> ConnectionState.Open)
            If blnOpened Then cnn.Open()
            Try
                Using cmd As SqlCommand = cnn.CreateCommand
                    cmd.Transaction = trn
                    cmd.CommandText = "INSERT INTO PatDosHist (PatID, STID, DosAbs, UnitID, HistDat) VALUES (@PatID, @STID, @DosAbs, @UnitID, @HistDat)"
                    cmd.Parameters.AddWithValue("@PatID", intPatID)
                    cmd.Parameters.AddWithValue("@STID", intSTID)
                    cmd.Parameters.AddWithValue("@DosAbs", dblDosAbs)
                    cmd.Parameters.AddWithValue("@UnitID", CInt(UnitID))
                    cmd.Parameters.AddWithValue("@HistDat", Now)
                    Return cmd.ExecuteNonQuery
                End Using
            Finally
                If blnOpened Then cnn.Close()
            End Try
        End Function

    End Class

End Namespace
