// Stand-in for the live-chat operator client, the host program that loads the plugin. It is not
// the real client: it prints each call the plugin makes, one line a call, and raises the operator's
// actions read from standard input, one line each (see the README for the lines).
using System;
using System.Collections.Generic;
using System.Linq;
using System.Runtime.InteropServices;
using System.Threading;
using System.Windows.Forms;
using WOClient;

namespace ChatClient
{
	[ComVisible(true), ProgId("WOClient.clsPluginFactory")]
	public class PluginFactory : clsPluginFactory
	{
		private static readonly Dictionary<string, Plugin> Plugins = new Dictionary<string, Plugin>();

		/// <summary>One plugin object for each plugin name, as there is one chat client.</summary>
		public clsWOPlugin GetPlugin(string pluginName)
		{
			lock (Plugins)
			{
				if (!Plugins.ContainsKey(pluginName))
					Plugins[pluginName] = new Plugin(pluginName);
				return Plugins[pluginName];
			}
		}
	}

	public class Plugin : __clsWOPlugin_EventProvider, clsWOPlugin
	{
		private readonly string pluginName;

		public Plugin(string pluginName)
		{
			this.pluginName = pluginName;
			// Input is read once the program's window is idle, so that its handlers are attached.
			Application.Idle += StartReading;
		}

		private void StartReading(object sender, EventArgs e)
		{
			Application.Idle -= StartReading;
			new Thread(() =>
			{
				string line;
				while ((line = Console.In.ReadLine()) != null && line.Trim() != "quit")
					Perform(line);
				Perform("quit");
			}) { IsBackground = true }.Start();
		}

		private static void Print(string call, params object[] values)
		{
			Console.Out.WriteLine(call + " " + string.Join(" ", values));
		}

		private static string Show(tpVisitorContact contact)
		{
			return string.Format("[{0} {1} name={2}; email={3}; company={4}; phone={5}; columns={6}]",
				contact.CRMType, contact.CRMID, contact.Name, contact.Email, contact.Company, contact.Phone,
				string.Join(",", contact.Columns ?? new string[0]));
		}

		public void PluginConfigurationChange(string pluginName, string setting) { Print("PluginConfigurationChange", pluginName, setting); }
		public void PluginSearchResult(string searchedText, string contactType, string reference, tpVisitorContact[] contacts)
		{
			Print("PluginSearchResult", searchedText, contactType, reference, contacts.Length, string.Join(" ", contacts.Select(Show)));
		}
		public void ContactFromPlugin(tpVisitorContact contact) { Print("ContactFromPlugin", Show(contact)); }
		public void NotifyPluginLoggedIn(string pluginName) { Print("NotifyPluginLoggedIn", pluginName); }
		public void NotifyPluginError(string pluginName, PluginError error, string text) { Print("NotifyPluginError", pluginName, error, text); }

		/// <summary>
		/// Raises the event of one operator's line on every advised sink. Fields are split by ";";
		/// the last field takes the rest of the line.
		/// </summary>
		public void Perform(string line)
		{
			string[] parts = line.Split(new[] { ';' }, 2);
			string rest = parts.Length > 1 ? parts[1] : "";
			string name = pluginName;
			switch (parts[0].Trim())
			{
				case "settings":
					string[] s4 = Fields(rest, 4);
					Raise(s => s.UpdatePluginSettings(ref name, ref s4[0], ref s4[1], ref s4[2], ref s4[3]));
					break;
				case "search":
					string[] s2 = Fields(rest, 2);
					Raise(s => s.SearchContactClicked(ref s2[0], ref s2[1]));
					break;
				case "contact":
					var contact = Contact(rest);
					Raise(s => s.ContactFromWhosOn(ref contact));
					break;
				case "update":
					var updated = Contact(rest);
					Raise(s => s.UpdateContactClicked(ref updated));
					break;
				case "chat":
					string[] c = Fields(rest, 4);
					var chatter = new tpVisitorContact { CRMType = c[0], CRMID = c[1] };
					var session = new tpChatSession { Operator = c[2], Transcript = c[3] };
					Raise(s => s.ChatChange(ref chatter, ref session));
					break;
				case "callback":
					var caller = Contact(rest);
					var callback = new tpCallback();
					Raise(s => s.CallbackChange(ref caller, ref callback));
					break;
				case "open":
					var record = Contact(rest);
					Raise(s => s.RequestOpenRecord(ref record));
					break;
				case "configure":
					Raise(s => s.ShowConfiguration(ref name));
					break;
				case "quit":
					Raise(s => s.Disconnected());
					break;
				default:
					Print("Unknown", line);
					break;
			}
		}

		private static string[] Fields(string rest, int count)
		{
			return rest.Split(new[] { ';' }, count).Concat(Enumerable.Repeat("", count)).Take(count).ToArray();
		}

		/// <summary>type;id;name;email;company;phone</summary>
		private static tpVisitorContact Contact(string rest)
		{
			string[] f = Fields(rest, 6);
			return new tpVisitorContact { CRMType = f[0], CRMID = f[1], Name = f[2], Email = f[3], Company = f[4], Phone = f[5] };
		}

		private void Raise(Action<__clsWOPlugin> raise)
		{
			try
			{
				foreach (__clsWOPlugin sink in AdvisedSinks())
					raise(sink);
			}
			catch (Exception ex)
			{
				Print("Exception", ex.GetType().Name, ex.Message);
			}
		}
	}
}
