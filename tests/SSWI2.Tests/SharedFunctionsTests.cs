/*
 * Checks how SharedFunctions maps a client's working folder to a local folder and back, for both
 * Windows and Unix clients.
 */
using System.IO;
using Xunit;

namespace SSWI2.Tests
{
	/// <summary>The working folder rules that checkout, check-in and the folder requests rest on.</summary>
	public class SharedFunctionsTests : System.IDisposable
	{
		readonly Api api = new Api();

		public void Dispose() { api.Dispose(); }

		[Fact]
		public void AWorkingFolderStandsForTheClientPathInItsStyle()
		{
			// An empty client path maps to an empty folder and is not treated as Windows.
			Assert.Equal("", SharedFunctions.createWorkingFolder("", true, "Admin"));
			Assert.Equal("", SharedFunctions.transformWorkingFolder("", "Admin"));
			Assert.False(SharedFunctions.isFolderWindows("", "Admin"));

			string unix = SharedFunctions.createWorkingFolder("/home/me/app", false, "Admin");
			File.WriteAllText(Path.Combine(unix, "old.txt"), "");
			Assert.Equal(unix, SharedFunctions.createWorkingFolder("/home/me/app", false, "Admin"));
			Assert.True(File.Exists(Path.Combine(unix, "old.txt")));
			// Creating the folder again keeps its files when the flag is false and empties it when
			// the flag is true.
			SharedFunctions.createWorkingFolder("/home/me/app", true, "Admin");
			Assert.Empty(Directory.GetFiles(unix));
			// Mapping back replaces the local root with the client path and gives every separator
			// the client's style.
			Assert.Equal("/home/me/app/sub/f.txt", SharedFunctions.transformWorkingFolder(unix + "\\sub/f.txt", "Admin"));
			Assert.False(SharedFunctions.isFolderWindows(unix, "Admin"));

			string windows = SharedFunctions.createWorkingFolder("D:", false, "Admin");
			Assert.True(SharedFunctions.isFolderWindows(windows, "Admin"));
			Assert.Equal("D:\\f.txt", SharedFunctions.transformWorkingFolder(windows + "/f.txt", "Admin"));
			// A path outside any created folder comes back unchanged.
			Assert.Equal("/elsewhere", SharedFunctions.transformWorkingFolder("/elsewhere", "Admin"));
			// Space becomes "+", backslash becomes "/", and "%" becomes "%25".
			Assert.Equal("a+b/c%25d", SharedFunctions.encodeFileName("a b\\c%d"));
		}
	}
}
