' Keeps per-user search settings and writes them as an XML file in the user's local application
' data folder. The settings are one SearchMapping per entity type, a list of search types and two
' flags. Mappings sit in a Hashtable keyed by lowercased entity type. XmlSerializer cannot write a
' Hashtable, so SearchMappingsSerial flattens the mappings into a delimited string that the
' serializer stores instead. SaveAppSettings serializes this instance, and LoadAppSettings reads a
' fresh copy and moves its values into the current one.
Imports System.Xml.Serialization
Imports System.io

<Serializable()> _
Public Class SearchMapping
    Public EntityType As String
    Public ColumnFields As List(Of String) = New List(Of String)
    Public ColumnHeaders As List(Of String) = New List(Of String)
    Public SearchFields As List(Of String) = New List(Of String)
    Public FetchXML As String = ""
    Public SaveToField As String = ""
End Class
<Serializable()> _
Public Class AppSettings
    Private SettingsChanged As Boolean
    Private SearchTypes As List(Of String)
    Private SearchMappings As Hashtable
    Private ContactAreaDisabled As Boolean
    Private ChatCreatesTicket As Boolean

    Sub Clear()
        SearchTypes.Clear()
        SearchMappings.Clear()
        SettingsChanged = True
    End Sub

    ''' <summary>
    ''' The key is the lowercased entity type, so "Account" and "account" share one entry and a
    ''' later call replaces the earlier mapping.
    ''' </summary>
    Sub AddMapping(ByVal S As SearchMapping)
        If Not SearchTypes.Contains(S.EntityType.ToLower) Then SearchTypes.Add(S.EntityType.ToLower)
        If SearchMappings.ContainsKey(S.EntityType.ToLower) Then
            SearchMappings(S.EntityType.ToLower) = S
        Else
            SearchMappings.Add(S.EntityType.ToLower, S)
        End If
        SettingsChanged = True
    End Sub

    Sub AddSearchType(ByVal ST As String)
        If Not SearchTypes.Contains(ST.ToLower) Then SearchTypes.Add(ST.ToLower)
    End Sub
    ''' <summary>
    ''' Removes the type and its mapping together, keeping SearchTypes and SearchMappings in step.
    ''' </summary>
    Sub RemoveSearchType(ByVal ST As String)
        If SearchTypes.Contains(ST.ToLower) Then SearchTypes.Remove(ST.ToLower)
        If SearchMappings.ContainsKey(ST.ToLower) Then SearchMappings.Remove(ST.ToLower)
    End Sub
    Public Property SearchTypeList() As List(Of String)
        Get
            Return SearchTypes
        End Get
        Set(ByVal value As List(Of String))
            SearchTypes = value
        End Set
    End Property
    Public Function GetSearchMappings() As Hashtable
        Return SearchMappings
    End Function

    ''' <summary>
    ''' Each mapping becomes EntityType|columns|headers|searchfields|FetchXML|SaveToField followed
    ''' by a tab, with list items joined by commas. Values must not contain a tab, pipe or comma, or
    ''' the pieces will not split back apart.
    ''' </summary>
    Public Property SearchMappingsSerial() As String
        Get
            Dim sBuilder As New System.Text.StringBuilder
            For Each smap As SearchMapping In SearchMappings.Values
                sBuilder.Append(smap.EntityType & "|")
                sBuilder.Append(Join(smap.ColumnFields.ToArray, ",") & "|")
                sBuilder.Append(Join(smap.ColumnHeaders.ToArray, ",") & "|")
                sBuilder.Append(Join(smap.SearchFields.ToArray, ",") & "|")
                sBuilder.Append(smap.FetchXML & "|")
                sBuilder.Append(smap.SaveToField)
                sBuilder.Append(vbTab)
            Next
            Return sBuilder.ToString
        End Get
        Set(ByVal value As String)
            SearchMappings = New Hashtable
            Dim sm As SearchMapping
            ' Splitting on tab leaves an empty last piece after the trailing tab, and the length
            ' check skips it.
            For Each s As String In value.Split(vbTab)
                If s.Length > 0 Then
                    sm = New SearchMapping
                    Dim sdata() As String = s.Split("|")
                    sm.EntityType = sdata(0)
                    ' An empty list was written as an empty string, so it comes back as a list
                    ' holding one empty string.
                    sm.ColumnFields.AddRange(sdata(1).Split(","))
                    sm.ColumnHeaders.AddRange(sdata(2).Split(","))
                    sm.SearchFields.AddRange(sdata(3).Split(","))
                    ' A record with six pieces (UBound 5) carries FetchXML and SaveToField. One
                    ' with five pieces, such as "contact|a|A|a|", leaves both empty.
                    If UBound(sdata) > 4 Then
                        sm.FetchXML = sdata(4)
                        sm.SaveToField = sdata(5)
                    End If
                    ' Hashtable.Add throws if two records share a lowercased entity type.
                    SearchMappings.Add(sm.EntityType.ToLower, sm)
                End If
            Next
        End Set
    End Property

    Public Property ContactAreaOff() As Boolean
        Get
            Return Me.ContactAreaDisabled
        End Get
        Set(ByVal value As Boolean)
            ContactAreaDisabled = value
        End Set
    End Property

    Public Property ChatCreatesIncident() As Boolean
        Get
            Return ChatCreatesTicket
        End Get
        Set(ByVal value As Boolean)
            ChatCreatesTicket = value
        End Set
    End Property

    Public Function LoadAppSettings() As Boolean
        Dim ASettingsSerial As XmlSerializer = Nothing
        Dim ASettings As FileStream = Nothing
        Try
            ASettingsSerial = New XmlSerializer(GetType(AppSettings))
            Dim fi As New System.IO.FileInfo(Application.LocalUserAppDataPath & "\WOMSDCRM.config")
            If fi.Exists Then
                ASettings = fi.OpenRead()
                ' The serializer builds a new AppSettings through New and fills it from the public
                ' properties, so only those values reach this instance.
                Dim Ans As AppSettings = DirectCast(ASettingsSerial.Deserialize(ASettings), AppSettings)
                Me.SearchMappings = Ans.GetSearchMappings
                Me.SearchTypes = Ans.SearchTypeList
                Me.ContactAreaDisabled = Ans.ContactAreaOff
                Me.ChatCreatesTicket = Ans.ChatCreatesIncident
            End If
        Catch ex As Exception

        Finally
            If Not ASettings Is Nothing Then ASettings.Close()
        End Try
        ' Returns True whether or not the file existed. When the file is missing, the current
        ' values stay as they are.
        Return True
    End Function

    Public Function SaveAppSettings() As Boolean
        Dim ASettingsSerial As XmlSerializer = Nothing
        Dim ASettings As StreamWriter = Nothing
        Try
            ASettingsSerial = New XmlSerializer(GetType(AppSettings))
            ' Passing False overwrites any existing file rather than appending to it.
            ASettings = New StreamWriter(Application.LocalUserAppDataPath & "\WOMSDCRM.config", False)
            ASettingsSerial.Serialize(ASettings, Me)
        Catch ex As Exception
            Return False
        Finally
            If Not ASettings Is Nothing Then ASettings.Close()
        End Try
        Return True
    End Function

    Public Sub New()
        SearchTypes = New List(Of String)
        SearchMappings = New Hashtable
    End Sub
End Class
