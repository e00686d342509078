' Holds the settings of one outgoing mail account: server host, user name, password, port and an
' SSL flag, readable and writable from COM clients. Every value is stored exactly as assigned,
' with no checking, and a new instance starts with empty strings, port 0 and SSL off.
Option Explicit On
Option Strict On

<Microsoft.VisualBasic.ComClass(), _
Runtime.InteropServices.ComVisible(True)> _
Public Class clsEmailAccountSettings

    Public Sub New()

    End Sub

    Private _SMTPHost As String = ""
    Property SMTPHost() As String
        Get
            Return _SMTPHost
        End Get
        Set(ByVal value As String)
            _SMTPHost = value
        End Set
    End Property
    Private _UsrName As String = ""
    Property UsrName() As String
        Get
            Return _UsrName
        End Get
        Set(ByVal value As String)
            _UsrName = value
        End Set
    End Property
    ''' <summary>
    ''' The password is kept as a plain string field and returned unchanged by the getter.
    ''' </summary>
    Private _Pwd As String = ""
    Property Pwd() As String
        Get
            Return _Pwd
        End Get
        Set(ByVal value As String)
            _Pwd = value
        End Set
    End Property
    Private _Port As Integer = 0
    Property Port() As Integer
        Get
            Return _Port
        End Get
        Set(ByVal value As Integer)
            _Port = value
        End Set
    End Property
    Private _SSL As Boolean = False
    Property SSL() As Boolean
        Get
            Return _SSL
        End Get
        Set(ByVal value As Boolean)
            _SSL = value
        End Set
    End Property

End Class
