/*
 * Logs in, asks whether the item at Value 3 is binary, logs out in both branches, and answers
 * either "BINARYFILE" as an error response or "true" as a success response.
 */
using System;
using System.Xml;
using SSWI2.Config;
namespace SSWI2.RequestHandlers
{
	/// <summary>
	/// Summary description for ViewFileHandler.
	/// </summary>
	public class ViewFileHandler : IRequestHandler
	{
		public ViewFileHandler()
		{
		}

		#region IRequestHandler Members
		public string Handle(XmlElement ele, SSWIConfig conf) 
		{
			string resp = "";
			VssFunctions.LANLENORFunctions vssAccess = LoginHandler.login( conf, ele );
			if (vssAccess == null)
				return ResponseWriter.writeResponse("VIEWITEM", true, "Unable to login", "");

			string itemPath = ele.SelectNodes("Value")[3].InnerText;
			bool isBinary = false;
			// isBinary stays false unless IsFileBinary sets it. A returned error string is not
			// examined.
			vssAccess.IsFileBinary(itemPath, ref isBinary);
			string result = "";

			if(isBinary)
			{
				// The error flag is set with an empty message, so a client tells this case apart
				// by the BINARYFILE value.
				resp = ResponseWriter.writeResponse( "VIEWITEM", true, "", new string[] { "BINARYFILE" } );
				LoginHandler.logout(vssAccess);
			}
			else
			{
				LoginHandler.logout(vssAccess);
				if( result.Equals("") )
					resp = ResponseWriter.writeResponse( "VIEWITEM", false, "", new string[] { "true" } );
				else
					resp = ResponseWriter.writeResponse( "VIEWITEM", true, result, new string[] {""} );
			}

			return resp;
		}

		#endregion
	}
}
