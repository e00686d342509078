''' --------------------------------------------------------------------------
''' <summary>
''' Klasse mit static/shared Methoden zum Vereinfachen der Arbeit mit Steuerelementen vom Type ListControl.
''' (Also Combobox und Listbox).
''' </summary>
''' ---------------------------------------------------------------------------
<Runtime.InteropServices.ComVisible(False)>
Public Class clsListControl

    ''' -------------------------------------------------------------------------------
    ''' <summary>
    '''     Prüft, ob das Steuerelement ein ListControl ist.
    ''' </summary>
    ''' <param name="ctl">Kontrolle</param>
    ''' -------------------------------------------------------------------------------
    Public Shared Function IsListControl(ctl As Windows.Forms.Control) As Boolean

        ' TypeOf is False for Nothing and True for classes derived from ListControl.
        If TypeOf (ctl) Is Windows.Forms.ListControl Then
            Return True
        Else
            Return False
        End If

    End Function


    ''' -------------------------------------------------------------------------------
    ''' <summary>
    '''     Setzt eine Combobox oder eine Listbox mit Werten aus einer vorhandene Datenquelle.
    ''' </summary>
    ''' <param name="ListCtl">Kontrolle</param>
    ''' <remarks>Wenn ein DBNull-Wert in strValueMember oder strDisplayMember gemappt ist, kann es beim Kopiervorgang 
    ''' zur Compile-Time(Option Strict) zu einem Fehler kommen!</remarks>
    ''' -------------------------------------------------------------------------------
    Public Overloads Shared Sub SetDataSource(ListCtl As Windows.Forms.ListControl, objDataSrc As Object, _
                                    Optional strValueMember As String = "", _
                                    Optional strDisplayMember As String = "", _
                                    Optional objInitSelectedValue As Object = Nothing,
                                    Optional intInitSelectedIndex As Integer = -1)

        '//cbo.DataSource kopieren
        Try

            ' For a DataView the column defaults are read from its table. Columns is reached
            ' late bound, so any other source type fails at run time inside the Try.
            Dim objTblSrc As Object = If(TypeOf objDataSrc Is DataView, DirectCast(objDataSrc, DataView).Table, objDataSrc)

            ' The type test is exact, so classes derived from DataTable or DataView get no
            ' default member names. The defaults are column 0 as value and column 1 as
            ' display, or column 0 for both when there is only one column.
            If String.IsNullOrEmpty(strValueMember) AndAlso _
               (objDataSrc.GetType Is GetType(DataTable) OrElse objDataSrc.GetType Is GetType(DataView)) Then
                strValueMember = objTblSrc.Columns(0).ColumnName
            End If

            If String.IsNullOrEmpty(strDisplayMember) AndAlso _
               (objDataSrc.GetType Is GetType(DataTable) OrElse objDataSrc.GetType Is GetType(DataView)) Then
                If objTblSrc.Columns.Count >= 2 Then
                    strDisplayMember = objTblSrc.Columns(1).ColumnName
                Else
                    strDisplayMember = objTblSrc.Columns(0).ColumnName
                End If
            End If

            ' A numeric member string is taken as a column index. With columns (Id, Code,
            ' Name), "2" becomes "Name".
            If IsNumeric(strValueMember) Then
                If TypeOf (objDataSrc) Is DataView Then
                    ' A DataView has no Columns of its own, so the index is resolved on its
                    ' underlying table.
                    strValueMember = objDataSrc.Table.Columns(Int32.Parse(strValueMember)).ColumnName
                Else
                    strValueMember = objDataSrc.Columns(Int32.Parse(strValueMember)).ColumnName
                End If
            End If
            If IsNumeric(strDisplayMember) Then
                If TypeOf (objDataSrc) Is DataView Then
                    strDisplayMember = objDataSrc.Table.Columns(Int32.Parse(strDisplayMember)).ColumnName
                Else
                    strDisplayMember = objDataSrc.Columns(Int32.Parse(strDisplayMember)).ColumnName
                End If
            End If


            ' The source is detached before the members change so that the new ValueMember and
            ' DisplayMember are not checked against the previous source's columns. Binding
            ' last then uses the new members.
            ListCtl.DataSource = Nothing
            ListCtl.ValueMember = strValueMember
            ListCtl.DisplayMember = strDisplayMember


            ListCtl.DataSource = objDataSrc

            ' An initial value takes priority, and intInitSelectedIndex is used only when no
            ' value is given.
            If objInitSelectedValue IsNot Nothing Then
                Try
                    ' The exact type test skips classes derived from ListBox. Clearing first
                    ' keeps a multi-select list box from holding earlier selections next to
                    ' the requested one.
                    If ListCtl.GetType Is GetType(ListBox) Then DirectCast(ListCtl, ListBox).ClearSelected()
                    ListCtl.SelectedValue = objInitSelectedValue
                Catch ex As Exception
                    ' A value that cannot be set only shows a message; the new binding stays
                    ' in place.
                    MsgBox("Der übergebene Standardwert für das ListControl konnte nicht gesetzt werden. / " & _
                           ListCtl.Name)

                End Try
            Else
                If intInitSelectedIndex >= 0 Then
                    Try
                        If ListCtl.GetType Is GetType(ListBox) Then DirectCast(ListCtl, ListBox).ClearSelected()
                        ListCtl.SelectedIndex = intInitSelectedIndex
                    Catch ex As Exception
                        MsgBox("Der übergebene Standardwert für das ListControl konnte nicht gesetzt werden. / " & _
                               ListCtl.Name)

                    End Try
                Else
                    '//10.08.2011, neu: bei keinem SelectedValue, bzw. keinem SelectedIndex darf keine Zeile ausgewählt sein!
                    '//  (bisher wurde intern die erste angefügte Zeile ausgewählt, falls eine solche existierte)

                    Select Case ListCtl.GetType
                        ' ListControl types other than exactly ListBox or ComboBox keep
                        ' whatever selection binding produced.
                        Case GetType(ListBox) : DirectCast(ListCtl, ListBox).ClearSelected()
                        Case GetType(ComboBox) : ListCtl.SelectedIndex = -1
                    End Select
                End If
            End If

        Catch ex As Exception
            ' Errors are shown and not rethrown, so callers cannot detect a failed binding.
            MsgBox(ex.Message & vbNewLine & ex.Source)
        End Try

    End Sub


    ''' -------------------------------------------------------------------------------
    ''' <summary>
    '''     Erzeugt eine (ADO.NET)DataTable und setzt diese als Datenquelle eines ListControls. Siehe auch 
    '''     überladene Methode.
    ''' </summary>
    ''' <param name="cnn">SqlConnection zur Datenbank</param>
    ''' <param name="ListCtl">ListControl</param>
    ''' <param name="strTblNameOrSELECT">Kann sein: Tabellenname oder kompletter SELECT-Statement</param>
    ''' <remarks>Wn ein DBNull-Wert in strValueMember oder strDisplayMember gemappt ist, kann es beim 
    ''' Kopiervorgang zur Compile-Time(Option Strict) zu einem Fehler kommen!
    ''' </remarks>
    ''' -------------------------------------------------------------------------------
    Public Overloads Shared Sub SetDataSource(cnn As System.Data.Common.DbConnection, _
                                              ListCtl As Windows.Forms.ListControl, _
                                              strTblNameOrSELECT As String, _
                                              Optional strValueMember As String = "", _
                                              Optional strDisplayMember As String = "", _
                                              Optional blnAddNullValueRow As Boolean = False,
                                              Optional strDisplayValueForDBNull As String = " ",
                                              Optional objInitSelectedValue As Object = Nothing,
                                              Optional intInitSelectedIndex As Integer = -1)

        Dim oTbl As DataTable = Nothing
        Dim oDV As DataView = Nothing

        Try

            ' A bare table name is turned into a query over all its columns.
            If Not clsDataSQLTools.IsSelectStatement(strTblNameOrSELECT) Then
                strTblNameOrSELECT = "SELECT * FROM " & strTblNameOrSELECT
            End If

            oTbl = clsDataSQLTools.GetDataTableByReader(cnn, strTblNameOrSELECT, "", "", "", Nothing, CType(-1, LoadOption), False, "")

            ' The placeholder row needs at least two columns, column 0 allowing DBNull and
            ' column 1 accepting a string. It is inserted at index 0, so it is always the
            ' first entry.
            If blnAddNullValueRow Then
                Dim oDR As DataRow = oTbl.NewRow
                oDR(0) = DBNull.Value
                oDR(1) = strDisplayValueForDBNull
                oTbl.Rows.InsertAt(oDR, 0)
            End If

            ' Wrapping the table in a DataView makes the other overload resolve numeric member
            ' strings through the view's table.
            oDV = New DataView(oTbl)

            '//cbo.DataSource kopieren
            SetDataSource(ListCtl, oDV, _
                                 strValueMember, strDisplayMember, objInitSelectedValue, intInitSelectedIndex)

        Catch ex As Exception
            MsgBox(ex.Message & vbNewLine & ex.Source)

        End Try

    End Sub

    ''' -------------------------------------------------------------------------------
    ''' <summary>
    '''     Prüft, ob die ListBox Mehrfachselektion erlaubt.
    ''' </summary>
    ''' <param name="ListBoxCtl">Listbox</param>
    ''' <remarks></remarks>
    ''' -------------------------------------------------------------------------------
    Public Shared Function ListBoxAllowsMultiSelect(ByVal ListBoxCtl As ListBox) As Boolean

        ' Only MultiSimple and MultiExtended count as multi-select; One and None return False.
        Return clsToolsDiv.IsAnyValueFromList(ListBoxCtl.SelectionMode, _
                                      SelectionMode.MultiSimple, SelectionMode.MultiExtended)

    End Function


    ''' ---------------------------------------------------------------------------------------------
    ''' <summary>
    '''     Übernimmt den selektierten Wert bzw. Werte eines DataBoundListControls (Combo oder Listbox).
    ''' </summary>
    ''' <param name="ListCtl">Das ListControl</param>
    ''' <param name="objRetIfNoSelection">Value, das bei keiner erfolgten Selektion zurückgegeben werden soll</param>
    ''' <returns></returns>
    ''' <remarks>Wenn das ListControl an eine SqlCommand gebunden wurde, wurden alle Int16-SqlTypes 
    ''' in der Property .SelectedValue automatisch nach Int16 umgewandelt. Wenn das ListControl an eine DataTable
    ''' gebunden war, bleiben die SqlTypes erhalten.
    ''' </remarks>
    ''' ---------------------------------------------------------------------------------------------
    Public Shared Function GetValue(ListCtl As Windows.Forms.ListControl, _
                           Optional ByVal objRetIfNoSelection As Object = Nothing, _
                           Optional ByVal blnInt16AsInt32 As Boolean = True, _
                           Optional ByVal objRetOnError As Object = Nothing) As Object

        Dim obj As Object = objRetIfNoSelection

        Try

            ' A negative SelectedIndex returns before any type handling.
            If ListCtl.SelectedIndex < 0 Then Return objRetIfNoSelection

            ' Only exact ComboBox and ListBox types are read; any other type returns
            ' objRetIfNoSelection.
            Select Case ListCtl.GetType

                Case GetType(ComboBox)
                    obj = ListCtl.SelectedValue
                    ' The Int16 is widened because a boxed Int16 never equals a boxed Int32. A
                    ' Nothing SelectedValue throws here and yields objRetOnError.
                    If blnInt16AsInt32 AndAlso obj.GetType Is GetType(Int16) Then obj = Convert.ToInt32(obj)


                Case GetType(ListBox)
                    If Not ListBoxAllowsMultiSelect(DirectCast(ListCtl, ListBox)) Then

                        obj = ListCtl.SelectedValue
                        If blnInt16AsInt32 AndAlso obj.GetType Is GetType(Int16) Then obj = Convert.ToInt32(obj)

                    Else

                        Dim lst As ListBox = DirectCast(ListCtl, ListBox)
                        Dim objList As New List(Of Object)
                        Dim strValueMember As String = lst.ValueMember

                        If String.IsNullOrEmpty(strValueMember) Then
                            Throw New NotImplementedException("ToDo: Multiselect ohne ValueMember nocht nicht implementiert!")
                        Else
                            Dim obj1 As Object = lst.SelectedValue
                            ' The Int16 check uses the value of the first selected entry only
                            ' and is then applied to every selected entry.
                            Dim blnIsInt16 As Boolean = (obj1.GetType Is GetType(Int16))

                            For Each indx As Integer In lst.SelectedIndices

                                ' The item is indexed by column name, which holds for rows of
                                ' a bound DataTable or DataView.
                                obj1 = lst.Items(indx)(strValueMember)
                                If blnInt16AsInt32 And blnIsInt16 Then obj1 = Convert.ToInt32(obj1)
                                objList.Add(obj1)

                            Next

                            ' Multi-select list boxes return a List(Of Object) instead of a
                            ' single value, so callers must check the result type.
                            obj = objList

                        End If

                    End If

            End Select


            Return obj

        Catch ex As Exception
            clsErrHandler.DisplayError(ex, "", clsErrHandler.ExHandlingModeEnum.DisplayMessage, clsEnums.OkProtectionLevelEnum.None, "", "Error-Display", True)
            ' objRetOnError and objRetIfNoSelection both default to Nothing. Callers must pass
            ' different values to tell an error from no selection.
            Return objRetOnError

        End Try


    End Function


    ''' -------------------------------------------------------------------------------
    ''' <summary>
    '''     Aktiviert eine Reihe von Zeilen in einer ListBox.
    ''' </summary>
    ''' <param name="LB">Ziel-Listbox</param>
    ''' <param name="objValueList">void, wenn alle Zeilen selektiv abgewählt werden sollen</param>
    ''' <param name="TypeOfValue">Konvertierungstyp für Vergleich</param>
    ''' <param name="blnClearListFirst">Abwahl aller Zeilen vor dem Selektierungsversuch</param>
    ''' <param name="strSuccessErrorInfo">Liste mit zurückgewiesenen Selektio</param>
    ''' <returns>Anzahl aktivierter Reihen, -1 bei Error</returns>
    ''' -------------------------------------------------------------------------------
    Public Shared Function SetListBoxSelectedItemsOnValueList(LB As System.Windows.Forms.ListBox, _
                                                           objValueList As List(Of Object), _
                                                           TypeOfValue As Type, _
                                                           Optional ByVal blnClearListFirst As Boolean = True, _
                                                           Optional ByRef strSuccessErrorInfo As String = "") As Integer

        Dim intSelected As Integer = 0
        Dim lstNewSelect As New List(Of Integer)

        Try

            ' Clearing runs before the Nothing check, so a Nothing list with blnClearListFirst
            ' deselects every row and returns 0.
            If blnClearListFirst Then LB.ClearSelected()
            If objValueList Is Nothing Then Return 0

            Dim strValueMember As String = LB.ValueMember
            If String.IsNullOrEmpty(strValueMember) Then
                Throw New NotImplementedException("ToDo: ListBox ohne gesetzte ValueMember-Property nocht nicht implemenetiert")
            End If

            '//für jeden Wert der Liste in der ListBox suchen und wenn vorhanden, markieren
            For Each objSearchValue In objValueList
                Dim indx As Integer = 0

                '//den Such-Value konvertieren, damit sichergestellt ist, das der Typ des Suchwertes immer gleich ist, welche Werte auch aus der 
                '//ValueList von einem Typ abweichende Typen enthält
                '//--> das bedeutet zB, wen im Suchwert Int32 übergeben wird, daß bei der Suche auch dann übereinstimmende int32-Werte erkannt werden, 
                '//  selbst wenn in der Value-Property der ListBoxEntries, diese Werte als anderer Typ (zb SqlInt32) gemappt sind

                Dim objSearchValueAfterChange As Object = Convert.ChangeType(objSearchValue, TypeOfValue)
                Dim blnSelectorFound As Boolean = False
                '//den Gesamten Inhalt der ListBox durchsuchen
                For Each objListEntry In LB.Items

                    ' Every entry's value is converted as well. A DBNull entry never matches; any
                    ' other entry that cannot be converted to TypeOfValue aborts the whole call with -1.
                    Dim objListValueAsChangedType As Object = If(IsDBNull(objListEntry(strValueMember)), Nothing, _
                                                                 Convert.ChangeType(objListEntry(strValueMember), TypeOfValue))

                    '//eine Übereinstimmung bedeutet: wir merken uns den Index des ListBoxEntry, dessen Wert mit dem aktuellen Suchwert
                    '//  übereinstimmt für spätere Aktivierung (oben schon wurde leergeräumt, hier werden die zu aktivierenden Indizes einmal aufgelistet)
                    '//  und wir erhöhen die Zahle der Treffer, sowie die Zahl der aktivierten Elemente
                    '//
                    '//    - wird die Item-Values konvertierte Valuest und der konvetierte Suswert verglichen


                    If objSearchValueAfterChange.Equals(objListValueAsChangedType) Then

                        ' Only the first matching entry per search value is kept. A value
                        ' repeated in objValueList adds the same index again and counts again,
                        ' so {3, 3} returns 2 with one row selected.
                        lstNewSelect.Add(indx)
                        intSelected += 1
                        blnSelectorFound = True

                    End If

                    ' For Each gives no position, so indx tracks the entry's index in Items.
                    indx += 1

                    '//wenn wir einen Treffer gefunden haben, können wir nur mehr hier!! die inner-Schleife beenden (for each listbox-entries) und anschließend erfolgt 
                    '//  die Abarbeitung mit dem nächsten Value aus der Value-List
                    If blnSelectorFound Then Exit For

                Next

                '//wenn der Such-Value nicht gefunden wurde, kein Exit loop, sondern weiterarbeiten, bis alle Values durchsucht sind, dann wird erst
                '// aufbereitet zurückgegeben (in jedem Fall wird die Success/Err-Message mit den nicht verwendeten sonderzeichen-Werten am Ende zurück-
                '// gegeben um den Aufrufer des Outputs auf unselectierten Werte aufmerksam zu machen

                If Not blnSelectorFound Then
                    ' The text is appended to the ByRef string, so earlier content from the
                    ' caller is kept.
                    strSuccessErrorInfo &= "Value " & objSearchValueAfterChange.ToString & " not found" & vbNewLine
                End If

            Next

            '//Auswahl aktivieren
            If lstNewSelect.Count > 0 Then
                For Each indx As Integer In lstNewSelect
                    ' Selection is applied only after all values were searched, so a
                    ' conversion error leaves no new rows selected. With SelectionMode.One
                    ' each call replaces the previous one, so only the last index stays
                    ' selected.
                    LB.SetSelected(indx, True)
                Next
            End If

            ' The count is of matched search values, not of distinct selected rows.
            Return intSelected


        Catch ex As Exception
            clsErrHandler.DisplayError(ex, "", clsErrHandler.ExHandlingModeEnum.DisplayMessage, clsEnums.OkProtectionLevelEnum.None, "", "Error-Display", True)
            Return -1

        End Try

    End Function


    ''' -------------------------------------------------------------------------------
    ''' <summary>
    '''     Aktiviert ein Item aus einer Combobox, dessen Wert mit "objValue" übereinstimmt.
    '''     Der Vergleich findet mittels <c>Convert.ChangeType</c> statt.
    ''' </summary>
    ''' <param name="cbo">Zie -Combobox</param>
    ''' <param name="objValue">Value der in der <c>ValueMember</c> -Property des Comboitems übereinstimmen soll</param>
    ''' <param name="TypeOfValue">Typ für Vergleich</param>
    ''' <returns>true, wenn erfolgreich, sonst false</returns>
    ''' <remarks></remarks>
    ''' -------------------------------------------------------------------------------
    Public Shared Function SetComboBoxSelectedValue(cbo As ComboBox, objValue As Object, TypeOfValue As Type) As Boolean

        Try
            '//NULL bedeudt Rückstellung aller Selektionen
            If objValue Is Nothing Then
                ' Nothing clears the selection and always counts as success.
                cbo.SelectedValue = Nothing
                Return True
            End If

            ' When no item holds the converted value the combo box is left without a
            ' selection, and the Nothing check below returns False.
            cbo.SelectedValue = Convert.ChangeType(objValue, TypeOfValue)
            If cbo.SelectedValue Is Nothing Then Return False

            ' Both sides are converted to TypeOfValue so that the stored value and the
            ' requested value compare as the same type.
            If Convert.ChangeType(objValue, TypeOfValue).Equals(Convert.ChangeType(cbo.SelectedValue, TypeOfValue)) Then
                Return True
            Else
                Return False
            End If


        Catch ex As Exception
            clsErrHandler.DisplayError(ex, "", clsErrHandler.ExHandlingModeEnum.DisplayMessage, clsEnums.OkProtectionLevelEnum.None, "", "Error-Display", True)
            Return False

        End Try

    End Function


End Class
