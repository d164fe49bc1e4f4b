using System;
using System.Collections.Generic;
using System.IO;
using System.IO.Compression;
using System.Text;
using System.Web;
using System.Xml;
using SSWI2;
using SSWI2.Config;
using SSWI2.RequestHandlers;
using VssFunctions;

namespace SSWI2.Tests
{
	/// <summary>
	/// A database of the SourceSafe replacement served as repository "Main" to the user Admin,
	/// and requests handed to the handlers as API.aspx hands them (its Values decoded).
	/// </summary>
	public class Api : IDisposable
	{
		public readonly string Folder = Path.Combine(Path.GetTempPath(), "sswitest-" + Guid.NewGuid());
		public readonly SSWIConfig Config = new SSWIConfig();
		public readonly string Ini;

		public Api()
		{
			Directory.CreateDirectory(Folder);
			Ini = Path.Combine(Folder, "srcsafe.ini");
			File.WriteAllText(Ini, "");
			Config._repositories.Add(new SSWIRepository(Ini, "Main"));
			Config._users.Add(new SSWIUser("Admin"));
			SharedFunctions._TempFolder = Path.Combine(Folder, "TempFiles");
		}

		/// <summary>The library, opened on the database as a script would.</summary>
		public LANLENORFunctions Vss(string user = "Admin", string password = "")
		{
			LANLENORFunctions vss = new LANLENORFunctions();
			Xunit.Assert.Equal("", vss.OpenDB(user, password, Ini));
			return vss;
		}

		/// <summary>$/A holding f.txt ("one"), at version 1.</summary>
		public void AddFile()
		{
			LANLENORFunctions vss = Vss();
			vss.CreateProject("$/A", "");
			string local = Path.Combine(Folder, "f.txt");
			File.WriteAllText(local, "one");
			Xunit.Assert.Equal("", vss.AddItem("$/A", local, "first", 0));
		}

		/// <summary>Sends the action as Admin with empty password; values are those from Value 3 on.</summary>
		public Response Send(IRequestHandler handler, string action, params string[] values)
		{
			return SendAs(handler, "Admin", "", action, values);
		}

		public Response SendAs(IRequestHandler handler, string user, string password, string action, params string[] values)
		{
			XmlDocument request = new XmlDocument();
			XmlElement root = (XmlElement)request.AppendChild(request.CreateElement("SSWIRequest"));
			root.AppendChild(request.CreateElement("Action")).InnerText = action;
			List<string> all = new List<string> { "Main", user, password };
			all.AddRange(values);
			foreach (string value in all)
				root.AppendChild(request.CreateElement("Value")).InnerText = value;
			return new Response(handler.Handle(root, Config));
		}

		/// <summary>A zip, in Base64, holding each name (already encoded) with its text.</summary>
		public static string Zip(params string[] namesAndTexts)
		{
			MemoryStream memory = new MemoryStream();
			using (ZipArchive archive = new ZipArchive(memory, ZipArchiveMode.Create, true))
				for (int i = 0; i < namesAndTexts.Length; i += 2)
					using (StreamWriter writer = new StreamWriter(archive.CreateEntry(namesAndTexts[i]).Open()))
						writer.Write(namesAndTexts[i + 1]);
			return Convert.ToBase64String(memory.ToArray());
		}

		/// <summary>The entries of a zip sent in Base64: name, text.</summary>
		public static Dictionary<string, string> Unzip(string base64)
		{
			Dictionary<string, string> entries = new Dictionary<string, string>();
			using (ZipArchive archive = new ZipArchive(new MemoryStream(Convert.FromBase64String(base64))))
				foreach (ZipArchiveEntry entry in archive.Entries)
					using (StreamReader reader = new StreamReader(entry.Open()))
						entries[entry.FullName] = reader.ReadToEnd();
			return entries;
		}

		public void Dispose()
		{
			try { Directory.Delete(Folder, true); } catch (Exception) { }
		}
	}

	public class Response
	{
		public readonly string Action, ErrorMessage;
		public readonly bool IsError;
		public readonly List<string> Values = new List<string>();

		public Response(string xml)
		{
			XmlDocument doc = new XmlDocument();
			doc.LoadXml(xml);
			Action = doc.SelectSingleNode("/SSWIResponse/ACTION").InnerText;
			IsError = bool.Parse(doc.SelectSingleNode("/SSWIResponse/ISERROR").InnerText);
			ErrorMessage = doc.SelectSingleNode("/SSWIResponse/ERRORMSG").InnerText;
			foreach (XmlNode value in doc.SelectNodes("/SSWIResponse/VALUE"))
				Values.Add(value.InnerText);
		}

		/// <summary>A field of an encoded record: "&lt;NAME&gt;…&lt;/NAME&gt;…", each field encoded once more.</summary>
		public static string Field(string record, string tag)
		{
			string text = HttpUtility.UrlDecode(record);
			int start = text.IndexOf("<" + tag + ">") + tag.Length + 2;
			return HttpUtility.UrlDecode(text.Substring(start, text.IndexOf("</" + tag + ">") - start));
		}

		/// <summary>The records of a value joined by {SSWIDELIM}.</summary>
		public static string[] Records(string value)
		{
			return value.Split(new[] { "{SSWIDELIM}" }, StringSplitOptions.RemoveEmptyEntries);
		}
	}
}
