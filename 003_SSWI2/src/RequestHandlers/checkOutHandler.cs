/*
 * Checks out VSS items into a per-user scratch folder and returns them zipped with per-file
 * metadata. Handle reads eight request values, then prepares and empties the scratch folder. It
 * builds a flag word and calls CheckOutItem once recursively or once per listed file. It then
 * lists the folder through addDirsRecursive, zips the files under their relative names, and asks
 * getFileData for a record per file, which caches the last project's working folder in the
 * instance fields. The scratch folder is cleared and the session logged out before each reply past
 * login.
 */
using System;
using SSWI2.Config;
using System.Xml;
using VssFunctions;
using System.IO;
using nsoftware.IPWorksZip;
using System.Web;
using System.Collections;

namespace SSWI2.RequestHandlers
{
    public class checkOutHandler : IRequestHandler
    {
        /// <summary>
        /// These hold getFileData's cache: the last project path queried and its working folder.
        /// Being instance fields, they keep their values across Handle calls if the handler object
        /// is reused.
        /// </summary>
        private string lastWorkingFolder = "";
        private string lastPath = "";
        public string Handle(XmlElement ele, SSWIConfig conf)
        {

            String returnMessage = "";

            // The GUID makes the archive name unique within the scratch folder.
            Guid guid = Guid.NewGuid();
            string zipFile = guid.ToString() + ".zip";
            
            
            //Connect to VSS
            LANLENORFunctions vss = LoginHandler.login(conf, ele);
            if (vss == null)
                return ResponseWriter.writeResponse("CHECKOUT", true, "Unable to login", "");

            // Get params from ele XMLElement
            string path = ele.SelectNodes("Value")[3].InnerText;
            string workingFolder = ele.SelectNodes("Value")[4].InnerText;
            Boolean recursive = Boolean.Parse(ele.SelectNodes("Value")[5].InnerText);
            Boolean makeCheckSubfolders = Boolean.Parse(ele.SelectNodes("Value")[6].InnerText);
            bool overwrite = Boolean.Parse(ele.SelectNodes("Value")[7].InnerText);
            Boolean isWindows = Boolean.Parse(ele.SelectNodes("Value")[8].InnerText);
            Boolean readOnly = Boolean.Parse(ele.SelectNodes("Value")[9].InnerText);
            int timeStamp = Int32.Parse(ele.SelectNodes("Value")[10].InnerText);

            string data = "";
            // The trailing backslash lets file names be appended directly, as the non-recursive
            // branches below do.
            string workingDirectory = SharedFunctions.createWorkingFolder(workingFolder, isWindows, LoginHandler.getUsername(conf, ele))+"\\";
            // A working folder that resolves outside the user's temp directory is refused before
            // anything there is cleared or written.
            if (!isUnderFolder(workingDirectory, SharedFunctions.getTempDirectory(LoginHandler.getUsername(conf, ele))))
            {
                LoginHandler.logout(vss);
                return ResponseWriter.writeResponse("CHECKOUT", true, "Invalid folder", "", "");
            }
            // The folder is emptied first so the archive holds only what this checkout writes.
            vss.clearFolder(workingDirectory, true);
            long ivssflags = SharedFunctions.IVSSFlags().FlagForceDirYes()+SharedFunctions.IVSSFlags().FlagGetLocalCopyYes();
            // timeStamp 0, 1 and 2 add the Mod, Now and Upd time flags; any other value adds none.
            if (timeStamp == 0)
            {
                ivssflags = ivssflags + SharedFunctions.IVSSFlags().FlagSetFileTimeMod();
            }
            if (timeStamp == 1)
            {
                ivssflags = ivssflags +SharedFunctions.IVSSFlags().FlagSetFileTimeNow();
            }
            if (timeStamp == 2)
            {
                ivssflags = ivssflags + SharedFunctions.IVSSFlags().FlagSetFileTimeUpd();
            }
            if (recursive)
            {
                if (makeCheckSubfolders)
                {
                    // With subfolders requested, the flag word is rebuilt from scratch as
                    // recursive on and forced directory off. This drops the earlier ForceDirYes
                    // and GetLocalCopyYes flags, so the time flag is added again.
                    ivssflags = SharedFunctions.IVSSFlags().FlagRecursiveYes() + SharedFunctions.IVSSFlags().FlagForceDirNo();
                    if (timeStamp == 0)
                    {
                        ivssflags = ivssflags + SharedFunctions.IVSSFlags().FlagSetFileTimeMod();
                    }
                    if (timeStamp == 1)
                    {
                        ivssflags = ivssflags + SharedFunctions.IVSSFlags().FlagSetFileTimeNow();
                    }
                    if (timeStamp == 2)
                    {
                        ivssflags = ivssflags + SharedFunctions.IVSSFlags().FlagSetFileTimeUpd();
                    }
                }
                // Recursive checkout targets the folder itself, and path stays the requested
                // project, which getFileData later joins with each relative file path.
                vss.CheckOutItem(path, workingDirectory, ref data, (int)ivssflags);
            }
            else
            {
                if (path.IndexOf(';') == -1)
                {
                    // For a single file, the target is the folder plus the item's last segment,
                    // and path is then cut to its parent for getFileData: "$/app/a.cs" checks out
                    // to the folder's a.cs and leaves path "$/app".
                    string workFile = workingDirectory + (path.Substring(path.LastIndexOf("/") + 1));
                    vss.CheckOutItem(path, workFile, ref data, (int)ivssflags);
                    path = path.Substring(0, path.LastIndexOf("/"));
                }
                else
                {
                    string tmpPath = "";
                    // For a semicolon list, each entry is checked out under its own last segment
                    // into the same folder, and afterwards path is the parent of the last entry.
                    for (int i = 0; i < path.Split(';').Length; i++)
                    {
                        tmpPath = path.Split(';')[i];
                        string workFile = workingDirectory + (tmpPath.Substring(tmpPath.LastIndexOf("/") + 1));
                        vss.CheckOutItem(tmpPath, workFile, ref data, (int)ivssflags);
                    }
                    path = tmpPath.Substring(0, tmpPath.LastIndexOf("/"));
                }
            }
            Zip zip = new Zip();
            string files = "";
            // addDirsRecursive joins names with "|" and "| ", so splitting on '|' gives entries
            // that may start with a space or be empty.
            ArrayList filePaths = new ArrayList(addDirsRecursive(new DirectoryInfo(workingDirectory)).Split('|'));
            ArrayList relativePaths = new ArrayList();
            foreach (string filePath in filePaths)
            {
                if (!filePath.Equals(""))
                {
                    if (files.Length != 0)
                    {
                        files += "| ";
                    }
                    files += filePath;
                    // relativePaths keeps the order of the zip's file list, so relativePaths[i]
                    // names zip entry i.
                    relativePaths.Add(filePath.Trim().Substring(workingDirectory.Length));
                }
            }
            zip.IncludeFiles(files);

            string data2 = "";
            // One record per file is joined with {SSWIDELIM}; getFileData returns an empty string
            // for rows not marked as files, and that still takes a slot in the join.
            foreach (string relativePath in relativePaths)
            {
                if (data2 != "")
                {
                    data2 += "{SSWIDELIM}";
                }
                data2 += getFileData(path, relativePath, vss, ele, conf, isWindows);
            }

            // When nothing was written, the reply carries "0" and no archive, after the folder is
            // cleared and the session logged out.
            if (zip.FileCount == 0)
            {
                returnMessage = ResponseWriter.writeResponse("CHECKOUT", false, "", "0", "");
                vss.clearFolder(workingDirectory, false);
                LoginHandler.logout(vss);
                return returnMessage;
            }
            for (int i = 0; i < zip.FileCount; i++)
            {
                // Each entry's stored name is its encoded relative path, so subfolder structure
                // survives in the archive.
                zip.FileCompressedName[i] = SharedFunctions.encodeFileName(relativePaths[i].ToString());

                // When readOnly is true, the ReadOnly bit is subtracted only from entries that
                // carry it, leaving other attribute bits as they were.
                if (readOnly && (zip.FileAttributes[i] & (int)FileAttributes.ReadOnly) != 0)
                {
                    zip.FileAttributes[i] -= (int)FileAttributes.ReadOnly;
                }
            }

            zip.ArchiveFile = workingDirectory + "\\" + zipFile;

            zip.Compress();

            // The archive is read into the reply payload before the folder holding it is cleared.
            string dataZip = SharedFunctions.getZipData(workingDirectory + "\\" + zipFile);

            returnMessage = ResponseWriter.writeResponse("CHECKOUT", false, "", dataZip, data2);
            vss.clearFolder(workingDirectory, false);
            LoginHandler.logout(vss);
            return returnMessage;
        }

