/*
 * Undoes the check-out of one or more items separated by '|', stopping at the first one that
 * returns an error text.
 */
using System;
using System.Xml;
using SSWI2.Config;
namespace SSWI2.RequestHandlers
{
	/// <summary>
	/// Summary description for UndoCheckOutHandler.
	/// </summary>
	public class UndoCheckOutHandler : IRequestHandler
	{
		public UndoCheckOutHandler()
		{
		}

		#region IRequestHandler Members
		public string Handle(XmlElement ele, SSWIConfig conf) 
		{
			string resp = "";

			VssFunctions.LANLENORFunctions vssAccess = LoginHandler.login( conf, ele );
			if (vssAccess == null)
				return ResponseWriter.writeResponse("UNDOCHECKOUT", true, "Unable to login", "");
			string itemPath = ele.SelectNodes("Value")[3].InnerText;
			string result = "";
			// For "a|b|c" where b fails, a stays undone, c is never tried, and the response
			// carries b's error message.
			for(int i=0;i<itemPath.Split('|').Length;i++)
			{
				result = vssAccess.UnCheckOutItem(itemPath.Split('|')[i], "" , 0);
				if(!result.Equals(""))
					break;
			}

			if(result.Equals(""))
				resp = ResponseWriter.writeResponse("UNDOCHECKOUT",false,"",new string[]{"OK"});
			else
				resp = ResponseWriter.writeResponse("UNDOCHECKOUT",true,result,new string[]{""});
			LoginHandler.logout(vssAccess);
			return resp;
		}

		#endregion
	}
}
