using System;
using SSWI2.Config;
using System.Xml;
using VssFunctions;
using FileHistory = System.Collections.ArrayList;
using System.Web;

namespace SSWI2.RequestHandlers
{
    /// <summary>
    /// Returns one encoded record per history row of a single item, not recursing.
    /// </summary>
    public class FileHistoryHandler : IRequestHandler
    {
        public string Handle(XmlElement ele, SSWIConfig conf)
        {
            string msg = "";
            FileHistory data = new FileHistory();
            //Connect to VSS
            LANLENORFunctions vss = LoginHandler.login(conf, ele);
            if (vss == null)
                return ResponseWriter.writeResponse("FILEHISTORY", true, "Unable to login", "");

            string path = ele.SelectNodes("Value")[3].InnerText;

            string[,] historyData = null;
            string token = Guid.NewGuid().ToString();

            int options = (int)SharedFunctions.IVSSFlags().FlagIncludeFileHistoryYes()+(int)SharedFunctions.IVSSFlags().FlagRecursiveNo();
            vss.GetHistory(out historyData, path, options);
            for (int i=0; i <=historyData.GetUpperBound(0); i++)
            {
                string index0 = historyData[i, 0];
                string index4 = historyData[i, 4];
                string index1 = historyData[i, 1];
                string index3 = historyData[i, 3];
                string index2 = historyData[i, 2];

                // "PINNED" and the one character after it are removed from the action text.
                if (index3.StartsWith("PINNED"))
                {
                    index3 = index3.Substring("PINNED".Length + 1);
                }
                index0 = HttpUtility.UrlEncode(index0);
                index4 = HttpUtility.UrlEncode(index4);
                index1 = HttpUtility.UrlEncode(index1);
                index3 = HttpUtility.UrlEncode(index3);
                index2 = HttpUtility.UrlEncode(index2);
                // PINNED is always sent as 1.
                data.Add(HttpUtility.UrlEncode("<VERSION>"+index0+"</VERSION><LABEL>"+index4+"</LABEL><USER>"+index1+"</USER><ACTION>"+index3+"</ACTION><DATE>"+index2+"</DATE><PINNED>"+1+"</PINNED>"));
            }

            msg = ResponseWriter.writeResponse("FILEHISTORY", false, "", (string[])data.ToArray(typeof(string)));
            LoginHandler.logout(vss);
            return msg;
        }
    }
}
