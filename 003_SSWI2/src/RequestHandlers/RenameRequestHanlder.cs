/*
 * Handles a rename request: it logs in from the request element and config, renames a single item,
 * and logs out. An empty result string from Rename becomes a success response with the value
 * "true". Any other text becomes an error response carrying that text.
 */
using System;
using SSWI2.Config;
using System.Xml;
using VssFunctions;

namespace SSWI2.RequestHandlers
{
    public class RenameRequestHanlder : IRequestHandler
    {

        #region IRequestHandler Members

        public string Handle(System.Xml.XmlElement ele, Config.SSWIConfig conf)
        {
            string retVal = "";
            LANLENORFunctions vssFuncts = LoginHandler.login(conf, ele);
            if (vssFuncts == null)
                return ResponseWriter.writeResponse("RENAME", true, "Unable to login", "");

            // The fourth and fifth Value children of the request hold the item path and the new
            // name.
            string itemToRename = ele.SelectNodes("Value")[3].InnerText;
            string newName = ele.SelectNodes("Value")[4].InnerText;
            
            string result = "";
            // A semicolon means several items were given, so Rename is never called for them.
            if (itemToRename.IndexOf(";") != -1)
            {
                result = "Can only rename one item at a time.";
            }
            else
            {
                result = vssFuncts.Rename(itemToRename, newName);
            }
            // Logout runs on both branches, before the result is turned into a response.
            LoginHandler.logout(vssFuncts);
            if (result.Equals(""))
            {
                retVal = ResponseWriter.writeResponse("RENAME", false, "", "true");
            }
            else
            {
                retVal = ResponseWriter.writeResponse("RENAME", true, result, "");
            }
            return retVal;
        }

        #endregion
    }
}
