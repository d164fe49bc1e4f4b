/*
 * Gathers a project summary as positional arguments. The order is: the path, the file count, the
 * project count, three latest-version values, then the name of each deleted item. Only the error
 * from GetChildren decides whether the reply is a success.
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
    /// Summary description for ProjectPropertiesHandler.
    /// </summary>
    public class ProjectPropertiesHandler : IRequestHandler
    {
        public string Handle(XmlElement ele, SSWIConfig conf)
        {
            string responseString = "";
            ArrayList retArgs = new ArrayList();
            LANLENORFunctions vss = LoginHandler.login(conf, ele);
            if (vss == null)
                return ResponseWriter.writeResponse("PROJECTPROPERTIESDATA", true, "Unable to login", "");
            string vsspath = ele.SelectNodes("Value").Item(3).InnerText;
            string err="";
            string[,] items;

            // This call passes the user's temp directory with no GUID subfolder, and its return
            // value is the only error checked.
            err = vss.GetChildren(vsspath, false, out items, false, SharedFunctions.getTempDirectory(LoginHandler.getUsername(conf, ele)), false, false);

            string[,] deletedItems;
            int numFiles=0;
            int numDirs=0;

            if (items.GetUpperBound(0) != -1)
            {
                for (int i=0; i <= items.GetUpperBound(0); i++)
                {
                    // Column 1 equal to "0" counts as a project; every other row counts as a file.
                    if (items[i,1] == "0")
                    {
                        numDirs++;
                    }
                    else
                    {
                        numFiles++;
                    }
                }
            }
            retArgs.Add(vsspath);
            retArgs.Add(numFiles.ToString());
            retArgs.Add(numDirs.ToString());

            string[] versionData;
            // Selectors 3, 4 and 1 fill the version, date and comment slots in that order; a null
            // comment becomes "".
            vss.GetLatestVersionInfo(out versionData, vsspath, 3);

            retArgs.Add(versionData[0].ToString());

            string[] dateData;
            vss.GetLatestVersionInfo(out dateData, vsspath, 4);
            retArgs.Add(dateData[0]);

            string[] commentData;
            vss.GetLatestVersionInfo(out commentData, vsspath, 1);
            retArgs.Add(commentData[0]==null?"":commentData[0]);

            vss.GetDeletedItems(out deletedItems, vsspath);

            if (deletedItems.GetUpperBound(0) != -1)
            {
                for (int i=0; i <= deletedItems.GetUpperBound(0); i++)
                {
                    string file = deletedItems[i,0].ToString();
                    retArgs.Add(file);
                }
            }

            LoginHandler.logout(vss);

            // Every lookup runs and the session is closed before this check, so an error reply
            // discards the gathered values.
            if (err.Equals(""))
            {
                responseString = ResponseWriter.writeResponse("PROJECTPROPERTIESDATA", false, "",(string[]) retArgs.ToArray(typeof(string)));
            }
            else
            {
                responseString = ResponseWriter.writeResponse("PROJECTPROPERTIESDATA", true, err,"");
            }
            return responseString;
        }
    }
}
