/*
 * Runs one round through the library against a database folder, taken from the first argument or
 * made fresh under the temp folder. It opens the database, makes a project, and adds, checks out,
 * changes, checks in and labels one file, then prints that file's history. Every call goes through
 * Check, so the first error ends the run with an exception.
 */
using System;
using System.IO;
using VssFunctions;

// The library as a script uses it: every call hands back "" or the error as text.
class Program
{
	static void Check(string result)
	{
		// An empty string means success; any other text becomes the exception message.
		if (result != "") throw new Exception(result);
	}

	static void Main(string[] args)
	{
		// A database of the SourceSafe replacement: a folder that holds a srcsafe.ini.
		string folder = args.Length > 0 ? args[0] : Path.Combine(Path.GetTempPath(), "sswi-example-" + Guid.NewGuid());
		Directory.CreateDirectory(folder);
		string ini = Path.Combine(folder, "srcsafe.ini");
		if (!File.Exists(ini)) File.WriteAllText(ini, "");
		string work = Path.Combine(folder, "work");
		Directory.CreateDirectory(work);
		string local = Path.Combine(work, "readme.txt");

		LANLENORFunctions vss = new LANLENORFunctions();
		Check(vss.OpenDB("Admin", "", ini));
		Check(vss.CreateProject("$/Example", "a project for the example"));
		File.WriteAllText(local, "first draft\n");
		Check(vss.AddItem("$/Example", local, "first draft", 0));

		string comment = "second draft";
		Check(vss.CheckOutItem("$/Example/readme.txt", local, ref comment, 0));
		File.WriteAllText(local, "second draft\n");
		Check(vss.CheckInItem("$/Example/readme.txt", local, ref comment, 0));
		Check(vss.LabelItem("$/Example/readme.txt", "RELEASE-1", "the first release"));

		string[,] history;
		Check(vss.GetHistory(out history, "$/Example/readme.txt", 0));
		Console.WriteLine("History of $/Example/readme.txt in " + folder + ":");
		// A row whose column 4 is not empty prints as a label with its comment from column 5;
		// other rows show column 7 instead.
		for (int i = 0; i < history.GetLength(0); i++)
			Console.WriteLine("  version {0}  {1,-10} {2,-8} {3}  {4}", history[i, 0], history[i, 3], history[i, 1], history[i, 2],
				history[i, 4] != "" ? "label " + history[i, 4] + ": " + history[i, 5] : history[i, 7]);
		vss.CloseDB();
	}
}
