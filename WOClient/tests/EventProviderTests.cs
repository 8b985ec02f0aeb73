/*
 * Tests the event provider through a subclass that exposes its advised sinks, raising events on
 * each sink by hand as the chat client does, and check that a handler is reached, that its by-ref
 * write-back gets to the caller, that it can be removed, and that an event no handler listens for
 * does nothing.
 */
using Xunit;

namespace WOClient
{
	public class EventProviderTests
	{
		/// <summary>Raises events as the chat client does: on every advised sink, in order.</summary>
		private class ChatClient : __clsWOPlugin_EventProvider
		{
			public __clsWOPlugin[] Sinks { get { return AdvisedSinks(); } }
		}

		[Fact]
		public void HandlerReceivesEventAndItsRefChangesReachTheCaller()
		{
			var client = new ChatClient();
			string seenType = null, seenText = null;
			client.SearchContactClicked += (ref string searchText, ref string reference) =>
			{
				seenType = searchText;
				seenText = reference;
				reference = "changed";
			};
			string type = "account", text = "Acme";
			foreach (var sink in client.Sinks)
				sink.SearchContactClicked(ref type, ref text);
			Assert.Equal("account", seenType);
			Assert.Equal("Acme", seenText);
			Assert.Equal("changed", text);
		}

		[Fact]
		public void RemovedHandlerNoLongerReceivesEvent()
		{
			var client = new ChatClient();
			int kept = 0, removed = 0;
			__clsWOPlugin_DisconnectedEventHandler keep = () => kept++, remove = () => removed++;
			client.Disconnected += keep;
			client.Disconnected += remove;
			// Unadvise removes only the first sink whose Disconnected delegate equals remove, so
			// the sink holding keep stays advised.
			client.Disconnected -= remove;
			foreach (var sink in client.Sinks)
				sink.Disconnected();
			Assert.Equal(1, kept);
			Assert.Equal(0, removed);
		}

		[Fact]
		public void EventWithNoHandlerIsDropped()
		{
			var client = new ChatClient();
			client.Disconnected += () => { };
			var contact = new tpVisitorContact();
			var session = new tpChatSession();
			foreach (var sink in client.Sinks)
				sink.ChatChange(ref contact, ref session);
			// Only Disconnected has a handler, so ChatChange reaches a sink whose delegate is null
			// and must return without throwing, leaving the one sink in place.
			Assert.Single(client.Sinks);
		}
	}
}
