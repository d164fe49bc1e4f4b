/*
 * Reads the user's rights bit mask for the item at Value 3, then reports "true" or "false" for the
 * one permission that Value 4 selects.
 */
using System;
using System.Xml;
using GarteRen;
using SSWI2.Config;
using System.Collections;

namespace SSWI2.RequestHandlers
{
	/// <summary>
	/// Summary description for UserPermissionHandler.
	/// </summary>
	public class UserPermissionHandler : IRequestHandler
	{
		public UserPermissionHandler()
		{
		}

		#region IRequestHandler Members
		public string Handle(XmlElement ele, SSWIConfig conf) 
		{
			string resp = "";

			VssFunctions.LANLENORFunctions vssAccess = LoginHandler.login( conf, ele );
			if (vssAccess == null)
				return ResponseWriter.writeResponse("GETUSERPERMISSIONS", true, "Unable to login", "");

			string itemPath = ele.SelectNodes( "Value" )[3].InnerText;
			// GetUserRights fills rights through the ref argument. An empty result string means
			// the mask is valid.
			int rights = 0;
			string result = vssAccess.GetUserRights(itemPath, LoginHandler.getUsername(conf, ele),ref rights);
			if( result=="" )
			{
				string value = "";
				// 1 or 4 test the add/rename flag, 2 or 3 the check-in/out flag, and 5 the destroy
				// flag. Any other number leaves value as an empty string. A non-numeric Value 4
				// throws.
				switch(Int32.Parse(ele.SelectNodes("Value")[4].InnerText))
				{
					case 1:
					case 4:
						// The AND-and-compare makes the answer "true" only when every bit of the
						// flag is set in rights, not just some of them.
						if( (rights & new GarteRen.GarteRen().FlagRights_AddRename())==new GarteRen.GarteRen().FlagRights_AddRename() )
							value = "true";					
						else
							value = "false";					
					break;
					case 2:
					case 3:
						if( (rights & new GarteRen.GarteRen().FlagRights_CheckInOut())==new GarteRen.GarteRen().FlagRights_CheckInOut() )
							value = "true";					
						else
							value = "false";					
					break;
					case 5:
						if((rights & new GarteRen.GarteRen().FlagRights_Destroy())==new GarteRen.GarteRen().FlagRights_Destroy() )
							value = "true";					
						else
							value = "false";					
					break;
				}
				// The response's single value is "true", "false" or empty, depending on the branch
				// taken above.
				resp = ResponseWriter.writeResponse("GETUSERPERMISSIONS",false,"",new string[]{value});
			}
			else
			{
				resp = ResponseWriter.writeResponse("GETUSERPERMISSIONS",true,result,new string[]{""});
			}
			LoginHandler.logout(vssAccess);
			return resp;
		}

		#endregion
	}
}
