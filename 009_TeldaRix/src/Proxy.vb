' Holds a proxy mode plus address, port and login data, and turns them into an IWebProxy through
' GetProxyObject for use with a WebClient. The parameterless constructor starts with a direct
' connection and an empty ProxyParameters, while the second takes both from the caller. In the
' given-parameters mode, credentials are attached whether or not a user name is set, unlike
' clsWebClient.CreateProxyObj.
Option Explicit On
Option Strict On

Imports System.Net
Imports System.Windows.Forms
Imports System.Runtime.InteropServices

<ComClass()>
<ComVisible(True)>
Public Class Proxy

    ''' <summary>
    ''' The initializer and the parameterless constructor both set noProxy, so a new Proxy connects
    ''' directly until the mode is changed.
    ''' </summary>
    Public Property ProxyMode As clsWebClient.ProxyModeEnum = clsWebClient.ProxyModeEnum.noProxy

    Public Property ProxyParameters As ProxyParameters

    Public Sub New()
        ProxyMode = clsWebClient.ProxyModeEnum.noProxy
        ProxyParameters = New ProxyParameters
    End Sub
    Public Sub New(proxyMode As clsWebClient.ProxyModeEnum, proxyParameters As ProxyParameters)
        Me.ProxyMode = proxyMode
        Me.ProxyParameters = proxyParameters
    End Sub


    Public Function GetProxyObject() As IWebProxy
        Dim p As IWebProxy = New WebProxy
        Select Case Me.ProxyMode
            Case clsWebClient.ProxyModeEnum.noProxy
                ' A WebProxy with no address sends requests straight to the server.
                p = New WebProxy
            Case clsWebClient.ProxyModeEnum.useSettingsFromIE
                ' GetSystemWebProxy reads the current user's system (Internet Options) proxy
                ' settings.
                p = WebRequest.GetSystemWebProxy
            Case clsWebClient.ProxyModeEnum.useGivenParameters
                Dim objWebProxy As WebProxy
                ' As in CreateProxyObj, a port of 0 means the address is used alone.
                If Me.ProxyParameters.Port > 0 Then
                    objWebProxy = New WebProxy(Me.ProxyParameters.Address, Me.ProxyParameters.Port)
                Else
                    objWebProxy = New WebProxy(Me.ProxyParameters.Address)
                End If
                ' ProxyParameters must not be Nothing in this mode, or reading Port throws before
                ' any proxy is built.
                objWebProxy.Credentials = New NetworkCredential(Me.ProxyParameters.UserName,
                                                                Me.ProxyParameters.UserPwd)
                p = objWebProxy
            Case Else
                ' An enum variable can hold any integer, so unknown modes fall back to the system
                ' proxy here, whereas CreateProxyObj returns Nothing for them.
                p = WebRequest.GetSystemWebProxy
        End Select
        Return p
    End Function


End Class
