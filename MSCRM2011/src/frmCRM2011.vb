''' <summary>
''' Connects a chat client's plugin interface to a CRM connection held in MSD2011, passing events
''' both ways, while the form itself acts as a mostly hidden settings window. Load creates MSD, gets
''' the plugin object through a COM factory and subscribes to its events. Chat-client events such as
''' contact lookups, searches and chat or callback changes go to MSD, and MSD's events come back
''' through Handles clauses and are sent on through WOP. Login waits for this plugin's settings, and
''' most CRM calls are skipped until MSD reports Ready.
''' </summary>
Public Class frmCRM2011

    ''' <summary>
    ''' Declared WithEvents, but its handlers are attached with AddHandler in Load, after the
    ''' factory returns the object.
    ''' </summary>
    Private WithEvents WOP As WOClient.clsWOPlugin
    Private WithEvents MSD As MSD2011
    Private WOFactory As WOClient.clsPluginFactory
    Private MyName As String
    ''' <summary>
    ''' Address template with {type} and {crmid} placeholders; it is built when settings arrive and
    ''' filled in by WOP_RequestOpenRecord.
    ''' </summary>
    Public MainURL As String

    ''' <summary>
    ''' Both tables are keyed "CRMType|CRMID"; an entry tells MSD_ContactReturn to hold back the
    ''' next contact returned for that record.
    ''' </summary>
    Private ChatContacts As Hashtable
    Private CallContacts As Hashtable

    Public Sub New()
        InitializeComponent()
        ' frmCRM2011_Load has no Handles clause, so it runs only because of this line.
        AddHandler Me.Load, AddressOf frmCRM2011_Load
    End Sub

    Private Sub frmCRM2011_Load(ByVal sender As Object, ByVal e As EventArgs)
        ' Must be set before GetPlugin, and every handler compares incoming plugin names against
        ' it.
        MyName = "MSCRM2011"
        ChatContacts = New Hashtable
        CallContacts = New Hashtable
        MSD = New MSD2011
        chkNoContact.Checked = MSD.Settings.ContactAreaOff
        chkCreateTicket.Checked = MSD.Settings.ChatCreatesIncident

        ' CreateObject creates a COM object from its ProgID, so the factory is bound late.
        WOFactory = CreateObject("WOClient.clsPluginFactory")
        WOP = WOFactory.GetPlugin(MyName)
        AddHandler WOP.Disconnected, AddressOf WOP_Disconnected
        AddHandler WOP.ContactFromWhosOn, AddressOf WOP_ContactFromWhosOn
        AddHandler WOP.UpdateContactClicked, AddressOf WOP_UpdateContactClicked
        AddHandler WOP.SearchContactClicked, AddressOf WOP_SearchContactClicked
        AddHandler WOP.UpdatePluginSettings, AddressOf WOP_UpdatePluginSettings
        AddHandler WOP.ChatChange, AddressOf WOP_ChatChange
        AddHandler WOP.CallbackChange, AddressOf WOP_CallbackChange
        AddHandler WOP.RequestOpenRecord, AddressOf WOP_RequestOpenRecord
        AddHandler WOP.ShowConfiguration, AddressOf WOPlugin_ShowConfiguration

        ' The window stays hidden until the chat client asks for the configuration.
        Timer1.Start()
    End Sub

    ''' <summary>
    ''' Records the callback so that the contact MSD later returns for the same record is not pushed
    ''' back to the chat client.
    ''' </summary>
    Private Sub WOP_CallbackChange(ByRef VisitorContact As WOClient.tpVisitorContact, ByRef CallbackSession As WOClient.tpCallback)
        ' Case records are never stored, so a return for one is not held back by this table.
        If VisitorContact.CRMType.ToLower = "case" Then
            Exit Sub
        End If

        ' A second callback for the same record before its contact returns replaces the waiting one.
        CallContacts((VisitorContact.CRMType & "|" & VisitorContact.CRMID)) = CallbackSession
    End Sub

    Public Function GetSettings() As AppSettings
        Return MSD.Settings
    End Function

    Public Sub SetSettings(ByVal Settings As AppSettings)
        MSD.Settings = Settings
    End Sub

    Private Sub WOP_ChatChange(ByRef VisitorContact As WOClient.tpVisitorContact, ByRef ChatSession As WOClient.tpChatSession)
        MSD.UpdateChatAsync(ChatSession, VisitorContact.CRMType, VisitorContact.CRMID)
    End Sub

    ''' <summary>
    ''' Does nothing unless MSD is Ready and the contact area is on; a contact MSD raises afterwards
    ''' arrives through MSD_ContactReturn.
    ''' </summary>
    Private Sub WOP_ContactFromWhosOn(ByRef VisitorContact As WOClient.tpVisitorContact)
        'Create/Update Event
        If MSD.Ready And Not MSD.Settings.ContactAreaOff Then MSD.GetContactAsync(VisitorContact)
    End Sub

    Private Sub WOP_Disconnected()
        ' MSD is shut down before the whole application exits.
        If Not MSD Is Nothing Then MSD.Shutdown()
        Application.Exit() 'Close program if WhosOn closes
    End Sub

    Private Sub WOP_RequestOpenRecord(ByRef VisitorContact As WOClient.tpVisitorContact)
        ' A missing or empty CRMID opens nothing. Otherwise the type picks an entity code, so a
        ' Contact record puts 2 in {type} and its CRMID in {crmid}.
        If Not VisitorContact.CRMID Is Nothing AndAlso VisitorContact.CRMID.Length > 0 Then
            Dim strType As String
            Select Case VisitorContact.CRMType.ToLower
                Case "lead"
                    strType = "4"
                Case "account"
                    strType = "1"
                Case "contact"
                    strType = "2"
                Case "case", "incident"
                    strType = "112"
                Case Else
                    strType = "0"
            End Select

            Process.Start(MainURL.Replace("{type}", strType).Replace("{crmid}", VisitorContact.CRMID))
        End If
    End Sub

    Private Sub WOP_SearchContactClicked(ByRef ContactType As String, ByRef SearchFor As String)
        If MSD.Ready Then
            If MSD.Settings.GetSearchMappings.ContainsKey(ContactType) Then
                Dim SearchMap As SearchMapping
                SearchMap = MSD.Settings.GetSearchMappings.Item(ContactType)
                ' The column headers go out before the search starts, so "Name" and "Email" would
                ' be sent as "@SEARCHLISTCOLUMNS:Name,Email".
                WOP.PluginConfigurationChange(MyName, "@SEARCHLISTCOLUMNS:" & Join(SearchMap.ColumnHeaders.ToArray, ","))
            End If
            ' The search runs even when the type has no mapping; the chat client then just gets no
            ' new column list.
            MSD.SearchAsync(ContactType, SearchFor)
        End If
    End Sub

    Private Sub WOP_UpdateContactClicked(ByRef VisitorContact As WOClient.tpVisitorContact)
        If MSD.Ready And Not MSD.Settings.ContactAreaOff Then MSD.UpdateContactAsync(VisitorContact)
    End Sub

    Private Sub WOP_UpdatePluginSettings(ByRef PluginName As String, ByRef User As String, ByRef Password As String, ByRef URL As String, ByRef Data As String)
        'Read all settings and load lists of SearchTypes to WhosOn 
        If PluginName = MyName Then
            Try
                Dim Settings() As String
                ' Data must hold at least two "|"-separated fields; with fewer, indexing throws
                ' and the Catch reports the error instead of logging in.
                Settings = Data.Split("|"c)
                ' Built before Login, so WOP_RequestOpenRecord uses the new server address even if
                ' login then fails.
                MainURL = URL & "/main.aspx?etc={type}&id={{crmid}}&pagetype=entityrecord"
                ' A throw here skips both notices below and becomes a LoginFailed error.
                MSD.Login(User, Password, URL, Settings(0), Settings(1))


                ' The search-type list is sent only when it has entries.
                If MSD.Settings.SearchTypeList.Count > 0 Then WOP.PluginConfigurationChange(MyName, "@SEARCHLISTTYPES:" & Join(MSD.Settings.SearchTypeList.ToArray, ","))
                If MSD.Settings.ContactAreaOff Then WOP.PluginConfigurationChange(MyName, "@CRMNOCONTACTS")
            Catch ex As Exception
                WOP.NotifyPluginError(MyName, WOClient.PluginError.LoginFailed, ex.Message)
            End Try
        End If
    End Sub

    ''' <summary>
    ''' Other forms use this to push a configuration string through WOP; failures are swallowed so
    ''' the caller is not affected.
    ''' </summary>
    Public Sub SettingsChange(ByVal Setting As String)
        Try
            WOP.PluginConfigurationChange(MyName, Setting)
        Catch ex As Exception

        End Try
    End Sub

    Private Sub MSD_SettingsChange(ByVal Setting As String) Handles MSD.SettingsChange
        Try
            WOP.PluginConfigurationChange(MyName, Setting)
        Catch ex As Exception

        End Try
    End Sub

    Private Sub MSD_ContactReturn(ByVal NewContact As WOClient.tpVisitorContact) Handles MSD.ContactReturn
        Dim strCRMKey As String = NewContact.CRMType & "|" & NewContact.CRMID
        ' Chat entries are checked before callback entries. A matching entry is removed, so each
        ' entry holds back only one return.
        If ChatContacts.ContainsKey(strCRMKey) Then
            ChatContacts.Remove(strCRMKey) 'Ignore - as it's been triggered by a chatter
        ElseIf CallContacts.ContainsKey(strCRMKey) Then
            CallContacts.Remove(strCRMKey)
        Else
            ' Only contacts that match no pending session reach the chat client.
            WOP.ContactFromPlugin(NewContact)
        End If
    End Sub

    Private Sub WOPlugin_ShowConfiguration(ByRef PluginName As String)
        If PluginName = MyName AndAlso Me.InvokeRequired Then ShowForm()
    End Sub

    Private Delegate Sub ShowFormDelegate()

    ''' <summary>
    ''' When called off the UI thread, it calls itself once through Invoke, and the second call runs
    ''' the Else branch on the form's thread.
    ''' </summary>
    Private Sub ShowForm()
        If Me.InvokeRequired Then
            Me.Invoke(New ShowFormDelegate(AddressOf ShowForm))
        Else
            Me.ShowInTaskbar = True
            Me.WindowState = FormWindowState.Normal
            Me.Opacity = 100
            Me.Show()

            Me.BringToFront()
        End If
    End Sub

    Private Sub MSD_ContactsReturn(ByVal SearchedText As String, ByVal ContactType As String, ByVal NewContacts() As WOClient.tpVisitorContact) Handles MSD.ContactsReturn
        ' The third argument is always empty here.
        WOP.PluginSearchResult(SearchedText, ContactType, "", NewContacts)
    End Sub

    Private Sub MSD_LoggedIn() Handles MSD.LoggedIn
        WOP.NotifyPluginLoggedIn(MyName)
    End Sub

    Private Sub MSD_NewError(ByVal ErrCode As WOClient.PluginError, ByVal ErrText As String) Handles MSD.NewError
        WOP.NotifyPluginError(MyName, ErrCode, ErrText)
    End Sub

    ''' <summary>
    ''' Runs once after Load and then stops, hiding the form that was shown at startup.
    ''' </summary>
    Private Sub Timer1_Tick(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Timer1.Tick
        Me.Hide()
        Timer1.Stop()
    End Sub

    Private Sub TextBox1_TextChanged(sender As System.Object, e As System.EventArgs)

    End Sub

    Private Sub btnSave_Click(sender As System.Object, e As System.EventArgs) Handles btnSave.Click
        ' The checkbox values are copied into the settings before the save below.
        MSD.Settings.ContactAreaOff = chkNoContact.Checked
        MSD.Settings.ChatCreatesIncident = chkCreateTicket.Checked
        ' Only turning the contact area off is announced; turning it back on sends nothing to the
        ' chat client.
        If MSD.Settings.ContactAreaOff Then WOP.PluginConfigurationChange(MyName, "@CRMNOCONTACTS")

        ' Hiding through Visible and opacity reverses what ShowForm sets, so the form can be reshown
        ' later. The taskbar setting is left alone: under Mono, changing it on a hidden form keeps
        ' the next Show from showing it.
        Me.Visible = False
        Me.Opacity = 0
        MSD.Settings.SaveAppSettings()
    End Sub

    Private Sub btnSearch_Click(sender As System.Object, e As System.EventArgs) Handles btnSearch.Click
        ' Opens the default instance of the search options form.
        frmSearchOptions.Show()
    End Sub

    Private Sub chkNoContact_CheckedChanged(sender As System.Object, e As System.EventArgs) Handles chkNoContact.CheckedChanged

    End Sub

    Private Sub Button1_Click(sender As System.Object, e As System.EventArgs) Handles Button1.Click

    End Sub

    Private Sub chkCreateTicket_CheckedChanged(sender As System.Object, e As System.EventArgs) Handles chkCreateTicket.CheckedChanged

    End Sub
End Class
