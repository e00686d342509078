' Moves files from a set of source directories into one target directory, either on demand or on a
' Windows Forms timer. InitSettings fills the shared target directory, source list, file pattern
' and interval. StartCollectByTimer then creates a timer whose Tick runs CollectInboxes, which
' calls CollectInbox for each source, which calls MoveFileToFinalInbox for each matching file.
' Failures at each level are caught, reported through ExceptionThrown and returned as -1 or 0
' rather than thrown, so callers must watch the event or the counts to notice errors.
Option Explicit On
Option Strict On 

''' <summary>
''' ComClass exposes the class to COM clients; the generic list property below is hidden from COM,
''' so COM callers supply the source directories through the pipe-separated string of InitSettings.
''' </summary>
<System.Runtime.InteropServices.ComVisible(True), _
       Microsoft.VisualBasic.ComClass()> _
Public Class clsInboxCollector

#Region "Members"
    Private _FinalInboxDir As String = ""
    Private _InboxesToCollectFrom As New List(Of String)
    ''' <summary>
    ''' With the default "*.*", GetFiles in CollectInbox matches every file in a source directory.
    ''' </summary>
    Private _FileNamePattern As String = "*.*"
#End Region

#Region "Properties"
    Public Property [FinalInboxDir]() As String
        Get
            Return _FinalInboxDir
        End Get
        Set(ByVal value As String)
            _FinalInboxDir = value
        End Set
    End Property


    <System.Runtime.InteropServices.ComVisible(False)>
    Public Property [InboxesToCollectFrom]() As List(Of String)
        Get
            Return _InboxesToCollectFrom
        End Get
        Set(ByVal value As List(Of String))
            _InboxesToCollectFrom = value
        End Set
    End Property

    Public Property [FileNamePattern]() As String
        Get
            Return _FileNamePattern
        End Get
        Set(ByVal value As String)
            _FileNamePattern = value
        End Set
    End Property

    Private _TimerIntervall_ms As Integer
    Public Property [TimerIntervall_ms]() As Integer
        Get
            Return _TimerIntervall_ms
        End Get
        Set(ByVal value As Integer)
            _TimerIntervall_ms = value
        End Set
    End Property

    ''' <summary>
    ''' Declared WithEvents so the Handles clause on _tmr_Tick attaches to whichever timer instance
    ''' is currently assigned; a Windows Forms timer raises Tick through the message loop of the
    ''' thread that created it.
    ''' </summary>
    Private WithEvents _tmr As System.Windows.Forms.Timer

    Private _TimerIsActive As Boolean
    Public ReadOnly Property TimerIsActive() As Boolean
        Get
            Return _TimerIsActive
        End Get
    End Property

#End Region

