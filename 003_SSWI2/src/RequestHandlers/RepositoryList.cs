/*
 * Answers a repository-list request with each configured repository's name as a response value, in
 * configuration order. The request element itself is not read.
 */
using SSWI2.Config;

namespace SSWI2.RequestHandlers
{
    public class RepositoryList : IRequestHandler
    {
        #region IRequestHandler Members

        public string Handle(System.Xml.XmlElement ele, SSWI2.Config.SSWIConfig conf)
        {
            System.Collections.ArrayList names = new System.Collections.ArrayList();
            foreach (SSWIRepository rep in conf._repositories)
            {
                names.Add(rep._name);
            }
            return ResponseWriter.writeResponse("GETREPOSITORYLIST",false,"",(string[]) names.ToArray(typeof(string)) );
        }

        #endregion
    }
}
