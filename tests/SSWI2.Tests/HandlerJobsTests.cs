/*
 * Runs each job of the web API through its own handler class on a fresh database and checks the
 * Response it returns: its values, its error flag and message, and fields read from its record
 * strings. Send acts as the default user; SendAs names a user and password. Some steps bypass the
 * handlers through Vss(), either to set up state the handlers then report or to confirm what a
 * handler wrote. The helpers Get and CheckOutAndIn chain several handlers in the order a client
 * uses them. The tests run one at a time.
 */
using System;
using System.IO;
using System.Linq;
using SSWI2.RequestHandlers;
using VssFunctions;
using Xunit;

// SharedFunctions._TempFolder is one static: the tests take turns.
[assembly: CollectionBehavior(DisableTestParallelization = true)]

namespace SSWI2.Tests
{
	/// <summary>One test a job of the web API, through its handler, on a database of the replacement.</summary>
	public class HandlerJobsTests : IDisposable
	{
		/// <summary>
		/// xUnit builds a new instance of this class for each test, so every fact gets its own Api,
		/// and Dispose releases it afterwards.
		/// </summary>
		readonly Api api = new Api();

		public void Dispose() { api.Dispose(); }

		[Fact]
		public void ConnectionTestRepositoriesAndExclusions()
		{
			Response test = api.Send(new ConnectionTest(), "CONNECTIONTEST");
			// The version expected is read from the assembly that holds SharedFunctions, so the
			// test keeps passing when that version changes.
			Assert.Equal(new[] { "OK", typeof(SharedFunctions).Assembly.GetName().Version.ToString() }, test.Values);
			Assert.Equal(new[] { "Main" }, api.Send(new RepositoryList(), "GETREPOSITORYLIST").Values);
			// Only the first value is checked, and only for this one pattern, so other exclusion
			// entries may change freely.
			Assert.Contains("*.scc;", api.Send(new ExclusionPathHandler(), "GETEXCLUSIONPATHS").Values[0]);
		}

		[Fact]
		public void Login()
		{
			Assert.Equal(new[] { "OK" }, api.Send(new LoginHandler(), "LOGIN").Values);
			Response wrong = api.SendAs(new LoginHandler(), "Admin", "bad", "LOGIN");
			Assert.True(wrong.IsError);
			Assert.Equal("FAILED", wrong.Values[0]);
			// An extra argument must be refused with exactly this message, spelling included.
			Assert.Equal("Incorrent number of input args", api.Send(new LoginHandler(), "LOGIN", "extra").ErrorMessage);
			// With bad credentials, a handler other than login still echoes its own action name
			// while it sets IsError.
			Response refused = api.SendAs(new GetWorkingFolderHandler(), "Admin", "bad", "GETWORKINGFOLDER", "$/", "true");
			Assert.Equal(new[] { "GETWORKINGFOLDER", "True" }, new[] { refused.Action, refused.IsError.ToString() });
			// The repositories are cleared only after the other checks, which still need Main;
			// without any repository, listing files must fail.
			api.Config._repositories.Clear();
			Assert.True(api.Send(new ProjectFileHandler(), "GETPROJECTFILES", "$/").IsError);
		}

		[Fact]
		public void ProjectTreeFilesAndRootFolder()
		{
			api.AddFile();
			string tree = api.Send(new ProjectTreeHandler(), "GETPROJECTTREE", "$/").Values.Single();
			// "[NOT SET]" is the working folder reported when none has been set.
			Assert.Equal(new[] { "A", "$/A", "[NOT SET]" }, new[] { Response.Field(tree, "NAME"), Response.Field(tree, "PATH"), Response.Field(tree, "WORKINGFOLDER") });
			string file = api.Send(new ProjectFileHandler(), "GETPROJECTFILES", "$/A").Values.Single();
			// A file that has never been pinned reports an empty PINNED field.
			Assert.Equal(new[] { "f.txt", "$/A/f.txt", "1", "" }, new[] { Response.Field(file, "NAME"), Response.Field(file, "PATH"), Response.Field(file, "VERSION"), Response.Field(file, "PINNED") });
			string root = api.Send(new ProjectInfoHandler(), "GETROOTFOLDER", "$/A").Values.Single();
			Assert.Equal(new[] { "A", "$/A" }, new[] { Response.Field(root, "NAME"), Response.Field(root, "PATH") });
		}

