Imports System.Data.Common
Imports System.Runtime.InteropServices
<ComClass(), ComVisible(True)> Public Class clsPvdrFact

#Region "Attributes"

    ''' <summary>
    ''' Backing field for Provider Factory main object
    ''' </summary>
    Private _PvdrFact As DbProviderFactory

    ''' <summary>
    ''' Provider Factory main object (loaded from PvdrFactName if not set yet)
    ''' </summary>
    <ComVisible(False)> Public Property PvdrFact() As DbProviderFactory
        Get
            ' Lazy load only happens when the field is Nothing, such as after a failed
            ' SetProviderFactory or an assignment of Nothing.
            If _PvdrFact Is Nothing Then _PvdrFact = DbProviderFactories.GetFactory(_PvdrFactName)
            Return _PvdrFact
        End Get
        Set(ByVal value As DbProviderFactory)
            _PvdrFact = value
        End Set
    End Property

    ''' <summary>
    ''' Backing field for Provider Factory fully qualified name
    ''' </summary>
    Private _PvdrFactName As String

    ''' <summary>
    ''' Provider Factory fully qualified name (also sets the Provider Factory!)
    ''' </summary>
    <ComVisible(True)> Public Property PvdrFactName() As String
        Get
            Return _PvdrFactName
        End Get
        Set(ByVal value As String)
            _PvdrFactName = value
            ' Loads the factory at once, so an unregistered name throws here, and that exception
            ' reaches the caller.
            _PvdrFact = DbProviderFactories.GetFactory(_PvdrFactName)
        End Set
    End Property
#End Region

#Region "Constructor"

    Public Sub New()

        ' If loading fails, the error is displayed and the field stays Nothing, but the name below
        ' still allows a later lazy load.
        _PvdrFact = SetProviderFactory(PvdrFactEnum.DefaultFact) 'Same as "System.Data.OleDb"
        _PvdrFactName = "System.Data.OleDb"

    End Sub
#End Region

#Region "Methods"

    ''' <summary>
    ''' Sets the Provider Factory and the Provider Factory's fully qualified name attributes
    ''' </summary>
    ''' <returns>If successful, returns the Provider Factory (and sets the PvdrFactName attribute to its corresponding fully qualified names)</returns>
    <ComVisible(False)> Public Function SetProviderFactory(ByVal intPvdrID As PvdrFactEnum) As System.Data.Common.DbProviderFactory
        Try

            ' Values outside the enum match no case, so the previous name is kept and its factory
            ' is loaded again.
            Select Case intPvdrID
                Case PvdrFactEnum.DefaultFact
                    _PvdrFactName = "System.Data.OleDb"
                Case PvdrFactEnum.OleDB
                    _PvdrFactName = "System.Data.OleDb"
                Case PvdrFactEnum.SqlClient
                    _PvdrFactName = "System.Data.SqlClient"
                Case PvdrFactEnum.ODBC
                    _PvdrFactName = "System.Data.Odbc"
                Case PvdrFactEnum.Oracle
                    _PvdrFactName = "System.Data.OracleClient"
            End Select

            _PvdrFact = DbProviderFactories.GetFactory(_PvdrFactName)
            Return _PvdrFact

        Catch ex As Exception
            ' Failure is shown through the common error display and returned as Nothing rather
            ' than rethrown. The name may already hold the new value even though the factory was
            ' not loaded.
            clsErrHandler.DisplayError(ex, "", clsErrHandler.ExHandlingModeEnum.Display, clsEnums.OkProtectionLevelEnum.None, "", "Error-Display", True)
            _PvdrFact = Nothing
            Return Nothing
        End Try

    End Function

    ''' <summary>
    ''' This is the COM entry point. DbProviderFactory is hidden from COM, so success is reported as
    ''' a Boolean.
    ''' </summary>
    <ComVisible(True)> Public Function SetProviderFactoryCOM(ByVal intPvdrID As PvdrFactEnum) As Boolean
        If SetProviderFactory(intPvdrID) IsNot Nothing Then
            Return True
        Else
            Return False
        End If
    End Function

    ''' <summary>
    ''' Determines types of ADO.NET generic dataaccess objects
    ''' </summary>
    ''' <returns>ADO.NET dataaccess object of the selected type, given the Provider Factory is already selected</returns>
    Public ReadOnly Property Create(ByVal intObjType As PvdrFactCreateObjEnum) As Object
        Get
            ' Requires a loaded factory. An unset field is loaded through the lazy-loading
            ' property first. Values outside 1..7 return Nothing.
            If _PvdrFact Is Nothing Then _PvdrFact = PvdrFact
            Select Case intObjType
                Case PvdrFactCreateObjEnum.CommandBuilderObj
                    Return _PvdrFact.CreateCommandBuilder
                Case PvdrFactCreateObjEnum.CommandObj
                    Return _PvdrFact.CreateCommand
                Case PvdrFactCreateObjEnum.ConnectionObj
                    Return _PvdrFact.CreateConnection
                Case PvdrFactCreateObjEnum.ConnectionStringBuilderObj
                    Return _PvdrFact.CreateConnectionStringBuilder
                Case PvdrFactCreateObjEnum.DataAdapterObj
                    Return _PvdrFact.CreateDataAdapter
                Case PvdrFactCreateObjEnum.DataSourceEnumeratorObj
                    ' Providers without an enumerator may return Nothing here.
                    Return _PvdrFact.CreateDataSourceEnumerator
                Case PvdrFactCreateObjEnum.ParameterObj
                    Return _PvdrFact.CreateParameter
                Case Else
                    Return Nothing
            End Select
        End Get
    End Property

#End Region

#Region "Enums"

    ''' <summary>
    ''' Numbers are seen by COM callers, so keep them stable.
    ''' </summary>
    <ComVisible(True)> Public Enum PvdrFactEnum
        DefaultFact = 0 'OleDB baseline
        OleDB = 1
        SqlClient = 2
        ODBC = 3
        Oracle = 4
    End Enum

    ''' <summary>
    ''' Numbering starts at 1, so 0 falls to Case Else in Create.
    ''' </summary>
    <ComVisible(True)> Public Enum PvdrFactCreateObjEnum
        CommandObj = 1
        CommandBuilderObj = 2
        ConnectionObj = 3
        ConnectionStringBuilderObj = 4
        DataAdapterObj = 5
        DataSourceEnumeratorObj = 6
        ParameterObj = 7
    End Enum

#End Region

End Class
