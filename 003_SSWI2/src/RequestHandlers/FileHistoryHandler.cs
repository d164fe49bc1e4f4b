/*
 * Returns the version history of one VSS item without recursion. Each history row becomes an
 * encoded record of version, label, user, action and date. The records go to the reply as a string
 * array, and logout follows.
 */
using System;
using SSWI2.Config;
using System.Xml;
using VssFunctions;
using System.Collections;
using System.Web;

namespace SSWI2.RequestHandlers
{
    public class FileHistoryHandler : IRequestHandler
    {
        public string Handle(XmlElement ele, SSWIConfig conf)
        {
            string msg = "";
            ArrayList data = new ArrayList();
            //Connect to VSS
            LANLENORFunctions vss = LoginHandler.login(conf, ele);
            if (vss == null)
                return ResponseWriter.writeResponse("FILEHISTORY", true, "Unable to login", "");

            string path = ele.SelectNodes("Value")[3].InnerText;

            string[,] historyData = null;

            // The two flag values are summed to form the option word passed to GetHistory.
            int options = (int)SharedFunctions.IVSSFlags().FlagIncludeFileHistoryYes()+(int)SharedFunctions.IVSSFlags().FlagRecursiveNo();
            vss.GetHistory(out historyData, path, options);
            for (int i=0; i <=historyData.GetUpperBound(0); i++)
            {
                string version = historyData[i, 0];
                string label = historyData[i, 4];
                string user = historyData[i, 1];
                string action = historyData[i, 3];
                string date = historyData[i, 2];

                // Strips "PINNED" and the one character after it, so "PINNED Checked in" becomes
                // "Checked in"; an action of exactly "PINNED" makes Substring throw, since index 7
                // is past its end.
                if (action.StartsWith("PINNED"))
                {
                    action = action.Substring("PINNED".Length + 1);
                }
                version = HttpUtility.UrlEncode(version);
                label = HttpUtility.UrlEncode(label);
                user = HttpUtility.UrlEncode(user);
                action = HttpUtility.UrlEncode(action);
                date = HttpUtility.UrlEncode(date);
                // PINNED is written as 1 for every row, whether or not the prefix was present; the
                // fields are encoded individually and then the whole record again.
                data.Add(HttpUtility.UrlEncode("<VERSION>"+version+"</VERSION><LABEL>"+label+"</LABEL><USER>"+user+"</USER><ACTION>"+action+"</ACTION><DATE>"+date+"</DATE><PINNED>"+1+"</PINNED>"));
            }

            msg = ResponseWriter.writeResponse("FILEHISTORY", false, "", (string[])data.ToArray(typeof(string)));
            LoginHandler.logout(vss);
            return msg;
        }
    }
}
