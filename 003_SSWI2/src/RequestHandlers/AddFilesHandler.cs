/*
 * Adds uploaded files to a VSS project. After login it reads the target project, an upload token
 * and a comment from the request's Value nodes, and resolves the token to a folder under the
 * user's temp directory. It then mirrors that folder into the project: files go through AddItem,
 * and each subfolder becomes a subproject before addRecursive descends into it. The upload folder
 * is cleared and the session logged out before replying with the last error met, or "true" when
 * there was none.
 */
using System;
using System.Xml;
using VssFunctions;
using System.IO;
using SSWI2.Config;

namespace SSWI2.RequestHandlers
{
    public class AddFilesHandler : IRequestHandler
    {
        public string Handle(XmlElement ele, SSWIConfig conf)
        {
            String returnMessage = "";

            //Connect to VSS
            LANLENORFunctions vss = LoginHandler.login(conf, ele);
            if (vss == null)
                return ResponseWriter.writeResponse("ADDFILES", true, "Unable to login", "");

            //Get Values
            string path = ele.SelectNodes("Value")[3].InnerText;
            string token = ele.SelectNodes("Value")[4].InnerText;
            string comment = ele.SelectNodes("Value")[5].InnerText;


            DirectoryInfo di = new DirectoryInfo(SharedFunctions.getTempDirectoryWithToken(LoginHandler.getUsername(conf, ele),token));
            // If the folder resolved from the request's token lies outside the user's temp
            // directory, the request is refused before anything is added.
            if (!isUnderFolder(di.FullName, SharedFunctions.getTempDirectory(LoginHandler.getUsername(conf, ele))))
            {
                LoginHandler.logout(vss);
                return ResponseWriter.writeResponse("ADDFILES", true, "Invalid folder", "");
            }
            string error = addRecursive(di, vss, path, comment);
            // Clearing the upload folder is best effort: any exception is caught so the logout and
            // the reply still happen.
            try
            {
                vss.clearFolder(di.FullName, false);
            }
            catch (Exception)
            {
            }
            LoginHandler.logout(vss);
            // An empty string from addRecursive means every file went in, possibly after a project
            // was created for it.
            if (error.Equals(""))
                returnMessage = ResponseWriter.writeResponse("ADDFILES", false, "", "true");
            else
                returnMessage = ResponseWriter.writeResponse("ADDFILES", true, error, "");

            return returnMessage;
        }

        /// <summary>
        /// A non-empty result from AddItem is taken as failure; the project is created and the add
        /// retried once. The other files are still added, and the last retry's error is returned.
        /// </summary>
        private string addRecursive(DirectoryInfo rootDir, LANLENORFunctions vss, string path, string comment)
        {
            string result;
            string error = "";
            foreach (FileInfo f in rootDir.GetFiles())
            {
                result = vss.AddItem(path, f.FullName, comment,0);
                if (!result.Equals(""))
                {
                    // The project is created and the same add is tried once more; only the retry's
                    // result can become the error.
                    vss.CreateProject(path, comment);
                    result = vss.AddItem(path, f.FullName, comment,0);
                    if (!result.Equals(""))
                        error = result;
                }
            }
            foreach (DirectoryInfo d in rootDir.GetDirectories())
            {
                // The subproject is created before its contents are added, and its path uses a
                // forward slash, e.g. "$/app" and folder "lib" give "$/app/lib".
                vss.CreateProject(path, d.Name, comment);
                result = addRecursive(d, vss, path + "/" + d.Name, comment);
                if (!result.Equals(""))
                    error = result;
            }
            return error;
        }

        private static bool isUnderFolder(string dir, string baseDir)
        {
            string full = Path.GetFullPath(dir).TrimEnd('\\', '/') + Path.DirectorySeparatorChar;
            string root = Path.GetFullPath(baseDir).TrimEnd('\\', '/') + Path.DirectorySeparatorChar;
            return full.StartsWith(root, StringComparison.OrdinalIgnoreCase);
        }

        private string getParent(string path)
        {
            // Drops one trailing slash, then keeps what precedes the last slash: "$/a/b/" gives
            // "$/a"; a path with no slash makes Substring throw.
            if (path.EndsWith("/"))
            {
                path = path.Substring(0, path.Length - 1);
            }
            return path.Substring(0, path.LastIndexOf("/"));
        }

        private string getlastProject(string path)
        {
            // Same trimming, but keeps what follows the last slash: "$/a/b/" gives "b", and a path
            // with no slash is returned whole.
            if (path.EndsWith("/"))
            {
                path = path.Substring(0, path.Length - 1);
            }
            return path.Substring(path.LastIndexOf("/") + 1);
        }
    }
}
