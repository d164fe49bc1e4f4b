/*
 * Returns two fixed exclusion lists to the client, file wildcard patterns and folder names, each
 * as one semicolon-separated string; no login or request values are used.
 */
using SSWI2.Config;
using System.Xml;

namespace SSWI2.RequestHandlers
{
    public class ExclusionPathHandler : IRequestHandler
    {
        private string getFilesToExclude()
        {
            return "*.clw; *.config; *.dca; *.dll; *.dsw; *.exe; *.hlp; *.incr; *.ncb; *.opt; *.pdb; *.plg; *.scc; *.suo; *.user; *.vbw; *.webuser;";
        }
        private string getFoldersToExclude()
        {
            return "bin; debug; obj; release;";
        }

        public string Handle(System.Xml.XmlElement ele, SSWIConfig conf)
        {

            return ResponseWriter.writeResponse("GETEXCLUSIONPATHS", false, "", getFilesToExclude(),getFoldersToExclude());
        }

    }
}
