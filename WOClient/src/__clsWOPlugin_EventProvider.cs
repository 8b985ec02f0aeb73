using System;
using System.Collections.Generic;

namespace WOClient
{
	/// <summary>
	/// The event plumbing of the chat client's plugin object, as an interop event provider makes it:
	/// each handler added gets its own sink, advised under a new cookie; removing the handler
	/// unadvises that sink. The chat client raises an event on every advised sink.
	/// </summary>
	public class __clsWOPlugin_EventProvider
	{
		private readonly List<__clsWOPlugin_SinkHelper> m_aEventSinkHelpers = new List<__clsWOPlugin_SinkHelper>();
		private int m_dwLastCookie;

		private void Advise(__clsWOPlugin_SinkHelper sink)
		{
			lock (m_aEventSinkHelpers)
			{
				sink.m_dwCookie = ++m_dwLastCookie;
				m_aEventSinkHelpers.Add(sink);
			}
		}

		private void Unadvise(Predicate<__clsWOPlugin_SinkHelper> holdsHandler)
		{
			lock (m_aEventSinkHelpers)
			{
				m_aEventSinkHelpers.Remove(m_aEventSinkHelpers.Find(holdsHandler));
			}
		}

		/// <summary>The advised sinks, in the order advised, for the chat client to raise its events on.</summary>
		protected __clsWOPlugin[] AdvisedSinks()
		{
			lock (m_aEventSinkHelpers)
			{
				return m_aEventSinkHelpers.ToArray();
			}
		}

		public event __clsWOPlugin_DisconnectedEventHandler Disconnected
		{
			add { Advise(new __clsWOPlugin_SinkHelper { m_DisconnectedDelegate = value }); }
			remove { Unadvise(s => s.m_DisconnectedDelegate == value); }
		}

		public event __clsWOPlugin_ContactFromWhosOnEventHandler ContactFromWhosOn
		{
			add { Advise(new __clsWOPlugin_SinkHelper { m_ContactFromWhosOnDelegate = value }); }
			remove { Unadvise(s => s.m_ContactFromWhosOnDelegate == value); }
		}

		public event __clsWOPlugin_UpdateContactClickedEventHandler UpdateContactClicked
		{
			add { Advise(new __clsWOPlugin_SinkHelper { m_UpdateContactClickedDelegate = value }); }
			remove { Unadvise(s => s.m_UpdateContactClickedDelegate == value); }
		}

		public event __clsWOPlugin_SearchContactClickedEventHandler SearchContactClicked
		{
			add { Advise(new __clsWOPlugin_SinkHelper { m_SearchContactClickedDelegate = value }); }
			remove { Unadvise(s => s.m_SearchContactClickedDelegate == value); }
		}

		public event __clsWOPlugin_UpdatePluginSettingsEventHandler UpdatePluginSettings
		{
			add { Advise(new __clsWOPlugin_SinkHelper { m_UpdatePluginSettingsDelegate = value }); }
			remove { Unadvise(s => s.m_UpdatePluginSettingsDelegate == value); }
		}

		public event __clsWOPlugin_ChatChangeEventHandler ChatChange
		{
			add { Advise(new __clsWOPlugin_SinkHelper { m_ChatChangeDelegate = value }); }
			remove { Unadvise(s => s.m_ChatChangeDelegate == value); }
		}

		public event __clsWOPlugin_CallbackChangeEventHandler CallbackChange
		{
			add { Advise(new __clsWOPlugin_SinkHelper { m_CallbackChangeDelegate = value }); }
			remove { Unadvise(s => s.m_CallbackChangeDelegate == value); }
		}

		public event __clsWOPlugin_RequestOpenRecordEventHandler RequestOpenRecord
		{
			add { Advise(new __clsWOPlugin_SinkHelper { m_RequestOpenRecordDelegate = value }); }
			remove { Unadvise(s => s.m_RequestOpenRecordDelegate == value); }
		}

		public event __clsWOPlugin_ShowConfigurationEventHandler ShowConfiguration
		{
			add { Advise(new __clsWOPlugin_SinkHelper { m_ShowConfigurationDelegate = value }); }
			remove { Unadvise(s => s.m_ShowConfigurationDelegate == value); }
		}
	}
}
