/*
 * Each test drives a sequence of LANLENORFunctions calls on a fresh TestDatabase and checks the
 * results. A returned empty string means success, and any other string is an error message.
 * Results come back through ref or out parameters, and the tests read fixed columns of the string
 * arrays returned. AddFile and ChangeFile build the common starting state: $/A holding f.txt at
 * version 1, then a check-out and check-in that raises it to version 2. xUnit builds a new
 * instance for each test, so each test gets its own temporary folder, which Dispose deletes.
 */
using System;
using System.IO;
using VssFunctions;
using Xunit;

namespace GarteRen.Tests
{
	/// <summary>One test a job of LANLENORFunctions, on a database of the SourceSafe replacement.</summary>
	public class LibraryJobsTests : IDisposable
	{
		/// <summary>
		/// Built in the field initializer, so the folder exists and Admin is logged in before any
		/// test body runs.
		/// </summary>
		readonly TestDatabase db = new TestDatabase();
		/// <summary>
		/// Admin's session; other users get their own through db.Open.
		/// </summary>
		LANLENORFunctions vss { get { return db.Vss; } }

		public void Dispose() { db.Dispose(); }

		/// <summary>$/A holding f.txt at version 1 ("one").</summary>
		void AddFile()
		{
			// The three-argument form takes the parent "$" and the name "A"; the two-argument form
			// used elsewhere takes a full spec and a comment.
			Assert.Equal("", vss.CreateProject("$", "A", "c"));
			Assert.Equal("", vss.AddItem("$/A", db.Local("f.txt", "one"), "added", 0));
		}

		void ChangeFile(string text)
		{
			// Adds exactly one version with the comment "changed", which HistoryAndFacts reads
			// back from the history.
			string comment = "changed";
			string local = db.Local("co\\f.txt", text);
			// The check-out writes the stored text over the local file, so the new text is written
			// again before the check-in.
			Assert.Equal("", vss.CheckOutItem("$/A/f.txt", local, ref comment, 0));
			File.WriteAllText(local, text);
			Assert.Equal("", vss.CheckInItem("$/A/f.txt", local, ref comment, 0));
		}

		[Fact]
		public void Session()
		{
			// A second, unopened instance with a wrong password gets a message mentioning
			// "password", while the fixture's session stays open.
			Assert.Contains("password", new LANLENORFunctions().OpenDB("Admin", "wrong", db.Ini));
			string name = null, password = null, database = null;
			vss.GetUserName(ref name);
			vss.GetUserPassword(ref password);
			vss.GetDatabaseName(ref database);
			// Admin's password is empty, and the database name is the name of the folder holding
			// the ini file.
			Assert.Equal(new[] { "Admin", "", new DirectoryInfo(db.Folder).Name }, new[] { name, password, database });
			Assert.Equal(Path.GetFullPath(db.Ini), vss.GetSrcSafeINIPath());
			// A new session starts at the root.
			Assert.Equal("$/", vss.GetCurrentProject());
			AddFile();
			Assert.Equal("", vss.SetCurrentProject("$/A"));
			Assert.Equal("$/A", vss.GetCurrentProject());
			Assert.NotEqual("", vss.SetCurrentProject("$/Missing"));
			Assert.Equal(System.Security.Principal.WindowsIdentity.GetCurrent().Name, vss.getIdentity());
			// disposeObject is expected to return a non-empty string, while CloseDB returns empty;
			// after CloseDB, GetUserName reports an error.
			Assert.NotEqual("", vss.disposeObject());
			Assert.Equal("", vss.CloseDB());
			Assert.NotEqual("", vss.GetUserName(ref name));
		}

