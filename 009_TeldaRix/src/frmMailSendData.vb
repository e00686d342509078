' Holds everything needed to send one email as a bindable data object: recipients, subject, body,
' attachment path, SMTP connection values, sender details and priority. Most setters store the
' value and then call RaisePropertyChanged with the property's own name, inherited from
' clsDataContainerBase, so listeners learn of each change. The three SearchEmail_ properties and
' dtEmailPriority store their values without any notification. Priority is kept internally as the
' EmailPriority enum but exposed as an Integer, and dtEmailPriority carries a table generated from
' that same enum.
Imports TeldaRix.clsEmail
Public Class frmMailSendData
    Inherits clsDataContainerBase

    Private _AdrTo As String = ""
    Private _Subject As String = ""
    Private _Body As String = ""
    Private _SMTPHost As String = ""
    Private _UsrName As String = ""
    Private _PWD As String = ""
    ''' <summary>
    ''' Port 25 is used unless a caller assigns another value.
    ''' </summary>
    Private _Port As Integer = 25
    Private _SSL As Boolean = False
    Private _AdrCC As String = ""
    Private _AdrBCC As String = ""
    Private _FromAdress As String = ""
    Private _FromName As String = ""
    Private _ReplyTo As String = ""
    Private _IsBodyHTML As Boolean = False
    Private _AttachmentFileFullPath As String = ""
    ''' <summary>
    ''' No initializer, so this starts as False like any Boolean field.
    ''' </summary>
    Private _SendCopyToMe As Boolean
    Private _Priority As EmailPriority = EmailPriority.normal
    ''' <summary>
    ''' Defaults to the MSAccess member until SearchEmail_DBDysID is assigned.
    ''' </summary>
    Private _SearchEmail_DBDysID As clsDataSQLTools.DBSysEnum = clsDataSQLTools.DBSysEnum.MSAccess
    Private _SearchEmail_CnnStr As String = ""
    Private _SearchEmail_SQLSelect As String = ""
    ''' <summary>
    ''' Built once per instance during construction by passing the EmailPriority type to
    ''' clsEnums.EnumToDataTable, so every instance gets its own table.
    ''' </summary>
    Private _dtEmailPriority As DataTable = clsEnums.EnumToDataTable(GetType(EmailPriority), "ID", " ", "", "", False, "(n/a)")

    ''' <summary>
    ''' These three SearchEmail_ setters raise no change notification, so anything bound to them is
    ''' not told when code assigns a new value.
    ''' </summary>
    Public Property SearchEmail_DBDysID As clsDataSQLTools.DBSysEnum
        Get
            Return _SearchEmail_DBDysID
        End Get
        Set(value As clsDataSQLTools.DBSysEnum)
            _SearchEmail_DBDysID = value
        End Set
    End Property
    Public Property SearchEmail_CnnStr As String
        Get
            Return _SearchEmail_CnnStr
        End Get
        Set(value As String)
            _SearchEmail_CnnStr = value
        End Set
    End Property
    Public Property SearchEmail_SQLSelect As String
        Get
            Return _SearchEmail_SQLSelect
        End Get
        Set(value As String)
            _SearchEmail_SQLSelect = value
        End Set
    End Property
    Public Property AdrTo As String
        Get
            Return _AdrTo
        End Get
        Set(value As String)
            _AdrTo = value
            ' The notification fires after the field is written, so a handler that reads AdrTo
            ' sees the new value. No comparison with the old value is made, so assigning the same
            ' text still raises the event; every other notifying setter below works the same way.
            RaisePropertyChanged("AdrTo")
        End Set
    End Property
    Public Property AdrCC As String
        Get
            Return _AdrCC
        End Get
        Set(value As String)
            _AdrCC = value
            RaisePropertyChanged("AdrCC")
        End Set
    End Property
    Public Property AdrBCC As String
        Get
            Return _AdrBCC
        End Get
        Set(value As String)
            _AdrBCC = value
            RaisePropertyChanged("AdrBCC")
        End Set
    End Property
    Public Property Subject As String
        Get
            Return _Subject
        End Get
        Set(value As String)
            _Subject = value
            RaisePropertyChanged("Subject")
        End Set
    End Property
    Public Property AttachmentFileFullPath As String
        Get
            Return _AttachmentFileFullPath
        End Get
        Set(value As String)
            _AttachmentFileFullPath = value
            ' Only the path string is stored; nothing here checks that the file exists.
            RaisePropertyChanged("AttachmentFileFullPath")
        End Set
    End Property
    Public Property Body As String
        Get
            Return _Body
        End Get
        Set(value As String)
            _Body = value
            RaisePropertyChanged("Body")
        End Set
    End Property
    Public Property SendCopyToMe As Boolean
        Get
            Return _SendCopyToMe
        End Get
        Set(value As Boolean)
            _SendCopyToMe = value
            RaisePropertyChanged("SendCopyToMe")
        End Set
    End Property
    Public Property SMTPHost As String
        Get
            Return _SMTPHost
        End Get
        Set(value As String)
            _SMTPHost = value
            RaisePropertyChanged("SMTPHost")
        End Set
    End Property
    Public Property UsrName As String
        Get
            Return _UsrName
        End Get
        Set(value As String)
            _UsrName = value
            RaisePropertyChanged("UsrName")
        End Set
    End Property
    Public Property PWD As String
        Get
            Return _PWD
        End Get
        Set(value As String)
            _PWD = value
            ' Stored and exposed as plain text like the other settings, and a change is announced
            ' just like any other property.
            RaisePropertyChanged("PWD")
        End Set
    End Property
    Public Property Port As Integer
        Get
            Return _Port
        End Get
        Set(value As Integer)
            _Port = value
            RaisePropertyChanged("Port")
        End Set
    End Property
    Public Property SSL As Boolean
        Get
            Return _SSL
        End Get
        Set(value As Boolean)
            _SSL = value
            RaisePropertyChanged("SSL")
        End Set
    End Property
    Public Property FromAdress As String
        Get
            Return _FromAdress
        End Get
        Set(value As String)
            _FromAdress = value
            ' The property name keeps the spelling FromAdress, and bindings must use that exact
            ' name.
            RaisePropertyChanged("FromAdress")
        End Set
    End Property
    Public Property FromName As String
        Get
            Return _FromName
        End Get
        Set(value As String)
            _FromName = value
            RaisePropertyChanged("FromName")
        End Set
    End Property
    Public Property ReplyTo As String
        Get
            Return _ReplyTo
        End Get
        Set(value As String)
            _ReplyTo = value
            RaisePropertyChanged("ReplyTo")
        End Set
    End Property
    Public Property IsBodyHTML As Boolean
        Get
            Return _IsBodyHTML
        End Get
        Set(value As Boolean)
            _IsBodyHTML = value
            RaisePropertyChanged("IsBodyHTML")
        End Set
    End Property
    ''' <summary>
    ''' Exposed as Integer so callers can bind a plain number while the field stays an
    ''' EmailPriority.
    ''' </summary>
    Public Property Priority As Integer
        Get
            ' Returns the enum's underlying number; the default is whatever integer
            ' EmailPriority.normal is defined as.
            Return CInt(_Priority)
        End Get
        Set(value As Integer)
            ' CType does not check the range, so an integer that matches no EmailPriority member
            ' is still stored and read back unchanged.
            _Priority = CType(value, EmailPriority)
            RaisePropertyChanged("Priority")
        End Set
    End Property
    Public Property dtEmailPriority As DataTable
        Get
            Return _dtEmailPriority
        End Get
        Set(value As DataTable)
            ' Replacing the table raises no notification, so existing bindings keep the old table.
            _dtEmailPriority = value
        End Set
    End Property
End Class