#Region "Methods"

    Public Sub InitSettings(ByVal strFinalInboxDir As String, ByVal strInboxesToCollectFromList As String, Optional ByVal strFileNamePattern As String = "*.*", Optional ByVal intTimerIntervall_sec As Integer = 0)

        ' Hauptinbox einlesen
        Me.FinalInboxDir = strFinalInboxDir

        ' CollectFrom-Inboxen (aus der übergebenen Pipesplit-Liste) einlesen
        Dim strArr() As String = strInboxesToCollectFromList.Split(New Char() {"|"c}, StringSplitOptions.RemoveEmptyEntries)

        ' Each entry is trimmed before the duplicate check, so " C:\In " and "C:\In" count as one
        ' entry; entries added by earlier calls stay in the list, because it is never cleared
        ' here.
        For Each strInboxDir As String In strArr
            If Not Me.InboxesToCollectFrom.Contains(strInboxDir.Trim) Then
                Me.InboxesToCollectFrom.Add(strInboxDir.Trim)
            End If
        Next

        ' FileNamePattern einlesen
        Me.FileNamePattern = strFileNamePattern

        ' Timer einrichten
        If intTimerIntervall_sec <> 0 Then
            ' Example: 30 seconds gives an interval of 30000 ms; passing 0 keeps whatever interval
            ' was set before.
            Me.TimerIntervall_ms = intTimerIntervall_sec * 1000
        End If


    End Sub

    Public Sub StartCollectByTimer()
        ' With a zero interval no timer is created, and TimerIsActive keeps its previous value.
        If Me._TimerIntervall_ms <> 0 Then
            ' Stopping and disposing any previous timer first means the new instance is the only
            ' one raising Tick.
            Me.StoppTimer()
            Me._tmr = New System.Windows.Forms.Timer()
            Me._tmr.Interval = Me._TimerIntervall_ms
            Me._tmr.Start()
            Me._TimerIsActive = True
        End If

    End Sub


    Public Sub StoppTimer()
        If Me._tmr IsNot Nothing Then
            Me._tmr.Stop()
            Me._TimerIsActive = False
            Me._tmr.Dispose()
        End If

    End Sub

    Private Sub _tmr_Tick(ByVal sender As Object, ByVal e As System.EventArgs) Handles _tmr.Tick
        If Me._tmr IsNot Nothing Then
            ' Stopping during the collection keeps further ticks from firing while files are still
            ' being moved; re-enabling afterwards restarts the full interval from the end of the
            ' run, so the interval is the gap between runs rather than between their starts.
            Me._tmr.Stop()
            Me.CollectInboxes()
            Me._tmr.Enabled = True
        End If
    End Sub

    Public Function CollectInboxes() As Integer
        Try

            ' Events werfen
            RaiseEvent CollectionStarted(Me)

            Dim intCntFilesCollected_Total As Integer = 0
            Dim intCntFilesCollected_inbox As Integer = 0

            ' Schleife über InboxesToCollectFrom; in jeder Inbox Dateien suchen und kopieren
            For Each strCollectInbox As String In Me._InboxesToCollectFrom
                intCntFilesCollected_inbox = Me.CollectInbox(strCollectInbox)
                ' A failed inbox returns -1, which is left out of the sum; for example, inbox
                ' results 3, -1 and 2 give a total of 5.
                If intCntFilesCollected_inbox > 0 Then
                    intCntFilesCollected_Total += intCntFilesCollected_inbox 'Summe
                End If
            Next

            ' Events werfen
            RaiseEvent CollectionFinished(Me, intCntFilesCollected_Total)
            Return intCntFilesCollected_Total

        Catch ex As Exception
            ' Reached only when something outside CollectInbox throws, such as a CollectionStarted
            ' handler; CollectionFinished is then not raised.
            RaiseEvent ExceptionThrown(Me, ex)
            Return -1
        End Try

    End Function

    Public Function CollectInbox(ByVal strScrDir As String) As Integer
        Try

            Dim dirInfoCollect As New IO.DirectoryInfo(strScrDir)
            ' GetFiles searches only the top level of the directory, not its subfolders; a missing
            ' or inaccessible directory throws and ends in the Catch below, returning -1.
            Dim foundFiles() As IO.FileInfo = dirInfoCollect.GetFiles(Me.FileNamePattern)

            Dim cntCollectedFiles As Integer = 0

            For Each foundFile As IO.FileInfo In foundFiles
                ' MoveFileToFinalInbox returns 0 on failure, so a file that cannot be moved is
                ' skipped and the loop goes on with the next one.
                If Me.MoveFileToFinalInbox(foundFile.FullName) = 1 Then
                    cntCollectedFiles += 1
                End If
            Next

            Return cntCollectedFiles

        Catch ex As Exception
            RaiseEvent ExceptionThrown(Me, ex)
            Return -1
        End Try

    End Function

    Public Function MoveFileToFinalInbox(ByVal strFileFullPath As String) As Integer
        Try
            Dim strDestinationfileName As String = ""

            ' 1. Ermittlung des Zielnamens in der Zielinbox
            strDestinationfileName = IO.Path.Combine(Me._FinalInboxDir, IO.Path.GetFileName(strFileFullPath))

            ' On a name clash, suffixes are tried in order on the original base name: if
            ' report.txt and report(1).txt both exist, the file is stored as report(2).txt.
            If IO.File.Exists(strDestinationfileName) Then
                'Versuche neuen Filenamen zu erstellen:
                Dim strPossibleNewFilename As String = strDestinationfileName
                Dim intPossibleNewSuffix As Integer = 1
                Do
                    strPossibleNewFilename = IO.Path.Combine(IO.Path.GetDirectoryName(strDestinationfileName), _
                    IO.Path.GetFileNameWithoutExtension(strDestinationfileName) & "(" & intPossibleNewSuffix.ToString & ")" & _
                    IO.Path.GetExtension(strDestinationfileName))
                    intPossibleNewSuffix += 1
                Loop While IO.File.Exists(strPossibleNewFilename)

                strDestinationfileName = strPossibleNewFilename

            End If

            ' 2. Datei verschieben
            IO.File.Move(strFileFullPath, strDestinationfileName)

            Return 1

        Catch ex As Exception
            ' Any failure, including a destination created between the existence check and the
            ' move, leaves the source file in place and is counted as 0 by CollectInbox.
            RaiseEvent ExceptionThrown(Me, ex)
            Return 0
        End Try

    End Function


    ''' <summary>
    ''' Every event passes the collector itself as sender; CollectionFinished carries the same total
    ''' that CollectInboxes returns.
    ''' </summary>
    Public Event CollectionStarted(ByVal sender As Object)
    Public Event CollectionFinished(ByVal sender As Object, ByVal intCntFilesCollected As Integer)
    Public Event ExceptionThrown(ByVal sender As Object, ByVal ex As Exception)

#End Region


End Class
