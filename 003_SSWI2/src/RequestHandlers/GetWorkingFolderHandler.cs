/*
 * Looks up the working folder of a repository path for the requesting user and returns it in the
 * client's form. It returns an empty value when the folder's Windows-ness does not match the
 * request. The session is closed on both the success and the error path.
 */
using System;
using System.Xml;
using VssFunctions;
using SSWI2.Config;

namespace SSWI2.RequestHandlers
{
    /// <summary>
    /// Summary description for GetWorkingFolderHandler.
    /// </summary>
    public class GetWorkingFolderHandler : IRequestHandler
    {
        public string Handle(XmlElement ele, SSWIConfig conf)
        {
            string responseString = "";
            LANLENORFunctions vss = LoginHandler.login(conf, ele);
            if (vss == null)
                return ResponseWriter.writeResponse("GETWORKINGFOLDER", true, "Unable to login", "");
            string vsspath =  ele.SelectNodes("Value").Item(3).InnerText;
            bool isWindows =  System.Boolean.Parse(ele.SelectNodes("Value").Item(4).InnerText);
		
            string workingFolder = "";
            // An empty return string means the lookup succeeded; any other value is error text,
            // sent back as the error message.
            string rc = vss.GetWorkingFolder(vsspath, ref workingFolder, false);
            if (rc == "")
            {
	
                // The folder is transformed and returned only when it and the request agree on
                // being Windows, both yes or both no. A mismatch gives an empty value, not an
                // error.
                if (isWindows && SharedFunctions.isFolderWindows(workingFolder, LoginHandler.getUsername(conf, ele)))
                {	
                    workingFolder = SharedFunctions.transformWorkingFolder(workingFolder, LoginHandler.getUsername(conf, ele));
                    responseString = ResponseWriter.writeResponse("GETWORKINGFOLDER", false, "", workingFolder);
                }
                else
                    if (!isWindows && !SharedFunctions.isFolderWindows(workingFolder, LoginHandler.getUsername(conf, ele)))
                    {
                        workingFolder = SharedFunctions.transformWorkingFolder(workingFolder, LoginHandler.getUsername(conf, ele));
                        responseString = ResponseWriter.writeResponse("GETWORKINGFOLDER", false, "", workingFolder);
                    }
                    else
                    {
                        responseString = ResponseWriter.writeResponse("GETWORKINGFOLDER", false, "", "");
                    }
            }
            else
            {
                responseString = ResponseWriter.writeResponse("GETWORKINGFOLDER", true, rc, "");
            }
            LoginHandler.logout(vss);
            return responseString;
        }
    }
}