		[Fact]
		public void WorkingFoldersOfWindowsAndUnixClients()
		{
			api.AddFile();
			api.Vss().CreateProject("$/B", "");
			// The last argument gives the client's style: "true" for a Windows path, "false" for a
			// Unix one.
			Assert.Equal(new[] { "OK" }, api.Send(new SetWorkingFolderHandler(), "SETWORKINGFOLDER", "$/A", "C:\\work\\app", "true").Values);
			Assert.Equal(new[] { "OK" }, api.Send(new SetWorkingFolderHandler(), "SETWORKINGFOLDER", "$/B", "/home/me/b", "false").Values);
			Assert.Equal("C:\\work\\app", api.Send(new GetWorkingFolderHandler(), "GETWORKINGFOLDER", "$/A", "true").Values[0]);
			// A folder set in Windows style reads back as empty for a Unix client.
			Assert.Equal("", api.Send(new GetWorkingFolderHandler(), "GETWORKINGFOLDER", "$/A", "false").Values[0]);
			Assert.Equal("/home/me/b", api.Send(new GetWorkingFolderHandler(), "GETWORKINGFOLDER", "$/B", "false").Values[0]);
			string root = api.Send(new ProjectInfoHandler(), "GETROOTFOLDER", "$/A").Values.Single();
			Assert.Equal("C:\\work\\app", Response.Field(root, "WORKINGFOLDER"));
			string file = api.Send(new ProjectFileHandler(), "GETPROJECTFILES", "$/A").Values.Single();
			Assert.Equal("C:\\work\\app", Response.Field(file, "WF"));
		}

		[Fact]
		public void UserPermissions()
		{
			api.AddFile();
			Assert.Equal("true", api.Send(new UserPermissionHandler(), "GETUSERPERMISSIONS", "$/A", "2").Values[0]);
			// After Admin's rights on $/A are set directly to 1, the same check for level 2 must
			// answer false.
			api.Vss().SetUserRights("$/A", "Admin", 1);
			Assert.Equal("false", api.Send(new UserPermissionHandler(), "GETUSERPERMISSIONS", "$/A", "2").Values[0]);
		}

		[Fact]
		public void UploadZipThenAddFiles()
		{
			api.Vss().CreateProject("$/A", "");
			// "%2f" decodes to "/", so this entry name points into parent folders, and the upload
			// must be refused.
			Response evil = api.Send(new ZipUploadHandler(), "UPLOADZIP", "$/A", Api.Zip("..%2f..%2fevil.txt", "x"));
			Assert.True(evil.IsError);
			// Entry names are URL-encoded: "a+b.txt" lands as "a b.txt", and "sub/b.txt" creates a
			// subproject. The first value is the token that ADDFILES takes.
			string token = api.Send(new ZipUploadHandler(), "UPLOADZIP", "$/A", Api.Zip("a+b.txt", "a", "sub/b.txt", "b")).Values[0];
			Assert.Equal(new[] { "true" }, api.Send(new AddFilesHandler(), "ADDFILES", "$/A", token, "upload").Values);
			token = api.Send(new ZipUploadHandler(), "UPLOADZIP", "$/A", Api.Zip("a+b.txt", "a")).Values[0];
			// Adding a file that already exists in the project is an error.
			Assert.True(api.Send(new AddFilesHandler(), "ADDFILES", "$/A", token, "again").IsError);
			string[,] history;
			LANLENORFunctions vss = api.Vss();
			// An empty string from GetHistory means success; column 7 of the newest row holds the
			// comment given to ADDFILES.
			Assert.Equal("", vss.GetHistory(out history, "$/A/a b.txt", 0));
			Assert.Equal("", vss.GetHistory(out history, "$/A/sub/b.txt", 0));
			Assert.Equal("upload", history[0, 7]);
		}

		[Fact]
		public void CreateProjectAndLabel()
		{
			Assert.Equal(new[] { "true" }, api.Send(new CreateProjectHandler(), "CREATEPROJECT", "$/", "P", "made").Values);
			Assert.False(api.Send(new LabelHandler(), "ADDLABEL", "$/P", "REL1", "the first").IsError);
			// Labelling a project that does not exist is an error.
			Assert.True(api.Send(new LabelHandler(), "ADDLABEL", "$/Missing", "REL1", "").IsError);
			string[] label;
			api.Vss().GetLatestVersionInfo(out label, "$/P", 2);
			Assert.Equal("REL1", label[0]);
		}

