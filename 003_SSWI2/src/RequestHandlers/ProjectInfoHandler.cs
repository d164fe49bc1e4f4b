/*
 * Describes one repository project as a single encoded record with its name, path and working
 * folder, replying under the GETPROJECTTREE command name.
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
    /// Summary description for ProjectInfoHandler.
    /// </summary>
    public class ProjectInfoHandler : IRequestHandler
    {
        public string Handle(XmlElement ele, SSWIConfig conf)
        {
            string responseString = "";
            ArrayList retArgs = new ArrayList();
            LANLENORFunctions vss = LoginHandler.login(conf, ele);
            if (vss == null)
                return ResponseWriter.writeResponse("GETPROJECTTREE", true, "Unable to login", "");
            string vsspath = ele.SelectNodes("Value").Item(3).InnerText;
            string[] itemData = null;

            string tempWorkingDir = System.Guid.NewGuid().ToString();
            vss.GetItemData(vsspath, 0, false, ref itemData, SharedFunctions.getTempDirectory(LoginHandler.getUsername(conf, ele)) + "\\"+ tempWorkingDir + "\\");

            // Column 1 equal to "0" marks a project. For any other item no record is added, and
            // the reply is still a success with no arguments.
            if (itemData[1] == "0") //if its a project
            {
                string path = "";
                path = itemData[11];

                //get the working folder
                string wf = "";

                vss.GetWorkingFolder(vsspath, ref wf, false);

                // A working folder outside the requesting user's temp directory is reported as
                // "[NOT SET]" rather than left empty.
                if (wf.ToLower().StartsWith(SharedFunctions.getTempDirectory(LoginHandler.getUsername(conf, ele)).ToLower()))
                {
                    wf = SharedFunctions.transformWorkingFolder(wf, LoginHandler.getUsername(conf, ele));
                }
                else
                {
                    wf = "[NOT SET]";
                }
                string name = itemData[0];
                // An empty name in column 0 falls back to the path in column 11.
                if (name.Length == 0)
                {
                    name = itemData[11];
                }
                //url encode stuff
                name = HttpUtility.UrlEncode(name);
                path = HttpUtility.UrlEncode(path);
                wf = HttpUtility.UrlEncode(wf);
			
                retArgs.Add(HttpUtility.UrlEncode("<NAME>" + name + "</NAME><PATH>" + path + "</PATH><WORKINGFOLDER>" + wf + "</WORKINGFOLDER>"));
            }
            LoginHandler.logout(vss);
            responseString = ResponseWriter.writeResponse("GETPROJECTTREE", false, "",(string[]) retArgs.ToArray(typeof(string)));
		
            return responseString;
        }
    }
}
