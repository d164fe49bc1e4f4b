/*
 * Returns the history of a repository path, with file history included and no recursion, as one
 * doubly encoded tagged record per history row. The session is closed before the reply is built.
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
    /// Summary description for ProjectHistoryHandler.
    /// </summary>
    public class ProjectHistoryHandler : IRequestHandler
    {
        public string Handle(XmlElement ele, SSWIConfig conf)
        {
            string responseString = "";
            ArrayList retArgs = new ArrayList();
            LANLENORFunctions vss = LoginHandler.login(conf, ele);
            if (vss == null)
                return ResponseWriter.writeResponse("PROJECTHISTORY", true, "Unable to login", "");
            string vsspath = ele.SelectNodes("Value").Item(3).InnerText;

            string[,] history = null;
            int flags = (int) SharedFunctions.IVSSFlags().FlagIncludeFileHistoryYes() + (int) SharedFunctions.IVSSFlags().FlagRecursiveNo();
            // GetHistory fills a table read as column 0 version, 1 user, 2 date, 3 action and 4
            // label. With no rows, GetUpperBound(0) is -1 and the reply carries no records.
            vss.GetHistory(out history, vsspath, flags);

            for (int i=0; i <= history.GetUpperBound(0); i++)
            {
                string version = history[i,0];
                string label  = history[i,4];
                string user = history[i,1];
                string action = history[i,3];
                string date = history[i,2];

                version = HttpUtility.UrlEncode(version);
                label = HttpUtility.UrlEncode(label);
                user = HttpUtility.UrlEncode(user);
                action = HttpUtility.UrlEncode(action);
                date = HttpUtility.UrlEncode(date);
			
                // Each value is encoded on its own, then the whole fragment is encoded again.
                retArgs.Add(HttpUtility.UrlEncode("<VERSION>" + version + "</VERSION><LABEL>" + label + "</LABEL><USER>" +user + "</USER><ACTION>" + action + "</ACTION><DATE>" + date + "</DATE>"));
            }
            LoginHandler.logout(vss);		
            responseString = ResponseWriter.writeResponse("PROJECTHISTORY", false, "",(string[]) retArgs.ToArray(typeof(string)));
		
            return responseString;
        }
    }
}
