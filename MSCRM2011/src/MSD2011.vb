Imports System.Net
Imports System.Threading.Tasks
Imports <xmlns:s="http://schemas.xmlsoap.org/soap/envelope/">
Imports <xmlns:i="http://www.w3.org/2001/XMLSchema-instance">
Imports <xmlns:x="http://www.w3.org/2001/XMLSchema">
Imports <xmlns:o="http://schemas.microsoft.com/xrm/2011/Contracts/Services">
Imports <xmlns:a="http://schemas.microsoft.com/xrm/2011/Contracts">
Imports <xmlns:b="http://schemas.datacontract.org/2004/07/System.Collections.Generic">

''' <summary>
''' Connector to the CRM 2011 organisation service (Organization.svc/web). Requests are SOAP
''' messages of IOrganizationService. The ...Async calls run one after another off the caller's
''' thread and report through the events.
''' </summary>
Public Class MSD2011
    Public Event SettingsChange(ByVal Setting As String)
    Public Event ContactReturn(ByVal NewContact As WOClient.tpVisitorContact)
    Public Event ContactsReturn(ByVal SearchedText As String, ByVal ContactType As String, ByVal NewContacts() As WOClient.tpVisitorContact)
    Public Event LoggedIn()
    Public Event NewError(ByVal ErrCode As WOClient.PluginError, ByVal ErrText As String)

    ''' <summary>
    ''' The SOAPAction header is this prefix plus the operation name, such as "Execute" or
    ''' "RetrieveMultiple". The service uses it to route the envelope to the matching
    ''' IOrganizationService operation.
    ''' </summary>
    Private Const ActionPrefix As String = "http://schemas.microsoft.com/xrm/2011/Contracts/Services/IOrganizationService/"
    Private CurrentSettings As New AppSettings
    ''' <summary>
    ''' Set only after the WhoAmI round trip in Login succeeds. Cleared by a failed Login or by
    ''' Shutdown. Ready reports it.
    ''' </summary>
    Private LoginReady As Boolean
    Private ServiceURL As String
    ''' <summary>
    ''' Given to the WebClient that Send creates for each request. Shutdown sets it to Nothing.
    ''' </summary>
    Private Credential As NetworkCredential
    ''' <summary>
    ''' Tail of the job chain. It starts as an already completed task, so the first job queued runs
    ''' at once. Each Queue call replaces it with a continuation of itself, so jobs run one at a
    ''' time in the order they were queued.
    ''' </summary>
    Private Pending As Task = Task.FromResult(0)

    Public Sub New()
        ' Stored settings are loaded at construction, so search mappings exist before the first
        ' SearchAsync.
        CurrentSettings.LoadAppSettings()
    End Sub

    Public Property Settings() As AppSettings
        Get
            Return CurrentSettings
        End Get
        Set(ByVal value As AppSettings)
            CurrentSettings = value
            ' Raised only when at least one search type exists. For example, types contact and
            ' lead give "@SEARCHLISTTYPES:contact,lead". An empty list raises nothing.
            If value.SearchTypeList.Count > 0 Then RaiseEvent SettingsChange("@SEARCHLISTTYPES:" & Join(value.SearchTypeList.ToArray, ","))
        End Set
    End Property

    Public ReadOnly Property Ready() As Boolean
        Get
            Return LoginReady
        End Get
    End Property

    Public Sub Login(ByVal User As String, ByVal Password As String, ByVal URL As String, ByVal Domain As String, ByVal Organisation As String)
        ServiceURL = URL & "/" & Organisation & "/XRMServices/2011/Organization.svc/web"
        Credential = New NetworkCredential(User, Password, Domain)
        Try
            ' WhoAmI only proves that the URL and credentials work. Send throws on any HTTP or
            ' SOAP failure, so control jumps to the Catch and LoggedIn is never raised. Unlike the
            ' ...Async calls, this runs on the caller's thread.
            Send("Execute", <o:Execute>
                                <o:request i:type="c:WhoAmIRequest" xmlns:c="http://schemas.microsoft.com/crm/2011/Contracts">
                                    <a:Parameters/>
                                    <a:RequestId i:nil="true"/>
                                    <a:RequestName>WhoAmI</a:RequestName>
                                </o:request>
                            </o:Execute>)
            LoginReady = True
            RaiseEvent LoggedIn()
        Catch ex As Exception
            LoginReady = False
            RaiseEvent NewError(WOClient.PluginError.LoginFailed, ex.Message)
        End Try
    End Sub

    Public Sub Shutdown()
        ' Jobs already chained onto Pending are not removed and still run.
        LoginReady = False
        Credential = Nothing
    End Sub

    ''' <summary>
    ''' Searches with the mapping of the type: its FetchXML with {0} replaced by the text, or the
    ''' text anywhere in any of its search fields. One column value per column field.
    ''' </summary>
    Public Sub SearchAsync(ByVal ContactType As String, ByVal SearchFor As String)
        ' The whole search is one queued job. An exception anywhere inside it reaches NewError
        ' through Queue, and then ContactsReturn is not raised.
        Queue(Sub()
                  Dim Found As New List(Of WOClient.tpVisitorContact)
                  ' Mappings are looked up by the lower-cased type, so "Lead" finds the lead
                  ' mapping. When the lookup gives Nothing, Found stays empty and an empty result
                  ' is still raised.
                  Dim Map = CType(Settings.GetSearchMappings.Item(ContactType.ToLower), SearchMapping)
                  If Map IsNot Nothing Then
                      Dim Query As String
                      If Len(Map.FetchXML) > 0 Then
                          ' Escaping keeps the FetchXML well-formed when the text holds characters
                          ' such as & or quotes. For example, "Fetch&Sons" goes into the attribute
                          ' as "Fetch&amp;Sons".
                          Query = Map.FetchXML.Replace("{0}", System.Security.SecurityElement.Escape(SearchFor))
                      Else
                          ' Adds one attribute per non-empty column field. The "or" filter holds
                          ' one like condition per search field, with the text wrapped in %, so
                          ' "earchc" matches a companyname of "Searchco".
                          Query = <fetch mapping="logical">
                                      <entity name=<%= ContactType %>>
                                          <%= From Field In Map.ColumnFields Where Field.Length > 0 Select <attribute name=<%= Field %>/> %>
                                          <filter type="or">
                                              <%= From Field In Map.SearchFields Where Field.Length > 0 Select <condition attribute=<%= Field %> operator="like" value=<%= "%" & SearchFor & "%" %>/> %>
                                          </filter>
                                      </entity>
                                  </fetch>.ToString
                      End If
                      ' Each returned entity becomes one contact. Columns follow the ColumnFields
                      ' order, and an absent attribute gives "", so the values line up with the
                      ' column headers.
                      For Each Record In Fetch(Query)
                          Found.Add(New WOClient.tpVisitorContact With {
                              .CRMType = Record.<a:LogicalName>.Value,
                              .CRMID = Record.<a:Id>.Value,
                              .Columns = (From Field In Map.ColumnFields Select FieldText(Record, Field)).ToArray})
                      Next
                  End If
                  ' Raised on the queue's worker thread, not the caller's.
                  RaiseEvent ContactsReturn(SearchFor, ContactType, Found.ToArray)
              End Sub)
    End Sub

    Public Sub GetContactAsync(ByVal Contact As WOClient.tpVisitorContact)
        ' Both this and UpdateContactAsync run StoreContact in the queue: update a known record,
        ' otherwise find one by e-mail or create a lead. The result is raised through
        ' ContactReturn.
        Queue(Sub() RaiseEvent ContactReturn(StoreContact(Contact)))
    End Sub

    Public Sub UpdateContactAsync(ByVal Contact As WOClient.tpVisitorContact)
        Queue(Sub() RaiseEvent ContactReturn(StoreContact(Contact)))
    End Sub

    ''' <summary>
    ''' Notes the chat on the record; for a contact or an account also opens a case when chats
    ''' create cases.
    ''' </summary>
    Public Sub UpdateChatAsync(ByVal ChatSession As WOClient.tpChatSession, ByVal CRMType As String, ByVal CRMID As String)
        ' With no id there is no record to attach the note to, so nothing is queued.
        If Len(CRMID) = 0 Then Exit Sub
        Queue(Sub()
                  Dim Subject As String = "Chat with " & ChatSession.Operator
                  ' objectid is an EntityReference, which ties the note to the record. The type is
                  ' sent as given.
                  Create("annotation", New Dictionary(Of String, XElement) From {
                      {"subject", Text(Subject)}, {"notetext", Text(ChatSession.Transcript)}, {"objectid", Reference(CRMType, CRMID)}})
                  ' The type check ignores case. A lead only ever gets the note. customerid uses
                  ' the lower-cased type.
                  If Settings.ChatCreatesIncident AndAlso (CRMType.ToLower = "contact" OrElse CRMType.ToLower = "account") Then
                      Create("incident", New Dictionary(Of String, XElement) From {
                          {"title", Text(Subject)}, {"description", Text(ChatSession.Transcript)}, {"customerid", Reference(CRMType.ToLower, CRMID)}})
                  End If
              End Sub)
    End Sub

    ''' <summary>
    ''' Updates the visitor's record; without one, finds it by e-mail among contacts, then leads,
    ''' or creates a lead. Returns the visitor with CRMType and CRMID set.
    ''' </summary>
    Private Function StoreContact(ByVal Contact As WOClient.tpVisitorContact) As WOClient.tpVisitorContact
        If Len(Contact.CRMID) > 0 Then
            ' Details gets the lower-cased type, while LogicalName keeps the type as given.
            Send("Update", <o:Update><%= Entity(Contact.CRMType, Contact.CRMID, Details(Contact.CRMType.ToLower, Contact)) %></o:Update>)
            Return Contact
        End If
        ' An empty e-mail skips the lookup and goes straight to creating a lead.
        If Len(Contact.Email) > 0 Then
            ' Contacts are searched before leads, so an address present in both resolves to the
            ' contact. Only the first match is used.
            For Each EntityType In {"contact", "lead"}
                Dim Record = Fetch(<fetch mapping="logical">
                                       <entity name=<%= EntityType %>>
                                           <attribute name="emailaddress1"/>
                                           <filter><condition attribute="emailaddress1" operator="eq" value=<%= Contact.Email %>/></filter>
                                       </entity>
                                   </fetch>.ToString).FirstOrDefault
                If Record IsNot Nothing Then
                    Contact.CRMType = EntityType
                    Contact.CRMID = Record.<a:Id>.Value
                    Return Contact
                End If
            Next
        End If
        Contact.CRMType = "lead"
        ' Create returns the id the server assigned to the new lead.
        Contact.CRMID = Create("lead", Details("lead", Contact))
        Return Contact
    End Function

    Private Function Details(ByVal EntityType As String, ByVal Contact As WOClient.tpVisitorContact) As Dictionary(Of String, XElement)
        Dim Values As New Dictionary(Of String, String)
        If EntityType = "account" Then
            Values("name") = Contact.Name
        Else
            ' The name is split at the first space only. "Lee New" gives firstname Lee and
            ' lastname New, "Mary Ann Lee" gives Mary and "Ann Lee", and a single word becomes
            ' only the lastname. Trim stops a leading space from producing an empty first name.
            Dim Names() As String = Trim(Contact.Name).Split(New Char() {" "c}, 2)
            If Names.Length > 1 Then Values("firstname") = Names(0)
            Values("lastname") = Names(Names.Length - 1)
        End If
        If EntityType = "lead" Then Values("companyname") = Contact.Company
        Values("emailaddress1") = Contact.Email
        Values("telephone1") = Contact.Phone
        ' Empty values are dropped, so an update never blanks a field the visitor left empty. Each
        ' remaining value is wrapped as an x:string value element.
        Return (From Item In Values Where Len(Item.Value) > 0).ToDictionary(Function(Item) Item.Key, Function(Item) Text(Item.Value))
    End Function

    ''' <summary>Creates a record and returns its id.</summary>
    Private Function Create(ByVal EntityType As String, ByVal Fields As Dictionary(Of String, XElement)) As String
        ' The empty Guid leaves the server to assign the id. The response element's Value is its
        ' text content, which is the returned id.
        Return Send("Create", <o:Create><%= Entity(EntityType, Guid.Empty.ToString, Fields) %></o:Create>).Value
    End Function

    Private Function Fetch(ByVal FetchXML As String) As IEnumerable(Of XElement)
        ' The FetchXML goes in as text, so the XML literal escapes it. The descendant axis
        ' collects every a:Entity in the response, at any depth.
        Return Send("RetrieveMultiple", <o:RetrieveMultiple>
                                            <o:query i:type="a:FetchExpression">
                                                <a:Query><%= FetchXML %></a:Query>
                                            </o:query>
                                        </o:RetrieveMultiple>)...<a:Entity>
    End Function

    Private Shared Function FieldText(ByVal Record As XElement, ByVal Field As String) As String
        ' Finds the attribute by key and returns its text, or "" when the record lacks it.
        Return If((From Pair In Record.<a:Attributes>.<a:KeyValuePairOfstringanyType> Where Pair.<b:key>.Value = Field Select Pair.<b:value>.Value).FirstOrDefault, "")
    End Function

    Private Shared Function Entity(ByVal EntityType As String, ByVal Id As String, ByVal Fields As Dictionary(Of String, XElement)) As XElement
        ' Create and Update both use this shape. Each field becomes a key/value pair whose value
        ' element comes from Text or Reference.
        Return <o:entity>
                   <a:Attributes>
                       <%= From Field In Fields Select <a:KeyValuePairOfstringanyType><b:key><%= Field.Key %></b:key><%= Field.Value %></a:KeyValuePairOfstringanyType> %>
                   </a:Attributes>
                   <a:EntityState i:nil="true"/>
                   <a:FormattedValues/>
                   <a:Id><%= Id %></a:Id>
                   <a:LogicalName><%= EntityType %></a:LogicalName>
                   <a:RelatedEntities/>
               </o:entity>
    End Function

    Private Shared Function Text(ByVal Value As String) As XElement
        Return <b:value i:type="x:string"><%= Value %></b:value>
    End Function

    Private Shared Function Reference(ByVal EntityType As String, ByVal Id As String) As XElement
        ' An EntityReference value carries the target's id and logical name; its Name is nil.
        Return <b:value i:type="a:EntityReference"><a:Id><%= Id %></a:Id><a:LogicalName><%= EntityType %></a:LogicalName><a:Name i:nil="true"/></b:value>
    End Function

    ''' <summary>
    ''' Posts one operation and returns its response element; a SOAP fault is thrown with the
    ''' server's reason.
    ''' </summary>
    Private Function Send(ByVal Operation As String, ByVal Body As XElement) As XElement
        ' A new WebClient per call gives each request its own headers and credential.
        Dim Client As New WebClient With {.Credentials = Credential, .Encoding = System.Text.Encoding.UTF8}
        Client.Headers(HttpRequestHeader.ContentType) = "text/xml; charset=utf-8"
        Client.Headers("SOAPAction") = ActionPrefix & Operation
        ' The "x:" and "a:" prefixes inside i:type attribute values are plain text. They resolve
        ' only through these declarations on the envelope.
        Dim Envelope = <s:Envelope xmlns:x="http://www.w3.org/2001/XMLSchema" xmlns:a="http://schemas.microsoft.com/xrm/2011/Contracts"><s:Body><%= Body %></s:Body></s:Envelope>
        Try
            ' Returns the first child of the SOAP Body, such as ExecuteResponse or
            ' RetrieveMultipleResponse.
            Return XElement.Parse(Client.UploadString(ServiceURL, Envelope.ToString)).<s:Body>.Elements.First
        Catch ex As WebException When ex.Response IsNot Nothing AndAlso CType(ex.Response, HttpWebResponse).StatusCode = HttpStatusCode.InternalServerError
            Using Reader As New IO.StreamReader(ex.Response.GetResponseStream)
                Throw New WebException(XElement.Parse(Reader.ReadToEnd)...<faultstring>.Value, ex)
            End Using
        End Try
    End Function

    Private Sub Queue(ByVal Job As Action)
        ' The lock stops two callers from chaining onto the same Pending, which would lose one of
        ' the continuations.
        SyncLock Me
            ' ContinueWith runs even when the previous job faulted. Job exceptions are caught, so
            ' the chain keeps running and each failure surfaces as RequestFailed.
            Pending = Pending.ContinueWith(Sub(Done)
                                               Try
                                                   Job()
                                               Catch ex As Exception
                                                   RaiseEvent NewError(WOClient.PluginError.RequestFailed, ex.Message)
                                               End Try
                                           End Sub)
        End SyncLock
    End Sub
End Class
