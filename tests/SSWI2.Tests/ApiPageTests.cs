using System;
using System.Diagnostics;
using System.IO;
using System.Net;
using System.Net.Sockets;
using System.Threading;
using System.Web;
using SSWI2.Config;
using Xunit;

namespace SSWI2.Tests
{
	/// <summary>
	/// The built web folder, copied into a new install folder and served by the README's host
	/// (nginx and fastcgi-mono-server4) on free ports of 127.0.0.1.
	/// </summary>
	public class Host : IDisposable
	{
		public readonly Api Api = new Api();
		public readonly string Url;
		readonly string repository;
		readonly int port = FreePort(), fastCgiPort = FreePort();

		public Host()
		{
			repository = Path.GetDirectoryName(typeof(Host).Assembly.Location);
			while (!File.Exists(Path.Combine(repository, "SSWI.slnx")))
				repository = Path.GetDirectoryName(repository.TrimEnd('/'));
			Copy(Path.Combine(repository, "build/Web"), Path.Combine(Api.Folder, "Web"));
			Url = "http://127.0.0.1:" + port + "/";
			Script("").WaitForExit(1000);
			for (int i = 0; i < 120 && Get("NoAPI.aspx") == null; i++)
				Thread.Sleep(500);
			FirstReply = Post(Request("CONNECTIONTEST"));
		}

		/// <summary>The reply to the first request, made before any SSWIConfig.xml was there.</summary>
		public readonly string FirstReply;

		static int FreePort()
		{
			TcpListener listener = new TcpListener(IPAddress.Loopback, 0);
			listener.Start();
			int free = ((IPEndPoint)listener.LocalEndpoint).Port;
			listener.Stop();
			return free;
		}

		static void Copy(string from, string to)
		{
			Directory.CreateDirectory(to);
			foreach (string file in Directory.GetFiles(from))
				File.Copy(file, Path.Combine(to, Path.GetFileName(file)));
			foreach (string folder in Directory.GetDirectories(from))
				if (Path.GetFileName(folder) != "TempFiles")
					Copy(folder, Path.Combine(to, Path.GetFileName(folder)));
		}

		Process Script(string argument)
		{
			ProcessStartInfo start = new ProcessStartInfo("bash", Path.Combine(repository, "003_SSWI2/host.sh") + " " + argument) { UseShellExecute = false };
			start.EnvironmentVariables["SSWI_WEB"] = Path.Combine(Api.Folder, "Web");
			start.EnvironmentVariables["SSWI_PORT"] = port.ToString();
			start.EnvironmentVariables["SSWI_FASTCGI_PORT"] = fastCgiPort.ToString();
			return Process.Start(start);
		}

		/// <summary>The page's text, or null while the host does not answer.</summary>
		public string Get(string page)
		{
			try { return new WebClient().DownloadString(Url + page); }
			catch (WebException) { return null; }
		}

		/// <summary>Posts the request as a client does: URL-encoded XML whose Values are URL-encoded once more.</summary>
		public string Post(string xml)
		{
			return new WebClient().UploadValues(Url + "api.aspx", new System.Collections.Specialized.NameValueCollection { { "SSWIRequest", HttpUtility.UrlEncode(xml) } }) is byte[] reply ? System.Text.Encoding.UTF8.GetString(reply) : null;
		}

		public static string Request(string action, params string[] values)
		{
			string xml = "<SSWIRequest><Action>" + action + "</Action>";
			foreach (string value in values)
				xml += "<Value>" + HttpUtility.UrlEncode(value) + "</Value>";
			return xml + "</SSWIRequest>";
		}

		/// <summary>
		/// Writes SSWIConfig.xml beside the web folder as the installer's createTrialLicense does,
		/// for the licensee and expiring after the days given, and waits until the page has
		/// reloaded it (its answer to a login holds the text expected).
		/// </summary>
		public void Evaluation(int days, string expected, string licensedTo = "EVAL")
		{
			SSWIConfig config = Api.Config;
			config.setLicensedTo(licensedTo);
			config.setLicenseEmail("EVAL");
			config.setLicenseType("EVAL");
			DateTime expiry = DateTime.Today.AddDays(days);
			config.setLicenseExpires(expiry.Day + "/" + expiry.Month + "/" + expiry.Year + " 00:00:00");
			config.setLicenseUsers("15");
			config.Save(Path.Combine(Api.Folder, "SSWIConfig.xml"));
			for (int i = 0; i < 60 && !Post(Request("LOGIN", "Main", "Admin", "")).Contains(expected); i++)
				Thread.Sleep(500);
		}

		public void Dispose()
		{
			Script("stop").WaitForExit(10000);
			Api.Dispose();
		}
	}

	/// <summary>The API page through the host: its licence check and dispatch.</summary>
	public class ApiPageTests : IClassFixture<Host>
	{
		readonly Host host;

		public ApiPageTests(Host host) { this.host = host; }

		[Fact]
		public void TheLicenceCheckComesFirst()
		{
			Assert.Contains("<ACTION>LICENSEEXCEPTION</ACTION><VALUE></VALUE><ISERROR>True</ISERROR><ERRORMSG>No Valid License Found</ERRORMSG>", host.FirstReply);
			host.Evaluation(15, "No Valid License Found", "");
			Assert.Contains("No Valid License Found", host.Post(Host.Request("CONNECTIONTEST")));
			host.Evaluation(-1, "has expired");
			Assert.Contains("Your SSWI Evaluation license has expired.", host.Post(Host.Request("CONNECTIONTEST")));
			host.Evaluation(15, "<VALUE>OK</VALUE>");
			Assert.Contains("<VALUE>OK</VALUE>", host.Post(Host.Request("CONNECTIONTEST")));
		}

		[Fact]
		public void AnEvaluationDispatchesRegisteredUsers()
		{
			host.Evaluation(15, "<VALUE>OK</VALUE>");
			Assert.Contains("This is the SSWI API", host.Get("api.aspx"));
			Assert.Contains("<ACTION>INVALIDUSER</ACTION>", host.Post(Host.Request("LOGIN", "Main", "Bob", "")));
			Assert.Contains("<ACTION>NOSUCHACTION</ACTION>", host.Post(Host.Request("FLY", "Main", "Admin", "")));
			Assert.Contains("<ACTION>PARSEPREQUEST</ACTION>", host.Post("<SSWIRequest><Action>"));
			host.Api.AddFile();
			Assert.Contains("<ACTION>VIEWITEM</ACTION><VALUE>true</VALUE><ISERROR>False</ISERROR>", host.Post(Host.Request("VIEWITEM", "Main", "Admin", "", "$/A/f.txt")));
		}

		[Fact]
		public void AZipOfSomeMegabytesUploadsAndAdds()
		{
			host.Evaluation(15, "<VALUE>OK</VALUE>");
			host.Api.Vss().CreateProject("$/Big", "");
			byte[] random = new byte[3 << 20];
			new Random(1).NextBytes(random);
			Response upload = new Response(host.Post(Host.Request("UPLOADZIP", "Main", "Admin", "", "$/Big", Api.Zip("big.txt", Convert.ToBase64String(random)))));
			Assert.False(upload.IsError, upload.ErrorMessage);
			Assert.Contains("<VALUE>true</VALUE>", host.Post(Host.Request("ADDFILES", "Main", "Admin", "", "$/Big", upload.Values[0], "")));
		}
	}
}
