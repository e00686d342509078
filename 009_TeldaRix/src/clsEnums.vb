Option Strict On
Option Explicit On

Imports System.Runtime.InteropServices

'handling of enum values ***
<ComVisible(True), ClassInterface(ClassInterfaceType.None)>
Public Class clsEnums
    Implements _clsEnums
	'-------------------------------------------

	'--- declare your Enum classes within a class shell to avoid naming conflicts
	'    and access them using the class name (and dot):
	'       e.g: clsEnumX.MyEnum.Item1 ***
	'-------------------------------------------

	Public Sub New()

	End Sub
	'-------------------------------------------


	Public Function EnumToDataTableCOM(ByVal enumType As Type,
							 Optional ByVal strSortBy_ID_or_Name As String = "ID",
							 Optional ByVal strUnderscoreReplaceChar As String = " ",
							 Optional ByVal strCutThisInitNameChars As String = "",
							 Optional ByVal strFilterExpr As String = "",
							 Optional ByVal blnAddNULLvalue As Boolean = False,
							 Optional ByVal strNULLvalueName As String = "(n/a)") _
							 As DataTable Implements _clsEnums.EnumToDataTableCOM
		Return EnumToDataTable(enumType, strSortBy_ID_or_Name, strUnderscoreReplaceChar, strCutThisInitNameChars, strFilterExpr, blnAddNULLvalue, strNULLvalueName)
	End Function
	'-------------------------------------------

	Public Shared Sub EnumToComboBox(ByVal cbo As System.Windows.Forms.ComboBox, ByVal enumType As Type,
									Optional ByVal strSortBy_ID_or_Name As String = "ID",
							 Optional ByVal strUnderscoreReplaceChar As String = " ",
							 Optional ByVal strCutThisInitNameChars As String = "",
							 Optional ByVal strFilterExpr As String = "")
		' No NULL row is added for combo boxes.
		Dim datSource As DataTable = clsEnums.EnumToDataTable(enumType, strSortBy_ID_or_Name, strUnderscoreReplaceChar, strCutThisInitNameChars, strFilterExpr)
		clsListControl.SetDataSource(cbo, datSource, _
		 "0", "1", Nothing, -1)
	End Sub
	'-------------------------------------------

	<ComVisible(False)> _
	Public Shared Function EnumToDataTable(ByVal enumType As Type, _
								 Optional ByVal strSortBy_ID_or_Name As String = "ID", _
								 Optional ByVal strUnderscoreReplaceChar As String = " ", _
								 Optional ByVal strCutThisInitNameChars As String = "", _
								 Optional ByVal strFilterExpr As String = "", _
								 Optional ByVal blnAddNULLvalue As Boolean = False, _
								 Optional ByVal strNULLvalueName As String = "(n/a)") _
								 As DataTable
		' enumType is used before the Try, so Nothing throws NullReferenceException to the caller
		' instead of showing a message.
		Dim datEnum As New DataTable("Enum_" & enumType.Name)
		Dim viewEnum As DataView
		Dim dRows As DataRowCollection
		Dim enumUnderlyingValue As Integer = 0
		Dim enumName As String = ""
		Try
			'create 2 columns:
			With datEnum.Columns
				.Add("ID", GetType(Integer))
				.Add("Name", GetType(String))

			End With

			dRows = datEnum.Rows

			' Enum.Parse yields the enum value, which the Integer ID column converts to its
			' number. Aliases give several rows with one ID. An enum whose values do not fit in
			' Int32 makes the whole call fail.
			For Each enumName In System.Enum.GetNames(enumType)
				' The prefix is cut after underscores are replaced, so it must use the replacement
				' character. E.g. "permLvl_Read" with " " becomes "permLvl Read", and cutting
				' "permLvl " leaves "Read".
				Dim strAdaptedEnumName As String = enumName.Replace("_", strUnderscoreReplaceChar)
				If Not strCutThisInitNameChars = "" Then
					'e.g.: we replaced "ParamSet_" with whatever char(s):
					If strAdaptedEnumName.StartsWith(strCutThisInitNameChars) Then
						strAdaptedEnumName = strAdaptedEnumName.Substring(strCutThisInitNameChars.Length)
					End If
				End If
				'add the new row to the DataTable:
				dRows.Add(New Object() {System.Enum.Parse(enumType, enumName), strAdaptedEnumName})
			Next enumName
			dRows = Nothing

			If blnAddNULLvalue Then
				' The NULL row gets DBNull as ID and is added before filtering, so strFilterExpr
				' can remove it.
				datEnum.Rows.Add(New Object() {DBNull.Value, strNULLvalueName})
			End If

			viewEnum = New DataView(datEnum)

			If Not strFilterExpr = "" Then
				' The filter uses DataColumn expression syntax over the columns ID and Name, e.g.
				' "ID > 0". An invalid expression is caught below and the result is Nothing.
				viewEnum.RowFilter = strFilterExpr
			End If

			' Only "ID" or "Name" in any case sorts the rows. Any other value keeps the order
			' Enum.GetNames returns.
			If strSortBy_ID_or_Name.Equals("ID", StringComparison.OrdinalIgnoreCase) _
			OrElse strSortBy_ID_or_Name.Equals("Name", StringComparison.OrdinalIgnoreCase) Then
				viewEnum.Sort = strSortBy_ID_or_Name
			End If

			' ToTable copies only the rows that pass the filter, in view order, into a new table.
			Return viewEnum.ToTable

		Catch ex As Exception
			clsErrHandler.DisplayError(ex, "", clsErrHandler.ExHandlingModeEnum.ShowMsg, OkProtectionLevelEnum.NoProtection, "", "Error-Display", True)
			Return Nothing
		End Try
	End Function
	'-------------------------------------------

	Public Shared Function EnumToValueListString(ByVal enumType As Type,
												 Optional ByVal strSortBy_ID_or_Name As String = "ID",
												 Optional ByVal strIDNameSepChar As String = ";",
												 Optional ByVal strRecordSepChar As String = ";",
												 Optional ByVal strUnderscoreReplaceChar As String = "_",
												 Optional ByVal strCutInitNameChars As String = "",
												 Optional ByVal strFilterExpr As String = "") _
												 As String
		Dim sb As New System.Text.StringBuilder
		Dim dt As DataTable

		Try
			'this returns a list collector string of ID SepChar Name pairs for each enum item (of enumtype)
			'separated by the sepchar of the 4th param for lists, assigning it to list controls with 2 columns

			dt = clsEnums.EnumToDataTable(enumType, strSortBy_ID_or_Name, strUnderscoreReplaceChar, strCutInitNameChars, strFilterExpr)
			Dim row As DataRow
			' If EnumToDataTable returned Nothing, this loop throws and the Catch returns Nothing.
			For Each row In dt.Rows
				' With both separators ";" the rows build "1;permLvl_Read;2;permLvl_Edit;" before
				' the last separator is cut.
				sb.Append(row.Item(0).ToString).Append(strIDNameSepChar).Append(row.Item(1).ToString).Append(strRecordSepChar)
			Next

			'cut last rec sep char from generated string:
			Return clsString.CutString(sb.ToString, strRecordSepChar, clsEnums.CutStringLeftRightEnum.CutStringRight, True, False, -1, 0)
		Catch ex As Exception
			clsErrHandler.DisplayError(ex, "", clsErrHandler.ExHandlingModeEnum.ShowMsg, OkProtectionLevelEnum.NoProtection, "", "Error-Display", True)
			Return Nothing
		End Try

	End Function
	'-------------------------------------------

	Public Function EnumToValueListStringCOM(ByVal enumType As Type,
											 Optional ByVal strSortBy_ID_or_Name As String = "ID",
											 Optional ByVal strIDNameSepChar As String = ";",
											 Optional ByVal strRecordSepChar As String = ";",
											 Optional ByVal strUnderscoreReplaceChar As String = "_",
											 Optional ByVal strCutInitNameChars As String = "",
											 Optional ByVal strFilterExpr As String = "") _
											 As String Implements _clsEnums.EnumToValueListStringCOM
		Return EnumToValueListString(enumType, strSortBy_ID_or_Name, strIDNameSepChar, strRecordSepChar, strUnderscoreReplaceChar, strCutInitNameChars, strFilterExpr)
	End Function
	'-------------------------------------------

	<System.Diagnostics.DebuggerStepThrough()>
	Public Shared Function EnumValToNumString(ByVal intEnumItem As Integer) As String
		' "D" gives the plain decimal number, e.g. permVal_Edit passed as Integer gives "3", not
		' the member name.
		Return intEnumItem.ToString("D")
	End Function

	Public Shared Function ValToNumStr(ByVal intEnumItem As Integer) As String
		Return intEnumItem.ToString("D")
	End Function

	Public Shared Function ValToInt(ByVal intEnumItem As Integer) As Integer
		Return intEnumItem
	End Function

	''' <summary>
	''' A Nothing objValue throws NullReferenceException.
	''' </summary>
	Public Shared Function ValueTypeIsEnum(ByRef objValue As Object) As Boolean
		If objValue.GetType.IsEnum Then Return True
		Return False
	End Function
	'-------------------------------------------

	Public Shared Function ElementNameToEnumVal(ByVal EnumType As Type, _
												ByVal strElementName As String, _
												Optional ByVal blnIgnoreCase As Boolean = True, _
												Optional ByVal intRetOnNotFound As Integer = Integer.MinValue, _
												Optional ByVal blnThrowExOnNotFound As Boolean = True _
												) As Object
		Try
			' Parse also accepts numbers and comma-separated names. E.g. "permLvl_Read,
			' permLvl_Edit" gives 3, and "3" gives 3 even where no member has that value.
			Return System.Enum.Parse(EnumType, strElementName, blnIgnoreCase)
		Catch ex As Exception
			If blnThrowExOnNotFound Then
				Throw
			End If
			' Any exception ends here, including a Nothing type or name. The result is then a
			' boxed Integer, Integer.MinValue by default.
			Return intRetOnNotFound
		End Try
	End Function
	'-------------------------------------------

	Public Shared Function ValueIsEnumElement(ByVal intVal As Integer, ByVal enumType As Type) As Boolean
		' Only single member values match, so 3 for permLvlEnum returns False. CInt overflows for
		' values outside Int32.
		For Each objEnumVal As Object In System.Enum.GetValues(enumType)
			'fast check without exceptions
			If CInt(objEnumVal).Equals(intVal) Then
				Return True
			End If
		Next
		Return False
	End Function
	'-------------------------------------------

	<ComVisible(True)>
	Sub DummySubForCOMVisibleNoErrorWarnung() Implements _clsEnums.DummySubForCOMVisibleNoErrorWarnung
		'needed to remove not needed 'ComVisible: false' warning:
		'warning BC42376: ComVisible attribute on class which implements interfaces is not allowed
		'----------------------------------------------------------
		MsgBox("hello dummy")
	End Sub
	'-------------------------------------------

	'***Enumerations*** ***
	'-------------------------------------------

	Public Enum FormWindowStateEnum
		'same decl as in System.Windows.Forms
		Normal = 0
		Minimized = 1
		Maximized = 2
	End Enum
	'-------------------------------------------

	Public Enum FormStartPositionEnum
		'Indicates that the position of the form is determined by the Windows Default Location value. 
		WindowsDefaultLocation = 2
		'Indicates that the position of the form is determined by the 
		'Windows Default Bounds value. The bounds of the form are set to the default size. 
		WindowsDefaultBounds = 3
		'Indicates that the form is centered on the current display, and has 
		'the dimensions specified in the form's size.
		CenterScreen = 1
		'Indicates that the position of the form is determined by its Location property.
		Manual = 0
		'Indicates that the form is centered within the bounds of its parent form.
		CenterParent = 4
	End Enum
	'-------------------------------------------

	<ComVisible(True)>
	Public Enum DialogResultEnum
		'Specifies constants defining which button is clicked on a Windows Form
		'same decl as in System.Windows.Forms.DialogResult
		None = 0
		OK = 1
		Cancel = 2
		Abort = 3
		Retry = 4
		Ignore = 5
		Yes = 6
		No = 7
	End Enum
	'-------------------------------------------

	<ComVisible(True)>
	Public Enum permLvlEnum
		''' <summary>
		''' Each level is a separate power of two so levels combine with Or and test with And.
		''' </summary>
		permLvl_Read = 1
		permLvl_Edit = 2
		permLvl_Add = 4
		permLvl_Delete = 8
	End Enum
	'-------------------------------------------

	<ComVisible(True)>
	Public Enum PermValEnum
		''' <summary>
		''' Every value except DenyAll includes Read (1), e.g. permVal_EditDelete = 1 + 2 + 8 = 11.
		''' </summary>
		permVal_DenyAll = 0
		permVal_ReadOnly = 1
		permVal_Edit = 1 + 2
		permVal_Add = 1 + 4
		permVal_EditAdd = 1 + 2 + 4
		permVal_ReadDelete = 1 + 8
		permVal_EditDelete = 1 + 2 + 8
		permVal_AddDelete = 1 + 4 + 8
		permVal_EditAddDelete = 1 + 2 + 4 + 8
		''' <summary>
		''' Names from other versions. DataView, DataChanging, DataAdding and DataDeleting are the
		''' single permission bits, so DataView + DataChanging + DataAdding + DataDeleting is
		''' permVal_EditAddDelete.
		''' </summary>
		clsEnums_ALL = permVal_EditAddDelete
		InsertRecProhibited = permVal_EditDelete
		ViewEvaluateOnly = permVal_ReadOnly
		DataView = permVal_ReadOnly
		DataChanging = 2
		DataAdding = 4
		DataDeleting = 8
	End Enum
	'-------------------------------------------

	<ComVisible(True)>
	Public Enum ProcessWindowStyleEnum
		'Specifies the window state to use when the process is started.
		normal = System.Diagnostics.ProcessWindowStyle.Normal
		''' <summary>
		''' Values are taken from ProcessWindowStyle so a cast between the two enums keeps its
		''' meaning.
		''' </summary>
		hidden = System.Diagnostics.ProcessWindowStyle.Hidden
		minimized = System.Diagnostics.ProcessWindowStyle.Minimized
		maximized = System.Diagnostics.ProcessWindowStyle.Maximized
	End Enum
	'-------------------------------------------

	<ComVisible(True)>
	Public Enum AutoSizeDataGridColumsEnum
		''' <summary>
		''' Values are taken from DataGridViewAutoSizeColumnMode so a cast between the two enums
		''' keeps its meaning.
		''' </summary>
		none = System.Windows.Forms.DataGridViewAutoSizeColumnMode.None
		AllCells = System.Windows.Forms.DataGridViewAutoSizeColumnMode.AllCells
		AllCellsExceptHeader = System.Windows.Forms.DataGridViewAutoSizeColumnMode.AllCellsExceptHeader
		ColumnHeader = System.Windows.Forms.DataGridViewAutoSizeColumnMode.ColumnHeader
		DisplayedCells = System.Windows.Forms.DataGridViewAutoSizeColumnMode.DisplayedCells
		DisplayedCellsExceptHeader = System.Windows.Forms.DataGridViewAutoSizeColumnMode.DisplayedCellsExceptHeader
		Fill = System.Windows.Forms.DataGridViewAutoSizeColumnMode.Fill
	End Enum
	'-------------------------------------------


	<ComVisible(True)>
	Public Enum OkProtectionLevelEnum
		'possible error protection levels
		NoProtection
		''' <summary>
		''' The values are implicit, 0 to 5 in declaration order; inserting a member renumbers those
		''' after it.
		''' </summary>
		OneDigit
		TwoDigits
		ThreeDigits
		FourCharCode
		FiveCharCode
		''' <summary>
		''' Names from other versions: None means NoProtection; FilesProtected (file dialogs) shows the
		''' error without a code.
		''' </summary>
		None = NoProtection
		FilesProtected = NoProtection
	End Enum
	'-------------------------------------------

	<ComVisible(True)>
	Public Enum CutStringLeftRightEnum
		''' <summary>
		''' CutStringBoth is CutStringLeft Or CutStringRight (1 Or 2 = 3).
		''' </summary>
		CutStringLeft = 1
		CutStringRight = 2
		CutStringBoth = 3
		''' <summary>
		''' Names from other versions.
		''' </summary>
		Left = CutStringLeft
		RightOhneCutString = CutStringRight
	End Enum
	'-------------------------------------------

	<ComVisible(True)>
	Public Enum ShowFormMode
		''' <summary>
		''' The values are implicit, 0 to 3 in declaration order.
		''' </summary>
		dontShow
		show
		showTopLevel
		showDialog
		''' <summary>
		''' Names from other versions: the modal ones mean showDialog, the others show.
		''' </summary>
		Modal = showDialog
		clsEnums_Modal = showDialog
		DialogForm = showDialog
		SelectListWithBtns2 = showDialog
		NormalForm = show
		[ReadOnly] = show
		ResultOnly = show
	End Enum
	'-------------------------------------------

	<ComVisible(True)>
	Interface _clsEnums
		''' <summary>
		''' COM clients bind to these DispIds; renumbering them breaks existing late-bound callers.
		''' </summary>
		<DispId(1)> Function EnumToDataTableCOM(ByVal enumType As Type,
									 Optional ByVal strSortBy_ID_or_Name As String = "ID",
									 Optional ByVal strUnderscoreReplaceChar As String = " ",
									 Optional ByVal strCutThisInitNameChars As String = "",
									 Optional ByVal strFilterExpr As String = "",
								 Optional ByVal blnAddNULLvalue As Boolean = False,
								 Optional ByVal strNULLvalueName As String = "(n/a)") _
								 As DataTable


		<DispId(2)> Function EnumToValueListStringCOM(ByVal enumType As Type,
												 Optional ByVal strSortBy_ID_or_Name As String = "ID",
												 Optional ByVal strIDNameSepChar As String = ";",
												 Optional ByVal strRecordSepChar As String = ";",
												 Optional ByVal strUnderscoreReplaceChar As String = "_",
												 Optional ByVal strCutInitNameChars As String = "",
												 Optional ByVal strFilterExpr As String = "") _
												 As String

		<ComVisible(True)>
		<DispId(3)> Sub DummySubForCOMVisibleNoErrorWarnung()

	End Interface

End Class
'------------------------------------------------------------
'------------------------------------------------------------
