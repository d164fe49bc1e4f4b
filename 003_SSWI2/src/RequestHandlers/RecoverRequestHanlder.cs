/*
 * Recovers a deleted repository path, or each path of a semicolon-separated list in order, and
 * replies "true" or the first error.
 */
using System;
using System.Xml;
using SSWI2.Config;
using VssFunctions;


namespace SSWI2.RequestHandlers
{
    /// <summary>
    /// Summary description for RecoverRequestHanlder.
    /// </summary>
    public class RecoverRequestHanlder : IRequestHandler
    {
        public string Handle(XmlElement ele, SSWIConfig conf)
        {
            string responseString = "";
            LANLENORFunctions vss = LoginHandler.login(conf, ele);
            if (vss == null)
                return ResponseWriter.writeResponse("RECOVERITEM", true, "Unable to login", "");
            string vsspath = ele.SelectNodes("Value").Item(3).InnerText;
		
            string recoverErr = "";
		
            //perform recovery
            if (vsspath.IndexOf(";") != -1)
            {
                // Recovery stops at the first non-empty error: earlier paths stay recovered and
                // the rest are not tried.
                for (int i = 0; i < vsspath.Split(';').Length; i++)
                {
                    recoverErr = vss.RecoverItem(vsspath.Split(';')[i]);
                    if (!recoverErr.Equals(""))
                    {
                        break;
                    }
                }
            }
            else
            {
                recoverErr = vss.RecoverItem(vsspath);
            }
		
            // The session is closed before the reply is built, on both outcomes.
            LoginHandler.logout(vss);
		
            if (recoverErr.Equals(""))
            {
                responseString = ResponseWriter.writeResponse("RECOVERITEM", false, "", "true");
            }
            else
            {
                responseString = ResponseWriter.writeResponse("RECOVERITEM", true, recoverErr, "");
            }
            return responseString;
        }
    }
}
