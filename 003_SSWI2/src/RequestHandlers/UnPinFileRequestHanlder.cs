/*
 * Unpins one item, or several items separated by semicolons, through the logged-in session, then
 * logs out and answers with "true" or an error.
 */
using System;
using System.Xml;
using SSWI2.Config;
namespace SSWI2.RequestHandlers
{
	/// <summary>
	/// Summary description for UnPinFileRequestHanlder.
	/// </summary>
	public class UnPinFileRequestHanlder : IRequestHandler
	{
		public UnPinFileRequestHanlder()
		{
		}

		#region IRequestHandler Members
		public string Handle(XmlElement ele, SSWIConfig conf) 
		{
			string resp = "";

			VssFunctions.LANLENORFunctions vssAccess = LoginHandler.login( conf, ele );
			if (vssAccess == null)
				return ResponseWriter.writeResponse("UNPINITEM", true, "Unable to login", "");
			string itemPath = ele.SelectNodes("Value")[3].InnerText;
			string result = "";
			// unpin answers the latest version number when it succeeds and throws when it fails.
			if(itemPath.IndexOf(";")!=-1)
			{
				// For "$/a.cs;$/b.cs" there are two calls, made in order. A trailing semicolon
				// yields an empty last segment, which is passed to unpin like any other.
				for(int i=0;i<itemPath.Split(';').Length;i++)
				{
					vssAccess.unpin(itemPath.Split(';')[i]);
				}
			}
			else
				vssAccess.unpin(itemPath);

			// An exception from unpin skips this logout and reaches API's catch.
			LoginHandler.logout(vssAccess);

			if(result.Equals(""))
				resp = ResponseWriter.writeResponse( "UNPINITEM", false, "", new string[] { "true" } );
			else
				resp = ResponseWriter.writeResponse( "UNPINITEM", true, result, new string[] { "" } );
			return resp;		
		}

		#endregion
	}
}
