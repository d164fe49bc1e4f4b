/*
 * Deletes one VSS item, or several given as a semicolon-separated list, with Value 4 choosing
 * whether DeleteItem destroys them. The reply is "true" when every call returns an empty string,
 * or otherwise carries the first error.
 */
using System;
using SSWI2.Config;
using System.Xml;
using VssFunctions;

namespace SSWI2.RequestHandlers
{
    public class DeleteRequestHanlder : IRequestHandler
    {
        public string Handle(XmlElement ele, SSWIConfig conf)
        {
            string msg = "";
            //Connect to VSS
            LANLENORFunctions vss = LoginHandler.login(conf, ele);
            if (vss == null)
                return ResponseWriter.writeResponse("DELETE", true, "Unable to login", "");
            
            //Get Values
            string path = ele.SelectNodes("Value")[3].InnerText;
            bool destroy = Boolean.Parse(ele.SelectNodes("Value")[4].InnerText);

            
            
            string error ="";
            if(path.IndexOf(";")!=-1) {
                // The loop stops at the first non-empty result, so later items are left untouched:
                // "$/a;$/b;$/c" with a failure on "$/b" never reaches "$/c".
                for(int i=0;i<path.Split(';').Length;i++) {
                	error = vss.DeleteItem(path.Split(';')[i], destroy);
		            if (!error.Equals(""))
                		break;
                }
            	
		    }else{ 
            	error = vss.DeleteItem(path, destroy);
        	}
        	
            
            
            
            // Logout comes before the reply is built, so the session is closed on both outcomes.
            LoginHandler.logout(vss);
            
            if (error.Equals(""))
            {
                msg = ResponseWriter.writeResponse("DELETE", false, "", "true");
            }
            else
            {
                msg = ResponseWriter.writeResponse("DELETE", true, error, "");
            }
            return msg;
        }
    }
}
