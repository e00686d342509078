' Shared helper routines that format dates as SQL literals, build MD5 hex digests of files and
' strings, swap a matching value, move a file into a subfolder without overwriting, make temp file
' names, and start Internet Explorer or Windows Explorer. The methods share no state and can be
' called in any order. All but GetFileMD5Hash catch their own exceptions, show them in a message
' box and return a marker ("$ERROR$", an empty string, Nothing or False), so callers must check
' the result instead of relying on an exception.
Imports System.Security.Cryptography
Imports System.IO
Imports System.Text

Public Class clsToolsDiv

	Public Enum sqlLangEnum
		sqlLang_MSAccess = 1
		sqlLang_MSSQLServer = 2
	End Enum

	''' <summary>
	''' Returns a complete literal, delimiters included, ready to paste into SQL text. An enum value
	''' outside the two cases yields an empty string.
	''' </summary>
	Public Shared Function CreateSQLDate(ByVal dtmDate As DateTime, ByVal SQLLang As sqlLangEnum) As String

		Dim strSQL As String = String.Empty

		Try
			Select Case SQLLang
				Case sqlLangEnum.sqlLang_MSAccess
					'Datum als String für SQL formatieren (AccessSQL)
					strSQL = dtmDate.ToString("#yyyy-MM-dd HH:mm:ss#")
				Case sqlLangEnum.sqlLang_MSSQLServer
					'Datum als String für SQL formatieren (MSSQLServer)
					strSQL = dtmDate.ToString("\'yyyy-MM-dd HH:mm:ss.fff\'")
			End Select

			CreateSQLDate = strSQL
		Catch ex As Exception
			MsgBox(ex.Message & vbNewLine & ex.StackTrace)
			Return "$ERROR$"
		End Try

	End Function

	''' <summary>
	''' Returns 32 uppercase hex characters. There is no Try block here, so a missing or locked file
	''' throws to the caller.
	''' </summary>
	Public Shared Function GetFileMD5Hash(ByVal sFile As String) As String

		Dim oMD5 As New System.Security.Cryptography.MD5CryptoServiceProvider
		Dim hash As String = ""
		Dim hashByte() As Byte
		Dim tmpStrNewHash As String = ""

		' get file hash
		Dim fs As New System.IO.FileStream(sFile, System.IO.FileMode.Open, System.IO.FileAccess.Read, System.IO.FileShare.Read, 8192)
		' ComputeHash reads the stream to its end; the result is then read back from the Hash
		' property.
		oMD5.ComputeHash(fs)
		fs.Close()
		hashByte = oMD5.Hash

		' convert hash to string
		For lngCounter = 0 To hashByte.Length - 1
			' Hex drops leading zeros, so single digits are padded: byte 10 gives "A", which
			' becomes "0A".
			tmpStrNewHash = Hex(hashByte(lngCounter))
			If (Len(tmpStrNewHash) = 1) Then
				tmpStrNewHash = "0" & tmpStrNewHash
			End If
			hash &= tmpStrNewHash
		Next

		Return hash

	End Function

	''' <summary>
	''' Characters outside ASCII are turned into '?' before hashing, so the digest can differ from
	''' one over UTF-8 bytes of the same text.
	''' </summary>
	Public Shared Function GetStringMD5Hash(ByRef strStringToHash As String, _
											Optional ByVal strReturnUpperOrLowerCase As String = "lower", _
											Optional ByVal intFormatBlockSize As Integer = 0, _
											Optional ByVal strFormatChr As String = "-") As String

		Dim objMD5 As New MD5CryptoServiceProvider()
		Dim arrayOfData As Byte()
		Dim arrayOfHashValue As Byte()
		Dim builder As New StringBuilder()
		Dim HashedString As String = ""
		Dim strFormatted As String = ""

		Try

			'String codieren mit ASCII-Codepage-Tabelle (0-127)
			arrayOfData = System.Text.Encoding.ASCII.GetBytes(strStringToHash)

			'Aus codiertem String HashValue erzeugen..
			arrayOfHashValue = objMD5.ComputeHash(arrayOfData)

			'Für jedes Byte des HashValue (Array) eine Hex(48-57,97-102)-String erstellen..
			'und an einen Sammel-String anhängen, der später zurückgegeben wird
			For counter As Integer = 0 To arrayOfHashValue.Length - 1
				builder.Append(arrayOfHashValue(counter).ToString("x2"))
			Next

			' Any unrecognised case word falls back to lowercase.
			Select Case strReturnUpperOrLowerCase.ToLower

				Case "lower", "lowercase"
					HashedString = builder.ToString.ToLower
				Case "upper", "uppercase"
					HashedString = builder.ToString.ToUpper
				Case Else
					HashedString = builder.ToString.ToLower
			End Select

			If intFormatBlockSize > 0 Then
				Select Case intFormatBlockSize
					' Only sizes that divide 32 evenly are used; any other size returns the digest
					' unsplit. Example: size 8 gives 32 / 8 = 4 blocks,
					' "xxxxxxxx-xxxxxxxx-xxxxxxxx-xxxxxxxx".
					Case 1, 2, 4, 8, 16
						Dim lngCount As Integer = 32 / intFormatBlockSize
						For i = 1 To lngCount
							strFormatted &= HashedString.Substring((i - 1) * intFormatBlockSize, intFormatBlockSize) & strFormatChr
						Next
						' Removes the separator appended after the last block.
						strFormatted = strFormatted.Substring(0, strFormatted.Length - strFormatChr.Length)
					Case Else
						strFormatted = HashedString
				End Select
			Else
				strFormatted = HashedString
			End If

			Return strFormatted
		Catch ex As Exception
			MsgBox(ex.Message & vbNewLine & ex.StackTrace)
			Return "$ERROR$"
		End Try

	End Function

	''' <summary>
	''' Changes strValue in place only on a match, so a non-matching value reaches the caller
	''' unchanged.
	''' </summary>
	Public Shared Sub GetAlternativeValue(ByRef strValue As String, ByVal strReplaceIfEquals As String, ByVal strAlternativeValue As String, Optional ByVal blnIgnoreCase As Boolean = True)
		Try
			If String.Compare(strValue, strReplaceIfEquals, blnIgnoreCase) = 0 Then
				strValue = strAlternativeValue
			End If
		Catch ex As Exception
			MsgBox(ex.Message & vbNewLine & ex.StackTrace)
		End Try
	End Sub

	Public Shared Function MoveFileToSubfolder(ByVal strFileFullPath As String, Optional ByVal strSubFolderName As String = "Archiv") As String
		Dim strNewPath As String
		Dim fiFile As FileInfo
		Dim strSubPath As String
		Dim strSubFileNameSuffix As String
		Dim lngCounter As Integer = 0

		Try
			If Not File.Exists(strFileFullPath) Then
				Return "$ERROR$"
			End If

			fiFile = New FileInfo(strFileFullPath)

			'Pfad zum Archivordner festlegen
			strSubPath = System.IO.Path.Combine(fiFile.Directory.FullName, strSubFolderName)
			'Archivordner erstellen falls dieser nicht existiert
			If Not Directory.Exists(strSubPath) Then
				Directory.CreateDirectory(strSubPath)
			End If

			'Neuen Pfad zum Archivordner + Dateiname + Suffix + Extension bilden
			Do Until 1 = 0
				If lngCounter = 0 Then
					strSubFileNameSuffix = String.Empty
				Else
					strSubFileNameSuffix = "~(" & lngCounter.ToString & ")"
				End If
				strNewPath = System.IO.Path.Combine(strSubPath, Path.GetFileNameWithoutExtension(strFileFullPath) & strSubFileNameSuffix & Path.GetExtension(strFileFullPath))
				lngCounter = lngCounter + 1
				If (File.Exists(strNewPath)) = False Then
					Exit Do
				End If
			Loop

			'Datei mit bestehendem Namen verschieben
			fiFile.MoveTo(strNewPath)

			Return strNewPath
		Catch ex As Exception
			MsgBox(ex.Message & vbNewLine & ex.StackTrace)
			Return "$ERROR$"
		End Try
	End Function

	''' <summary>
	''' Returns the started process, or Nothing if the start fails.
	''' </summary>
	Public Shared Function StartIE(Optional ByVal strNavigateToAdr As String = "") As System.Diagnostics.Process
		Dim strIeExeName As String = String.Empty
		Try
			strIeExeName = "iexplore.exe"
			Dim IEProc As System.Diagnostics.Process = System.Diagnostics.Process.Start(strIeExeName, strNavigateToAdr)
			Return IEProc
		Catch ex As Exception
			MsgBox(ex.Message & vbNewLine & ex.StackTrace)
			Return Nothing
		End Try
	End Function

	''' <summary>
	''' GetTempFileName creates an empty file. Only its base name is reused with the requested
	''' extension.
	''' </summary>
	Public Shared Function GetTmpFileFullName(Optional ByVal strUseThisExtension As String = "tmp") As String
		Dim tmpTempFileFullPath As String = ""
		Dim tmpTempFileNameExt As String
		Dim tmpTempFileName As String

		Try
			tmpTempFileName = Path.GetTempFileName
			If strUseThisExtension.Length > 0 Then
				tmpTempFileNameExt = Path.GetFileNameWithoutExtension(tmpTempFileName) & "." & strUseThisExtension
			Else
				tmpTempFileNameExt = Path.GetFileNameWithoutExtension(tmpTempFileName)
			End If
			tmpTempFileFullPath = Path.Combine(Path.GetTempPath, tmpTempFileNameExt)
			' With a different extension the created file is deleted, so the returned path does
			' not exist yet. With the default "tmp" the names match and the empty file is kept.
			If String.Compare(tmpTempFileFullPath, tmpTempFileName, True) <> 0 Then
				File.Delete(tmpTempFileName)
			End If
			Return tmpTempFileFullPath
		Catch ex As Exception
			MsgBox(ex.Message & vbNewLine & ex.StackTrace)
			Return ""
		End Try
	End Function

	Public Shared Function ShowWinExplorer(Optional ByVal vInitDirOrFileToSelect As String = "", _
	Optional ByVal intWindowStyle As ProcessWindowStyle = ProcessWindowStyle.Normal) As Boolean

		Dim strParameter As String

		Try
			' An existing file is opened with /select so Explorer highlights it. Any other value
			' is passed to /root as the folder to open.
			If File.Exists(vInitDirOrFileToSelect) Then
				strParameter = "/select,""" & vInitDirOrFileToSelect & """"
			Else
				strParameter = "/root,""" & vInitDirOrFileToSelect & """"
			End If

			Dim tmpShellExecEx As New Process
			tmpShellExecEx.StartInfo.FileName = "explorer.exe"
			tmpShellExecEx.StartInfo.Arguments = strParameter
			tmpShellExecEx.StartInfo.WindowStyle = intWindowStyle
			tmpShellExecEx.Start()

			' True means only that Explorer was started, not that the path was found.
			Return True
		Catch ex As Exception
			MsgBox(ex.Message & vbNewLine & ex.StackTrace)
			Return False
		End Try
	End Function

End Class
