Imports System.Runtime.InteropServices

<ComClass(), ComVisible(True)>
Public Class clsIdleTime

    Public Structure LASTINPUTINFO
        Public cbSize As Int32
        Public dwTime As Int32
    End Structure

    Private Declare Function GetLastInputInfo Lib "User32.dll" (ByRef lastInput As LASTINPUTINFO) As Boolean

    <ComVisible(True)>
    Public ReadOnly Property IdleTime() As Integer
        Get
            Dim Last As LASTINPUTINFO = New LASTINPUTINFO() ' Create and initialize a LASTINPUTINFO structure
            Last.cbSize = Marshal.SizeOf(Last)   ' cbSize needs to be set to the structure length
            If GetLastInputInfo(Last) Then ' Call the API to fill the structure
                ' Both tick values are milliseconds since system start; "/" yields a Double and
                ' CInt rounds half to even, so 2500 ms returns 2.
                Return CInt((Environment.TickCount - Last.dwTime) / 1000)
            Else
                ' -1 marks a failed API call.
                Return -1
            End If
        End Get
    End Property

End Class
