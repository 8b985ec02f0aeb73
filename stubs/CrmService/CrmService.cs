// Stand-in for the CRM 2011 organisation service, which cannot be had here. It is a small working
// replacement, not the real server: it serves /<organisation>/XRMServices/2011/Organization.svc/web
// on 127.0.0.1, lets in one user with HTTP Basic (the real server's Windows authentication is not
// rebuilt), keeps records in memory and answers Execute (WhoAmI), RetrieveMultiple (FetchXML with
// entity, attributes, and/or filters, eq and like), Create and Update.
// Usage: mono CrmService.exe <port> <user> <password>
using System;
using System.Collections.Generic;
using System.IO;
using System.Linq;
using System.Net;
using System.Text;
using System.Text.RegularExpressions;
using System.Xml.Linq;

namespace CrmService
{
	public static class Program
	{
		static readonly XNamespace S = "http://schemas.xmlsoap.org/soap/envelope/";
		static readonly XNamespace I = "http://www.w3.org/2001/XMLSchema-instance";
		static readonly XNamespace O = "http://schemas.microsoft.com/xrm/2011/Contracts/Services";
		static readonly XNamespace A = "http://schemas.microsoft.com/xrm/2011/Contracts";
		static readonly XNamespace B = "http://schemas.datacontract.org/2004/07/System.Collections.Generic";

		/// <summary>Records by entity, then by id; each record maps attribute names to their value elements.</summary>
		static readonly Dictionary<string, Dictionary<Guid, Dictionary<string, XElement>>> Records =
			new Dictionary<string, Dictionary<Guid, Dictionary<string, XElement>>>();
		/// <summary>
		/// A new id is made each time this stub starts, so WhoAmI gives another id after a restart;
		/// the CRM 2011 service returns the fixed systemuser id of the caller.
		/// </summary>
		static readonly Guid UserId = Guid.NewGuid();

		public static void Main(string[] args)
		{
			Serve(Listen(int.Parse(args[0])), args[1], args[2]);
		}

		public static HttpListener Listen(int port)
		{
			var listener = new HttpListener();
			listener.Prefixes.Add("http://127.0.0.1:" + port + "/");
			listener.Start();
			Console.WriteLine("CRM stand-in listening on http://127.0.0.1:" + port);
			return listener;
		}

		public static void Serve(HttpListener listener, string user, string password)
		{
			while (true)
			{
				HttpListenerContext context = listener.GetContext();
				HttpListenerResponse response = context.Response;
				string auth = context.Request.Headers["Authorization"] ?? "";
				string path = context.Request.Url.AbsolutePath;
				if (!Regex.IsMatch(path, "^/[^/]+/XRMServices/2011/Organization.svc/web$", RegexOptions.IgnoreCase))
					Reply(response, 404, "");
				else if (!auth.StartsWith("Basic ") || !Matches(auth.Substring(6), user + ":" + password))
				{
					response.AddHeader("WWW-Authenticate", "Basic realm=\"CRM\"");
					Reply(response, 401, "");
				}
				else
				{
					string body = new StreamReader(context.Request.InputStream).ReadToEnd();
					try
					{
						Reply(response, 200, Envelope(Handle(XElement.Parse(body).Element(S + "Body").Elements().First())).ToString());
					}
					catch (Exception ex)
					{
						Console.WriteLine("Fault " + ex.Message);
						// This stub's fault holds only a faultcode and a faultstring, while faults
						// from the CRM 2011 service also carry an OrganizationServiceFault detail.
						Reply(response, 500, Envelope(new XElement(S + "Fault", new XElement("faultcode", "s:Client"), new XElement("faultstring", ex.Message))).ToString());
					}
				}
			}
		}

		/// <summary>The user is taken with or without the domain that a client puts before it.</summary>
		static bool Matches(string credentials, string wanted)
		{
			string given = Encoding.UTF8.GetString(Convert.FromBase64String(credentials));
			return given == wanted || given.EndsWith("\\" + wanted);
		}

		static void Reply(HttpListenerResponse response, int status, string text)
		{
			response.StatusCode = status;
			response.ContentType = "text/xml; charset=utf-8";
			byte[] data = Encoding.UTF8.GetBytes(text);
			response.OutputStream.Write(data, 0, data.Length);
			response.Close();
		}

		static XElement Envelope(XElement body)
		{
			return new XElement(S + "Envelope", new XAttribute(XNamespace.Xmlns + "s", S), new XElement(S + "Body", body));
		}

