' Keeps two string-keyed dictionaries, one with string values and one with object values, and
' exposes them to COM callers through plain methods for adding, looking up, removing, counting,
' clearing and flattening entries. Each group of methods works only on its own dictionary, so the
' two sets of entries never mix. The constructor must create both dictionaries before any method
' is called.
Imports System.Runtime.InteropServices

''' <summary>
''' Wrapper class for dictionaries with string keys (string values or object values).
'''  Is suited for late binding from other components via COM.
''' </summary>
<ComClass()>
<ComVisible(True)>
Public Class clsCOMDictionary

    ''' <summary>
    ''' Assigns the auto-property backing fields directly; without this, every method would hit a
    ''' Nothing dictionary.
    ''' </summary>
    Public Sub New()

        Me._DictStringString = New Dictionary(Of String, String)
        Me._DictStringObj = New Dictionary(Of String, Object)
    End Sub

    ''' <summary>
    ''' Generic types cannot be exposed to COM, so this property is hidden and COM clients reach the
    ''' dictionary only through the methods below.
    ''' </summary>
    <ComVisible(False)>
    Public Property DictStringString() As Dictionary(Of String, String)

    ''' <summary>
    ''' Without blnUpdateIfExists, a duplicate key makes Add throw. The catch then shows a message
    ''' box and returns False, and the stored value stays unchanged. With the flag set, an existing
    ''' key is overwritten instead.
    ''' </summary>
    Public Function AddStringStringEntry(strKey As String, strValue As String, Optional blnUpdateIfExists As Boolean = False) As Boolean
        Try
            If Not blnUpdateIfExists Then
                DictStringString.Add(strKey, strValue)
            Else
                If DictStringString.ContainsKey(strKey) Then
                    DictStringString(strKey) = strValue
                Else
                    DictStringString.Add(strKey, strValue)
                End If
            End If
            Return True
        Catch ex As Exception
            clsErrHandler.DisplayError(ex, "", clsErrHandler.ExHandlingModeEnum.DisplayMsgBox, clsEnums.OkProtectionLevelEnum.NoProtection, "", "Error-Display", True)
            Return False
        End Try
    End Function

    Public Function ContainsStringStringKey(strKey As String) As Boolean
        Return Me.DictStringString.ContainsKey(strKey)
    End Function

    Public Function ContainsStringStringValue(strValue As String) As Boolean
        Return Me.DictStringString.ContainsValue(strValue)
    End Function

    ''' <summary>
    ''' TryGetValue returns False and sets strRet_Value to Nothing when the key is absent; ByRef
    ''' hands the found value back to the caller.
    ''' </summary>
    Public Function GetStringStringValue(ByRef strKey As String, ByRef strRet_Value As String) As Boolean
        Return DictStringString.TryGetValue(strKey, strRet_Value)
    End Function

    ''' <summary>
    ''' Returns False rather than throwing when the key is absent.
    ''' </summary>
    Public Function RemoveStringStringEntry(ByRef strKey As String) As Boolean
        Return Me.DictStringString.Remove(strKey)
    End Function

    Public Function CountStringString() As Integer
        Return Me.DictStringString.Count
    End Function

    Public Sub ClearStringString()
        Me.DictStringString.Clear()
    End Sub

    ''' <summary>
    ''' Flattens the entries into alternating key and value, e.g. {"a":"1","b":"2"} gives
    ''' {"a","1","b","2"}. The array length is twice the count, with keys at even indices, in the
    ''' dictionary's enumeration order.
    ''' </summary>
    Public Function StringStringToStringArray() As String()
        Dim tmpList As New List(Of String)
        For Each _KeyValPair As KeyValuePair(Of String, String) In _DictStringString
            tmpList.Add(_KeyValPair.Key)
            tmpList.Add(_KeyValPair.Value)
        Next
        Return tmpList.ToArray()
    End Function

    <ComVisible(False)>
    Public Property DictStringObj() As Dictionary(Of String, Object)

    ''' <summary>
    ''' Same add-or-update rules as AddStringStringEntry, applied to the object-valued dictionary.
    ''' </summary>
    Public Function AddStringObjEntry(strKey As String, objValue As Object, Optional blnUpdateIfExists As Boolean = False) As Boolean
        Try
            If Not blnUpdateIfExists Then
                DictStringObj.Add(strKey, objValue)
            Else
                If DictStringObj.ContainsKey(strKey) Then
                    DictStringObj(strKey) = objValue
                Else
                    DictStringObj.Add(strKey, objValue)
                End If
            End If
            Return True
        Catch ex As Exception
            clsErrHandler.DisplayError(ex, "", clsErrHandler.ExHandlingModeEnum.DisplayMsgBox, clsEnums.OkProtectionLevelEnum.NoProtection, "", "Error-Display", True)
            Return False
        End Try
    End Function

    Public Function ContainsStringObjKey(strKey As String) As Boolean
        Return Me.DictStringObj.ContainsKey(strKey)
    End Function

    Public Function ContainsStringObjValue(objValue As Object) As Boolean
        Return Me.DictStringObj.ContainsValue(objValue)
    End Function

    Public Function GetStringObjValue(ByRef strKey As String, ByRef objRet_Value As Object) As Boolean
        Return DictStringObj.TryGetValue(strKey, objRet_Value)
    End Function

    Public Function RemoveStringObjEntry(ByRef strKey As String) As Boolean
        Return Me.DictStringObj.Remove(strKey)
    End Function

    Public Function CountStringObj() As Integer
        Return Me.DictStringObj.Count
    End Function

    Public Sub ClearStringObj()
        Me.DictStringObj.Clear()
    End Sub

    ''' <summary>
    ''' Same alternating key/value layout as StringStringToStringArray, with keys stored as Object.
    ''' </summary>
    Public Function StringObjToObjArray() As Object()
        Dim tmpList As New List(Of Object)
        For Each _KeyValPair As KeyValuePair(Of String, Object) In _DictStringObj
            tmpList.Add(_KeyValPair.Key)
            tmpList.Add(_KeyValPair.Value)
        Next
        Return tmpList.ToArray()
    End Function

End Class
