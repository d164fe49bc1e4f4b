/*
 * Changes the logged-in user's VSS password to Value 3, with the user name taken from the login
 * helper. An empty result from ChangePassword yields "OK", and any other text is returned as the
 * error. Logout runs after the reply is built.
 */
using SSWI2.Config;
using System.Xml;
using VssFunctions;

namespace SSWI2.RequestHandlers
{
    public class changePasswordHandler : IRequestHandler
    {
        public string Handle(XmlElement ele, SSWIConfig conf)
        {
            string msg = "";
            //Connect to VSS
            LANLENORFunctions vss = LoginHandler.login(conf, ele);
            if (vss == null)
                return ResponseWriter.writeResponse("CHANGEPASSWORD", true, "Unable to login", "");

            //Get Values
            string password = ele.SelectNodes("Value")[3].InnerText;

            string res = vss.ChangePassword(password, LoginHandler.getUsername(conf, ele));

            if (res == "")
            {
                msg = ResponseWriter.writeResponse("CHANGEPASSWORD", false, "", "OK");
            }
            else
            {
                msg = ResponseWriter.writeResponse("CHANGEPASSWORD", true, res, "");
            }
            LoginHandler.logout(vss);
            return msg;
        }
    }
}
