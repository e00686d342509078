' Exposes a Stopwatch subclass to COM, adding an empty Dummy method.
Imports System.Runtime.InteropServices

<ComClass()>
<ComVisible(True)>
Public Class cls_InheritTest
    Inherits Stopwatch


    Public Sub Dummy()

    End Sub


End Class
