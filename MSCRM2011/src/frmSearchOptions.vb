' Lets the user edit search mappings for each type on a working copy and then commit them to the
' shared settings of frmCRM2011. A mapping holds search fields or FetchXML, result columns,
' headings and a field to update. Load clones the shared mapping table into LocalSettings and
' fills the type list. Selecting a type shows its stored mapping or built-in defaults, Save
' Columns writes the text boxes back into LocalSettings, and OK replaces the shared mappings with
' that copy. Keys in LocalSettings are the lowercased type name, so every lookup, store and
' removal lowercases the list item first.
Imports System.Collections.Generic
Public Class frmSearchOptions
    ''' <summary>
    ''' Working copy of the mappings, keyed by lowercased type name; edits here reach the shared
    ''' settings only when OK is pressed.
    ''' </summary>
    Dim LocalSettings As New System.Collections.Hashtable

    Private Sub btnCancel_Click(sender As System.Object, e As System.EventArgs) Handles btnCancel.Click
        ' Hides without copying LocalSettings back, so saved columns are not applied to the shared
        ' settings.
        Me.Hide()
    End Sub

    ''' <summary>
    ''' Hide form and store the search options in the default settings
    ''' </summary>
    ''' <param name="sender"></param>
    ''' <param name="e"></param>
    ''' <remarks></remarks>
    Private Sub btnOK_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnOK.Click
        ' The shared types and mappings are cleared first so that types removed here are gone after OK.
        frmCRM2011.GetSettings.Clear()
        Dim Key As String
        ' Only types with a stored mapping are carried over; a type added to the list but never
        ' saved with Save Columns is dropped.
        For Each Key In LocalSettings.Keys
            frmCRM2011.GetSettings.AddMapping(CType(LocalSettings(Key), SearchMapping))
        Next

        'Save settings to defaults
        If frmCRM2011.GetSettings.GetSearchMappings.Count > 0 Then
            ' The type list is saved as one comma-joined string after the prefix; if
            ' SearchTypeList holds lead and account this gives @SEARCHLISTTYPES:lead,account. With
            ' no mappings nothing is saved.
            frmCRM2011.SettingsChange("@SEARCHLISTTYPES:" & Join(frmCRM2011.GetSettings.SearchTypeList.ToArray, ","))
        End If
        Me.Hide()
    End Sub

    Private Sub frmSearchOptions_Load(sender As System.Object, e As System.EventArgs) Handles MyBase.Load
        ' Hashtable.Clone is shallow, so the table is separate but its SearchMapping objects are
        ' shared with the settings until Save Columns replaces an entry with a new object.
        LocalSettings = CType(frmCRM2011.GetSettings.GetSearchMappings.Clone, System.Collections.Hashtable)

        Dim item As String
        ' With an empty stored type list the list box keeps the items it already has.
        If frmCRM2011.GetSettings.SearchTypeList.Count > 0 Then
            ListOptions.Items.Clear()
            For Each item In frmCRM2011.GetSettings.SearchTypeList
                ListOptions.Items.Add(item)
            Next
        End If
    End Sub

    ''' <summary>
    ''' See if there are mappings for the selected entity/queue type
    ''' </summary>
    ''' <param name="sender"></param>
    ''' <param name="e"></param>
    ''' <remarks></remarks>
    Private Sub ListOptions_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ListOptions.SelectedIndexChanged
        If ListOptions.SelectedItem IsNot Nothing Then
            ' Keys are lowercased, so an item typed as Lead finds the mapping stored under lead.
            If LocalSettings.ContainsKey(ListOptions.SelectedItem.ToString.ToLower) Then
                Dim mapping As SearchMapping = CType(LocalSettings(ListOptions.SelectedItem.ToString.ToLower), SearchMapping)
                txtFields.Text = Join(mapping.ColumnFields.ToArray, ",")
                txtHeadings.Text = Join(mapping.ColumnHeaders.ToArray, ",")
                txtSearch.Text = Join(mapping.SearchFields.ToArray, ",")
                txtFetchXML.Text = mapping.FetchXML
                ' A mapping with FetchXML opens the FetchXML tab, because such a mapping was
                ' stored without search fields.
                If Len(mapping.FetchXML) > 0 Then
                    TabControl1.SelectedTab = tabFetchXML
                End If


                txtFieldToUpdate.Text = mapping.SaveToField

                'Allow editing of items
                txtFields.Enabled = True
                txtHeadings.Enabled = True
                txtSearch.Enabled = True
                txtFetchXML.Enabled = True
                txtFieldToUpdate.Enabled = True
                btnStoreFields.Enabled = True
                Exit Sub
            Else
                ' These defaults are only shown and are not stored until Save Columns is pressed.
                ' Types not listed match no case and keep the previous item's column text; the
                ' FetchXML and field to update start empty.
                txtFetchXML.Text = ""
                txtFieldToUpdate.Text = ""
                Select Case ListOptions.SelectedItem.ToString.ToLower
                    Case "lead"
                        txtSearch.Text = "firstname,lastname,companyname,emailaddress1"
                        txtHeadings.Text = "Name,Company,Email,Country,City"
                        txtFields.Text = "lastname,companyname,emailaddress1,address1_country,address1_city"
                    Case "account"
                        txtSearch.Text = "name,emailaddress1"
                        txtHeadings.Text = "Name,Email,Country,City"
                        txtFields.Text = "name,emailaddress1,address1_country,address1_city"
                    Case "contact"
                        txtSearch.Text = "firstname,lastname,emailaddress1"
                        txtHeadings.Text = "Name,Email,Country,City"
                        txtFields.Text = "lastname,emailaddress1,address1_country,address1_city"
                    Case "incident"
                        txtSearch.Text = "ticketnumber,title"
                        txtHeadings.Text = "Ticket Number,Title"
                        txtFields.Text = "ticketnumber,title"
                End Select


                'Allow editing of items
                txtFields.Enabled = True
                txtHeadings.Enabled = True
                txtSearch.Enabled = True
                txtFetchXML.Enabled = True
                txtFieldToUpdate.Enabled = True
                btnStoreFields.Enabled = True
                Exit Sub
            End If
        Else
            ' With no selection the editors and Save Columns are disabled, and the three column
            ' boxes are cleared below; FetchXML and field to update keep their text.
            txtFields.Enabled = False
            txtHeadings.Enabled = False
            txtSearch.Enabled = False
            txtFetchXML.Enabled = False
            txtFieldToUpdate.Enabled = False
            btnStoreFields.Enabled = False
        End If
        txtFields.Text = ""
        txtHeadings.Text = ""
        txtSearch.Text = ""
    End Sub

    ''' <summary>
    ''' Save settings to local variable for reading back to the form
    ''' </summary>
    ''' <param name="sender"></param>
    ''' <param name="e"></param>
    ''' <remarks></remarks>
    Private Sub btnStoreFields_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnStoreFields.Click
        Dim NewMapping As New SearchMapping
        If ListOptions.SelectedItem IsNot Nothing Then
            NewMapping.EntityType = ListOptions.SelectedItem.ToString.ToLower
            ' Search fields and FetchXML exclude each other: any FetchXML text means the search
            ' box is ignored.
            If txtFetchXML.Text = "" Then
                NewMapping.SearchFields.AddRange(txtSearch.Text.Split(","c))
            Else
                NewMapping.FetchXML = txtFetchXML.Text
            End If

            ' Splitting an empty box yields one empty entry, so an empty headings box stores a
            ' list holding one empty string.
            NewMapping.ColumnFields.AddRange(txtFields.Text.Split(","c))
            NewMapping.ColumnHeaders.AddRange(txtHeadings.Text.Split(","c))
            NewMapping.SaveToField = txtFieldToUpdate.Text

            ' Assigning by key adds or replaces, so saving the same type twice keeps only the
            ' latest mapping.
            LocalSettings(NewMapping.EntityType) = NewMapping
        End If
    End Sub

    Private Sub btnAdd_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnAdd.Click
        ' The type is added as typed, with no duplicate check; it is lowercased only when its
        ' mapping is stored or removed.
        If txtNew.Text.Length > 0 Then
            ListOptions.Items.Add(txtNew.Text)
            txtNew.Text = ""
        End If
    End Sub

    Private Sub btnRemove_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnRemove.Click
        If ListOptions.SelectedItem IsNot Nothing Then
            Dim searchEntity As String
            searchEntity = CStr(ListOptions.SelectedItem)
            ListOptions.Items.Remove(searchEntity)
            ' The list item is removed by its exact text, and the mapping by its lowercased key.
            LocalSettings.Remove(searchEntity.ToLower)
        End If
    End Sub

    Private Sub btnReset_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnReset.Click
        ' Only the visible list is cleared; mappings in LocalSettings remain and are still written
        ' to the shared settings on OK.
        ListOptions.Items.Clear()
    End Sub
End Class