		[Fact]
		public void Users()
		{
			// A fresh database has two users, Admin and Guest, as GetUserData shows below.
			Assert.Equal(2, vss.GetUserCount());
			Assert.Equal("", vss.AddUser("Bob", "pw", false));
			// "bob" clashes with "Bob", and IsUserValid("ROB") below succeeds, so user names match
			// regardless of case.
			Assert.NotEqual("", vss.AddUser("bob", "x", false));
			// The new password comes first, then the user.
			Assert.Equal("", vss.ChangePassword("new", "Bob"));
			// db.Open asserts success with the new password; the next line proves the old one now
			// fails.
			db.Open("Bob", "new");
			Assert.NotEqual("", new LANLENORFunctions().OpenDB("Bob", "pw", db.Ini));
			Assert.Equal("", vss.ChangeUserName("Bob", "Rob"));
			Assert.Equal("", vss.ChangeUserReadOnlyRights("Rob", true));
			bool readOnly = false, valid = false;
			vss.IsUserReadOnly("Rob", ref readOnly);
			vss.IsUserValid("ROB", ref valid);
			Assert.True(readOnly && valid);
			string[,] users;
			vss.GetUserData(out users);
			// One row per user: the name and the read-only flag as "True" or "False".
			Assert.Equal(new[,] { { "Admin", "False" }, { "Guest", "False" }, { "Rob", "True" } }, users);
			Assert.Equal("", vss.DeleteUser("Rob"));
			vss.IsUserValid("Rob", ref valid);
			Assert.False(valid);
			// Deleting a user who is already gone returns an error.
			Assert.NotEqual("", vss.DeleteUser("Rob"));
		}

		[Fact]
		public void Rights()
		{
			// Starts as true, so the assert proves the call wrote false.
			bool enabled = true;
			vss.AreProjectRightsEnabled(ref enabled);
			Assert.False(enabled);
			vss.EnabledProjectRights(true);
			vss.AreProjectRightsEnabled(ref enabled);
			Assert.True(enabled);
			int rights = 0;
			vss.GetDefaultUserRights(ref rights);
			Assert.Equal(15, rights);
			// With the default at 1, the lookups below trace as follows. Guest has 3 on $/A, so
			// "$/A/B" climbs to "$/A" and finds 3, matching the climb in
			// VSSUser.get_ProjectRights. After the removal, the climb goes "$/A/B", then "$/A",
			// then "$/" (Math.Max(2, …) keeps "$/"), and falls back to the default 1.
			vss.SetDefaultUserRights(1);
			vss.CreateProject("$/A/B", "");
			Assert.Equal("", vss.SetUserRights("$/A", "Guest", 3));
			vss.GetUserRights("$/A/B", "Guest", ref rights);
			Assert.Equal(3, rights);
			Assert.Equal("", vss.RemoveUserRights("$/A", "Guest"));
			vss.GetUserRights("$/A/B", "Guest", ref rights);
			Assert.Equal(1, rights);
			// An unknown user gets an error, not the default rights.
			Assert.NotEqual("", vss.GetUserRights("$/A", "Nobody", ref rights));
		}

		[Fact]
		public void Adding()
		{
			// One call creates $/A/B/C, including the levels $/A and $/A/B that did not exist
			// before.
			Assert.Equal("", vss.CreateProject("$/A/B/C", "levels"));
			Assert.Equal("", vss.AddItem("$/A/B/C", db.Local("a.txt", "a"), "", 0));
			// The backslash subpath becomes projects under $/A, giving $/A/X/Y/b.txt. The binary
			// flag is checked by IsFileBinary below.
			Assert.Equal("", vss.AddItemEx("$/A", "\\X\\Y", db.Local("b.txt", "b"), "", (int)new GarteRen().FlagFileTypeBinary()));
			db.Local("drop\\sub\\c.txt", "c");
			// c.txt is given relative to the drop folder, yet GetChildren finds it directly under
			// $/A/X; the "sub" folder does not become a project.
			Assert.Equal("", vss.WriteToFileAndAdd(db.Under("work\\drop"), "$/A", "\\X", "", "sub\\c.txt", new DateTime(2020, 1, 2)));
			// Adding a name already present is refused, as on the next such calls. AddItem into a
			// missing project also fails, unlike AddItemEx's subpath.
			Assert.NotEqual("", vss.AddItemEx("$/A", "\\X\\Y", db.Local("b.txt", "b"), "", 0));
			bool binary = false;
			vss.IsFileBinary("$/A/X/Y/b.txt", ref binary);
			Assert.True(binary);
			Assert.NotEqual("", vss.AddItem("$/A/B/C", db.Local("a.txt", "a"), "", 0));
			Assert.NotEqual("", vss.AddItem("$/Missing", db.Local("a.txt", "a"), "", 0));
			bool deleted = true;
			foreach (string spec in new[] { "$/A/B/C/a.txt", "$/A/X/Y/b.txt", "$/A/X/c.txt" })
				Assert.Equal("", vss.IsItemDeleted(spec, ref deleted));
			string[,] children;
			vss.GetChildren("$/A/X", false, out children, false, db.Folder, false, false);
			Assert.Equal(new[] { "Y", "c.txt" }, new[] { children[0, 0], children[1, 0] });
		}

