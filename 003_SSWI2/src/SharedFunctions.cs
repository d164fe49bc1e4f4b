using System;
using System.Globalization;
using System.IO;
using System.Text;
using System.Web;
using SSWI2.Config;

namespace SSWI2
{
	/// <summary>
	/// What the pages and request handlers share: the licence and user checks against the
	/// configuration that Global loaded, the per-user temp folders and the zip transfer helpers.
	/// </summary>
	public class SharedFunctions
	{
		public enum LicType
		{
			NONE,
			EVALUATION,
			EVALUATIONEXPIRED,
			ASPXSOURCECODE
		}

		/// <summary>The root of the per-user temp folders; Global sets it at start.</summary>
		public static string _TempFolder = "";

		private static SSWIConfig loadedConfig()
		{
			return HttpContext.Current == null ? null : (SSWIConfig)HttpContext.Current.Application["SSWIConfig"];
		}

		/// <summary>
		/// NONE with no configuration or no licensee; an EVAL licence is EVALUATIONEXPIRED once the
		/// day of its expiry (day/month/year) has passed; any other type is NONE.
		/// </summary>
		public static LicType getLicenseType()
		{
			SSWIConfig config = loadedConfig();
			if (config == null || config.getLicenedTo() == "" || config.getLicenseType() != "EVAL")
				return LicType.NONE;
			DateTime expires;
			if (!DateTime.TryParse(config.getLicenseExpries(), new CultureInfo("en-GB", false), DateTimeStyles.None, out expires) || expires < DateTime.Today)
				return LicType.EVALUATIONEXPIRED;
			return LicType.EVALUATION;
		}

		/// <summary>The name is one of the configuration's users.</summary>
		public static bool isUserValid(string name)
		{
			SSWIConfig config = loadedConfig();
			return config != null && config._users.Exists(u => string.Equals(u._name, name, StringComparison.OrdinalIgnoreCase));
		}

		public static string getServerVersion()
		{
			return typeof(SharedFunctions).Assembly.GetName().Version.ToString();
		}

		/// <summary>The user's own folder under the temp folder, made if missing.</summary>
		public static string getTempDirectory(string user)
		{
			string folder = Path.Combine(_TempFolder, user);
			Directory.CreateDirectory(folder);
			return folder;
		}

		public static string getTempDirectoryWithToken(string user, string token)
		{
			return Path.Combine(getTempDirectory(user), token);
		}

		/// <summary>
		/// The server folder that stands for a client's working folder: one folder under the
		/// user's temp folder whose name is "W" (a Windows path) or "U" (any other) and the
		/// client path's UTF-8 bytes in hex. Made if missing, emptied when asked; "" for "".
		/// </summary>
		public static string createWorkingFolder(string clientFolder, bool deleteAndRecreate, string user)
		{
			if (clientFolder == "")
				return "";
			bool windows = clientFolder.IndexOf('\\') >= 0 || (clientFolder.Length >= 2 && clientFolder[1] == ':');
			StringBuilder name = new StringBuilder(windows ? "W" : "U");
			foreach (byte b in Encoding.UTF8.GetBytes(clientFolder))
				name.Append(b.ToString("x2"));
			string folder = Path.Combine(getTempDirectory(user), name.ToString());
			if (deleteAndRecreate && Directory.Exists(folder))
				Directory.Delete(folder, true);
			Directory.CreateDirectory(folder);
			return folder;
		}

		/// <summary>
		/// The client's path, in the client's style, for a working folder that createWorkingFolder
		/// made or a file or folder under it; "" for "", and any other path as it is.
		/// </summary>
		public static string transformWorkingFolder(string serverPath, string user)
		{
			string[] parts = workingFolderParts(serverPath, user);
			if (parts == null)
				return serverPath;
			bool windows = parts[0][0] == 'W';
			byte[] bytes = new byte[(parts[0].Length - 1) / 2];
			for (int i = 0; i < bytes.Length; i++)
				bytes[i] = Convert.ToByte(parts[0].Substring(1 + 2 * i, 2), 16);
			string clientPath = Encoding.UTF8.GetString(bytes);
			for (int i = 1; i < parts.Length; i++)
				clientPath = clientPath.TrimEnd('\\', '/') + (windows ? "\\" : "/") + parts[i];
			return clientPath;
		}

		/// <summary>Whether the working folder stands for a Windows client path; false for "".</summary>
		public static bool isFolderWindows(string serverPath, string user)
		{
			string[] parts = workingFolderParts(serverPath, user);
			return parts != null && parts[0][0] == 'W';
		}

		/// <summary>The parts of a path below the user's temp folder, the encoded folder first; null for any other path.</summary>
		private static string[] workingFolderParts(string serverPath, string user)
		{
			string tempDirectory = getTempDirectory(user);
			if (serverPath == null || serverPath.Length <= tempDirectory.Length || !serverPath.ToLower().StartsWith(tempDirectory.ToLower()))
				return null;
			string[] parts = serverPath.Substring(tempDirectory.Length).Split(new char[] { '\\', '/' }, StringSplitOptions.RemoveEmptyEntries);
			if (parts.Length == 0 || (parts[0][0] != 'W' && parts[0][0] != 'U'))
				return null;
			return parts;
		}

		/// <summary>The zip entry name of a file below the folder sent: "/"-separated, each part URL-encoded.</summary>
		public static string encodeFileName(string relativePath)
		{
			string[] parts = relativePath.Split(new char[] { '\\', '/' }, StringSplitOptions.RemoveEmptyEntries);
			for (int i = 0; i < parts.Length; i++)
				parts[i] = HttpUtility.UrlEncode(parts[i]);
			return string.Join("/", parts);
		}

		public static string getZipData(string path)
		{
			return Convert.ToBase64String(File.ReadAllBytes(path));
		}

		public static byte[] Base64DecodeToByteA(string text)
		{
			return Convert.FromBase64String(text);
		}

		/// <summary>The flags class.</summary>
		public static GarteRen.GarteRen IVSSFlags()
		{
			return new GarteRen.GarteRen();
		}
	}
}
