/*
 * Creates or prepares a local working folder, then binds it to the item at Value 3 through the
 * logged-in session, and reports "OK" or the error text.
 */
using System;
using System.Collections;
using System.Xml;
using SSWI2.Config;
namespace SSWI2.RequestHandlers
{
	/// <summary>
	/// Summary description for SetWorkingFolderHandler.
	/// </summary>
	public class SetWorkingFolderHandler : IRequestHandler
	{
		public SetWorkingFolderHandler()
		{
		}

		#region IRequestHandler Members

		public string Handle(XmlElement ele, SSWIConfig conf) 
		{
			string resp = "";

			VssFunctions.LANLENORFunctions vssAccess = LoginHandler.login( conf, ele );
			if (vssAccess == null)
				return ResponseWriter.writeResponse("SETWORKINGFOLDER", true, "Unable to login", "");

			string itemPath = ele.SelectNodes("Value")[3].InnerText;
			string folderPath = ele.SelectNodes("Value")[4].InnerText;
			// Value 5 must parse as a Boolean. It is passed on to decide whether the folder is
			// deleted and recreated.
			bool deleteAndRecreateFolder = Boolean.Parse(ele.SelectNodes("Value")[5].InnerText);

			// The path returned here, not the raw Value 4 text, is what gets set as the working
			// folder.
			folderPath = SharedFunctions.createWorkingFolder(folderPath, deleteAndRecreateFolder, LoginHandler.getUsername(conf, ele));
			string result = vssAccess.SetWorkingFolder( itemPath, folderPath );

			// An empty result is the success signal. Logout runs after the response is built, in
			// both cases.
			if( result=="" )
				resp = ResponseWriter.writeResponse("SETWORKINGFOLDER",false,"",new string[]{"OK"});
			else
				resp = ResponseWriter.writeResponse("SETWORKINGFOLDER",true,result,new string[]{""});

			LoginHandler.logout(vssAccess);
			return resp;
		}

		#endregion
	}
}
