/*
 * Receives plugin callbacks through the __clsWOPlugin interface and passes each one to a matching
 * delegate field, so managed code can attach handlers one event at a time. Each interface method
 * checks its own delegate and, if one is set, calls it with the same arguments by reference;
 * otherwise the call returns without doing anything. The attributes hide the class from
 * type-library browsing and stop a class interface being generated, so callers reach it through
 * __clsWOPlugin. Instances start with every delegate empty and m_dwCookie at zero, and only code
 * in this assembly can create them.
 */
using System.Runtime.InteropServices;

namespace WOClient
{
	[TypeLibType(TypeLibTypeFlags.FHidden), ClassInterface(ClassInterfaceType.None)]
	public sealed class __clsWOPlugin_SinkHelper : __clsWOPlugin
	{
		/// <summary>
		/// Each public delegate field holds the handler for the interface method of the same base
		/// name. Assigning a field replaces any earlier handler, while a combined delegate runs all
		/// its handlers in order.
		/// </summary>
		public __clsWOPlugin_ConnectedEventHandler m_ConnectedDelegate;

		public __clsWOPlugin_DisconnectedEventHandler m_DisconnectedDelegate;

		public __clsWOPlugin_ChatRequestEventHandler m_ChatRequestDelegate;

		public __clsWOPlugin_ContactFromWhosOnEventHandler m_ContactFromWhosOnDelegate;

		public __clsWOPlugin_UpdateContactClickedEventHandler m_UpdateContactClickedDelegate;

		public __clsWOPlugin_SearchContactClickedEventHandler m_SearchContactClickedDelegate;

		public __clsWOPlugin_UpdatePluginSettingsEventHandler m_UpdatePluginSettingsDelegate;

		public __clsWOPlugin_ChatChangeEventHandler m_ChatChangeDelegate;

		public __clsWOPlugin_CallbackChangeEventHandler m_CallbackChangeDelegate;

		public __clsWOPlugin_RequestOpenRecordEventHandler m_RequestOpenRecordDelegate;

		public __clsWOPlugin_ContactFromPluginEventHandler m_ContactFromPluginDelegate;

		public __clsWOPlugin_PluginReadyEventHandler m_PluginReadyDelegate;

		public __clsWOPlugin_PluginLoggedInEventHandler m_PluginLoggedInDelegate;

		public __clsWOPlugin_PluginSearchResultEventHandler m_PluginSearchResultDelegate;

		public __clsWOPlugin_PluginErrorEventHandler m_PluginErrorDelegate;

		public __clsWOPlugin_PluginCallbackChangeEventHandler m_PluginCallbackChangeDelegate;

		public __clsWOPlugin_ShowConfigurationEventHandler m_ShowConfigurationDelegate;

		/// <summary>
		/// This integer is zero after construction, and none of the methods of this class read or
		/// write it.
		/// </summary>
		public int m_dwCookie;

		public void Connected()
		{
			// Because of the null test, an event with no handler attached is dropped without
			// error. Every method below repeats this pattern.
			if (this.m_ConnectedDelegate != null)
			{
				this.m_ConnectedDelegate();
			}
		}

		public void Disconnected()
		{
			if (this.m_DisconnectedDelegate != null)
			{
				this.m_DisconnectedDelegate();
			}
		}

		/// <summary>
		/// The arguments are passed on by reference, so any value the handler assigns to contactId
		/// or note is what the caller sees once this returns.
		/// </summary>
		public void ChatRequest(ref string contactId, ref string note)
		{
			if (this.m_ChatRequestDelegate != null)
			{
				this.m_ChatRequestDelegate(ref contactId, ref note);
			}
		}

		public void ContactFromWhosOn(ref tpVisitorContact contact)
		{
			if (this.m_ContactFromWhosOnDelegate != null)
			{
				this.m_ContactFromWhosOnDelegate(ref contact);
			}
		}

		public void UpdateContactClicked(ref tpVisitorContact contact)
		{
			if (this.m_UpdateContactClickedDelegate != null)
			{
				this.m_UpdateContactClickedDelegate(ref contact);
			}
		}

		public void SearchContactClicked(ref string searchText, ref string reference)
		{
			if (this.m_SearchContactClickedDelegate != null)
			{
				this.m_SearchContactClickedDelegate(ref searchText, ref reference);
			}
		}

