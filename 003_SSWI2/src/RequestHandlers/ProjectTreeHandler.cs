/*
 * Lists the subprojects of a repository project, each as one encoded record with its name, full
 * path and working folder. GetChildren fills a table read by column, and a working folder is
 * looked up separately for each subproject before the session is closed.
 */
using System.Xml;
using System.Collections;
using VssFunctions;
using SSWI2.Config;
using System.Web;

namespace SSWI2.RequestHandlers
{
    /// <summary>
    /// Summary description for ProjectTreeHandler.
    /// </summary>
    public class ProjectTreeHandler : IRequestHandler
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
            vss.GetChildren(vsspath, false, out dirData, false, SharedFunctions.getTempDirectory(LoginHandler.getUsername(conf, ele)) + "\\"+ tempWorkingDir + "\\", false, true);


            for (int i=0; i <= dirData.GetUpperBound(0); i++)
            {
                // Column 1 equal to "0" marks a project. Path example: parent "$/" and name "web"
                // give "$/web", while parent "$/a" gives "$/a/web".
                if (dirData[i,1] == "0")
                {
                    string name = "";
                    if (dirData[i,11].EndsWith("/"))
                    {
                        name= dirData[i,11] + dirData[i,0];
                    }
                    else
                    {
                        name= dirData[i,11] + "/" + dirData[i,0];
                    }

                    //get the working folder
                    string wf = "";
                    vss.GetWorkingFolder(name, ref wf, false);

                    // Only a folder under the requesting user's temp directory, compared
                    // case-insensitively, is transformed and sent; anything else becomes "[NOT
                    // SET]".
                    if (wf.ToLower().StartsWith(SharedFunctions.getTempDirectory(LoginHandler.getUsername(conf, ele)).ToLower()))
                    {
                        wf = SharedFunctions.transformWorkingFolder(wf, LoginHandler.getUsername(conf, ele));
                    }
                    else
                    {
                        wf = "[NOT SET]";
                    }
                    string projectName = dirData[i,0];
                    //url encode stuff
                    projectName = HttpUtility.UrlEncode(projectName);
                    name = HttpUtility.UrlEncode(name);
                    wf = HttpUtility.UrlEncode(wf);
				
                    // Name, path and folder are each encoded, then the fragment is encoded again
                    // as a whole.
                    retArgs.Add(HttpUtility.UrlEncode("<NAME>" + projectName + "</NAME><PATH>" + name + "</PATH><WORKINGFOLDER>" + wf + "</WORKINGFOLDER>"));
                }
            }
            LoginHandler.logout(vss);
            responseString = ResponseWriter.writeResponse("GETPROJECTTREE", false, "",(string[]) retArgs.ToArray(typeof(string)));

            return responseString;
        }
    }
}