		[Fact]
		public void CheckOutAndItsState()
		{
			AddFile();
			ChangeFile("two");
			string comment = "mine", local = db.Under("out\\f.txt");
			// The check-out writes the latest stored text, "two", to the local path.
			Assert.Equal("", vss.CheckOutItem("$/A/f.txt", local, ref comment, 0));
			Assert.Equal("two", File.ReadAllText(local));
			int state = 0;
			bool checkedOut = false, multiple = true;
			vss.GetCheckOutState("$/A/f.txt", ref state);
			vss.IsFileCheckedOut("$/A/f.txt", ref checkedOut);
			vss.IsFileCheckedOutMultiple("$/A/f.txt", ref multiple);
			// The user holding the check-out sees state 2; Bob below sees 1.
			Assert.True(state == 2 && checkedOut && !multiple);
			string folder = null;
			// The lower-case "admin" still finds Admin's check-out.
			vss.GetCheckOutFolder("$/A/f.txt", "admin", ref folder);
			Assert.Equal(local, folder);
			string[,] info;
			vss.GetCheckOutInfo(out info, "$/A/f.txt");
			// Row 0 columns: 0 user, 2 version, 3 machine, 4 local path, 5 project name without
			// "$/", 6 comment, 7 file name.
			Assert.Equal(new[] { "Admin", "2", Environment.MachineName, local, "A", "mine", "f.txt" }, new[] { info[0, 0], info[0, 2], info[0, 3], info[0, 4], info[0, 5], info[0, 6], info[0, 7] });
			string[,] list = null;
			vss.GetCheckedOutFiles("$/A", ref list, db.Folder, "Admin", false);
			// The file sits at row 1, and column 11 holds its parent project.
			Assert.Equal("f.txt", list[1, 0]);
			Assert.Equal("$/A", list[1, 11]);
			// Searching from $/ still gives exactly two rows with f.txt at row 1, so the search
			// reaches into $/A.
			vss.GetCheckedOutFiles("$/", ref list, db.Under("tmp"), "Admin", false);
			Assert.Equal(2, list.GetLength(0));
			Assert.Equal(new[] { "f.txt", "$/A" }, new[] { list[1, 0], list[1, 11] });
			Assert.NotEqual("", vss.GetCheckedOutFiles("$/Missing", ref list, db.Folder, "Admin", false));

			vss.AddUser("Bob", "", false);
			LANLENORFunctions bob = db.Open("Bob", "");
			bob.GetCheckOutState("$/A/f.txt", ref state);
			Assert.Equal(1, state);
			// Bob cannot check out a file that Admin holds.
			Assert.NotEqual("", bob.CheckOutItem("$/A/f.txt", db.Under("bob.txt"), ref comment, 0));
			Assert.Equal("", vss.UnCheckOutItem("$/A/f.txt", "", 0));
			bob = db.Open("Bob", "");
			// Checking out version 1 writes that version's text, "one", not the latest.
			Assert.Equal("", bob.CheckOutVersion("", "$/A/f.txt", 1, db.Under("bob1.txt"), 0));
			Assert.Equal("one", File.ReadAllText(db.Under("bob1.txt")));
			bob.UnCheckOutItem("$/A/f.txt", "", 0);
			// The label is set after f.txt reached "two", so checking out by label writes "two".
			bob.LabelItem("$/A", "REL1", "");
			Assert.Equal("", bob.CheckOutVersionByLabel("", "$/A/f.txt", "REL1", db.Under("bob2.txt"), 0));
			Assert.Equal("two", File.ReadAllText(db.Under("bob2.txt")));
		}

