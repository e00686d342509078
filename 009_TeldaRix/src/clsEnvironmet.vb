' Reports facts about the running machine and session to .NET callers through shared functions,
' and to COM clients through the instance members of _clsEnvironmet. Most COM members only forward
' to the matching shared function. The information covers the OS version and bitness, computer,
' domain and user names, tick count, environment variable expansion, special folders, the primary
' screen size and the default printer. The name and folder lookups report failures through
' clsErrHandler.DisplayError and then return the sentinel "$ERROR$", so callers must compare
' against it. GetOSVersion instead returns an empty string without any message.
Option Explicit On

Imports System.Runtime.InteropServices

'gets env. variables
<ComVisible(True), ClassInterface(ClassInterfaceType.None)>
Public Class clsEnvironmet
	Implements _clsEnvironmet
	'-------------------------------------------------

	Public Sub New()
		' COM activation needs a public parameterless constructor. The class keeps no state, so a
		' new instance carries nothing over.
		MyBase.New()
	End Sub
	'-------------------------------------------------

	<ComVisible(False)>
	Public Shared Function GetOSVersion(Optional ByVal vRetType As OSVersionRetTypeEnum = OSVersionRetTypeEnum.osVersionNumber) As String
		Try
			' Values outside the three enum members, such as an unset 0 passed from COM, reach
			' Case Else and give an empty string.
			Select Case vRetType
				Case OSVersionRetTypeEnum.osVersionNumber
					' Version.ToString joins all four components with dots, whereas osVersionName
					' returns the descriptive platform string.
					Return System.Environment.OSVersion.Version.ToString

				Case OSVersionRetTypeEnum.osVersionName
					Return System.Environment.OSVersion.VersionString

				Case OSVersionRetTypeEnum.osVersionBuild
					Return System.Environment.OSVersion.Version.Build.ToString
				Case Else
					Return ""
			End Select
		Catch ex As Exception
			' Unlike the other lookups in this class, failures here are swallowed silently.
			Return ""
		End Try
	End Function
	'-------------------------------------------------

	<ComVisible(True)>
	Public Function GetOSVersionCOM(Optional ByVal vRetType As OSVersionRetTypeEnum = OSVersionRetTypeEnum.osVersionNumber) As String Implements _clsEnvironmet.GetOSVersionCOM
		Return GetOSVersion(vRetType)
	End Function
	'-------------------------------------------------

	<ComVisible(False)>
	Public Shared Function GetOSBitVersion() As OSBitVersion
		' This reports the operating system, not the process, so a 32-bit process on 64-bit
		' Windows still gets os64Bit.
		If System.Environment.Is64BitOperatingSystem Then
			Return OSBitVersion.os64Bit
		End If

		' osBitUndefined is never returned, because every case falls to one of the two defined
		' values.
		Return OSBitVersion.os32Bit
	End Function
	'-------------------------------------------------

	<ComVisible(True)>
	Public Function GetOSBitVersionCOM() As OSBitVersion Implements _clsEnvironmet.GetOSBitVersionCOM
		Return GetOSBitVersion()
	End Function
	'-------------------------------------------------

	<ComVisible(False)>
	Public Shared Function GetComputerName() As String
		Try
			Return System.Environment.MachineName
		Catch ex As Exception
			clsErrHandler.DisplayError(ex, "", clsErrHandler.ExHandlingModeEnum.ShowMsg, clsEnums.OkProtectionLevelEnum.NoProtection, "", "Error-Display", True)
			' The text "$ERROR$" is the failure marker that every name lookup in this class
			' shares.
			Return "$ERROR$"
		End Try
	End Function
	'-------------------------------------------------

	<ComVisible(True)>
	Public Function GetComputerNameCOM() As String Implements _clsEnvironmet.GetComputerNameCOM
		Return GetComputerName()
	End Function
	'-------------------------------------------------

	<ComVisible(False)>
	Public Shared Function GetUserDomainName() As String
		Try
			Return System.Environment.UserDomainName
		Catch ex As Exception
			clsErrHandler.DisplayError(ex, "", clsErrHandler.ExHandlingModeEnum.ShowMsg, clsEnums.OkProtectionLevelEnum.NoProtection, "", "Error-Display", True)
			Return "$ERROR$"
		End Try
	End Function
	'-------------------------------------------------

	<ComVisible(True)>
	Public Function GetUserDomainNameCOM() As String Implements _clsEnvironmet.GetUserDomainNameCOM
		Return GetUserDomainName()
	End Function
	'-------------------------------------------------

	<ComVisible(False)>
	Public Shared Function GetUserName() As String
		Try
			Return System.Environment.UserName
		Catch ex As Exception
			clsErrHandler.DisplayError(ex, "", clsErrHandler.ExHandlingModeEnum.ShowMsg, clsEnums.OkProtectionLevelEnum.NoProtection, "", "Error-Display", True)
			Return "$ERROR$"
		End Try
	End Function
	'-------------------------------------------------

	<ComVisible(True)>
	Public Function GetUserNameCOM() As String Implements _clsEnvironmet.GetUserNameCOM
		Return GetUserName()
	End Function
	'-------------------------------------------------

	'Gets the number of milliseconds elapsed since the system started.
	<ComVisible(True)>
	Public Function GetTickCount() As Integer Implements _clsEnvironmet.GetTickCount
		Try
			' Environment.TickCount is a signed 32-bit millisecond count, so it turns negative
			' after about 24.9 days of uptime (Integer.MaxValue ms) and wraps about every 49.7
			' days. Compare differences, not absolute values.
			Return System.Environment.TickCount
		Catch ex As Exception
			clsErrHandler.DisplayError(ex, "", clsErrHandler.ExHandlingModeEnum.ShowMsg, clsEnums.OkProtectionLevelEnum.NoProtection, "", "Error-Display", True)
			Return "$ERROR$"
		End Try
	End Function
	'-------------------------------------------------

	<ComVisible(True)>
	Public Function ExpandEnvironmentString(ByVal strToExpand As String) As String Implements _clsEnvironmet.ExpandEnvironmentString
		' Each %NAME% is replaced by that variable's value, and unknown names stay unchanged. For
		' example, "%TEMP%\x" becomes the temp path followed by "\x".
		Return System.Environment.ExpandEnvironmentVariables(strToExpand)
	End Function

	<ComVisible(True)>
	Public Function GetSpecialFolderCOM(ByVal intSpecialFolderKey As System.Environment.SpecialFolder) As String Implements _clsEnvironmet.GetSpecialFolderCOM
		' Unlike the other COM wrappers, this forwards to an instance method, not a shared one.
		Return GetSpecialFolder(intSpecialFolderKey)
	End Function

	<ComVisible(False)>
	Public Function GetSpecialFolder(ByVal intSpecialFolderKey As System.Environment.SpecialFolder) As String
		Try
			' A folder that does not exist on this system gives an empty string, while an
			' undefined enum value throws and ends in the Catch.
			Return System.Environment.GetFolderPath(intSpecialFolderKey)

		Catch ex As Exception
			clsErrHandler.DisplayError(ex, "", clsErrHandler.ExHandlingModeEnum.ShowMsg, clsEnums.OkProtectionLevelEnum.NoProtection, "", "Error-Display", True)
			Return "$ERROR$"
		End Try
	End Function
	'-------------------------------------------------

	<ComVisible(False)>
	Public Shared Function GetScreenResolution(ByVal strDirection_X_or_Y As String) As Integer
		Dim p_intRetVal As Integer
		'---------------------------------------------

		Select Case strDirection_X_or_Y.ToUpper
			Case "X"
				' Bounds covers the whole primary display including the taskbar, so a 1920x1080
				' primary screen gives 1920 for "X" and 1080 for "Y". Other monitors are ignored.
				p_intRetVal = System.Windows.Forms.Screen.PrimaryScreen.Bounds.Width
			Case "Y"
				p_intRetVal = System.Windows.Forms.Screen.PrimaryScreen.Bounds.Height
		End Select

		Return p_intRetVal
	End Function
	'-------------------------------------------------

	<ComVisible(True)>
	Public Function GetScreenResolutionCOM(ByVal strDirection_X_or_Y As String) As Integer Implements _clsEnvironmet.GetScreenResolutionCOM
		Return GetScreenResolution(strDirection_X_or_Y)
	End Function
	'-------------------------------------------------

	Public Shared Function GetWinDefaultPrinterName() As String
		Dim p_prcSet As System.Drawing.Printing.PrinterSettings
		'---------------------------------------------

		p_prcSet = New System.Drawing.Printing.PrinterSettings
		Return p_prcSet.PrinterName
	End Function
	'-------------------------------------------------

	Public Function GetWindDefaultPrinterNameCOM() As String Implements _clsEnvironmet.GetWindDefaultPrinterNameCOM
		Return GetWinDefaultPrinterName()
	End Function
	'-------------------------------------------------


	<ComVisible(True)>
	Public Enum OSVersionRetTypeEnum
		''' <summary>
		''' Numbering starts at 1, so a zero value falls to the Case Else in GetOSVersion.
		''' </summary>
		osVersionNumber = 1
		osVersionName = 2
		osVersionBuild = 3
	End Enum
	'-------------------------------------------------

	<ComVisible(True)>
	Public Enum OSBitVersion
		osBitUndefined = 0
		''' <summary>
		''' Each member's value equals its bit count, so a caller can use the number directly, for
		''' example 64.
		''' </summary>
		os32Bit = 32
		os64Bit = 64
	End Enum
	'-------------------------------------------------

	<ComVisible(True)>
	Interface _clsEnvironmet
		''' <summary>
		''' Fixed DispIds keep late-bound COM callers working even if members are reordered.
		''' </summary>
		<DispId(1)> <ComVisible(True)> Function GetOSVersionCOM(Optional ByVal vRetType As clsEnvironmet.OSVersionRetTypeEnum = clsEnvironmet.OSVersionRetTypeEnum.osVersionNumber) As String

		<DispId(2)> <ComVisible(True)> Function GetOSBitVersionCOM() As clsEnvironmet.OSBitVersion

		<DispId(3)> <ComVisible(True)> Function GetComputerNameCOM() As String

		<DispId(4)> <ComVisible(True)> Function GetUserDomainNameCOM() As String

		<DispId(5)> <ComVisible(True)> Function GetUserNameCOM() As String

		'Gets the number of milliseconds elapsed since the system started.
		<DispId(6)> <ComVisible(True)> Function GetTickCount() As Integer

		<DispId(7)> <ComVisible(True)> Function ExpandEnvironmentString(ByVal strToExpand As String) As String

		<DispId(8)> <ComVisible(True)> Function GetSpecialFolderCOM(ByVal intSpecialFolderKey As System.Environment.SpecialFolder) As String

		<DispId(9)> <ComVisible(True)> Function GetScreenResolutionCOM(ByVal strDirection_X_or_Y As String) As Integer

		<DispId(10)> Function GetWindDefaultPrinterNameCOM() As String
	End Interface

End Class
'-------------------------------------------------
'-------------------------------------------------
