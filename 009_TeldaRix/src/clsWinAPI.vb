''' <summary>
''' Declares user32 window functions with their matching structures and show-command enums.
''' GetWindowState ties them together: it sizes a WINDOWPLACEMENT, lets GetWindowPlacement fill it,
''' and turns the filled showCmd into an enum value.
''' </summary>
Public Class clsWinAPI
    '*****************************************************************
    'This module contains useful Win API calls
    '*****************************************************************

    'Window Placement Structure
    'http://msdn.microsoft.com/en-us/library/windows/desktop/ms632611%28v=vs.85%29.aspx

    Public Structure WINDOWPLACEMENT
        ''' <summary>
        ''' The fields keep the native layout order, because the structure is passed by reference
        ''' straight to GetWindowPlacement.
        ''' </summary>
        Dim Length As Integer
        Dim flags As Integer
        Dim showCmd As Integer
        Dim ptMinPosition As WINDOWPLACEMENT_POINTAPI
        Dim ptMaxPosition As WINDOWPLACEMENT_POINTAPI
        Dim rcNormalPosition As WINDOWPLACEMENT_RECT
    End Structure

    Public Structure WINDOWPLACEMENT_POINTAPI
        Dim X As Integer
        Dim Y As Integer
    End Structure

    Public Structure WINDOWPLACEMENT_RECT
        Dim Left As Integer
        Dim Top As Integer
        Dim Right As Integer
        Dim Bottom As Integer
    End Structure

    Public Enum WINDOWPLACEMENT_SW_CMD
        SW_HIDE = 0
        SW_SHOWNORMAL = 1
        SW_SHOWMINIMIZED = 2
        SW_SHOWMAXIMIZED = 3
        SW_SHOWNOACTIVATE = 4
        SW_SHOW = 5
        SW_MINIMIZE = 6
        SW_SHOWMINNOACTIVE = 7
        SW_SHOWNA = 8
        SW_RESTORE = 9
    End Enum

    ''' <summary>
    ''' Unlike the placement enum, this one adds SW_SHOWDEFAULT and SW_FORCEMINIMIZE, and
    ''' SW_MAXIMIZE and SW_SHOWMAXIMIZED share the value 3.
    ''' </summary>
    Public Enum showWindowEnum As Integer
        SW_SHOWNORMAL = 1
        SW_FORCEMINIMIZE = 11
        SW_HIDE = 0
        SW_MAXIMIZE = 3
        SW_MINIMIZE = 6
        SW_RESTORE = 9
        SW_SHOW = 5
        SW_SHOWDEFAULT = 10
        SW_SHOWMAXIMIZED = 3
        SW_SHOWMINIMIZED = 2
        SW_SHOWMINNOACTIVE = 7
        SW_SHOWNA = 8
        SW_SHOWNOACTIVATE = 4
    End Enum

    Declare Auto Function GetActiveWindow Lib "user32" Alias "GetActiveWindow" () As Integer
    Declare Auto Function SetActiveWindow Lib "user32" Alias "SetActiveWindow" (ByVal hwnd As Integer) As Integer

    Declare Auto Function ShowWindow Lib "user32" Alias "ShowWindow" (ByVal hwnd As Integer, ByVal nCmdShow As showWindowEnum) As Boolean
    Declare Auto Function GetWindowPlacement Lib "user32" Alias "GetWindowPlacement" (ByVal hWnd As IntPtr, ByRef lpwndpl As WINDOWPLACEMENT) As Boolean
    Declare Auto Function GetWindowThreadProcessId Lib "user32" Alias "GetWindowThreadProcessId" (ByVal hwnd As Integer, ByRef lpdwProcessId As Integer) As Integer
    ''' <summary>
    ''' W is ByRef, so a caller who passes a variable also gets back the minimized, maximized and
    ''' normal positions.
    ''' </summary>
    Function GetWindowState(ByVal hWnd As IntPtr, Optional ByRef W As WINDOWPLACEMENT = Nothing) As WINDOWPLACEMENT_SW_CMD
        ' GetWindowPlacement needs Length set to the structure's byte size before the call.
        W.Length = System.Runtime.InteropServices.Marshal.SizeOf(W)
        Dim success As Boolean = GetWindowPlacement(hWnd, W)
        If Not success Then
            ' -1 marks failure and matches none of the enum's values from 0 to 9.
            Return -1
        End If
        Return W.showCmd
    End Function
End Class
