' Stand-in for Microsoft Outlook (a host program that cannot be had here), in the namespace of its
' interop assembly, for TeldaRix.clsEmail.SendEmailByOutlook. It opens no window and sends
' nothing over the network: a sent mail (MailItem.Send) is written as an .eml file into the
' folder "Sent Items", a displayed one (MailItem.Display) into "Drafts", both under
' Application.MailStoreDir (%LOCALAPPDATA%/OutlookStandIn, or the environment variable
' OUTLOOK_STANDIN_DIR). Only the members that clsEmail calls are here.
Imports System.IO
Imports System.Net.Mail

Namespace Microsoft.Office.Interop.Outlook

    Public Enum OlDefaultFolders
        olFolderDeletedItems = 3
        olFolderOutbox = 4
        olFolderSentMail = 5
        olFolderInbox = 6
        olFolderDrafts = 16
    End Enum

    Public Enum OlItemType
        olMailItem = 0
    End Enum

    Public Enum OlBodyFormat
        olFormatUnspecified = 0
        olFormatPlain = 1
        olFormatHTML = 2
        olFormatRichText = 3
    End Enum

    Public Enum OlImportance
        olImportanceLow = 0
        olImportanceNormal = 1
        olImportanceHigh = 2
    End Enum

    Public Enum OlAttachmentType
        olByValue = 1
        olByReference = 4
        olEmbeddeditem = 5
        olOLE = 6
    End Enum

    Public Class Application

        Private ReadOnly _Session As New [NameSpace](Me)

        ''' <summary>Ordner, unter dem die Mail-Ordner als Verzeichnisse liegen.</summary>
        Public ReadOnly Property MailStoreDir As String
            Get
                Dim strDir As String = Environment.GetEnvironmentVariable("OUTLOOK_STANDIN_DIR")
                If String.IsNullOrEmpty(strDir) Then strDir = Path.Combine(Environment.GetFolderPath(Environment.SpecialFolder.LocalApplicationData), "OutlookStandIn")
                Return strDir
            End Get
        End Property

        ''' <summary>
        ''' The Type argument is ignored in this stub, and every call returns the same NameSpace
        ''' object; Outlook itself supports only "MAPI" here.
        ''' </summary>
        Public Function GetNamespace(Type As String) As [NameSpace]
            Return _Session
        End Function

        Public ReadOnly Property Session As [NameSpace]
            Get
                Return _Session
            End Get
        End Property
    End Class

    Public Class [NameSpace]
        Private ReadOnly _Appl As Application
        Private ReadOnly _Accounts As New Accounts

        Friend Sub New(appl As Application)
            _Appl = appl
        End Sub

        Public Function GetDefaultFolder(FolderType As OlDefaultFolders) As Folder
            Dim strName As String
            Select Case FolderType
                Case OlDefaultFolders.olFolderSentMail : strName = "Sent Items"
                Case OlDefaultFolders.olFolderDrafts : strName = "Drafts"
                Case OlDefaultFolders.olFolderOutbox : strName = "Outbox"
                Case OlDefaultFolders.olFolderDeletedItems : strName = "Deleted Items"
                ' Any folder type not listed above yields a folder named Inbox in this stub, while
                ' Outlook returns the matching default folder.
                Case Else : strName = "Inbox"
            End Select
            Return New Folder(_Appl, strName)
        End Function

        ''' <summary>Konten des Profils; der Stand-in hat keines, gesendet wird über das Standardkonto.</summary>
        Public ReadOnly Property Accounts As Accounts
            Get
                Return _Accounts
            End Get
        End Property
    End Class

    Public Class Folder
        Private ReadOnly _Items As Items

        Friend Sub New(appl As Application, strName As String)
            Name = strName
            _Items = New Items(appl)
        End Sub

        Public ReadOnly Property Name As String

        Public ReadOnly Property Items As Items
            Get
                Return _Items
            End Get
        End Property
    End Class

    Public Class Items
        Private ReadOnly _Appl As Application

        Friend Sub New(appl As Application)
            _Appl = appl
        End Sub

        ''' <summary>
        ''' Type is ignored: this stub always creates a MailItem, whatever item type is asked for,
        ''' while Outlook creates an item of the requested type.
        ''' </summary>
        Public Function Add(Optional Type As Object = Nothing) As Object
            Return New MailItem(_Appl)
        End Function
    End Class

    Public Class Account
        Public Property DisplayName As String = ""
        Public Property SmtpAddress As String = ""
    End Class

    Public Class Accounts
        Implements IEnumerable

        Private ReadOnly _List As New List(Of Account)

        Public ReadOnly Property Count As Integer
            Get
                Return _List.Count
            End Get
        End Property

        Public Function GetEnumerator() As IEnumerator Implements IEnumerable.GetEnumerator
            Return _List.GetEnumerator
        End Function
    End Class

    Public Class Recipient
        Public Property Address As String = ""
    End Class

    Public Class Recipients
        Implements IEnumerable

        Friend ReadOnly List As New List(Of Recipient)

        ''' <summary>
        ''' The text is only trimmed and stored as the address, with no name resolution against an
        ''' address book as Outlook does.
        ''' </summary>
        Public Function Add(Name As String) As Recipient
            Dim r As New Recipient With {.Address = Name.Trim}
            List.Add(r)
            Return r
        End Function

        Public Function GetEnumerator() As IEnumerator Implements IEnumerable.GetEnumerator
            Return List.GetEnumerator
        End Function
    End Class

    Public Class Attachment
        Public Property PathName As String = ""
        Public Property DisplayName As String = ""
    End Class

    Public Class Attachments
        Friend ReadOnly List As New List(Of Attachment)

        ''' <summary>
        ''' Only the path is recorded, and the file is read when the mail is written, so it must
        ''' still exist at Send or Display; Outlook copies the file into the item when it is added.
        ''' Type and Position are ignored in this stub.
        ''' </summary>
        Public Function Add(Source As Object, Optional Type As Object = Nothing, Optional Position As Object = Nothing, Optional DisplayName As Object = Nothing) As Attachment
            Dim a As New Attachment With {.PathName = CStr(Source)}
            If TypeOf DisplayName Is String Then a.DisplayName = CStr(DisplayName) Else a.DisplayName = Path.GetFileName(a.PathName)
            List.Add(a)
            Return a
        End Function
    End Class

    Public Class MailItem
        Private ReadOnly _Appl As Application

        Friend Sub New(appl As Application)
            _Appl = appl
        End Sub

        Public Property [To] As String = ""
        Public Property CC As String = ""
        Public Property BCC As String = ""
        Public Property Subject As String = ""
        Public Property Body As String = ""
        Public Property HTMLBody As String = ""
        Public Property BodyFormat As OlBodyFormat = OlBodyFormat.olFormatPlain
        Public Property Importance As OlImportance = OlImportance.olImportanceNormal
        Public Property SendUsingAccount As Account = Nothing
        Public ReadOnly Property ReplyRecipients As New Recipients
        Public ReadOnly Property Attachments As New Attachments
        ''' <summary>Pfad der zuletzt geschriebenen .eml-Datei</summary>
        Public ReadOnly Property SavedFileFullPath As String = ""

        Public Sub Send()
            _SavedFileFullPath = WriteEml("Sent Items")
        End Sub

        Public Sub Display(Optional Modal As Object = Nothing)
            _SavedFileFullPath = WriteEml("Drafts")
        End Sub

        Private Function WriteEml(strFolderName As String) As String
            Dim strDir As String = Path.Combine(_Appl.MailStoreDir, strFolderName)
            Directory.CreateDirectory(strDir)
            Dim strFrom As String = If(SendUsingAccount IsNot Nothing AndAlso SendUsingAccount.SmtpAddress.Length > 0, SendUsingAccount.SmtpAddress, Environment.UserName & "@localhost")
            Using msg As New MailMessage()
                msg.From = New MailAddress(strFrom)
                AddAddresses(msg.To, [To])
                AddAddresses(msg.CC, CC)
                AddAddresses(msg.Bcc, BCC)
                ' Written as a header: Mono's mail writer leaves ReplyToList out of the file.
                Dim lstReplyTo As New List(Of String)
                For Each r As Recipient In ReplyRecipients
                    If r.Address.Length > 0 Then lstReplyTo.Add(r.Address)
                Next
                If lstReplyTo.Count > 0 Then msg.Headers.Add("Reply-To", String.Join(", ", lstReplyTo))
                msg.Subject = Subject
                msg.IsBodyHtml = (BodyFormat = OlBodyFormat.olFormatHTML)
                msg.Body = If(msg.IsBodyHtml, HTMLBody, Body)
                Select Case Importance
                    Case OlImportance.olImportanceHigh : msg.Priority = MailPriority.High
                    Case OlImportance.olImportanceLow : msg.Priority = MailPriority.Low
                    Case Else : msg.Priority = MailPriority.Normal
                End Select
                For Each a As Attachment In Attachments.List
                    Dim att As New System.Net.Mail.Attachment(a.PathName)
                    att.Name = a.DisplayName
                    msg.Attachments.Add(att)
                Next
                Dim lstBefore As New HashSet(Of String)(Directory.GetFiles(strDir, "*.eml"))
                Using smtp As New SmtpClient()
                    smtp.DeliveryMethod = SmtpDeliveryMethod.SpecifiedPickupDirectory
                    smtp.PickupDirectoryLocation = strDir
                    smtp.Send(msg)
                End Using
                For Each strFile As String In Directory.GetFiles(strDir, "*.eml")
                    If Not lstBefore.Contains(strFile) Then Return strFile
                Next
            End Using
            Return ""
        End Function

        Private Shared Sub AddAddresses(col As MailAddressCollection, strList As String)
            If String.IsNullOrWhiteSpace(strList) Then Return
            For Each strAdr As String In strList.Split({","c, ";"c}, StringSplitOptions.RemoveEmptyEntries)
                If strAdr.Trim.Length > 0 Then col.Add(strAdr.Trim)
            Next
        End Sub
    End Class

End Namespace
