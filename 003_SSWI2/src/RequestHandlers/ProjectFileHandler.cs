/*
 * Lists the file children of a repository project as encoded tagged records, one argument per
 * file. GetChildren fills a table whose rows are read by column. The project's working folder is
 * looked up once and put on every row. The session is closed before the reply is built.
 */
using System;
using System.Xml;
using System.Collections;
using VssFunctions;
using SSWI2.Config;
using System.Web;

namespace SSWI2.RequestHandlers
{
    /// <summary>
    /// Summary description for ProjectFileHandler.
    /// </summary>
    public class ProjectFileHandler :IRequestHandler
    {
        public string Handle(XmlElement ele, SSWIConfig conf)
        {
            string responseString = "";
            ArrayList retArgs = new ArrayList();
            LANLENORFunctions vss = LoginHandler.login(conf, ele);
            if (vss == null)
                return ResponseWriter.writeResponse("GETPROJECTTREE", true, "Unable to login", "");
            string vsspath = ele.SelectNodes("Value").Item(3).InnerText;
            string[,] dirData = null;

            string tempWorkingDir = System.Guid.NewGuid().ToString();
            vss.GetChildren(vsspath, false, out dirData, false, SharedFunctions.getTempDirectory(LoginHandler.getUsername(conf, ele)) + "\\"+ tempWorkingDir + "\\", true, true);

            //get the working folder
            string wf = "";
            vss.GetWorkingFolder(vsspath, ref wf, false);

            // The working folder is kept only when it lies under the requesting user's temp
            // directory, compared case-insensitively, and is then transformed; otherwise an empty
            // value is sent.
            if (wf.ToLower().StartsWith(SharedFunctions.getTempDirectory(LoginHandler.getUsername(conf, ele)).ToLower()))
            {
                wf = SharedFunctions.transformWorkingFolder(wf, LoginHandler.getUsername(conf, ele));
            }
            else
            {
                wf = "";
            }
		
            wf = HttpUtility.UrlEncode(wf);

            for (int i = 0; i <= dirData.GetUpperBound(0); i++)
            {
                // Column 1 equal to "1" marks a file, and other rows are skipped. The path joins
                // column 11 and column 0, adding "/" only when column 11 lacks one.
                if (dirData[i, 1] == "1")
                {
                    string name="";
                    if(dirData[i,11].EndsWith("/"))
                    {
                        name = dirData[i,11]+dirData[i,0];
                    }
                    else
                    {
                        name = dirData[i,11]+"/"+dirData[i,0];
                    }

                    string user = dirData[i,6];
                    string folder="";
                    folder = dirData[i,4];

                    // FOLDER starts as the raw column 4 value. It is transformed only when column
                    // 6 names a user and the folder lies under that user's temp directory.
                    if (user != null && user.Length > 0 && folder.ToLower().StartsWith(SharedFunctions.getTempDirectory(user).ToLower()))
                    {
                        folder = SharedFunctions.transformWorkingFolder(dirData[i, 4], user);
                    }

                    string version = dirData[i,2];
                    string shared = dirData[i,9];

                    string itemName = dirData[i,0];

                    //url encode stuff

                    itemName = HttpUtility.UrlEncode(itemName);
                    name = HttpUtility.UrlEncode(name);
                    user = HttpUtility.UrlEncode(user);
				
                    // PINNED is "1" when column 10 equals "PINNED" and empty otherwise; the whole
                    // fragment is encoded again so it travels as one token.
                    retArgs.Add(HttpUtility.UrlEncode("<NAME>" + itemName + "</NAME><PATH>" + name + "</PATH><USER>" +user + "</USER><FOLDER>" + folder + "</FOLDER><VERSION>"+version+"</VERSION><SHARED>" + shared + "</SHARED><WF>" + wf + "</WF><PINNED>" + (dirData[i,10] != null && dirData[i,10] == "PINNED"?"1":"") + "</PINNED>"));
                }
            }
            LoginHandler.logout(vss);
		
            responseString = ResponseWriter.writeResponse("GETPROJECTTREE", false, "",(string[]) retArgs.ToArray(typeof(string)));
		
            return responseString;
        }
    }
}
