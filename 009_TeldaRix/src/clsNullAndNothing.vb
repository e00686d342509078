''' <summary>
''' Umwandlungen zwischen Nothing, DBNull und Leerstring ("NullStr").
''' </summary>
<Runtime.InteropServices.ComVisible(False)>
Public Class clsNullAndNothing

    ''' <summary>
    ''' Nothing oder DBNull ergibt objDftVal, sonst den Wert selbst.
    ''' </summary>
    Public Shared Function Nz(ByVal objVal As Object, Optional ByVal objDftVal As Object = "") As Object
        If objVal Is Nothing OrElse objVal Is DBNull.Value Then Return objDftVal
        Return objVal
    End Function

    ''' <summary>
    ''' Leerstring ergibt Nothing.
    ''' </summary>
    Public Shared Function NullStr2Nothing(ByVal str As String) As String
        If str IsNot Nothing AndAlso str.Length = 0 Then Return Nothing
        Return str
    End Function

    ''' <summary>
    ''' Nothing (und DBNull) ergibt den Leerstring, sonst den Wert als Text.
    ''' </summary>
    Public Shared Function Nothing2NullStr(ByVal objVal As Object) As String
        Return Convert.ToString(objVal)
    End Function

    ''' <summary>
    ''' Nothing ergibt DBNull, sonst den Wert selbst.
    ''' </summary>
    Public Shared Function Nothing2DBNull(ByVal objVal As Object) As Object
        If objVal Is Nothing Then Return DBNull.Value
        Return objVal
    End Function

    ''' <summary>
    ''' Nothing-String ergibt DBNull (ein Leerstring bleibt).
    ''' </summary>
    Public Shared Function Nothing2DBNullOnString(ByVal str As String) As Object
        If str Is Nothing Then Return DBNull.Value
        Return str
    End Function

    ''' <summary>
    ''' DBNull oder Nothing ergibt objDftVal, sonst den Wert selbst.
    ''' </summary>
    Public Shared Function DBNull2Value(ByVal objVal As Object, ByVal objDftVal As Object) As Object
        If objVal Is Nothing OrElse objVal Is DBNull.Value Then Return objDftVal
        Return objVal
    End Function

    ''' <summary>
    ''' DBNull ergibt Nothing.
    ''' </summary>
    Public Shared Function DBNull2Nothing(ByVal objVal As Object) As Object
        If objVal Is DBNull.Value Then Return Nothing
        Return objVal
    End Function

    ''' <summary>
    ''' DBNull oder Nothing ergibt Nothing, sonst den Wert als Text.
    ''' </summary>
    Public Shared Function DBNull2NothingString(ByVal objVal As Object) As String
        If objVal Is Nothing OrElse objVal Is DBNull.Value Then Return Nothing
        Return Convert.ToString(objVal)
    End Function

    ''' <summary>
    ''' Nothing oder Leerstring ergibt objDftVal, sonst den Text selbst.
    ''' </summary>
    Public Shared Function NullStrOrNothing2Value(ByVal str As String, ByVal objDftVal As Object) As Object
        If String.IsNullOrEmpty(str) Then Return objDftVal
        Return str
    End Function

    ''' <summary>
    ''' Nothing ergibt DBNull; ein Leerstring ergibt DBNull, wenn blnNullStr2DBNull gesetzt ist.
    ''' </summary>
    Public Shared Function NullStrOrNothing2DBNull(ByVal objVal As Object, Optional ByVal blnNullStr2DBNull As Boolean = True) As Object
        If objVal Is Nothing Then Return DBNull.Value
        If blnNullStr2DBNull AndAlso TypeOf objVal Is String AndAlso CStr(objVal).Length = 0 Then Return DBNull.Value
        Return objVal
    End Function

End Class
