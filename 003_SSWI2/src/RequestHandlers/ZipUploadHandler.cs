/*
 * Decodes a Base64 zip from Value 4 into a new per-user temporary folder named by a GUID token.
 * Every entry name is URL-decoded and checked to resolve inside that folder, and only then is
 * anything extracted. The token is returned so the extracted files can be found again.
 */
using System;
using System.IO;
using System.Xml;
using GarteRen;
using System.Web;
using SSWI2.Config;
using nsoftware.IPWorksZip;
namespace SSWI2.RequestHandlers
{
	/// <summary>
	/// Summary description for ZipUploadHandler.
	/// </summary>
	public class ZipUploadHandler : IRequestHandler
	{
		public ZipUploadHandler()
		{
		}

		#region IRequestHandler Members

		public string Handle(XmlElement ele, SSWIConfig conf) 
		{
			string resp = "";
			VssFunctions.LANLENORFunctions vssAccess = LoginHandler.login( conf, ele );
			if (vssAccess == null)
				return ResponseWriter.writeResponse("UPLOADZIP", true, "Unable to login", "");
			string dirPath = ele.SelectNodes("Value")[3].InnerText;
			string zipData = ele.SelectNodes("Value")[4].InnerText;
			Zip zip = new Zip();
			// The decoded bytes become the zip data in memory, so no upload file is written before
			// extraction.
			Byte[] data = SharedFunctions.Base64DecodeToByteA(zipData);
			zip.SetZipData(data, 0, data.Length);
			string token = System.Guid.NewGuid().ToString();
			zip.ExtractToPath = SharedFunctions.getTempDirectoryWithToken(LoginHandler.getUsername(conf, ele), token);
			// Scan reads the entry list without extracting, which lets the names be checked and
			// rewritten first.
			zip.Scan();
			// The trailing separator stops a folder such as "...\abc2" from passing a prefix test
			// against "...\abc".
			string basePath = Path.GetFullPath(zip.ExtractToPath);
			if(!basePath.EndsWith(Path.DirectorySeparatorChar.ToString()))
				basePath += Path.DirectorySeparatorChar;
			for(int i=0;i<zip.FileCount;i++)
			{
				// The decoded name is written back to the entry, so the name checked is the same
				// name extraction later uses.
				zip.FileDecompressedName[i] = HttpUtility.UrlDecode(zip.FileDecompressedName[i]);
				// For a base of C:\T\abc\, the entry "..\x.txt" resolves to C:\T\x.txt, which does
				// not start with the base. The whole upload is then rejected and nothing is
				// extracted.
				if(!isInsideFolder(basePath, zip.FileDecompressedName[i]))
				{
					LoginHandler.logout(vssAccess);
					return ResponseWriter.writeResponse( "UPLOADZIP", true, "The zip file contains an invalid entry name.", new string[] { "" } );
				}
			}
			
			// This only runs after every entry has passed the check.
			zip.ExtractAll();

			LoginHandler.logout(vssAccess);
			resp = ResponseWriter.writeResponse( "UPLOADZIP", false, "", new string[] { token } );
			return resp;
		}

		/// <summary>
		/// Path.Combine returns a rooted entryName unchanged, so absolute names resolve outside the
		/// base and fail. The second test accepts an entry such as "." that resolves to the base
		/// folder itself. Comparison ignores case.
		/// </summary>
		private static bool isInsideFolder(string basePath, string entryName)
		{
			string fullPath = Path.GetFullPath(Path.Combine(basePath, entryName));
			return fullPath.StartsWith(basePath, StringComparison.OrdinalIgnoreCase)
				|| (fullPath + Path.DirectorySeparatorChar).Equals(basePath, StringComparison.OrdinalIgnoreCase);
		}

		#endregion
	}
}
