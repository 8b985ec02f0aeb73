''' <summary>
''' The jobs of frmCRM2011 and MSD2011 as the Load handler joins them: operator's lines fed to the
''' chat client stand-in, the program's calls back and the CRM stand-in's requests read from what
''' both print.
''' </summary>
Public Class ConnectorTests
    Private Shared Function SeedContact(ByVal Email As String) As String
        ' Adds a contact straight to the CRM service with only an e-mail and returns its id, so a
        ' lookup by that e-mail can find it.
        Return CrmService.Program.Add("contact", New Dictionary(Of String, XElement) From {{"emailaddress1", <value><%= Email %></value>}}).ToString
    End Function

    Private Shared Function NewLead(ByVal Line As String) As String
        ' The connector's reply reads "ContactFromPlugin [lead <id> ...", so the id is the third
        ' space-separated word.
        Return WaitFor("ContactFromPlugin [lead ", Send(Line)).Split(" "c)(2)
    End Function

    Private Shared Sub Map(ByVal Mapping As SearchMapping)
        ' The mapping replaces any existing mapping for the type in the running window's settings
        ' and is used by the next search.
        Window.GetSettings.AddMapping(Mapping)
    End Sub

    <Fact>
    Public Sub LoginReportsWrongPasswordThenLogsIn()
        ' The wrong password gets a 401, which Send passes on unchanged and the program reports as
        ' LoginFailed. The right one then logs in.
        Assert.Contains("(401) Unauthorized", WaitFor("NotifyPluginError MSCRM2011 LoginFailed", Send(Login.Replace("secret", "wrong"))))
        WaitFor("NotifyPluginLoggedIn MSCRM2011", Send(Login))
    End Sub

    <Fact>
    Public Sub SearchUsesTheTypesMappingOrItsFetchXML()
        ' Stores a lead with firstname Sam, lastname "Fetch&Sons" and companyname Searchco.
        Dim Id As String = NewLead("contact;;;Sam Fetch&Sons;sam@search.test;Searchco;1")
        Map(New SearchMapping With {.EntityType = "lead", .ColumnFields = New List(Of String) From {"lastname", "companyname"},
            .ColumnHeaders = New List(Of String) From {"Name", "Company"}, .SearchFields = New List(Of String) From {"emailaddress1", "companyname"}})
        ' "earchc" matches inside "Searchco" through the like filter on companyname.
        Dim Mark As Integer = Send("search;lead;earchc")
        WaitFor("PluginConfigurationChange MSCRM2011 @SEARCHLISTCOLUMNS:Name,Company", Mark)
        ' Column values come in the mapping's order: lastname, then companyname.
        Assert.Contains("[lead " & Id & " name=; email=; company=; phone=; columns=Fetch&Sons,Searchco]", WaitFor("PluginSearchResult earchc lead  1 ", Mark))

        Map(New SearchMapping With {.EntityType = "lead", .ColumnFields = New List(Of String) From {"emailaddress1"}, .ColumnHeaders = New List(Of String) From {"Email"},
            .FetchXML = "<fetch><entity name=""lead""><attribute name=""emailaddress1""/><filter><condition attribute=""lastname"" operator=""eq"" value=""{0}""/></filter></entity></fetch>"})
        ' The "&" in the text must be escaped into the FetchXML, and the lastname eq condition
        ' then matches it exactly.
        Assert.Contains("[lead " & Id & " name=; email=; company=; phone=; columns=sam@search.test]", WaitFor("PluginSearchResult Fetch&Sons lead  1 ", Send("search;lead;Fetch&Sons")))
    End Sub

    <Fact>
    Public Sub ContactFromChatClientIsFoundInContactsThenLeadsOrCreatedAsLead()
        Dim ContactId As String = SeedContact("kim@found.test")
        ' The e-mail is found among contacts, so the seeded contact's id comes back.
        WaitFor("ContactFromPlugin [contact " & ContactId, Send("contact;;;Kim Found;kim@found.test;;"))

        Dim Mark As Integer = Send("contact;;;Lee New;lee@new.test;Newco;555")
        Dim LeadId As String = WaitFor("ContactFromPlugin [lead ", Mark).Split(" "c)(2)
        ' The printed Create shows the values from Details, including the name split into first
        ' and last.
        WaitFor("Create lead " & LeadId & " firstname=Lee lastname=New companyname=Newco emailaddress1=lee@new.test telephone1=555", Mark)
        ' The same e-mail a second time is found among leads, so the same lead comes back.
        WaitFor("ContactFromPlugin [lead " & LeadId, Send("contact;;;Lee New;lee@new.test;Newco;555"))
    End Sub

    <Fact>
    Public Sub UpdateContactWritesTheVisitorsDetails()
        Dim Id As String = NewLead("contact;;;Una Update;una@update.test;;")
        Dim Mark As Integer = Send("update;lead;" & Id & ";Una Update;una@update.test;Upco;555-0199")
        ' The update must write every non-empty detail of the known lead.
        Assert.EndsWith("companyname=Upco emailaddress1=una@update.test telephone1=555-0199", WaitFor("Update lead " & Id, Mark))
        WaitFor("ContactFromPlugin [lead " & Id, Mark)
    End Sub

    <Fact>
    Public Sub ChatIsNotedAndOpensCaseForContactsWhenChatCreatesCase()
        Dim ContactId As String = SeedContact("chat@case.test")
        Try
            Window.GetSettings.ChatCreatesIncident = False
            ' Mark is taken before the first chat, so the annotation and the later incident are
            ' both searched from this point.
            Dim Mark As Integer = Send("chat;contact;" & ContactId & ";Olivia;first chat")
            ' The lead is made after the first chat is done: the connector's jobs run in order.
            Dim LeadId As String = NewLead("contact;;;Chat Lead;chat@lead.test;;")
            Assert.EndsWith("subject=Chat with Olivia notetext=first chat objectid=contact:" & ContactId, WaitFor("Create annotation", Mark))

            Window.GetSettings.ChatCreatesIncident = True
            ' A lead chat only gets a note, even with the flag on.
            Send("chat;lead;" & LeadId & ";Olivia;lead chat")
            Send("chat;contact;" & ContactId & ";Olivia;second chat")
            Assert.EndsWith("title=Chat with Olivia description=second chat customerid=contact:" & ContactId, WaitFor("Create incident", Mark))
            ' Exactly one incident proves the lead chat opened none.
            Assert.Single(Printed.Skip(Mark).Where(Function(Line) Line.StartsWith("Create incident")))
        Finally
            Window.GetSettings.ChatCreatesIncident = False
        End Try
    End Sub

    <Fact>
    Public Sub CallbackHoldsBackTheContactReturnForItsRecord()
        Dim Id As String = NewLead("contact;;;Cal Back;cal@back.test;;")
        ' Two callbacks and then two updates on the same record are sent. The checks expect the
        ' final phone number to appear, and neither the earlier one nor an exception line.
        Dim Mark As Integer = Send("callback;lead;" & Id)
        Send("callback;lead;" & Id)
        Send("update;lead;" & Id & ";Cal Back;cal@back.test;;111")
        Send("update;lead;" & Id & ";Cal Back;cal@back.test;;222")
        WaitFor("phone=222;", Mark)
        Assert.DoesNotContain(Printed.Skip(Mark), Function(Line) Line.Contains("phone=111;") OrElse Line.StartsWith("Exception"))
    End Sub
End Class
