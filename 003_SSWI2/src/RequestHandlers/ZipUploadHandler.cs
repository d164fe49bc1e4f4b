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
			VssFunctions.LANLENORFunctions vAccess = LoginHandler.login( conf, ele );
			if (vAccess == null)
				return ResponseWriter.writeResponse("UPLOADZIP", true, "Unable to login", "");
			string dirPath = ele.SelectNodes("Value")[3].InnerText;
			string zipData = ele.SelectNodes("Value")[4].InnerText;
			Zip zp = new Zip();
			Byte[] data = SharedFunctions.Base64DecodeToByteA(zipData);
			zp.SetZipData(data, 0, data.Length);
			string tk = System.Guid.NewGuid().ToString();
			zp.ExtractToPath = SharedFunctions.getTempDirectoryWithToken(LoginHandler.getUsername(conf, ele), tk);
			zp.Scan();
			string basePath = Path.GetFullPath(zp.ExtractToPath);
			if(!basePath.EndsWith(Path.DirectorySeparatorChar.ToString()))
				basePath += Path.DirectorySeparatorChar;
			for(int i=0;i<zp.FileCount;i++)
			{
				zp.FileDecompressedName[i] = HttpUtility.UrlDecode(zp.FileDecompressedName[i]);
				if(!isInsideFolder(basePath, zp.FileDecompressedName[i]))
				{
					LoginHandler.logout(vAccess);
					return ResponseWriter.writeResponse( "UPLOADZIP", true, "The zip file contains an invalid entry name.", new string[] { "" } );
				}
			}
			
			zp.ExtractAll();

			LoginHandler.logout(vAccess);
			resp = ResponseWriter.writeResponse( "UPLOADZIP", false, "", new string[] { tk } );
			return resp;
		}

		private static bool isInsideFolder(string basePath, string entryName)
		{
			string fullPath = Path.GetFullPath(Path.Combine(basePath, entryName));
			return fullPath.StartsWith(basePath, StringComparison.OrdinalIgnoreCase)
				|| (fullPath + Path.DirectorySeparatorChar).Equals(basePath, StringComparison.OrdinalIgnoreCase);
		}

		#endregion
	}
}
