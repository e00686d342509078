' Reads an XML list of preparation mix ids, looks up each id's detail row in an OLE DB database,
' and writes one job XML file per acceptable id into the export directory. CreateJobFiles drives
' the whole path. It uses the MsgExpDir value (given a trailing backslash by NormalizePath) and
' calls CorrectDate to reshape timestamps before saving. ConnectionString and MsgExpDir must be
' set before CreateJobFiles is called. Failures that stop the run leave their message in
' ErrorString and make the method return an empty string.
Option Compare Text
Option Explicit On
Imports System.Data
Imports System.Data.OleDb
Imports System.IO
Imports System.Runtime.InteropServices


<ComClass()> _
Public Class clsPharmaHelp

    Private Const CONST_STERIBASE As String = "STERIBASE_"
    Private Const CONST_SUFFIX_XML As String = ".xml"

    Private Const CONST_MORE_THEN_ONE_DRUG As String = "Mehr als 1 Stoff in der Zubereitung"
    Private Const CONST_PSEUDO_DRUG As String = "pseudo-Stoff"
    Private Const CONST_CANNOT_CONVERT_UNIT As String = "Ausgangsmenge nicht in mg umrechenbar"
    Private Const CONST_PRODUCTION_IN_PAST As String = "Das Herstelldatum liegt in der Vergangenheit"
    ''' <summary>
    ''' The XXX placeholder is replaced with the mix id in CreateJobFiles.
    ''' </summary>
    Private Const CONST_NO_DATA_FOUND As String = "Kein Datensatz zu ZubMixId = XXX gefunden"
    Private Const CONST_NO_CONNECTION As String = "Die Verbindung zur Datenbank konnte nicht hergestellt werden"

    Private mConnectionString As String = String.Empty
    Private mMsgExpDir As String = String.Empty
    Private mErrorString As String = String.Empty

    Public Property ConnectionString() As String
        Get
            Return mConnectionString
        End Get
        Set(ByVal value As String)
            mConnectionString = value
        End Set
    End Property

    Public Property MsgExpDir() As String
        Get
            Return mMsgExpDir
        End Get
        Set(ByVal value As String)
            ' A Nothing value fails on Length here, so NormalizePath never receives Nothing from
            ' this setter.
            If value.Length > 256 Then
                Throw New Exception("Pfad zu lang")
            Else
                ' Stored with a trailing backslash so that CreateJobFiles can append the file name
                ' directly.
                mMsgExpDir = NormalizePath(value)
            End If
        End Set
    End Property

    Public Property ErrorString() As String
        Get
            Return mErrorString
        End Get
        Set(ByVal value As String)
            mErrorString = value
        End Set
    End Property

    ''' <summary>
    ''' Returns the input list as XML with JobInfo (a status text) or JobFileName filled in per row.
    ''' Problems with a single row go into that row's JobInfo instead of stopping the loop.
    ''' </summary>
    Public Function CreateJobFiles(ByVal strZubListXMLstring As String) As String

        Try

            Dim KomaJobDat As New JobList
            Dim jobRd As TextReader = New StringReader(strZubListXMLstring)
            Dim cnJob As New OleDbConnection(mConnectionString)

            Using (cnJob)
                cnJob.Open()

                If cnJob.State = System.Data.ConnectionState.Open Then

                    ' Parsing runs only after the connection opened; malformed XML falls to the
                    ' outer Catch and yields an empty result.
                    KomaJobDat.ReadXml(jobRd)

                    Dim cmdJob As New OleDbCommand
                    cmdJob.Connection = cnJob

                    ' The dose is scaled by Units.f, and VolGesAbw is multiplied by 100. A null
                    ' ApplZbhID becomes an empty string. UnitMaster is fetched only for the check
                    ' below. OLE DB binds parameters by position, so the single parameter fills
                    ' @ZubMixId.
                    cmdJob.CommandText = "SELECT NOW() AS ORM_OCA, " & _
                        "ZubDet.ApplDat AS ORM_OCB, ZubDet.ZubMixID AS ORD_EID, " & _
                        "ZubDet.DosAbs * Units.f AS ORM_DD, ZubDet.VolGesAnf AS ORM_SPV, " & _
                        "3 AS ORM_SPVT, ZubDet.VolGesAbw * 100 as ORM_SPVP, " & _
                        "ZubDet.ApplB AS ORM_EID_IVB, " & _
                        "IIF(ISNULL(ZubDet.ApplZbhID),'',ZubDet.ApplZbhID) AS ORM_EID_IVL, " & _
                        "'' AS ORM_EID_VL, ZubDet.STID AS ORM_EID_MD, " & _
                        "ZubDet.STHerstPref AS ORM_EID_MM, Units.UnitMaster " & _
                        "FROM ((((ZubDet INNER JOIN Units ON ZubDet.DosUnit = Units.UnitID) " & _
                        "INNER JOIN Units Units_1 ON ZubDet.VolUnit = Units_1.UnitID) " & _
                        "INNER JOIN ST ON ZubDet.STID = ST.STID) " & _
                        "INNER JOIN Zub ON ZubDet.ZubID = Zub.ZubID) " & _
                        "WHERE (ZubDet.ZubMixID = @ZubMixId)"

                    Dim adpOrder As New OleDbDataAdapter

                    ' Each row of the first table needs ZubMixID, JobInfo and JobFileName columns.
                    For Each drRow As DataRow In KomaJobDat.Tables(0).Rows

                        ' A fresh ROOT per id keeps the Order table empty before Fill; a shared
                        ' one would pile up rows from earlier ids.
                        Dim Msg As New ROOT
                        Dim drMsg As DataRow = Msg.Tables("Msg").NewRow
                        drMsg.Item("Command") = 1
                        drMsg.Item("CommandID") = drRow.Item("ZubMixID").ToString
                        Msg.Tables("Msg").Rows.Add(drMsg)

                        ' The command object is reused across ids, so the previous id's parameter
                        ' must be removed first.
                        cmdJob.Parameters.Clear()
                        Dim prmOrder As New OleDbParameter
                        prmOrder.OleDbType = System.Data.OleDb.OleDbType.VarChar
                        prmOrder.Size = 10
                        prmOrder.Value = drRow.Item("ZubMixId").ToString
                        prmOrder.ParameterName = "ZubMixId"
                        cmdJob.Parameters.Add(prmOrder)

                        adpOrder.SelectCommand = cmdJob

                        adpOrder.Fill(Msg, "Order")

                        ' The checks run in this order, and the first match sets JobInfo and skips
                        ' the file. For example, a single row whose STID is 0 is reported as a
                        ' pseudo drug, even if its date is also past.
                        If Msg.Tables("Order").Rows.Count > 1 Then

                            drRow.Item("JobInfo") = CONST_MORE_THEN_ONE_DRUG

                        ElseIf Msg.Tables("Order").Rows.Count = 0 Then

                            drRow.Item("JobInfo") = CONST_NO_DATA_FOUND.Replace("XXX", CType(drRow.Item("ZubMixId"), String))

                        ElseIf Convert.ToInt32(Msg.Tables("Order").Rows(0).Item("ORM_EID_MD")) < 1 Then

                            drRow.Item("JobInfo") = CONST_PSEUDO_DRUG

                        ElseIf Convert.ToInt32(Msg.Tables("Order").Rows(0).Item("UnitMaster")) <> 1 Then

                            drRow.Item("JobInfo") = CONST_CANNOT_CONVERT_UNIT

                        ElseIf Convert.ToDateTime(Msg.Tables("Order").Rows(0).Item("ORM_OCB")) < DateTime.Now Then

                            drRow.Item("JobInfo") = CONST_PRODUCTION_IN_PAST

                        Else

                            ' Dropped so the check column does not appear in the exported file.
                            Msg.Tables("Order").Columns.Remove("UnitMaster")

                            Try

                                ' PadLeft then Replace yields leading zeros: id "1234" gives
                                ' STERIBASE_00001234.xml. Ids longer than 8 characters are kept
                                ' whole.
                                Dim strOrderFile As String = mMsgExpDir & CONST_STERIBASE & CType(drRow.Item("ZubMixId"), String).PadLeft(8).Replace(" ", "0") & CONST_SUFFIX_XML

                                Dim xDoc As New Xml.XmlDocument
                                Dim xe As Xml.XmlElement

                                xDoc.LoadXml(Msg.GetXml)
                                Dim NodeList As Xml.XmlNodeList
                                NodeList = xDoc.GetElementsByTagName("Order")

                                ' GetXml writes dates in ISO form with a time offset; CorrectDate
                                ' rewrites both timestamp elements.
                                For Each Xnode As Xml.XmlNode In NodeList
                                    xe = Xnode.Item("ORM_OCA")
                                    xe.InnerText = CorrectDate(xe)
                                    xe = Xnode.Item("ORM_OCB")
                                    xe.InnerText = CorrectDate(xe)
                                Next

                                xDoc.Save(strOrderFile)

                            Catch ex As Exception

                                ' A failed save is recorded on the row, and the loop continues
                                ' with the next id.
                                drRow.Item("JobInfo") = ex.ToString

                            End Try

                            ' Holds the unpadded id without the .xml suffix, and is set whether or
                            ' not the save above succeeded.
                            drRow.Item("JobFileName") = CONST_STERIBASE & drRow.Item("ZubMixId")

                        End If

                    Next

                    cnJob.Close()
                    cnJob.Dispose()

                    CreateJobFiles = KomaJobDat.GetXml

                Else

                    ' Reached when Open returned without raising an error but the state is not
                    ' Open.
                    mErrorString = CONST_NO_CONNECTION
                    Return String.Empty

                End If

            End Using

        Catch exc As Exception

            mErrorString = exc.Message
            Return String.Empty

        End Try

    End Function

    <ComVisible(False)> _
    Private Function NormalizePath(ByVal strPath As String) As String

        Try
            ' "C:\exp" becomes "C:\exp\", while "C:\exp\" is kept as it is.
            If strPath.EndsWith("\") = False Then
                NormalizePath = strPath & "\"
            Else
                NormalizePath = strPath
            End If
        Catch exc As Exception
            mErrorString = exc.Message
            NormalizePath = String.Empty
        End Try

    End Function

    <ComVisible(False)> _
    Private Function CorrectDate(ByVal Xnode As Xml.XmlNode) As String

        Try
            ' Searching from index 10 skips the hyphens of the date part.
            ' "yyyy-MM-ddTHH:mm:ss+hh:mm" becomes "yyyy-MM-dd HH:mm:ss", and any fractional
            ' seconds are kept.
            Dim strDate As String = Xnode.InnerText.Replace("T", " ")
            Dim intI As Integer = strDate.IndexOfAny(New Char() {"+"c, "-"c}, 10)

            ' Without a "+" or "-" offset after the date part, IndexOfAny gives -1 and Substring
            ' throws. The element is then emptied and ErrorString is set.
            CorrectDate = strDate.Substring(0, intI)
        Catch exc As Exception
            mErrorString = exc.Message
            CorrectDate = String.Empty
        End Try

    End Function

End Class
