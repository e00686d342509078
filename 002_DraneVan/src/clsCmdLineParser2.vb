Imports System.Collections.Specialized
Imports System.Text

''' <summary>
''' Splits a program's command line into key/value pairs.
''' </summary>
Public Class clsCmdLineParser2

    ''' <summary>
    ''' Each argument is "/Key=Value", "-Key=Value" or "Key=Value"; a value with blanks stands in
    ''' double quotes, which stay in the value. An argument without "=" is a switch with an empty
    ''' value when it has a prefix, else the unnamed argument under the key "". A later key wins.
    ''' For example, "/DBFullPath=""C:\a b.mdb"" /Run=true" gives DBFULLPATH = """C:\a b.mdb""" and
    ''' RUN = "true".
    ''' </summary>
    ''' <param name="blnKeysToUpper">Writes the keys in upper case.</param>
    ''' <param name="blnRemoveKeyPrefix">Drops the leading "/" or "-" of a key.</param>
    Public Shared Function ParseCmdLine(cmdLine As String, blnKeysToUpper As Boolean, blnRemoveKeyPrefix As Boolean) As StringDictionary
        Dim dict As New StringDictionary
        For Each strArg As String In SplitArgs(cmdLine)
            ' An argument quoted as a whole, such as "/Key=a b", loses its outer quotes.
            If strArg.Length > 1 AndAlso strArg.StartsWith("""") AndAlso strArg.EndsWith("""") AndAlso strArg.IndexOf("=") > 0 AndAlso strArg.IndexOf("""", 1) = strArg.Length - 1 Then
                strArg = strArg.Substring(1, strArg.Length - 2)
            End If
            Dim blnPrefix As Boolean = strArg.StartsWith("/") OrElse strArg.StartsWith("-")
            Dim intEq As Integer = strArg.IndexOf("="c)
            Dim strKey As String
            Dim strValue As String
            If intEq > 0 Then
                strKey = strArg.Substring(0, intEq)
                strValue = strArg.Substring(intEq + 1)
            ElseIf blnPrefix Then
                strKey = strArg
                strValue = ""
            Else
                strKey = ""
                strValue = strArg
            End If
            If blnRemoveKeyPrefix AndAlso blnPrefix Then strKey = strKey.Substring(1)
            If blnKeysToUpper Then strKey = strKey.ToUpper
            dict(strKey) = strValue
        Next
        Return dict
    End Function

    ''' <summary>Splits at blanks outside double quotes; the quotes stay.</summary>
    Private Shared Function SplitArgs(cmdLine As String) As List(Of String)
        Dim lst As New List(Of String)
        Dim sb As New StringBuilder
        Dim blnInQuotes As Boolean = False
        For Each c As Char In If(cmdLine, "")
            If c = """"c Then blnInQuotes = Not blnInQuotes
            If Char.IsWhiteSpace(c) AndAlso Not blnInQuotes Then
                If sb.Length > 0 Then lst.Add(sb.ToString)
                sb.Clear()
            Else
                sb.Append(c)
            End If
        Next
        If sb.Length > 0 Then lst.Add(sb.ToString)
        Return lst
    End Function

End Class
