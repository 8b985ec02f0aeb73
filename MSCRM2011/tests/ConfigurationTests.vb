''' <summary>
''' The configuration window, shown by the chat client's "configure", and its Search Options, as a
''' user clicks them; and the rules of the saved search mappings.
''' </summary>
Public Class ConfigurationTests
    ''' <summary>
    ''' Opens the window through the chat client's configure command and waits until it is visible.
    ''' Every window interaction in these tests starts here.
    ''' </summary>
    Private Shared Sub ShowConfiguration()
        Send("configure")
        WaitUntil(Function() Window.Visible, "The configuration window is not shown")
    End Sub

    <Fact>
    Public Sub SaveWritesTheFlagsAndMappingsToTheFileAndSendsNoContacts()
        ShowConfiguration()
        Try
            ' The account mapping has FetchXML and SaveToField, so the saved file has to keep all
            ' six parts of a mapping.
            Window.GetSettings.AddMapping(New SearchMapping With {.EntityType = "account", .ColumnFields = New List(Of String) From {"name"},
                .ColumnHeaders = New List(Of String) From {"Name"}, .FetchXML = "<fetch><entity name=""account""/></fetch>", .SaveToField = "description"})
            ' The clicks run on the window thread. Mark is taken before them, so WaitFor only
            ' looks at lines printed afterwards.
            Dim Mark As Integer = OnWindow(Sub()
                                               Window.chkNoContact.Checked = True
                                               Window.chkCreateTicket.Checked = True
                                               Window.btnSave.PerformClick()
                                           End Sub)
            ' Saving with the no-contact box checked must announce @CRMNOCONTACTS to the chat
            ' client.
            WaitFor("PluginConfigurationChange MSCRM2011 @CRMNOCONTACTS", Mark)
            Assert.False(Window.Visible)
            ' A fresh AppSettings loaded from the file proves the values reached disk and not only
            ' memory.
            Dim Saved As New AppSettings
            Saved.LoadAppSettings()
            Assert.True(Saved.ContactAreaOff)
            Assert.True(Saved.ChatCreatesIncident)
            Dim Account = CType(Saved.GetSearchMappings("account"), SearchMapping)
            Assert.Equal("<fetch><entity name=""account""/></fetch>", Account.FetchXML)
            Assert.Equal("description", Account.SaveToField)
        Finally
            ' Reopens the window and saves with both boxes cleared, so later tests start with the
            ' flags off even when an assertion above failed.
            ShowConfiguration()
            OnWindow(Sub()
                         Window.chkNoContact.Checked = False
                         Window.chkCreateTicket.Checked = False
                         Window.btnSave.PerformClick()
                     End Sub)
        End Try
    End Sub

    <Fact>
    Public Sub SearchOptionsOkStoresTheMappingsAndSendsTheTypes()
        ' An incident mapping is added first so its removal through the dialog can be checked.
        Window.GetSettings.AddMapping(New SearchMapping With {.EntityType = "incident", .ColumnFields = New List(Of String) From {"title"},
            .ColumnHeaders = New List(Of String) From {"Title"}, .FetchXML = "<fetch/>", .SaveToField = "title"})
        ShowConfiguration()
        Dim Mark As Integer = OnWindow(Sub()
                                           Window.btnSearch.PerformClick()
                                           ' The dialog is the default form instance that
                                           ' btnSearch opened.
                                           Dim Options As frmSearchOptions = Global.MSCRM2011.My.MyProject.Forms.frmSearchOptions
                                           Options.ListOptions.SelectedItem = "incident"
                                           Options.btnRemove.PerformClick()
                                           ' Typed in mixed case, but the checks below expect it
                                           ' stored and sent as "contact".
                                           Options.txtNew.Text = "Contact"
                                           Options.btnAdd.PerformClick()
                                           Options.ListOptions.SelectedItem = "Contact"
                                           ' After this click, the assertions expect the contact
                                           ' mapping to hold preset column and search fields, with
                                           ' FetchXML and SaveToField empty.
                                           Options.btnStoreFields.PerformClick()
                                           Options.btnOK.PerformClick()
                                       End Sub)
        Dim Sent As String = WaitFor("PluginConfigurationChange MSCRM2011 @SEARCHLISTTYPES:", Mark)
        Assert.Contains("contact", Sent)
        Assert.DoesNotContain("incident", Sent)
        Assert.DoesNotContain("incident", Window.GetSettings.SearchTypeList)
        Dim Contact = CType(Window.GetSettings.GetSearchMappings("contact"), SearchMapping)
        Assert.Equal({"lastname", "emailaddress1", "address1_country", "address1_city"}, Contact.ColumnFields)
        Assert.Equal({"firstname", "lastname", "emailaddress1"}, Contact.SearchFields)
        ' Comparing the concatenation with "" checks that both values are empty in one assertion.
        Assert.Equal("", Contact.FetchXML & Contact.SaveToField)
    End Sub

    <Fact>
    Public Sub SearchMappingsKeepSixPartRecordsRefuseARepeatedTypeAndKeepOneLowerCaseTypeEach()
        Dim Settings As New AppSettings
        ' Records are separated by tabs and parts by pipes. Account has all six parts, lead only
        ' four, so its last two read as "". The trailing tab leaves an empty record that must be
        ' ignored. "Account" is read back under "account".
        Settings.SearchMappingsSerial = "Account|name,city|Name,City|name|<fetch/>|parentid" & vbTab & "lead|lastname|Name|lastname" & vbTab
        Dim Account = CType(Settings.GetSearchMappings("account"), SearchMapping)
        Assert.Equal({"name", "city"}, Account.ColumnFields)
        Assert.Equal("<fetch/>", Account.FetchXML)
        Assert.Equal("parentid", Account.SaveToField)
        Dim Lead = CType(Settings.GetSearchMappings("lead"), SearchMapping)
        Assert.Equal("", Lead.FetchXML)
        Assert.Equal("", Lead.SaveToField)
        ' Two records whose types differ only in case count as a repeat and must raise an
        ' ArgumentException.
        Assert.ThrowsAny(Of ArgumentException)(Sub() Settings.SearchMappingsSerial = "lead|a|A|a" & vbTab & "LEAD|b|B|b")

        ' Adding "Lead" twice and removing it once must leave the list empty: each type keeps
        ' exactly one lower-case entry.
        Settings.AddMapping(New SearchMapping With {.EntityType = "Lead"})
        Settings.AddMapping(New SearchMapping With {.EntityType = "Lead"})
        Settings.RemoveSearchType("Lead")
        Assert.Empty(Settings.SearchTypeList)
    End Sub
End Class