		/// <summary>
		/// All five strings go to the one handler by reference, so a handler may rewrite settings
		/// or any of the others in place.
		/// </summary>
		public void UpdatePluginSettings(ref string companyId, ref string pluginVendor, ref string pluginName, ref string pluginDescription, ref string settings)
		{
			if (this.m_UpdatePluginSettingsDelegate != null)
			{
				this.m_UpdatePluginSettingsDelegate(ref companyId, ref pluginVendor, ref pluginName, ref pluginDescription, ref settings);
			}
		}

		public void ChatChange(ref tpVisitorContact contact, ref tpChatSession session)
		{
			if (this.m_ChatChangeDelegate != null)
			{
				this.m_ChatChangeDelegate(ref contact, ref session);
			}
		}

		public void CallbackChange(ref tpVisitorContact contact, ref tpCallback callback)
		{
			if (this.m_CallbackChangeDelegate != null)
			{
				this.m_CallbackChangeDelegate(ref contact, ref callback);
			}
		}

		public void RequestOpenRecord(ref tpVisitorContact contact)
		{
			if (this.m_RequestOpenRecordDelegate != null)
			{
				this.m_RequestOpenRecordDelegate(ref contact);
			}
		}

		public void ContactFromPlugin(ref tpVisitorContact contact)
		{
			if (this.m_ContactFromPluginDelegate != null)
			{
				this.m_ContactFromPluginDelegate(ref contact);
			}
		}

		public void PluginReady(ref string companyId)
		{
			if (this.m_PluginReadyDelegate != null)
			{
				this.m_PluginReadyDelegate(ref companyId);
			}
		}

		public void PluginLoggedIn(ref string operatorId)
		{
			if (this.m_PluginLoggedInDelegate != null)
			{
				this.m_PluginLoggedInDelegate(ref operatorId);
			}
		}

		/// <summary>
		/// Because contacts is a ref array, the handler may replace the whole array, not just its
		/// elements. A null array is passed on as it is.
		/// </summary>
		public void PluginSearchResult(ref string reference, ref string searchText, ref tpVisitorContact[] contacts)
		{
			if (this.m_PluginSearchResultDelegate != null)
			{
				this.m_PluginSearchResultDelegate(ref reference, ref searchText, ref contacts);
			}
		}

		/// <summary>
		/// The error value is passed by reference like the strings, so a handler can change the
		/// PluginError value the caller sees after the call.
		/// </summary>
		public void PluginError(ref string reference, ref PluginError error, ref string errorMessage)
		{
			if (this.m_PluginErrorDelegate != null)
			{
				this.m_PluginErrorDelegate(ref reference, ref error, ref errorMessage);
			}
		}

		public void PluginCallbackChange(ref tpCallback callback)
		{
			if (this.m_PluginCallbackChangeDelegate != null)
			{
				this.m_PluginCallbackChangeDelegate(ref callback);
			}
		}

		public void ShowConfiguration(ref string pluginName)
		{
			if (this.m_ShowConfigurationDelegate != null)
			{
				this.m_ShowConfigurationDelegate(ref pluginName);
			}
		}

		/// <summary>
		/// The internal constructor limits creation to this assembly. The assignments match the
		/// runtime defaults, so every event is ignored until a delegate is attached.
		/// </summary>
		internal __clsWOPlugin_SinkHelper()
		{
			this.m_dwCookie = 0;
			this.m_ConnectedDelegate = null;
			this.m_DisconnectedDelegate = null;
			this.m_ChatRequestDelegate = null;
			this.m_ContactFromWhosOnDelegate = null;
			this.m_UpdateContactClickedDelegate = null;
			this.m_SearchContactClickedDelegate = null;
			this.m_UpdatePluginSettingsDelegate = null;
			this.m_ChatChangeDelegate = null;
			this.m_CallbackChangeDelegate = null;
			this.m_RequestOpenRecordDelegate = null;
			this.m_ContactFromPluginDelegate = null;
			this.m_PluginReadyDelegate = null;
			this.m_PluginLoggedInDelegate = null;
			this.m_PluginSearchResultDelegate = null;
			this.m_PluginErrorDelegate = null;
			this.m_PluginCallbackChangeDelegate = null;
			this.m_ShowConfigurationDelegate = null;
		}
	}
}