		static XElement Handle(XElement operation)
		{
			switch (operation.Name.LocalName)
			{
				case "Execute":
					string request = (string)operation.Descendants(A + "RequestName").FirstOrDefault();
					if (request != "WhoAmI") throw new Exception("Request not supported: " + request);
					Console.WriteLine("Execute WhoAmI");
					return new XElement(O + "ExecuteResponse", new XElement(O + "ExecuteResult",
						new XAttribute(XNamespace.Xmlns + "a", A), new XAttribute(XNamespace.Xmlns + "b", B),
						new XElement(A + "ResponseName", "WhoAmI"),
						new XElement(A + "Results", Pair("UserId", new XElement(B + "value", UserId)))));
				case "RetrieveMultiple":
					return new XElement(O + "RetrieveMultipleResponse", new XElement(O + "RetrieveMultipleResult",
						new XAttribute(XNamespace.Xmlns + "a", A), new XAttribute(XNamespace.Xmlns + "b", B),
						new XElement(A + "Entities", Retrieve(XElement.Parse((string)operation.Descendants(A + "Query").First())))));
				case "Create":
					XElement created = operation.Element(O + "entity");
					return new XElement(O + "CreateResponse", new XElement(O + "CreateResult", Add((string)created.Element(A + "LogicalName"), Attributes(created))));
				case "Update":
					XElement changed = operation.Element(O + "entity");
					string type = (string)changed.Element(A + "LogicalName");
					Guid key = Guid.Parse((string)changed.Element(A + "Id"));
					Dictionary<string, XElement> fields = Attributes(changed);
					Dictionary<Guid, Dictionary<string, XElement>> records;
					lock (Records)
					{
						if (!Records.TryGetValue(type, out records) || !records.ContainsKey(key))
							throw new Exception(type + " With Id = " + key + " Does Not Exist");
						foreach (var field in fields) records[key][field.Key] = field.Value;
					}
					Log("Update", type, key, fields);
					return new XElement(O + "UpdateResponse");
				default:
					throw new Exception("Operation not supported: " + operation.Name.LocalName);
			}
		}

		/// <summary>Creates a record; its attribute values are value elements as a request holds them.</summary>
		public static Guid Add(string entity, Dictionary<string, XElement> fields)
		{
			Guid id = Guid.NewGuid();
			lock (Records)
			{
				if (!Records.ContainsKey(entity)) Records[entity] = new Dictionary<Guid, Dictionary<string, XElement>>();
				Records[entity][id] = fields;
			}
			Log("Create", entity, id, fields);
			return id;
		}

		static Dictionary<string, XElement> Attributes(XElement entity)
		{
			return entity.Element(A + "Attributes").Elements(A + "KeyValuePairOfstringanyType")
				.ToDictionary(p => (string)p.Element(B + "key"), p => p.Element(B + "value"));
		}

		static XElement Pair(string key, XElement value)
		{
			return new XElement(A + "KeyValuePairOfstringanyType", new XElement(B + "key", key), value);
		}

		static void Log(string operation, string entity, Guid id, Dictionary<string, XElement> fields)
		{
			Console.WriteLine(operation + " " + entity + " " + id + " " + string.Join(" ", fields.Select(f => f.Key + "=" + Value(f.Value))));
		}

		/// <summary>The text of a value; for a reference, its entity and id.</summary>
		static string Value(XElement value)
		{
			XElement id = value.Element(A + "Id");
			return id == null ? value.Value : value.Element(A + "LogicalName").Value + ":" + id.Value;
		}

		static IEnumerable<XElement> Retrieve(XElement fetch)
		{
			XElement entity = fetch.Element("entity");
			string name = (string)entity.Attribute("name");
			var columns = entity.Elements("attribute").Select(a => (string)a.Attribute("name")).ToList();
			bool all = entity.Element("all-attributes") != null;
			List<KeyValuePair<Guid, Dictionary<string, XElement>>> found;
			lock (Records)
			{
				Dictionary<Guid, Dictionary<string, XElement>> records;
				found = (Records.TryGetValue(name, out records) ? records : new Dictionary<Guid, Dictionary<string, XElement>>())
					.Where(r => entity.Elements("filter").All(f => Holds(f, r.Value))).ToList();
			}
			Console.WriteLine("RetrieveMultiple " + name + " " + found.Count + " found: " + string.Join(" ", found.Select(r => r.Key)));
			// The collection built here holds only Entities, and each entity has empty
			// FormattedValues; the CRM 2011 service also returns paging fields such as MoreRecords
			// and PagingCookie, and fills formatted values for lookups, option sets and money.
			return found.Select(r => new XElement(A + "Entity",
				new XElement(A + "Attributes", r.Value.Where(f => all || columns.Contains(f.Key)).Select(f => Pair(f.Key, new XElement(f.Value)))),
				new XElement(A + "EntityState", new XAttribute(I + "nil", true)),
				new XElement(A + "FormattedValues"),
				new XElement(A + "Id", r.Key),
				new XElement(A + "LogicalName", name),
				new XElement(A + "RelatedEntities")));
		}

		static bool Holds(XElement filter, Dictionary<string, XElement> record)
		{
			var results = filter.Elements().Select(e => e.Name.LocalName == "filter" ? Holds(e, record) : Condition(e, record));
			return (string)filter.Attribute("type") == "or" ? results.Any(r => r) : results.All(r => r);
		}

		static bool Condition(XElement condition, Dictionary<string, XElement> record)
		{
			string op = (string)condition.Attribute("operator"), wanted = (string)condition.Attribute("value");
			XElement value;
			if (!record.TryGetValue((string)condition.Attribute("attribute"), out value)) return false;
			switch (op)
			{
				case "eq":
					return string.Equals(Value(value), wanted, StringComparison.OrdinalIgnoreCase);
				case "like":
					string pattern = "^" + Regex.Escape(wanted).Replace("%", ".*").Replace("_", ".") + "$";
					return Regex.IsMatch(Value(value), pattern, RegexOptions.IgnoreCase | RegexOptions.Singleline);
				default:
					throw new Exception("Condition operator not supported: " + op);
			}
		}
	}
}