		[Fact]
		public void GetLatestVersion()
		{
			api.AddFile();
			api.Send(new LabelHandler(), "ADDLABEL", "$/A", "L1", "");
			// f.txt now has version 1 holding "one" and version 2 holding "two". The label L1 was
			// taken before the check-in, so it names the old text.
			CheckOutAndIn("two", false);
			string local = Path.Combine(api.Folder, "g.txt");
			File.WriteAllText(local, "g");
			api.Vss().AddItem("$/A", local, "", 0);
			// Version "0" returns the latest text, while "1" and the label L1 both return the
			// first.
			Assert.Equal("two", Get("$/A/f.txt", "true", "", "0")["f.txt"]);
			Assert.Equal("one", Get("$/A/f.txt", "true", "", "1")["f.txt"]);
			Assert.Equal("one", Get("$/A/f.txt", "true", "L1", "0")["f.txt"]);
			// A project request keys the entries by path below the root ("A/f.txt"). A list of
			// files separated by ";" keys them by bare name.
			Assert.Equal(new[] { "A/f.txt", "A/g.txt" }, Get("$/A", "false", "", "0").Keys);
			Assert.Equal(new[] { "f.txt", "g.txt" }, Get("$/A/f.txt;$/A/g.txt", "false", "", "0").Keys);
			// The second value holds one record for each file fetched, with the version that was
			// served.
			Response reply = api.Send(new GetLatestVersionHandler(), "GETLATESTVERSION", "$/A/f.txt", "true", "false", "false", "true", "false", "0", "", "0");
			string record = Response.Records(reply.Values[1]).Single();
			Assert.Equal(new[] { "$/A/f.txt", "2" }, new[] { Response.Field(record, "PATH"), Response.Field(record, "VERSION") });
			// A missing file, an unknown label and a version past the history all answer "0" and
			// an empty value rather than an error.
			foreach (string[] missing in new[] { new[] { "$/A/h.txt", "", "0" }, new[] { "$/A/f.txt", "L9", "0" }, new[] { "$/A/f.txt", "", "9" } })
				Assert.Equal(new[] { "0", "" }, api.Send(new GetLatestVersionHandler(), "GETLATESTVERSION", missing[0], "true", "false", "false", "true", "false", "0", missing[1], missing[2]).Values);
		}

		/// <summary>
		/// Sends GETLATESTVERSION with fixed middle flags, requires no error, and unzips the first
		/// value into a map from entry name to text.
		/// </summary>
		System.Collections.Generic.Dictionary<string, string> Get(string path, string isFile, string label, string version)
		{
			Response reply = api.Send(new GetLatestVersionHandler(), "GETLATESTVERSION", path, isFile, "false", "false", "true", "false", "0", label, version);
			Assert.False(reply.IsError, reply.ErrorMessage);
			return Api.Unzip(reply.Values[0]);
		}

		/// <summary>Checks $/A/f.txt out to C:\work and back in with the text, as a client does.</summary>
		Response CheckOutAndIn(string text, bool keepCheckedOut)
		{
			// The check-out must succeed before the upload. The check-in reply is not checked. The
			// check-out reply is returned so callers can read the zip and the record it carried.
			Response checkOut = api.Send(new checkOutHandler(), "CHECKOUT", "$/A/f.txt", "C:\\work", "false", "false", "true", "true", "false", "1");
			Assert.False(checkOut.IsError, checkOut.ErrorMessage);
			string token = api.Send(new ZipUploadHandler(), "UPLOADZIP", "$/A", Api.Zip("f.txt", text)).Values[0];
			api.Send(new checkInHandler(), "CHECKINFILES", "$/A", token, keepCheckedOut.ToString(), "false", "changed");
			return checkOut;
		}

		[Fact]
		public void ChangePassword()
		{
			Assert.False(api.Send(new changePasswordHandler(), "CHANGEPASSWORD", "secret").IsError);
			// The check is that the database opens for Admin with the new password.
			api.Vss("Admin", "secret");
		}

