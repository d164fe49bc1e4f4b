using System;
using System.IO;
using VssFunctions;

namespace GarteRen.Tests
{
	/// <summary>A database of the SourceSafe replacement in a temporary folder, opened as Admin.</summary>
	public class TestDatabase : IDisposable
	{
		public readonly string Folder = Path.Combine(Path.GetTempPath(), "vsstest-" + Guid.NewGuid());
		public readonly string Ini;
		public readonly LANLENORFunctions Vss = new LANLENORFunctions();

		public TestDatabase()
		{
			Directory.CreateDirectory(Path.Combine(Folder, "work"));
			Ini = Path.Combine(Folder, "srcsafe.ini");
			File.WriteAllText(Ini, "");
			Assert("", Vss.OpenDB("Admin", "", Ini));
		}

		/// <summary>A local file under work/ holding the text.</summary>
		public string Local(string name, string text)
		{
			string path = Path.Combine(Folder, "work", name);
			Directory.CreateDirectory(Path.GetDirectoryName(Path.GetFullPath(path)));
			File.WriteAllText(path, text);
			return path;
		}

		/// <summary>A path under the database's folder.</summary>
		public string Under(string relative) { return Path.Combine(Folder, relative); }

		/// <summary>The replacement's own item, for the calls that take one.</summary>
		public SourceSafeTypeLib.VSSItem Item(string spec)
		{
			SourceSafeTypeLib.VSSDatabase database = new SourceSafeTypeLib.VSSDatabaseClass();
			database.Open(Ini, "Admin", "");
			return database.get_VSSItem(spec, false);
		}

		/// <summary>Another session on the same database, as the web API opens one per request.</summary>
		public LANLENORFunctions Open(string user, string password)
		{
			LANLENORFunctions other = new LANLENORFunctions();
			Assert("", other.OpenDB(user, password, Ini));
			return other;
		}

		static void Assert(string expected, string actual) { Xunit.Assert.Equal(expected, actual); }

		public void Dispose()
		{
			try { Directory.Delete(Folder, true); } catch (Exception) { }
		}
	}
}
