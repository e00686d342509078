' Converts text between character encodings and between strings and Base64, and exposes part of
' this to COM clients through the _clsEncoding interface. Every encoding specifier is resolved in
' GetEncodingFromEncodingNoOrName, which accepts a code page number, an encoding name, the two
' UTF-8 variants, or an empty or "ANSI" value for the default encoding. ChangeEncoding resolves
' both specifiers and passes the text through bytes into the target encoding. It reports failures
' with a message box and returns a caller-chosen value, and ChangeEncodingCOM is the COM-reachable
' wrapper around it. The Base64 helpers catch nothing, so malformed input reaches the caller as an
' exception.
Imports System.Runtime.InteropServices

''' <summary>
''' With ClassInterfaceType.None, COM clients see only the members declared on _clsEncoding, so the
''' shared ComVisible(False) helpers are reachable only from .NET code.
''' </summary>
<ComVisible(True), ClassInterface(ClassInterfaceType.None)>
Public Class clsEncoding
	Implements _clsEncoding
	'-------------------------------------------------

	Public Sub New()
	End Sub


	'commonly used encoding names:
	Public Const conEncodingName_utf_8 As String = "utf-8"
	''' <summary>
	''' This is not a name the framework recognises; only the special case in
	''' GetEncodingFromEncodingNoOrName turns it into a UTF-8 encoding that reports a byte order
	''' mark.
	''' </summary>
	Public Const conEncodingName_utf_8_BOM As String = "utf-8-BOM"

	Public Const conEncodingName_Win_1250 As String = "windows-1250"
	Public Const conEncodingName_Win_1252 As String = "windows-1252"
	Public Const conEncodingName_iso_8859_2 As String = "iso-8859-2"
	Public Const conEncodingName_iso_8859_1 As String = "iso-8859-1"
	Public Const conEncodingName_ASCII As String = "US-ASCII"
	''' <summary>
	''' An empty specifier makes GetEncodingFromEncodingNoOrName fall through to
	''' Text.Encoding.Default.
	''' </summary>
	Public Const conEncodingName_Default_ANSI As String = ""

	'---------------------------------------------------

	<ComVisible(False)>
	Overloads Public Shared Function ChangeEncoding(ByVal strTextIN As String, ByVal strEncodingNoOrNameIN As String, ByVal strEncodingNoOrNameOUT As String, Optional ByVal strRetOnError As String = "$ERROR$") As String
		Try

			' If either lookup fails, it returns Nothing after its own message box, so the
			' GetBytes call below throws and this method's Catch returns strRetOnError.
			Dim encInput As Text.Encoding = GetEncodingFromEncodingNoOrName(strEncodingNoOrNameIN)
			Dim encOutput As Text.Encoding = GetEncodingFromEncodingNoOrName(strEncodingNoOrNameOUT)

			Dim oldBytes() As Byte = encInput.GetBytes(strTextIN)
			' Characters the target encoding cannot represent are replaced by its fallback, so for
			' example converting "é" from utf-8 to US-ASCII yields "?". The byte-order-mark flag
			' of the UTF-8 variants does not affect these bytes.
			Dim newBytes() As Byte = Text.Encoding.Convert(encInput, encOutput, oldBytes)
			Dim r() As Char
			ReDim r(encOutput.GetCharCount(newBytes, 0, newBytes.Length) - 1)
			r = encOutput.GetChars(newBytes)
			Return New String(r)

		Catch ex As Exception
			' MsgBox shows a modal dialog and blocks until it is dismissed, including when the
			' call comes from a COM client.
			MsgBox(ex.Message & vbCrLf & ex.StackTrace)
			Return strRetOnError
		End Try
	End Function
	'---------------------------------------------------

	<ComVisible(True)>
	Public Function ChangeEncodingCOM(ByVal strTextIN As String, ByVal strEncodingNoOrNameIN As String, ByVal strEncodingNoOrNameOUT As String, Optional ByVal strRetOnError As String = "$ERROR$") As String Implements _clsEncoding.ChangeEncodingCOM
		Try

			Return ChangeEncoding(strTextIN, strEncodingNoOrNameIN, strEncodingNoOrNameOUT, strRetOnError)

		Catch ex As Exception
			MsgBox(ex.Message & vbCrLf & ex.StackTrace)
			Return strRetOnError
		End Try
	End Function
	'-------------------------------------------------------

	<ComVisible(False)>
	Public Shared Function GetEncodingFromEncodingNoOrName(ByVal strEncodingNoOrName As String) As Text.Encoding
		Try

			' Matching is case-insensitive, so "ansi" also selects the default encoding. A Nothing
			' argument makes ToUpper throw, which the Catch turns into a Nothing result.
			If strEncodingNoOrName.ToUpper = "ANSI" Then strEncodingNoOrName = ""
			Dim enc As Text.Encoding

			If strEncodingNoOrName.Length > 0 Then
				'a number or a name should be given
				'Note that encoding names are not case-sensitive. When retrieving the Encoding object, the name you specify is not necessarily the standard name of the System.Text.Encoding object returned by the GetEncoding method.
				'For a comprehensive list of the encoding names and code pages supported by .NET and .NET Core, see Code Page Identifiers.
				'https://docs.microsoft.com/dotnet/api/system.text.encoding.getencoding

				If IsNumeric(strEncodingNoOrName) Then
					' IsNumeric can accept strings that Integer.Parse rejects, such as "1252.5";
					' those throw here and end in the Catch. "1252", by contrast, yields code page
					' 1252.
					enc = System.Text.Encoding.GetEncoding(Integer.Parse(strEncodingNoOrName))
				Else
					If strEncodingNoOrName.ToUpper.Equals("UTF-8") Then
						' The constructor flag only controls whether GetPreamble returns a byte
						' order mark, which callers writing files can use.
						enc = New System.Text.UTF8Encoding(False)
					ElseIf strEncodingNoOrName.ToUpper.Equals("UTF-8-BOM") Then
						enc = New System.Text.UTF8Encoding(True)
					Else
						enc = Text.Encoding.GetEncoding(strEncodingNoOrName)
					End If

				End If
			Else
				'set to Win Default ANSI-Codepage
				enc = Text.Encoding.Default
			End If

			Return enc

		Catch ex As Exception
			MsgBox(ex.Message & vbCrLf & ex.StackTrace)
			Return Nothing
		End Try
	End Function
	'-------------------------------------------------------

	<ComVisible(False)>
	Public Shared Function GetEncodingUTF8(Optional ByVal blnGetUTF8_BOM As Boolean = False) As Text.Encoding
		Return New System.Text.UTF8Encoding(blnGetUTF8_BOM)
	End Function
	'-------------------------------------------------------

	Public Function Base64String2ByteArr(ByVal strBase64String As String) As Byte() Implements _clsEncoding.Base64String2ByteArr
		Return System.Convert.FromBase64String(strBase64String)
	End Function
	'-------------------------------------------------------

	Public Function Base64String2UTF8Text(ByVal strBase64String As String) As String Implements _clsEncoding.Base64String2UTF8Text
		Dim bytArr() As Byte = System.Convert.FromBase64String(strBase64String)
		' Byte sequences that are not valid UTF-8 decode to U+FFFD instead of throwing.
		Return System.Text.Encoding.UTF8.GetString(bytArr)
	End Function
	'-------------------------------------------------------

	Public Function UTF8String2Base64(ByVal strUTF8String As String) As String Implements _clsEncoding.UTF8String2Base64
		' The string's characters are encoded as UTF-8 before Base64, so "Hi" becomes bytes 0x48
		' 0x69 and then "SGk=". Base64String2UTF8Text reverses this.
		Dim bytArrUTF8() As Byte = System.Text.Encoding.UTF8.GetBytes(strUTF8String)
		Return System.Convert.ToBase64String(bytArrUTF8)
	End Function
	'-------------------------------------------------------


	<ComVisible(True)>
	Interface _clsEncoding
		''' <summary>
		''' The DispId numbers are what late-bound COM callers bind to, so renumbering them breaks
		''' existing callers.
		''' </summary>
		<DispId(1)> <ComVisible(True)> Function ChangeEncodingCOM(ByVal strTextIN As String, ByVal strEncodingNoOrNameIN As String, ByVal strEncodingNoOrNameOUT As String, Optional ByVal strRetOnError As String = "$ERROR$") As String
		<DispId(2)> Function Base64String2ByteArr(ByVal strBase64String As String) As Byte()
		<DispId(3)> Function Base64String2UTF8Text(ByVal strBase64String As String) As String
		<DispId(4)> Function UTF8String2Base64(ByVal strUTF8String As String) As String
	End Interface

End Class
'---------------------------------------------
'---------------------------------------------
'---------------------------------------------
'---------------------------------------------