		[Fact]
		public void CheckOutListCheckInAndUndo()
		{
			api.AddFile();
			// keepCheckedOut is true, so the file stays out after the check-in and shows up in the
			// list.
			Response checkOut = CheckOutAndIn("two", true);
			// The check-out zip holds the text as it was when the file was checked out.
			Assert.Equal("one", Api.Unzip(checkOut.Values[0])["f.txt"]);
			string record = Response.Records(checkOut.Values[1]).Single();
			Assert.Equal(new[] { "Admin", "C:\\work\\f.txt", "$/A/f.txt" }, new[] { Response.Field(record, "USER"), Response.Field(record, "FOLDER"), Response.Field(record, "PATH") });
			string listed = Response.Records(api.Send(new CheckedOutListHandler(), "GETCHECKEDOUTLIST", "$/", "true").Values[0]).Single();
			Assert.Equal(new[] { "$/A/f.txt", "C:\\work\\f.txt", "2" }, new[] { Response.Field(listed, "PATH"), Response.Field(listed, "FOLDER"), Response.Field(listed, "VERSION") });
			string got = Path.Combine(api.Folder, "got.txt");
			// A plain read sees the checked-in "two" even though the file is still checked out.
			api.Vss().GetItem("$/A/f.txt", ref got, 0);
			Assert.Equal("two", File.ReadAllText(got));
			Assert.Equal(new[] { "OK" }, api.Send(new UndoCheckOutHandler(), "UNDOCHECKOUT", "$/A/f.txt").Values);
			Assert.Equal("", api.Send(new CheckedOutListHandler(), "GETCHECKEDOUTLIST", "$/", "true").Values[0]);
			// A second undo fails because nothing is checked out any more.
			Assert.True(api.Send(new UndoCheckOutHandler(), "UNDOCHECKOUT", "$/A/f.txt").IsError);
			CheckOutAndIn("three", false);
			Assert.Equal("", api.Send(new CheckedOutListHandler(), "GETCHECKEDOUTLIST", "$/A", "false").Values[0]);
			string token = api.Send(new ZipUploadHandler(), "UPLOADZIP", "$/A", Api.Zip("f.txt", "four")).Values[0];
			// A check-in of a file that is not checked out is an error.
			Assert.True(api.Send(new checkInHandler(), "CHECKINFILES", "$/A", token, "false", "false", "not out").IsError);
		}

		[Fact]
		public void AFileAnotherUserHoldsShowsTheirFolderAndIsNotCheckedOutAgain()
		{
			api.AddFile();
			Response guest = api.SendAs(new checkOutHandler(), "Guest", "", "CHECKOUT", "$/A/f.txt", "/home/guest/w", "false", "false", "true", "false", "false", "1");
			Assert.False(guest.IsError, guest.ErrorMessage);
			Response file = api.Send(new FilePropertiesHandler(), "FILEPROPERTIESDATA", "$/A/f.txt");
			// From the sixth value on, the properties give the holder and their folder joined with
			// the file name.
			Assert.Equal(new[] { "Guest", "/home/guest/w/f.txt" }, file.Values.Skip(5));
			// A file held by another user is not checked out again; the handler answers "0" and an
			// empty value rather than an error.
			Assert.Equal(new[] { "0", "" }, api.Send(new checkOutHandler(), "CHECKOUT", "$/A/f.txt", "C:\\work", "false", "false", "true", "true", "false", "1").Values);
		}

		[Fact]
		public void DeleteRecoverAndRename()
		{
			api.AddFile();
			// Deleting with "false" keeps the item recoverable. With "true", as below, recovery
			// must fail.
			Assert.False(api.Send(new DeleteRequestHanlder(), "DELETE", "$/A/f.txt", "false").IsError);
			bool deleted = false;
			api.Vss().IsItemDeleted("$/A/f.txt", ref deleted);
			Assert.True(deleted);
			Assert.False(api.Send(new RecoverRequestHanlder(), "RECOVERITEM", "$/A/f.txt").IsError);
			Assert.False(api.Send(new RenameRequestHanlder(), "RENAME", "$/A/f.txt", "g.txt").IsError);
			api.Vss().IsItemDeleted("$/A/g.txt", ref deleted);
			Assert.False(deleted);
			api.Send(new DeleteRequestHanlder(), "DELETE", "$/A/g.txt", "true");
			Assert.True(api.Send(new RecoverRequestHanlder(), "RECOVERITEM", "$/A/g.txt").IsError);
		}