		[Fact]
		public void CheckInAndUndo()
		{
			AddFile();
			ChangeFile("two");
			string comment = "";
			string local = db.Under("co\\f.txt");
			vss.CheckOutItem("$/A/f.txt", local, ref comment, 0);
			File.WriteAllText(local, "three");
			// The file is checked in with comment c3 as version 3. The repeat fails because the
			// file is no longer checked out.
			Assert.Equal("", vss.WriteToFileAndCheckIn(local, "$/A/f.txt", local, "c3", new DateTime(2021, 1, 1)));
			Assert.NotEqual("", vss.WriteToFileAndCheckIn(local, "$/A/f.txt", local, "c4", new DateTime(2021, 1, 1)));
			bool different = true;
			vss.DoItemsDiffer("$/A/f.txt", local, ref different);
			Assert.False(different);
			vss.CheckOutItem("$/A/f.txt", local, ref comment, 0);
			File.WriteAllText(local, "scratch");
			// Undoing the check-out with a local path puts the stored "three" back over the
			// scratch edit.
			Assert.Equal("", vss.UnCheckOutItem("$/A/f.txt", local, 0));
			Assert.Equal("three", File.ReadAllText(local));
			// Checking in a file that is not checked out is refused.
			Assert.NotEqual("", vss.CheckInItem("$/A/f.txt", local, ref comment, 0));
			vss.CheckOutItem("$/A/f.txt", local, ref comment, 0);
			File.WriteAllText(local, "four");
			// The keep-checked-out flag stores "four" as version 4 (1 add, 2 ChangeFile, 3 c3) and
			// leaves the check-out in place, so the state stays 2.
			Assert.Equal("", vss.CheckInItem("$/A/f.txt", local, ref comment, (int)new GarteRen().FlagKeepCheckedOutYes()));

			int state = 0;
			vss.GetCheckOutState("$/A/f.txt", ref state);
			Assert.Equal(2, state);
			string[] latest;
			// Mode 3 returns the version number in element 0.
			vss.GetLatestVersionInfo(out latest, "$/A/f.txt", 3);
			Assert.Equal("4", latest[0]);
		}

		[Fact]
		public void GettingFiles()
		{
			AddFile();
			vss.CreateProject("$/A/S", "");
			vss.AddItem("$/A/S", db.Local("s.txt", "s1"), "", 0);
			// L1 is set while f.txt is "one" and S holds "s1".
			vss.LabelItem("$/A", "L1", "");
			ChangeFile("two");
			string get = db.Under("get\\f.txt");
			Assert.Equal("", vss.GetItem("$/A/f.txt", ref get, 0));
			Assert.Equal("two", File.ReadAllText(get));
			string rec = db.Under("rec");
			// Subprojects become folders, so $/A/S/s.txt lands at rec\S\s.txt.
			Assert.Equal("", vss.GetProjectItemRec("$/A", ref rec, 0));
			Assert.Equal("s1", File.ReadAllText(db.Under("rec\\S\\s.txt")));
			Assert.Equal("", vss.GetVersionByVersionNumber("$/A/f.txt", 1, db.Under("v1.txt"), 0, false));
			Assert.Equal("one", File.ReadAllText(db.Under("v1.txt")));
			// Files come back as they stood at L1, so f.txt is "one" though its latest text is
			// "two", and S is fetched too.
			Assert.Equal("", vss.GetVersionByLabel("$/A", "L1", db.Under("lab"), 0, true));
			Assert.Equal("one", File.ReadAllText(db.Under("lab\\f.txt")));
			Assert.Equal("s1", File.ReadAllText(db.Under("lab\\S\\s.txt")));
			Assert.NotEqual("", vss.GetVersionByLabel("$/A", "NOPE", db.Under("x"), 0, false));
		}

