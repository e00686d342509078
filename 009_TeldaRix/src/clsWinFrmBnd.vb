''' <summary>
''' Datenbindung von Windows.Forms-Controls an die Felder einer BindingSource über die Control-Namen.
''' </summary>
<Runtime.InteropServices.ComVisible(False)>
Public Class clsWinFrmBnd

    ''' <summary>
    ''' Bindet jedes Control im Container (auch in verschachtelten Containern), dessen Name einem Feldnamen entspricht
    ''' (auch mit Typ-Präfix aus drei Kleinbuchstaben, z.B. txtName für das Feld Name), an dieses Feld der BindingSource.
    ''' CheckBox bindet Checked, DateTimePicker und NumericUpDown binden Value, alle anderen Text; Labels nur mit blnBindLabels.
    ''' </summary>
    ''' <returns>Anzahl gebundener Controls oder -1 bei Fehler (intErrCnt wird dann erhöht)</returns>
    Public Shared Function DoControlsAutoDataBindingsByNames(ByVal ContainerControl As Control,
                                                             ByVal BndSrc As BindingSource,
                                                             ByVal FldNameList As List(Of String),
                                                             Optional ByVal blnBindLabels As Boolean = False,
                                                             Optional ByRef intErrCnt As Integer = 0) As Integer
        Dim intCnt As Integer = 0
        Try
            If FldNameList Is Nothing Then Return 0
            For Each ctl As Control In GetAllControls(ContainerControl)
                If TypeOf ctl Is Label AndAlso Not blnBindLabels Then Continue For
                Dim strFldName As String = GetFldNameForControl(ctl.Name, FldNameList)
                If strFldName Is Nothing Then Continue For
                Dim strPropName As String = "Text"
                If TypeOf ctl Is CheckBox Then
                    strPropName = "Checked"
                ElseIf TypeOf ctl Is DateTimePicker OrElse TypeOf ctl Is NumericUpDown Then
                    strPropName = "Value"
                End If
                Dim bndOld As Binding = ctl.DataBindings(strPropName)
                If bndOld IsNot Nothing Then ctl.DataBindings.Remove(bndOld)
                ctl.DataBindings.Add(strPropName, BndSrc, strFldName, True, DataSourceUpdateMode.OnValidation)
                intCnt += 1
            Next
            Return intCnt
        Catch ex As Exception
            intErrCnt += 1
            clsErrHandler.DisplayError(ex)
            Return -1
        End Try
    End Function

    ''' <summary>
    ''' Setzt jedes Control im Container, das an eines der Felder gebunden ist, auf schreibgeschützt
    ''' (TextBox: ReadOnly, andere: Enabled=False), mit blnHideControlsAdditionally auch unsichtbar.
    ''' </summary>
    ''' <returns>Anzahl gesetzter Controls oder -1 bei Fehler (intErrCnt wird dann erhöht)</returns>
    Public Shared Function SetColumnsBoundToFieldsReadOnly(ByVal ContainerControl As Control,
                                                           ByVal FldNameList As List(Of String),
                                                           Optional ByVal blnHideControlsAdditionally As Boolean = False,
                                                           Optional ByRef intErrCnt As Integer = 0) As Integer
        Dim intSetCnt As Integer = 0
        Try
            If FldNameList Is Nothing Then Return 0
            For Each ctl As Control In GetAllControls(ContainerControl)
                For Each bnd As Binding In ctl.DataBindings
                    If FldNameList.Contains(bnd.BindingMemberInfo.BindingField) Then
                        If TypeOf ctl Is TextBoxBase Then
                            CType(ctl, TextBoxBase).ReadOnly = True
                        Else
                            ctl.Enabled = False
                        End If
                        If blnHideControlsAdditionally Then ctl.Visible = False
                        intSetCnt += 1
                        Exit For
                    End If
                Next
            Next
            Return intSetCnt
        Catch ex As Exception
            intErrCnt += 1
            clsErrHandler.DisplayError(ex)
            Return -1
        End Try
    End Function

    Private Shared Function GetAllControls(ByVal ContainerControl As Control) As List(Of Control)
        Dim lst As New List(Of Control)
        For Each ctl As Control In ContainerControl.Controls
            lst.Add(ctl)
            If ctl.HasChildren Then lst.AddRange(GetAllControls(ctl))
        Next
        Return lst
    End Function

    Private Shared Function GetFldNameForControl(ByVal strCtlName As String, ByVal FldNameList As List(Of String)) As String
        For Each strFld As String In FldNameList
            If strCtlName.Equals(strFld, StringComparison.OrdinalIgnoreCase) Then Return strFld
        Next
        If strCtlName.Length > 3 AndAlso strCtlName.Substring(0, 3).ToLowerInvariant = strCtlName.Substring(0, 3) AndAlso Char.IsLetter(strCtlName(0)) Then
            Dim strRest As String = strCtlName.Substring(3)
            For Each strFld As String In FldNameList
                If strRest.Equals(strFld, StringComparison.OrdinalIgnoreCase) Then Return strFld
            Next
        End If
        Return Nothing
    End Function

End Class
