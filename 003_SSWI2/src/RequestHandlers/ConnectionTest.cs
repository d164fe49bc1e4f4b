/*
 * Answers a connection test with "OK" and the server version, without logging in to VSS.
 */
using SSWI2.Config;
using System.Xml;
using VssFunctions;

namespace SSWI2.RequestHandlers
{
    public class ConnectionTest : IRequestHandler
    {
        public ConnectionTest()
        {
        }

        #region IRequestHandler Members

        public string Handle(XmlElement ele, SSWIConfig conf)
        {
            return ResponseWriter.writeResponse("CONNECTIONTEST", false, "","OK",SharedFunctions.getServerVersion());
        }

        #endregion
    }
}