		[Fact]
		public void ProjectAndFileProperties()
		{
			api.AddFile();
			foreach (string project in new[] { "S", "T", "U" })
				api.Vss().CreateProject("$/A/" + project, "");
			api.Vss().DeleteItem("$/A/T", false);
			Response properties = api.Send(new ProjectPropertiesHandler(), "PROJECTPROPERTIESDATA", "$/A");
			Assert.Equal(new[] { "$/A", "1", "2" }, properties.Values.Take(3));
			// The project T, deleted before the request, is expected as the last value.
			Assert.Equal("T", properties.Values.Last());
			Response file = api.Send(new FilePropertiesHandler(), "FILEPROPERTIESDATA", "$/A/f.txt");
			Assert.Equal(new[] { "f.txt", "Text", "1" }, file.Values.Take(3));
			Assert.Equal("first", file.Values[4]);
			// Setting the type with "true" turns the file's reported type from Text to Binary.
			Assert.False(api.Send(new SetFileTypeHanlder(), "SETFILETYPE", "$/A/f.txt", "true").IsError);
			Assert.Equal("Binary", api.Send(new FilePropertiesHandler(), "FILEPROPERTIESDATA", "$/A/f.txt").Values[1]);
		}

		[Fact]
		public void ProjectAndFileHistory()
		{
			api.AddFile();
			api.Send(new LabelHandler(), "ADDLABEL", "$/A/f.txt", "L1", "");
			string[] file = api.Send(new FileHistoryHandler(), "FILEHISTORY", "$/A/f.txt").Values.ToArray();
			// History runs newest first: the label on the file is version 2, above the creation.
			Assert.Equal(new[] { "2", "L1", "Labeled" }, new[] { Response.Field(file[0], "VERSION"), Response.Field(file[0], "LABEL"), Response.Field(file[0], "ACTION") });
			Assert.Equal("Created", Response.Field(file[1], "ACTION"));
			string[] project = api.Send(new ProjectHistoryHandler(), "PROJECTHISTORY", "$/A").Values.ToArray();
			Assert.Equal(new[] { "Added f.txt", "Created" }, project.Select(r => Response.Field(r, "ACTION")));
		}

		[Fact]
		public void PinAndUnpin()
		{
			api.AddFile();
			CheckOutAndIn("two", false);
			LANLENORFunctions vss = api.Vss();
			vss.CreateProject("$/B", "");
			vss.ShareItem("$/B", "$/A/f.txt", "", 0);
			// f.txt has two versions before it is shared, so pinning the shared copy at 1 leaves
			// it behind the latest.
			Assert.Equal(new[] { "true" }, api.Send(new PinFileRequestHanlder(), "PINFILE", "$/B/f.txt", "1").Values);
			string pinned = api.Send(new ProjectFileHandler(), "GETPROJECTFILES", "$/B").Values.Single();
			Assert.Equal(new[] { "1", "1" }, new[] { Response.Field(pinned, "VERSION"), Response.Field(pinned, "PINNED") });
			Response unpin = api.Send(new UnPinFileRequestHanlder(), "UNPINFILE", "$/B/f.txt");
			Assert.False(unpin.IsError, unpin.ErrorMessage);
			string latest = api.Send(new ProjectFileHandler(), "GETPROJECTFILES", "$/B").Values.Single();
			// Unpinning moves the copy to the latest version and clears PINNED.
			Assert.Equal(new[] { "2", "" }, new[] { Response.Field(latest, "VERSION"), Response.Field(latest, "PINNED") });
		}

		[Fact]
		public void ViewItem()
		{
			api.AddFile();
			Assert.Equal(new[] { "true" }, api.Send(new ViewFileHandler(), "VIEWITEM", "$/A/f.txt").Values);
			api.Vss().SetFileType("$/A/f.txt", true);
			// A binary file is not shown; the handler answers "BINARYFILE" instead of "true".
			Assert.Equal(new[] { "BINARYFILE" }, api.Send(new ViewFileHandler(), "VIEWITEM", "$/A/f.txt").Values);
		}
	}
}
