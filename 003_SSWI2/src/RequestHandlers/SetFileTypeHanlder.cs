/*
 * Logs in, sets the item at Value 3 to binary or text according to the Boolean in Value 4, and
 * logs out. An empty result string from SetFileType counts as success and is answered with the
 * value "true".
 */
using System;
using System.Xml;
using SSWI2.Config;
namespace SSWI2.RequestHandlers
{
	/// <summary>
	/// Summary description for SetFileTypeHanlder.
	/// </summary>
	public class SetFileTypeHanlder : IRequestHandler
	{
		public SetFileTypeHanlder()
		{
		}

		#region IRequestHandler Members
		public string Handle(XmlElement ele, SSWIConfig conf) 
		{
			string resp = "";
			VssFunctions.LANLENORFunctions vssAccess = LoginHandler.login( conf, ele );
			if (vssAccess == null)
				return ResponseWriter.writeResponse("SETFILETYPE", true, "Unable to login", "");
			string itemPath = ele.SelectNodes("Value")[3].InnerText;
			// Boolean.Parse accepts only "true" or "false" (case-insensitive). Anything else
			// throws, and API reports the exception.
			bool setBinary = Boolean.Parse(ele.SelectNodes("Value")[4].InnerText);

			string result = "";
			result = vssAccess.SetFileType(itemPath, setBinary);
			LoginHandler.logout(vssAccess);

			if(result.Equals(""))
				resp = ResponseWriter.writeResponse( "SETFILETYPE", false, "", new string[] { "true" } );
			else
				resp = ResponseWriter.writeResponse( "SETFILETYPE", true, result, new string[] { "" } );

			return resp;
		}

		#endregion
	}
}
