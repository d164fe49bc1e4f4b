/*
 * Pins a repository path, or each path of a semicolon-separated list, at the version number in
 * Value 4, and replies "true" or the first error.
 */
using System;
using System.Xml;
using SSWI2.Config;
using VssFunctions;


namespace SSWI2.RequestHandlers
{
    /// <summary>
    /// Summary description for PinFileRequestHanlder.
    /// </summary>
    public class PinFileRequestHanlder : IRequestHandler
    {
        public string Handle(XmlElement ele, SSWIConfig conf)
        {
            string responseString = "";
            LANLENORFunctions vss = LoginHandler.login(conf, ele);
            if (vss == null)
                return ResponseWriter.writeResponse("PINFILE", true, "Unable to login", "");
            string vsspath = ele.SelectNodes("Value").Item(3).InnerText;
            string version = ele.SelectNodes("Value").Item(4).InnerText;
		
            string retString = "";
		
            //perform pin
            if (vsspath.IndexOf(";") != -1)
            {
                for (int i = 0; i < vsspath.Split(';').Length; i++)
                {
                    // Value 4 is parsed on every pass, so non-numeric text throws FormatException
                    // before the first pin. The loop stops at the first non-empty result, leaving
                    // earlier paths pinned and later ones untried.
                    retString = vss.pin(vsspath.Split(';')[i], System.Int32.Parse(version));
                    if (!retString.Equals(""))
                    {
                        break;
                    }
                }
            }
            else
            {
                retString = vss.pin(vsspath, System.Int32.Parse(version));
            }
		
            // The session is closed before the reply is built, on both outcomes.
            LoginHandler.logout(vss);
		
            if (retString.Equals(""))
            {
                responseString = ResponseWriter.writeResponse("PINFILE", false, "", "true");
            }
            else
            {
                responseString = ResponseWriter.writeResponse("PINFILE", true, retString, "");
            }
            return responseString;
        }
    }
}
