/*
 * Declares the records, event signatures and interfaces through which a plugin exchanges visitor
 * contacts, chat sessions and search results with the chat client. A plugin gets the plugin object
 * from the factory by name, calls its methods to push results, contacts, log-in notices and
 * errors, and subscribes to its events to hear about client-side actions. The sink interface lists
 * every event, and each has a delegate with the same ref signature. The plugin object exposes only
 * some of them as .NET events.
 */
using System.Runtime.InteropServices;

namespace WOClient
{
	/// <summary>
	/// A visitor or CRM record as the chat client and the plugin exchange it.
	/// </summary>
	public struct tpVisitorContact
	{
		public string CRMType;
		public string CRMID;
		public string Name;
		public string Email;
		public string Company;
		public string Phone;
		/// <summary>One value per search-result column.</summary>
		public string[] Columns;
	}

	/// <summary>
	/// Passed alongside a contact to ChatChange, pairing the operator name with the transcript
	/// text.
	/// </summary>
	public struct tpChatSession
	{
		public string Operator;
		public string Transcript;
	}

	/// <summary>
	/// Declares no fields, so CallbackChange and PluginCallbackChange carry no callback data beyond
	/// the event itself.
	/// </summary>
	public struct tpCallback
	{
	}

	/// <summary>
	/// No member has the value zero, so default(PluginError) matches neither LoginFailed nor
	/// RequestFailed.
	/// </summary>
	public enum PluginError
	{
		LoginFailed = 1,
		RequestFailed = 2
	}

	/// <summary>
	/// The events of the chat client's plugin object, one method per event; a sink implements it.
	/// </summary>
	[ComVisible(false), TypeLibType(TypeLibTypeFlags.FHidden)]
	public interface __clsWOPlugin
	{
		void Connected();
		void Disconnected();
		/// <summary>
		/// Because parameters are ref, a handler's assignment to any of them is visible to the
		/// raiser after the call returns.
		/// </summary>
		void ChatRequest(ref string contactId, ref string note);
		void ContactFromWhosOn(ref tpVisitorContact contact);
		void UpdateContactClicked(ref tpVisitorContact contact);
		void SearchContactClicked(ref string searchText, ref string reference);
		void UpdatePluginSettings(ref string companyId, ref string pluginVendor, ref string pluginName, ref string pluginDescription, ref string settings);
		void ChatChange(ref tpVisitorContact contact, ref tpChatSession session);
		void CallbackChange(ref tpVisitorContact contact, ref tpCallback callback);
		void RequestOpenRecord(ref tpVisitorContact contact);
		void ContactFromPlugin(ref tpVisitorContact contact);
		void PluginReady(ref string companyId);
		void PluginLoggedIn(ref string operatorId);
		/// <summary>
		/// Each element's Columns array holds one value per result column, so every contact should
		/// supply the same column count.
		/// </summary>
		void PluginSearchResult(ref string reference, ref string searchText, ref tpVisitorContact[] contacts);
		void PluginError(ref string reference, ref PluginError error, ref string errorMessage);
		void PluginCallbackChange(ref tpCallback callback);
		void ShowConfiguration(ref string pluginName);
	}

	/// <summary>
	/// One delegate per sink method, with an identical parameter list, so a handler can forward its
	/// ref arguments unchanged.
	/// </summary>
	public delegate void __clsWOPlugin_ConnectedEventHandler();
	public delegate void __clsWOPlugin_DisconnectedEventHandler();
	public delegate void __clsWOPlugin_ChatRequestEventHandler(ref string contactId, ref string note);
	public delegate void __clsWOPlugin_ContactFromWhosOnEventHandler(ref tpVisitorContact contact);
	public delegate void __clsWOPlugin_UpdateContactClickedEventHandler(ref tpVisitorContact contact);
	public delegate void __clsWOPlugin_SearchContactClickedEventHandler(ref string searchText, ref string reference);
	public delegate void __clsWOPlugin_UpdatePluginSettingsEventHandler(ref string companyId, ref string pluginVendor, ref string pluginName, ref string pluginDescription, ref string settings);
	public delegate void __clsWOPlugin_ChatChangeEventHandler(ref tpVisitorContact contact, ref tpChatSession session);
	public delegate void __clsWOPlugin_CallbackChangeEventHandler(ref tpVisitorContact contact, ref tpCallback callback);
	public delegate void __clsWOPlugin_RequestOpenRecordEventHandler(ref tpVisitorContact contact);
	public delegate void __clsWOPlugin_ContactFromPluginEventHandler(ref tpVisitorContact contact);
	public delegate void __clsWOPlugin_PluginReadyEventHandler(ref string companyId);
	public delegate void __clsWOPlugin_PluginLoggedInEventHandler(ref string operatorId);
	public delegate void __clsWOPlugin_PluginSearchResultEventHandler(ref string reference, ref string searchText, ref tpVisitorContact[] contacts);
	public delegate void __clsWOPlugin_PluginErrorEventHandler(ref string reference, ref PluginError error, ref string errorMessage);
	public delegate void __clsWOPlugin_PluginCallbackChangeEventHandler(ref tpCallback callback);
	public delegate void __clsWOPlugin_ShowConfigurationEventHandler(ref string pluginName);

	/// <summary>
	/// The chat client's plugin object: the calls a plugin makes to it, and the events it raises.
	/// </summary>
	public interface clsWOPlugin
	{
		void PluginConfigurationChange(string pluginName, string setting);
		/// <summary>
		/// Parameter order differs from the sink's PluginSearchResult, which puts reference first
		/// and has no contactType, so arguments must be mapped by name, not by position.
		/// </summary>
		void PluginSearchResult(string searchedText, string contactType, string reference, tpVisitorContact[] contacts);
		void ContactFromPlugin(tpVisitorContact contact);
		void NotifyPluginLoggedIn(string pluginName);
		/// <summary>
		/// Takes a plugin name where the sink's PluginError event takes a reference, so the first
		/// argument means different things in the two calls.
		/// </summary>
		void NotifyPluginError(string pluginName, PluginError error, string text);

		/// <summary>
		/// Nine events are exposed; Connected, ChatRequest, ContactFromPlugin, PluginReady,
		/// PluginLoggedIn, PluginSearchResult, PluginError and PluginCallbackChange exist on the
		/// sink but cannot be subscribed to here.
		/// </summary>
		event __clsWOPlugin_DisconnectedEventHandler Disconnected;
		event __clsWOPlugin_ContactFromWhosOnEventHandler ContactFromWhosOn;
		event __clsWOPlugin_UpdateContactClickedEventHandler UpdateContactClicked;
		event __clsWOPlugin_SearchContactClickedEventHandler SearchContactClicked;
		event __clsWOPlugin_UpdatePluginSettingsEventHandler UpdatePluginSettings;
		event __clsWOPlugin_ChatChangeEventHandler ChatChange;
		event __clsWOPlugin_CallbackChangeEventHandler CallbackChange;
		event __clsWOPlugin_RequestOpenRecordEventHandler RequestOpenRecord;
		event __clsWOPlugin_ShowConfigurationEventHandler ShowConfiguration;
	}

	/// <summary>
	/// The chat client's factory: hands a plugin the chat client's plugin object for its name.
	/// </summary>
	public interface clsPluginFactory
	{
		/// <summary>
		/// Returns the plugin object registered under pluginName, the starting point for every call
		/// and subscription above.
		/// </summary>
		clsWOPlugin GetPlugin(string pluginName);
	}
}
