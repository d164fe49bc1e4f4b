/*
 * Checks uploaded files back in to VSS. The request supplies the target project, an upload token,
 * keep-checked-out and subfolder switches, and a comment. The token is resolved to a folder under
 * the user's temp directory, which is walked so each file is checked in at the matching project
 * path with one flag word. The folder is then cleared, the session logged out, and the last error
 * or "true" returned under the ADDFILES reply name.
 */
using System;
using SSWI2.Config;
using System.Xml;
using VssFunctions;
using System.IO;

namespace SSWI2.RequestHandlers
{
    public class checkInHandler : IRequestHandler
    {
        public string Handle(XmlElement ele, SSWIConfig conf)
        {
            string msg = "";
            //Connect to VSS
            LANLENORFunctions vss = LoginHandler.login(conf, ele);
            if (vss == null)
                return ResponseWriter.writeResponse("ADDFILES", true, "Unable to login", "");

            //Get Values
            string path = ele.SelectNodes("Value")[3].InnerText;
            string token = ele.SelectNodes("Value")[4].InnerText;
            Boolean keepCheckedOut = Boolean.Parse(ele.SelectNodes("Value")[5].InnerText);
            Boolean checkSubfolders = Boolean.Parse(ele.SelectNodes("Value")[6].InnerText);
            string comment = ele.SelectNodes("Value")[7].InnerText;
            // The flag word starts as recursive with forced directory off, and keep-checked-out
            // adds one more flag; the sum is cast to int when passed on.
            long ivssflags=SharedFunctions.IVSSFlags().FlagRecursiveYes()+SharedFunctions.IVSSFlags().FlagForceDirNo();
            if (keepCheckedOut)
                ivssflags += SharedFunctions.IVSSFlags().FlagKeepCheckedOutYes();

            DirectoryInfo di = new DirectoryInfo(SharedFunctions.getTempDirectoryWithToken(LoginHandler.getUsername(conf, ele),token));
            // As in the add handler, a token that resolves outside the user's temp directory is
            // refused before any check-in.
            if (!isUnderFolder(di.FullName, SharedFunctions.getTempDirectory(LoginHandler.getUsername(conf, ele))))
            {
                LoginHandler.logout(vss);
                return ResponseWriter.writeResponse("ADDFILES", true, "Invalid folder", "");
            }
            string error = addRecursive(di, vss, path, ref comment, (int)ivssflags);
            // Clearing is best effort; an exception here does not stop the logout or the reply.
            try
            {
                vss.clearFolder(di.FullName, false);
            }
            catch (Exception)
            {
            }
            LoginHandler.logout(vss);
            if (error.Equals(""))
                msg = ResponseWriter.writeResponse("ADDFILES", false, "", "true");
            else
                msg = ResponseWriter.writeResponse("ADDFILES", true, error, "");
            return msg;
        }


        private static bool isUnderFolder(string dir, string baseDir)
        {
            // Both paths are normalised and given one trailing separator, so a sibling folder
            // sharing a name prefix does not match; case is ignored.
            string full = Path.GetFullPath(dir).TrimEnd('\\', '/') + Path.DirectorySeparatorChar;
            string root = Path.GetFullPath(baseDir).TrimEnd('\\', '/') + Path.DirectorySeparatorChar;
            return full.StartsWith(root, StringComparison.OrdinalIgnoreCase);
        }

        /// <summary>
        /// Comment is passed by reference, so a change CheckInItem makes to it carries to the
        /// following files. The other files are still checked in, and the last error is returned.
        /// </summary>
        private string addRecursive(DirectoryInfo rootDir, LANLENORFunctions vss, string path, ref string comment,  int flags)
        {
            string result;
            string error = "";
            foreach (FileInfo f in rootDir.GetFiles())
            {
                // Project paths mirror the folder tree with forward slashes: file "a.cs" in
                // subfolder "lib" under "$/app" is checked in at "$/app/lib/a.cs".
                result = vss.CheckInItem(path + "/" + f.Name, f.FullName, ref comment, flags);
                if (!result.Equals(""))
                    error = result;
            }
            foreach (DirectoryInfo d in rootDir.GetDirectories())
            {
                result = addRecursive(d, vss, path + "/" + d.Name, ref comment, flags);
                if (!result.Equals(""))
                    error = result;
            }
            return error;
        }
    }
}