        private string getFileData(string vsspath, string relItem, LANLENORFunctions vss, XmlElement ele, SSWIConfig conf, Boolean isWindows)
        {
            // vsspath is the project Handle settled on: "$/app" and "a.cs" give "$/app/a.cs".
            string path = vsspath + "/" + relItem;
            string[] itemData = null;
            string token = Guid.NewGuid().ToString();

            // Each call gets its own GUID-named scratch folder under the user's temp directory.
            vss.GetItemData(path, 0, false, ref itemData, (SharedFunctions.getTempDirectory(LoginHandler.getUsername(conf, ele)) + "\\" + token + "\\"));

            // Only data marked "1" in entry 1 yields a record; anything else returns an empty
            // string.
            if (itemData[1] == "1")
            {
                string itemPath = "";
                if (itemData[11].EndsWith("/"))
                {
                    itemPath = itemData[11] + itemData[0];
                }
                else
                {
                    itemPath = itemData[11] + "/" + itemData[0];
                }
                string user = itemData[6];
                string folder = "";
                
                folder = itemData[4];
                // A checkout folder inside that user's temp directory is mapped for display, and
                // the test requires a non-empty user.
                if (user != null && user.Length > 0 && folder.ToLower().StartsWith(SharedFunctions.getTempDirectory(user).ToLower()))
                {
                    folder = SharedFunctions.transformWorkingFolder(itemData[4], user);
                }

                string version = itemData[2];
                string shared = itemData[9];
                string name = itemData[0];
                string workFolder = "";
                // The working-folder lookup is skipped when the item's project equals the previous call's.
                if (lastPath.Equals(itemPath.Substring(0, itemPath.LastIndexOf("/"))))
                {
                    workFolder = lastWorkingFolder;
                }
                else
                {
                    // GetWorkingFolder fills workFolder by reference, and the project path and its
                    // result are then cached for the next call.
                    vss.GetWorkingFolder(itemPath.Substring(0, itemPath.LastIndexOf("/")), ref workFolder, false);
                    lastPath = itemPath.Substring(0, itemPath.LastIndexOf("/"));
                    lastWorkingFolder = workFolder;
                }
                // A working folder outside the requesting user's temp directory is dropped; the
                // prefix test ignores case.
                if (!workFolder.ToUpper().StartsWith(SharedFunctions.getTempDirectory(LoginHandler.getUsername(conf, ele)).ToUpper()))
                {
                    workFolder = "";
                }

                // The folder is kept and mapped only when the client's platform flag agrees with
                // isFolderWindows for it; a mismatch or an empty folder leaves WF empty.
                if (!workFolder.Equals("") && isWindows && SharedFunctions.isFolderWindows(workFolder, LoginHandler.getUsername(conf, ele)))
                {
                    workFolder = SharedFunctions.transformWorkingFolder(workFolder, LoginHandler.getUsername(conf, ele));
                }
                else if (!workFolder.Equals("") && !isWindows && !SharedFunctions.isFolderWindows(workFolder, LoginHandler.getUsername(conf, ele)))
                {
                    workFolder = SharedFunctions.transformWorkingFolder(workFolder, LoginHandler.getUsername(conf, ele));
                }
                else
                {
                    workFolder = "";
                }
                // Name, path, user and working folder are encoded inside the record and then the
                // whole record again; FOLDER, VERSION and SHARED are encoded once, and PINNED is
                // empty.
                name = HttpUtility.UrlEncode(name);
                itemPath = HttpUtility.UrlEncode(itemPath);
                user = HttpUtility.UrlEncode(user);
                workFolder = HttpUtility.UrlEncode(workFolder);
                return HttpUtility.UrlEncode("<NAME>" + name + "</NAME><PATH>" + itemPath + "</PATH><USER>" + user + "</USER><FOLDER>" + folder + "</FOLDER><VERSION>" + version + "</VERSION><SHARED>" + shared + "</SHARED><WF>"+workFolder+"</WF><PINNED></PINNED>");
            }
            return "";
        }

