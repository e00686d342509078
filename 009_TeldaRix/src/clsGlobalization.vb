Public Class clsGlobalization

    Public Shared Function GetCultureInfoFromDlg(Optional ByVal RetOnCancel As Globalization.CultureInfo = Nothing) As Globalization.CultureInfo

        Dim dt As DataTable = clsDataSQLTools.CreateDataTableDfn(New Object() {"IsoLangName", GetType(String), "Name", GetType(String)}, "", "", "")
        Dim ci As Globalization.CultureInfo

        ci = Globalization.CultureInfo.InvariantCulture
        ' Each row holds the two-letter language name and a display text ending in the culture
        ' name, e.g. "(en-US)". The invariant culture's two-letter name "iv" names no culture, so
        ' its row holds its own empty name.
        dt.Rows.Add(ci.Name, ci.DisplayName & " (" & ci.Name & ")")

        ci = New Globalization.CultureInfo("de-DE")
        dt.Rows.Add(ci.TwoLetterISOLanguageName, ci.DisplayName & " (" & ci.Name & ")")

        ci = New Globalization.CultureInfo("en-US")
        dt.Rows.Add(ci.TwoLetterISOLanguageName, ci.DisplayName & " (" & ci.Name & ")")

        Dim strIsoLangName As String = CStr(clsToolsDiv.GetValueFromDialog(dt,
                     "Bitte eine ""Kultur"" für die Formatierung auswählen...",
                     "Eintrag auswählen...",
                     "0",
                     Nothing,
                     "0",
                     False,
                     Nothing,
                     "",
                     clsEnums.ShowFormMode.ShowDialog,
                     False,
                     clsErrHandler.ExHandlingModeEnum.ShowMsgAndReThrow,
                     clsDataGrid.DataGridViewAutoSizeRowsModeEnum.None))

        If strIsoLangName IsNot Nothing Then
            ' The culture is built from the two-letter name, so choosing the de-DE row yields the
            ' neutral culture "de" rather than "de-DE".
            Return New Globalization.CultureInfo(strIsoLangName)
        End If

        Return RetOnCancel

    End Function


End Class
