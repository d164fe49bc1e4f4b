/*
 * Gathers one VSS file's properties into an ordered list through a single login session. Each
 * value comes from its own call: IsFileBinary, three GetLatestVersionInfo queries, then
 * GetItemData for checkout details. The list is sent as a string array after logout, so the client
 * reads the fields by position.
 */
using System;
using SSWI2.Config;
using System.Xml;
using VssFunctions;
using System.Collections;

namespace SSWI2.RequestHandlers
{
    /// <summary>
    /// Returns name, Binary or Text, version number, date and note of the latest version, then
    /// checkout user and working folder when checked out.
    /// </summary>
    public class FilePropertiesHandler : IRequestHandler
    {
        public string Handle(XmlElement ele, SSWIConfig conf)
        {
            string msg = "";
            ArrayList data = new ArrayList();
            string errorMessage = "";
            //Connect to VSS
            LANLENORFunctions vss = LoginHandler.login(conf, ele);
            if (vss == null)
                return ResponseWriter.writeResponse("FILEPROPERTIESDATA", true, "Unable to login", "");

            string path = ele.SelectNodes("Value")[3].InnerText;
            // The name is whatever follows the last slash: "$/a/b.txt" gives "b.txt", and a path
            // with no slash is kept whole.
            data.Add(path.Substring(path.LastIndexOf("/")+1));

            bool isBinary=false;
            vss.IsFileBinary(path, ref isBinary);
            data.Add(isBinary ? "Binary" : "Text");

            string[] versionNumber=null;
            // Only element 0 of each returned array is read; the version number must be non-null,
            // while a null note becomes an empty string.
            vss.GetLatestVersionInfo(out versionNumber, path, 3);
            data.Add(versionNumber[0].ToString());
            string[] versionDate;
            vss.GetLatestVersionInfo(out versionDate, path, 4);
            data.Add(versionDate[0]);
            string[] note;
            vss.GetLatestVersionInfo(out note, path, 1);
            data.Add(note[0] == null ? "" : note[0]);
            
            string[] itemData = new string[0];
            // Entry 6 of the item data is read as the checkout user and entry 4 as the working
            // folder; when entry 6 is null, the list ends after the note.
            vss.GetItemData(path, 0, false, ref itemData, SharedFunctions.getTempDirectory(LoginHandler.getUsername(conf, ele)));

            if (itemData[6] != null)
            {
                string user = itemData[6].ToString();
                data.Add(user);
                string folder = itemData[4].ToString();
                // Folders inside the user's temp directory are mapped by transformWorkingFolder;
                // others are sent unchanged.
                if (folder.ToLower().StartsWith(SharedFunctions.getTempDirectory(user).ToLower()))
                {
                    data.Add(SharedFunctions.transformWorkingFolder(folder, user));
                }
                else
                {
                    data.Add(folder);
                }
            }
            LoginHandler.logout(vss);
            if (errorMessage.Equals(""))
            {
                msg = ResponseWriter.writeResponse("FILEPROPERTIESDATA", false, "", (string[])data.ToArray(typeof(string)));
            }
            else
            {
                msg = ResponseWriter.writeResponse("FILEPROPERTIESDATA", true, errorMessage, new string[] { "" });
            }
            return msg;
        }

    }
}