        private static bool isUnderFolder(string dir, string baseDir)
        {
            // Same containment test as in the other handlers: normalised paths, one trailing
            // separator, case ignored.
            string full = Path.GetFullPath(dir).TrimEnd('\\', '/') + Path.DirectorySeparatorChar;
            string root = Path.GetFullPath(baseDir).TrimEnd('\\', '/') + Path.DirectorySeparatorChar;
            return full.StartsWith(root, StringComparison.OrdinalIgnoreCase);
        }

        private string addDirsRecursive(DirectoryInfo currentDir)
        {

            string files = "";
            foreach (FileInfo f in currentDir.GetFiles())
            {
                // Files ending in .scc, matched case-insensitively, are written to the console and
                // left out of the list.
                if (f.Extension.ToLower().Equals(".scc"))
                {
                    Console.WriteLine(f.FullName);
                    continue;
                }
                if (files.Length != 0)
                {
                    files += "|";
                }
                files += f.FullName;
            }

            string tmpFiles;

            foreach (DirectoryInfo d in currentDir.GetDirectories())
            {
                tmpFiles = addDirsRecursive(d);
                // Sub-results are joined with "| " only when both sides are non-empty, so empty
                // subfolders add no separator: "a|b" plus "c" gives "a|b| c".
                if (files.Length != 0 && !tmpFiles.Equals(""))
                {
                    files += "| ";
                }
                files += tmpFiles;
            }
            return files;
        }
    }
}