		[Fact]
		public void Browsing()
		{
			AddFile();
			vss.CreateProject("$/A/S", "");
			vss.CreateProject("$/A/D", "");
			// The delete does not purge D, so D leaves GetChildren but still shows in
			// HasSubProject and GetDeletedItems.
			vss.DeleteItem("$/A/D", false);
			string[,] children;
			Assert.Equal("", vss.GetChildren("$/A", false, out children, false, db.Folder, false, false));
			Assert.Equal(2, children.GetLength(0));
			// Column 11 is the parent without a trailing slash, whereas element 11 of GetItemData
			// ends with "/".
			Assert.Equal(new[] { "f.txt", "1", "1", "0", "", "0", "", "$/A" }, new[] { children[0, 0], children[0, 1], children[0, 2], children[0, 3], children[0, 8], children[0, 9], children[0, 10], children[0, 11] });
			// Column 1 is "0" for the project S and "1" for the file f.txt.
			Assert.Equal(new[] { "S", "0" }, new[] { children[1, 0], children[1, 1] });
			string[] data = null;
			Assert.Equal("", vss.GetItemData("$/A/f.txt", 0, false, ref data, db.Folder));
			Assert.Equal(new[] { "f.txt", "1", "1", "0", "$/A/" }, new[] { data[0], data[1], data[2], data[3], data[11] });
			string[,] subs;
			vss.HasSubProject(out subs, "$/A", false, true);
			// Each subproject is paired with its deleted flag; D appears as "True".
			Assert.Equal(new[,] { { "S", "False" }, { "D", "True" } }, subs);
			string[,] deleted;
			vss.GetDeletedItems(out deleted, "$/A");
			Assert.Equal(new[,] { { "D", "0" } }, deleted);
		}

		[Fact]
		public void HistoryAndFacts()
		{
			AddFile();
			ChangeFile("two");
			vss.LabelItem("$/A/f.txt", "L1", "first label");
			string[,] history;
			// Newest first: the label counts as version 3 in row 0, the check-in (version 2) is
			// row 1 with its comment in column 7, and the add is row 2.
			Assert.Equal("", vss.GetHistory(out history, "$/A/f.txt", 0));
			Assert.Equal(3, history.GetLength(0));
			Assert.Equal(new[] { "3", "Admin", "Labeled", "L1", "first label", "f.txt", "$/A/f.txt" }, new[] { history[0, 0], history[0, 1], history[0, 3], history[0, 4], history[0, 5], history[0, 6], history[0, 8] });
			Assert.Equal(new[] { "2", "changed" }, new[] { history[1, 0], history[1, 7] });
			string date = null;
			// db.Item opens the replacement directly to get a VSSItem; its date equals column 2 of
			// the newest history row.
			vss.GetFileDate(db.Item("$/A/f.txt"), ref date);
			Assert.Equal(history[0, 2], date);
			string[] info;
			// Mode 1 skips the label version and returns the last check-in comment with version 2.
			// Mode 2 returns the label with 3, mode 5 the label's comment, and mode 4 the date.
			vss.GetLatestVersionInfo(out info, "$/A/f.txt", 1);
			Assert.Equal(new[] { "changed", "2" }, new[] { info[0], info[1] });
			vss.GetLatestVersionInfo(out info, "$/A/f.txt", 2);
			Assert.Equal(new[] { "L1", "3" }, new[] { info[0], info[1] });
			vss.GetLatestVersionInfo(out info, "$/A/f.txt", 5);
			Assert.Equal("first label", info[0]);
			vss.GetLatestVersionInfo(out info, "$/A/f.txt", 4);
			Assert.Equal(date, info[0]);
			vss.CreateProject("$/B", "");
			vss.ShareItem("$/B", "$/A/f.txt", "", 0);
			string[] links;
			vss.GetLinksInfo(out links, "$/B/f.txt");
			// After sharing, the links list both projects that hold the file.
			Assert.Equal(new[] { "$/A", "$/B" }, links);
			bool shared = false, binary = true, deleted = true;
			vss.IsItemShared("$/A/f.txt", ref shared);
			vss.IsFileBinary("$/A/f.txt", ref binary);
			Assert.True(shared && !binary);
			// A spec that does not exist counts as not deleted and returns no error.
			Assert.Equal("", vss.IsItemDeleted("$/A/none.txt", ref deleted));
			Assert.False(deleted);
		}

