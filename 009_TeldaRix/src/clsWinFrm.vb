Imports System.Reflection
Imports System.Runtime.InteropServices
Imports System.Windows.Forms

''' <summary>
''' Shared helpers that search Windows Forms controls, make them read-only and map check states.
''' </summary>
Public Class clsWinFrm
    ''' <summary>
    ''' Steuerelementeliste aus  Windows-Form-Container-Control duchsuchen (Form)
    ''' </summary>
    ''' <param name="ctlContainer">Windows-Form-Container-Control</param>
    ''' <param name="blnListRecursive">Liste enthält die Control des Containers und aller untergeordneten Container</param>
    ''' <returns>Liste der Controls(Steuerelemente) im Container-Control oder Nothing</returns>
    Public Shared Function GetControlListFromContainerControl(ctlContainer As Control, Optional blnListRecursive As Boolean = True) As List(Of Control)
        ' The list is in depth-first pre-order, each control followed by its descendants. Example:
        ' a Form holding Panel1 (with TextBox1) and Button1 gives [Panel1, TextBox1, Button1].
        Dim lc As New List(Of Control)
        Try
            For Each ctlCurrent As Control In ctlContainer.Controls
                lc.Add(ctlCurrent)
                If blnListRecursive AndAlso ctlCurrent.HasChildren Then
                    lc.AddRange(GetControlListFromContainerControl(ctlCurrent, blnListRecursive))
                End If
            Next
            GetControlListFromContainerControl = lc

        Catch ex As System.Exception
            clsErrHandler.DisplayError(ex, "", clsErrHandler.ExHandlingModeEnum.ShowMessage, clsEnums.OkProtectionLevelEnum.None, "", "Error-Display", True)
            ' On error the message is shown and Nothing is returned instead of a partial list.
            GetControlListFromContainerControl = Nothing
        End Try
    End Function

    ''' <summary>
    ''' Container-Steuerelement nach Steuerelement durchsuchen
    ''' </summary>
    ''' <param name="ctlContainer">Windows-Form-Container-Control</param>
    ''' <param name="strControlName">Control(Steuerelementname)</param>
    ''' <param name="blnListRecursive">Liste enthält die Control des Containers und aller untergeordneten Container</param>
    ''' <returns>Control (Steuerelement) im Container-Control oder Nothing</returns>
    Public Shared Function FindControlOnContainerControl(ctlContainer As Control, strControlName As String, Optional blnListRecursive As Boolean = True) As Control
        Dim lc As List(Of Control)
        Dim ctl As Control

        lc = Nothing
        ctl = Nothing

        ' The first match in pre-order wins, so a later control with the same name is never
        ' returned.
        lc = GetControlListFromContainerControl(ctlContainer, blnListRecursive)
        For Each ctl In lc
            If (ctl.Name = strControlName) Then
                Return ctl
            End If
        Next

        FindControlOnContainerControl = Nothing
    End Function

    ''' <summary>
    ''' Windows-Form-Control-Propertys ReadOnly oder Enabled = 0 setzen
    ''' (Wenigstens die Hintergrundfarbe des Control sollte angepasst werden, um das ausgegraute Steuerelement erkennbar abzugrenzen)
    ''' </summary>
    ''' <param name="ctl">Windows-Form-Control</param>
    ''' <returns>true oder false: Property Überprüfung und/oder Änderung erfolgreich ausgeführt</returns>
    Public Shared Function SetControlReadOnly(ByRef ctl As Control, Optional blnShowErrorMsg As Boolean = True) As Boolean
        Dim strTypeName As String = ""

        Try
            strTypeName = ctl.GetType.FullName
            Select Case strTypeName
                Case "System.Windows.Forms.TextBox",
                     "System.Windows.Forms.DataGridView"
                    ' Late-bound assignment through CObj, which needs Option Strict Off for this
                    ' file.
                    CObj(ctl).ReadOnly = True
                Case Else
                    ' ReadOnly is used only when the control has a public Boolean ReadOnly
                    ' property. Otherwise the control is disabled, which also disables its child
                    ' controls.
                    If ControlHasProperty(ctl, "ReadOnly") Then
                        CObj(ctl).ReadOnly = True
                    Else
                        ctl.Enabled = False
                    End If
            End Select
            ' True means one of the two properties was set without an exception.
            SetControlReadOnly = True

        Catch ex As System.Exception
            If blnShowErrorMsg Then clsErrHandler.DisplayError(ex, "", clsErrHandler.ExHandlingModeEnum.ShowMessage, clsEnums.OkProtectionLevelEnum.None, "", "Error-Display", True)
            SetControlReadOnly = False
        End Try
    End Function

    ''' <summary>
    ''' Guis (Windows-Forms)
    ''' Informationen gewinnen
    ''' </summary>
    Public Shared Function ControlHasProperty(ctl As Control, strPrpName As String, Optional blnRetOnError As Boolean = False) As Boolean
        Dim prpFound As PropertyInfo

        Try
            Dim objType As Type = ctl.GetType()
            ' This matches only a public property of that name and of type Boolean. An ambiguous
            ' match goes to the catch and returns blnRetOnError.
            prpFound = objType.GetProperty(strPrpName, GetType(Boolean))
            ControlHasProperty = Not prpFound Is Nothing
        Catch ex As System.Exception
            clsErrHandler.DisplayError(ex, "", clsErrHandler.ExHandlingModeEnum.ShowMessage, clsEnums.OkProtectionLevelEnum.None, "", "Error-Display", True)
            ControlHasProperty = blnRetOnError
        End Try
    End Function

    ''' <summary>
    ''' Liefert das gecheckte RadioButton des Containercontrols oder Nothing
    ''' </summary>
    ''' <param name="ContainerCtl">Container-Control auf dem die radioButtons existieren</param>
    ''' <returns>Aktuell gecheckter radioButton oder Nothing</returns>
    Public Shared Function GetCheckedRadioButton(ContainerCtl As Control) As System.Windows.Forms.RadioButton
        Dim ctl As Control
        Dim rdbChecked As RadioButton
        Dim rdb As RadioButton
        Dim typCheck As Type

        rdbChecked = Nothing
        typCheck = GetType(RadioButton)

        ' Only direct children are scanned, and the type must be RadioButton exactly, so
        ' subclasses are skipped. The first checked button wins.
        For Each ctl In ContainerCtl.Controls
            Dim typCtl = ctl.GetType

            If typCtl.Equals(typCheck) Then
                rdb = ctl
                If rdb.Checked Then
                    rdbChecked = rdb
                    Exit For
                End If
            End If
        Next

        Return rdbChecked
    End Function

    ''' <summary>
    ''' Liefert das gecheckte RadioButton des Containercontrols oder Nothing
    ''' </summary>
    ''' <param name="ContainerCtl">Container-Control auf dem die radioButtons existieren</param>
    ''' <returns>vormals ausgewähltes radio-control</returns>
    Public Shared Function ClearAllRadioButtonsInContainer(ContainerCtl As Control) As RadioButton
        Dim rdb As RadioButton
        Dim rdbPrev As RadioButton
        Dim typCheck As Type

        rdb = Nothing
        typCheck = GetType(RadioButton)
        rdbPrev = Nothing

        ' Only the first checked button in the direct children is cleared and returned. Nothing
        ' means none was checked.
        For Each ctl As Control In ContainerCtl.Controls
            Dim typCtl = ctl.GetType

            If typCtl.Equals(typCheck) Then
                rdb = ctl
                If rdb.Checked Then
                    rdbPrev = rdb
                    rdb.Checked = False
                    Exit For
                End If
            End If
        Next

        Return rdbPrev
    End Function

    ''' <summary>
    ''' Checkbox Checkstate in BooleanThreeStateEnum umsetzen
    ''' </summary>
    ''' <param name="cbx">check-State</param>
    ''' <returns>BooleanThreeStateEnum</returns>
    Public Shared Function CheckBoxCheckStateToBooleanThreeState(cbx As CheckBox) As BooleanThreeStateEnum
        ' With ThreeState off, Checked is True for any state except Unchecked, so an Indeterminate
        ' state set from code still maps to TRUE.
        If cbx.ThreeState Then
            Select Case cbx.CheckState
                Case CheckState.Checked : Return BooleanThreeStateEnum.TRUE
                Case CheckState.Unchecked : Return BooleanThreeStateEnum.FALSE
                Case CheckState.Indeterminate : Return BooleanThreeStateEnum.Undefined
                ' This covers values outside the three CheckState members.
                Case Else : Return BooleanThreeStateEnum.Undefined
            End Select
        Else
            If cbx.Checked Then
                Return BooleanThreeStateEnum.TRUE
            Else
                Return BooleanThreeStateEnum.FALSE
            End If
        End If
    End Function

    ''' <summary>
    ''' Checkbox Checkstate in TriState umsetzen
    ''' </summary>
    ''' <param name="cbx">check-State</param>
    ''' <returns>TriState</returns>
    Public Shared Function CheckBoxCheckStateToTriState(cbx As CheckBox) As Microsoft.VisualBasic.TriState
        If cbx.ThreeState Then
            Select Case cbx.CheckState
                Case CheckState.Checked : Return TriState.True
                Case CheckState.Unchecked : Return TriState.False
                ' Indeterminate, and any other value, maps to UseDefault.
                Case Else : Return TriState.UseDefault
            End Select
        Else
            If cbx.Checked Then
                Return TriState.True
            Else
                Return TriState.False
            End If
        End If
    End Function


End Class
