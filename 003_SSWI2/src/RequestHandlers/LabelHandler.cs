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
            string responseString = "";
            LANLENORFunctions vss = LoginHandler.login(conf, ele);

            //read Vss Source Path
            string vsspath = ele.SelectNodes("Value").Item(3).InnerText;
            string shortComment = ele.SelectNodes("Value").Item(4).InnerText;
            string longComment = ele.SelectNodes("Value").Item(5).InnerText;

            if (vsspath.IndexOf(";") != -1)
            {
                for (int i = 0; i < vsspath.Split(';').Length; i++)
                {
                    vss.LabelItem(vsspath.Split(';')[i], shortComment, longComment);
                }
            }
            else
            {
                vss.LabelItem(vsspath, shortComment, longComment);
            }

            LoginHandler.logout(vss);
            return ResponseWriter.writeResponse("ADDLABEL", false, "", "true");
        }
    }
}