		[Fact]
		public void ChangingItems()
		{
			AddFile();
			Assert.Equal("", vss.Rename("$/A/f.txt", "g.txt"));
			vss.CreateProject("$/T", "");
			// $/A moves under $/T, so g.txt becomes $/T/A/g.txt.
			Assert.Equal("", vss.MoveProject("$/A", "$/T"));
			Assert.Equal("", vss.SetFileType("$/T/A/g.txt", true));
			bool flag = false;
			vss.IsFileBinary("$/T/A/g.txt", ref flag);
			Assert.True(flag);
			Assert.Equal("", vss.DeleteItem("$/T/A/g.txt", false));
			vss.IsItemDeleted("$/T/A/g.txt", ref flag);
			Assert.True(flag);
			Assert.Equal("", vss.RecoverItem("$/T/A/g.txt"));
			vss.IsItemDeleted("$/T/A/g.txt", ref flag);
			Assert.False(flag);
			vss.DeleteItem("$/T/A/g.txt", false);
			// Deleting with true, after a plain delete, destroys the item, so it can no longer be
			// recovered.
			Assert.Equal("", vss.DeleteItem("$/T/A/g.txt", true));
			Assert.NotEqual("", vss.RecoverItem("$/T/A/g.txt"));

			// AddFile can create $/A again because the move took it off the root.
			AddFile();
			ChangeFile("two");
			vss.CreateProject("$/B", "");
			Assert.Equal("", vss.ShareItem("$/B", "$/A/f.txt", "", 0));
			// The pin shows as version 1 with "PINNED" in column 10, although f.txt is at version
			// 2.
			Assert.Equal("", vss.pin("$/B/f.txt", 1));
			string[,] children;
			vss.GetChildren("$/B", false, out children, false, db.Folder, false, false);
			Assert.Equal(new[] { "1", "PINNED" }, new[] { children[0, 2], children[0, 10] });
			// unpin returns the version followed afterwards, "2", not an empty string.
			Assert.Equal("2", vss.unpin("$/B/f.txt"));
			// After the branch, the change to "three" reaches only $/A/f.txt, so $/B/f.txt still
			// gives "two".
			Assert.Equal("", vss.BranchItem("$/B/f.txt", "own", 0));
			ChangeFile("three");
			string get = db.Under("b.txt");
			vss.GetItem("$/B/f.txt", ref get, 0);
			Assert.Equal("two", File.ReadAllText(get));
			Assert.Equal("", vss.SetWorkingFolder("$/B", db.Under("wf")));
			string wf = null;
			vss.GetWorkingFolder("$/B", ref wf, false);
			Assert.Equal(db.Under("wf"), wf);
			// Working folders belong to each user, so Guest gets an empty string for $/B.
			db.Open("Guest", "").GetWorkingFolder("$/B", ref wf, false);
			Assert.Equal("", wf);
		}

		[Fact]
		public void LocalHelpers()
		{
			string file = db.Under("w\\x.txt");
			Directory.CreateDirectory(db.Under("w"));
			Assert.Equal("", vss.writeFile("text", file));
			Assert.Equal("text", File.ReadAllText(file));
			// A missing parent folder is not created; the call reports an error.
			Assert.NotEqual("", vss.writeFile("text", db.Under("none\\x.txt")));
			// The directory being tested is created by the call.
			Assert.True(vss.testWriteAccess(db.Under("new\\dir")));
			Assert.True(Directory.Exists(db.Under("new\\dir")));
			// With true the contents are removed, but w itself stays.
			vss.clearFolder(db.Under("w"), true);
			Assert.Empty(Directory.GetFileSystemEntries(db.Under("w")));
			// Two bytes per character, low byte first (UTF-16LE): 'a' gives 97 then 0.
			Assert.Equal(new byte[] { 97, 0, 98, 0 }, LANLENORFunctions.ConvertStringToByteArray("ab"));
		}
	}
}
