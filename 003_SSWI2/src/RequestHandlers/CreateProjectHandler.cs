/*
 * Creates a named subproject under a VSS project with a comment, taking all three from Value nodes
 * 3 to 5. CreateProject's return is not read, so the reply is "true" whenever no exception occurs.
 */
using SSWI2.Config;
using System.Xml;
using VssFunctions;

namespace SSWI2.RequestHandlers
{
    public class CreateProjectHandler : IRequestHandler
    {
        public string Handle(XmlElement ele, SSWIConfig conf)
        {
            string msg = "";
            //Connect to VSS
            LANLENORFunctions vss = LoginHandler.login(conf, ele);
            if (vss == null)
                return ResponseWriter.writeResponse("CREATEPROJECT", true, "Unable to login", "");

            string vssPath=ele.SelectNodes("Value")[3].InnerText;
            string name = ele.SelectNodes("Value")[4].InnerText;
            string comment = ele.SelectNodes("Value")[5].InnerText; 
            vss.CreateProject(vssPath, name, comment);

            LoginHandler.logout(vss);
            msg = ResponseWriter.writeResponse("CREATEPROJECT", false, "", "true");
            return msg;
        }
    }
}
