/*
 * Applies one label and comment to a repository path, or to each path of a semicolon-separated
 * list in order, and replies "true" or the first error.
 */
using System;
using System.Xml;
using VssFunctions;
using SSWI2.Config;


namespace SSWI2.RequestHandlers
{
    /// <summary>
    /// Summary description for LabelHandler.
    /// </summary>
    public class LabelHandler : IRequestHandler
    {
        public string Handle(XmlElement ele, SSWIConfig conf)
        {
            LANLENORFunctions vss = LoginHandler.login(conf, ele);
            if (vss == null)
                return ResponseWriter.writeResponse("ADDLABEL", true, "Unable to login", "");

            //read Vss Source Path
            string vsspath = ele.SelectNodes("Value").Item(3).InnerText;
            string label = ele.SelectNodes("Value").Item(4).InnerText;
            string comment = ele.SelectNodes("Value").Item(5).InnerText;

            string result = "";
            // In the list case, labelling stops at the first non-empty result: paths before it
            // stay labelled and later ones are not tried.
            if (vsspath.IndexOf(";") != -1)
            {
                for (int i = 0; i < vsspath.Split(';').Length; i++)
                {
                    result = vss.LabelItem(vsspath.Split(';')[i], label, comment);
                    if (!result.Equals(""))
                    {
                        break;
                    }
                }
            }
            else
            {
                result = vss.LabelItem(vsspath, label, comment);
            }

            // The session is closed before either reply is built.
            LoginHandler.logout(vss);
            if (!result.Equals(""))
            {
                return ResponseWriter.writeResponse("ADDLABEL", true, result, "");
            }
            return ResponseWriter.writeResponse("ADDLABEL", false, "", "true");
        }
    }
}
