/*
 * Checks rules of the replacement that several library calls depend on. These are how path specs
 * are normalised, how the recursion flag limits project check-outs, how an older project version
 * holds its files, and which shares and moves are refused. Each test gets a new TestDatabase
 * opened as Admin, which Dispose removes.
 */
using System;
using System.IO;
using VssFunctions;
using Xunit;

namespace GarteRen.Tests
{
	/// <summary>The rules of the SourceSafe replacement that the library's jobs rest on.</summary>
	public class ReplacementRulesTests : IDisposable
	{
		readonly TestDatabase db = new TestDatabase();
		LANLENORFunctions vss { get { return db.Vss; } }
		/// <summary>
		/// Passed instead of 0 to make project calls reach subprojects.
		/// </summary>
		static readonly int Recursive = (int)new GarteRen().FlagRecursiveYes();


		public void Dispose() { db.Dispose(); }

		[Fact]
		public void PathFormsAndParentPaths()
		{
			vss.CreateProject("$/A", "");
			vss.AddItem("$/A", db.Local("f.txt", "f"), "", 0);
			vss.AddItem("$/", db.Local("r.txt", "r"), "", 0);
			string[] data = null;
			// "/A//f.txt", with no "$" and a doubled slash, finds $/A/f.txt. Element 11 is the
			// parent with a trailing slash, just "$/" at the root.
			Assert.Equal("", vss.GetItemData("/A//f.txt", 0, false, ref data, db.Folder));
			Assert.Equal("$/A/", data[11]);
			vss.GetItemData("$/r.txt", 0, false, ref data, db.Folder);
			Assert.Equal("$/", data[11]);
			vss.DeleteItem("$/A", false);
			// Once $/A is deleted, its file is found only when the third argument is true.
			Assert.Contains("File or project not found", vss.GetItemData("$/A/f.txt", 0, false, ref data, db.Folder));
			Assert.Equal("", vss.GetItemData("$/A/f.txt", 0, true, ref data, db.Folder));
		}

		[Fact]
		public void ProjectCheckOutAndCheckInGoThroughSubprojectsOnlyWhenRecursive()
		{
			vss.CreateProject("$/A/S", "");
			vss.AddItem("$/A", db.Local("f.txt", "f1"), "", 0);
			vss.AddItem("$/A/S", db.Local("s.txt", "s1"), "", 0);
			string comment = "", folder = db.Under("out");
			// Without the flag, $/A/S/s.txt stays unchecked out.
			Assert.Equal("", vss.CheckOutItem("$/A", folder, ref comment, 0));
			bool checkedOut = true;
			vss.IsFileCheckedOut("$/A/S/s.txt", ref checkedOut);
			Assert.False(checkedOut);
			vss.UnCheckOutItem("$/A", "", 0);
			Assert.Equal("", vss.CheckOutItem("$/A", folder, ref comment, Recursive));
			File.WriteAllText(Path.Combine(folder, "f.txt"), "f2");
			File.WriteAllText(Path.Combine(Path.Combine(folder, "S"), "s.txt"), "s2");
			// With the flag, the check-in stores both edits, GetItem fetches both, and nothing
			// under S stays checked out.
			Assert.Equal("", vss.CheckInItem("$/A", folder, ref comment, Recursive));
			string get = db.Under("get");
			vss.GetItem("$/A", ref get, Recursive);
			Assert.Equal("f2", File.ReadAllText(Path.Combine(get, "f.txt")));
			Assert.Equal("s2", File.ReadAllText(Path.Combine(Path.Combine(get, "S"), "s.txt")));
			vss.IsFileCheckedOut("$/A/S/s.txt", ref checkedOut);
			Assert.False(checkedOut);
		}

		[Fact]
		public void AnEarlierProjectVersionHoldsItsFilesAsTheyStoodThen()
		{
			vss.CreateProject("$/A", "");
			vss.AddItem("$/A", db.Local("f.txt", "f1"), "", 0);
			string[] info;
			vss.GetLatestVersionInfo(out info, "$/A", 3);
			// The project's version number from mode 3, taken before g.txt is added and before
			// f.txt changes.
			int then = int.Parse(info[0]);
			vss.AddItem("$/A", db.Local("g.txt", "g"), "", 0);
			string comment = "", local = db.Under("co.txt");
			vss.CheckOutItem("$/A/f.txt", local, ref comment, 0);
			File.WriteAllText(local, "f2");
			vss.CheckInItem("$/A/f.txt", local, ref comment, 0);
			Assert.Equal("", vss.GetVersionByVersionNumber("$/A", then, db.Under("old"), 0, false));
			// Only f.txt existed then, and it comes back with its old text "f1".
			Assert.Equal(new[] { "f.txt" }, Array.ConvertAll(Directory.GetFiles(db.Under("old")), Path.GetFileName));
			Assert.Equal("f1", File.ReadAllText(db.Under("old/f.txt")));
		}

		[Fact]
		public void SharingAnItemWhereItStandsAndMovingAProjectIntoItselfAreRefused()
		{
			vss.CreateProject("$/C/S", "");
			vss.CreateProject("$/E", "");
			vss.AddItem("$/C", db.Local("p.txt", "p"), "", 0);
			Assert.Equal("", vss.ShareItem("$/E", "$/C/p.txt", "", 0));
			string[,] before, after;
			vss.GetHistory(out before, "$/E", 0);
			// Sharing into a project that already holds the item fails and writes no history.
			Assert.NotEqual("", vss.ShareItem("$/E", "$/C/p.txt", "", 0));
			vss.GetHistory(out after, "$/E", 0);
			Assert.Equal(before, after);
			// Moving a project into its own subproject, or onto itself, fails, and $/C/S stays
			// where it was.
			Assert.NotEqual("", vss.MoveProject("$/C", "$/C/S"));
			Assert.NotEqual("", vss.MoveProject("$/C", "$/C"));
			string[] data = null;
			Assert.Equal("", vss.GetItemData("$/C/S", 0, false, ref data, db.Folder));
		}
	}
}
