/*
 * Fetches one item, one project, or a semicolon-separated list of projects from the repository
 * into a fresh per-request temp folder, zips what was fetched, and returns the zip data with one
 * metadata record per zipped file. Handle logs in and reads its arguments from Value 3 on. It then
 * builds a flag sum and picks a plain get, a get by version number or a get by label.
 * addDirsRecursive lists the fetched files, and getFileData looks up each file's repository
 * record. The temp folder is cleared and the session closed on both the empty and the normal path.
 * getFileData keeps the last working folder in instance fields, so calls on one handler instance
 * share that state.
 */
using System;
using System.Xml;
using System.Collections;
using System.IO;
using VssFunctions;
using SSWI2.Config;
using System.Web;

using nsoftware.IPWorksZip;

namespace SSWI2.RequestHandlers
{
    /// <summary>
    /// Summary description for GetLatestVersionHandler.
    /// </summary>
    public class GetLatestVersionHandler : IRequestHandler
    {
        public string Handle(XmlElement ele, SSWIConfig conf)
        {
            string responseString = "";

            //Create zip name for download
            string zipFileName = System.Guid.NewGuid().ToString()+".zip";

            //login to server
            LANLENORFunctions vss = LoginHandler.login(conf, ele);
            if (vss == null)
                return ResponseWriter.writeResponse("GETLATESTVERSION", true, "Unable to login", "");

            //setup inargs
            string vsspath = ele.SelectNodes("Value").Item(3).InnerText;
            // Values 4 to 8 must be "True" or "False" text, because Boolean.Parse throws
            // FormatException on anything else; Values 9 and 11 must be integers for Int32.Parse.
            bool isFile = System.Boolean.Parse(ele.SelectNodes("Value").Item(4).InnerText);
            bool recursive = System.Boolean.Parse(ele.SelectNodes("Value").Item(5).InnerText);
            bool convertLineEndings = System.Boolean.Parse(ele.SelectNodes("Value").Item(6).InnerText);
            bool isWindows = System.Boolean.Parse(ele.SelectNodes("Value").Item(7).InnerText);
            bool readOnlyAsAttribute = System.Boolean.Parse(ele.SelectNodes("Value").Item(8).InnerText);
            // dateFlag selects the file time flag below: 0, 1 and 2 each add one time flag, and
            // any other value adds none.
            int dateFlag = System.Int32.Parse(ele.SelectNodes("Value").Item(9).InnerText);
            string label = ele.SelectNodes("Value").Item(10).InnerText;
            int version = System.Int32.Parse(ele.SelectNodes("Value").Item(11).InnerText);

            //get the username
            string username = LoginHandler.getUsername(conf, ele);

            //generate temp dir
            string tempDir = SharedFunctions.getTempDirectoryWithToken(username, System.Guid.NewGuid().ToString()) + "\\";
            // Each request gets its own GUID-named subfolder under the user's temp directory, so
            // concurrent gets land in separate folders; the trailing backslash lets names be
            // appended directly.
            Directory.CreateDirectory(tempDir);

            // Flags are combined by addition, so each must be added at most once per sum; the base
            // set forces directories and asks for a local copy.
            long latestFlags = SharedFunctions.IVSSFlags().FlagForceDirYes() + SharedFunctions.IVSSFlags().FlagGetLocalCopyYes();

            if (dateFlag == 0)
            {
                latestFlags = latestFlags + SharedFunctions.IVSSFlags().FlagSetFileTimeMod();
            }

            if (dateFlag == 1)
            {
                latestFlags = latestFlags + SharedFunctions.IVSSFlags().FlagSetFileTimeNow();
            }

            if (dateFlag == 2)
            {
                latestFlags = latestFlags + SharedFunctions.IVSSFlags().FlagSetFileTimeUpd();
            }

            //perform get latedst
            if (isFile)	//if it is a regular file
            {
                // For a single file the local target is tempDir plus the last path segment, e.g.
                // "$/proj/a.c" gives tempDir + "a.c".
                string vssTempDir = tempDir + vsspath.Substring(vsspath.LastIndexOf("/") + 1);

                if (recursive)
                {
                    // With recursive set, the flag sum is rebuilt from scratch with recursion and
                    // force-dir-no, so the base force-dir-yes and local-copy flags no longer
                    // apply; the date flag is then re-added the same way as above.
                    latestFlags = SharedFunctions.IVSSFlags().FlagRecursiveYes() + SharedFunctions.IVSSFlags().FlagForceDirNo();
                    if (dateFlag == 0)
                    {
                        latestFlags = latestFlags + SharedFunctions.IVSSFlags().FlagSetFileTimeMod();
                    }

                    if (dateFlag == 1)
                    {
                        latestFlags = latestFlags + SharedFunctions.IVSSFlags().FlagSetFileTimeNow();
                    }

                    if (dateFlag == 2)
                    {
                        latestFlags = latestFlags + SharedFunctions.IVSSFlags().FlagSetFileTimeUpd();
                    }
                }
                // Selection order: an empty label with version 0 means latest; any positive
                // version wins over a label; otherwise the label is used, which includes a
                // negative version with an empty label.
                if (label.Equals("") && version==0)
                {
                    vss.GetItem(vsspath, ref vssTempDir, (int) latestFlags);
                }
                else if (version > 0)
                {
                    vss.GetVersionByVersionNumber(vsspath, version, vssTempDir, (int) latestFlags, recursive);
                }
                else
                {
                    vss.GetVersionByLabel(vsspath, label, vssTempDir, (int) latestFlags, recursive);
                }
                // vsspath is cut back to its parent, e.g. "$/proj/a.c" becomes "$/proj", so
                // getFileData can rebuild each repository path as parent + "/" + the file's path
                // relative to the temp folder.
                vsspath = vsspath.Substring(0, vsspath.LastIndexOf("/"));
            }
            else if (vsspath.IndexOf(';') == -1)	//else if its a dir and not multiple dirs
            {
                // A single project is fetched into a subfolder named after its last segment; the
                // versioned gets in this branch pass recursive as false whatever the request says.
                string vsspath2 = tempDir + vsspath.Substring(vsspath.LastIndexOf("/") + 1);

                if (label.Equals("")  && version==0)
                {
                    vss.GetItem(vsspath, ref vsspath2, (int) latestFlags);
                }
                else if (version > 0)
                {
                    vss.GetVersionByVersionNumber(vsspath, version, vsspath2, (int) latestFlags, false);
                }
                else
                {
                    vss.GetVersionByLabel(vsspath, label, vsspath2, (int) latestFlags, false);
                }
                vsspath = vsspath.Substring(0, vsspath.LastIndexOf("/"));
            }
            else //else its a list of dirs to get
            {
                string vsspath2 = "";
                for (int j = 0; j < vsspath.Split(';').Length; j++)
                {
                    vsspath2 = vsspath.Split(';')[j];
                    // Each semicolon-separated entry is fetched into its own subfolder, named
                    // after that entry's last segment.
                    string vssTempDir = tempDir + vsspath2.Substring(vsspath2.LastIndexOf("/") + 1);
                    if (label.Equals("")  && version==0)
                    {
                        vss.GetItem(vsspath2, ref vssTempDir, (int) latestFlags);
                    }
                    else if (version > 0)
                    {
                        vss.GetVersionByVersionNumber(vsspath2, version, vssTempDir, (int) latestFlags, false);
                    }
                    else
                    {
                        vss.GetVersionByLabel(vsspath2, label, vssTempDir, (int) latestFlags, false);
                    }
                }

                // After the loop, vsspath becomes the parent of the last entry in the list, and
                // getFileData uses it for every zipped file.
                vsspath = vsspath2.Substring(0, vsspath2.LastIndexOf("/"));
            }

            //zip get latest files
            Zip z = new Zip();
            string filesToZip = "";
            // addDirsRecursive joins paths with "|" or "| ", so entries may carry a leading space.
            // They are re-joined with "| " for IncludeFiles and trimmed before the temp-folder
            // prefix is cut off. Example: "C:\t\x\a.c| C:\t\x\sub\b.c" with tempDir "C:\t\x\"
            // gives zip paths "a.c" and "sub\b.c".
            string currDir = addDirsRecursive(new DirectoryInfo(tempDir));
            ArrayList files = new ArrayList(currDir.Split('|'));
            ArrayList zipPaths = new ArrayList();

            foreach (string file in files)
            {
                if (!file.Equals(""))
                {
                    if (filesToZip.Length != 0)
                    {
                        filesToZip += "| ";
                    }
                    filesToZip += file;

                    //trim and remove root path
                    zipPaths.Add(file.Trim().Substring(tempDir.Length));
                }
            }

            z.IncludeFiles(filesToZip);

            string returnString = "";

            // Records follow zipPaths order and are joined by "{SSWIDELIM}". A lookup that returns
            // "" adds nothing, and the delimiter is added only once returnString is non-empty.
            foreach (string itemPath in zipPaths)
            {
                if (returnString != "")
                {
                    returnString += "{SSWIDELIM}";
                }
                returnString += getFileData(vsspath, itemPath, vss, ele, conf, isWindows);
            }

            //write the zip file
            if (z.FileCount == 0)
            {
                // With nothing to zip, the reply carries "0" in place of zip data, and the temp
                // folder is cleared and the session closed before returning.
                responseString = ResponseWriter.writeResponse("GETLATESTVERSION", false, "", "0", "");
                vss.clearFolder(tempDir, false);
                LoginHandler.logout(vss);
                return responseString;
            }

            //set the zip's archive file atts.
            for (int i = 0; i < z.FileCount; i++)
            {
                //use the encoded relative path as the zip entry name
                z.FileCompressedName[i] = SharedFunctions.encodeFileName(zipPaths[i].ToString());

                //if the request says so, clear the RO att. of the zip entry
                if (readOnlyAsAttribute)
                {
                    // Entry i is matched to zipPaths[i] by position. FileAttributes.ReadOnly is 1,
                    // so when that bit is set, decrementing clears only that bit, e.g. 33
                    // (ReadOnly plus Archive) becomes 32.
                    if ((z.FileAttributes[i] & (int)FileAttributes.ReadOnly) != 0)
                    {
                        z.FileAttributes[i]--;
                    }
                }
            }

            // The archive is written inside the temp folder, so clearing that folder afterwards
            // removes it along with the fetched files.
            z.ArchiveFile = tempDir + "\\" + zipFileName;
            z.Compress();

            //read the bytes to shoot over http
            string zip = SharedFunctions.getZipData(tempDir + "\\" + zipFileName);
            //build response
            string[] outArgs = {zip, returnString};
            // The reply carries two arguments: zip data first, then the delimited metadata
            // records.
            responseString = ResponseWriter.writeResponse("GETLATESTVERSION", false, "", outArgs);

            //delete tempDir
            LoginHandler.logout(vss);
            vss.clearFolder(tempDir, false);
            return responseString;
        }

        /// <summary>
        /// lastPath and lastWorkingFolder cache the working folder of the parent project looked up
        /// most recently in getFileData. Consecutive files with the same parent skip a
        /// GetWorkingFolder call. Because these are instance fields, the cache lasts as long as the
        /// handler instance.
        /// </summary>
        string lastWorkingFolder = "";
        string lastPath = "";

        private string getFileData(string vsspath, string relItem, LANLENORFunctions vss, XmlElement ele, SSWIConfig conf, bool isWindows)
        {
            // Example: vsspath "$/proj" and relItem "a.c" give "$/proj/a.c".
            string itempath = vsspath + "/" + relItem;

            string[] itemData = null;
	
            string tempWorkingDir = System.Guid.NewGuid().ToString();
            vss.GetItemData(itempath, 0, false, ref itemData, SharedFunctions.getTempDirectory(LoginHandler.getUsername(conf, ele)) + "\\"+ tempWorkingDir + "\\");
		
            // Column 1 equal to "1" marks a file; only files produce a record, and every other
            // item returns "".
            if (itemData[1] == "1") //if its a file
            {
                string name = "";
                // The full path joins column 11 and column 0, adding "/" only when it is missing:
                // "$/" + "a.c" gives "$/a.c", and "$/p" + "a.c" gives "$/p/a.c".
                if (itemData[11].EndsWith("/"))
                {
                    name= itemData[11] + itemData[0];
                }
                else
                {
                    name= itemData[11] + "/" + itemData[0];
                }
			
                string chkInUser = itemData[6];
                string tempWorkingFolder = "";
                // FOLDER is filled only when column 6 names a user and column 4 lies under that
                // user's temp directory, compared case-insensitively; otherwise it stays empty.
                if (chkInUser != null && chkInUser.Length > 0 && itemData[4] != null && itemData[4].ToLower().StartsWith(SharedFunctions.getTempDirectory(chkInUser).ToLower()))
                {
                    tempWorkingFolder = SharedFunctions.transformWorkingFolder(itemData[4], chkInUser);
                }
                string version = itemData[2];
                string shared = itemData[9];
                string itemName = itemData[0];
			
                //get the working folder
                string wf = "";
                // A cache hit occurs when this file's parent path equals the parent seen on the
                // previous call.
                if (lastPath.Equals(name.Substring(0, name.LastIndexOf("/"))))
                {
                    wf = lastWorkingFolder;
                }
                else
                {
                    vss.GetWorkingFolder( name.Substring(0, name.LastIndexOf("/")), ref wf, false);
                    lastPath = name.Substring(0, name.LastIndexOf("/"));
                    lastWorkingFolder = wf;
                }
	
                // A working folder outside the requesting user's temp directory is dropped. One
                // inside it is transformed only when its Windows-ness, per isFolderWindows,
                // matches the request's isWindows flag, and is dropped otherwise.
                if (!wf.ToUpper().StartsWith(SharedFunctions.getTempDirectory(LoginHandler.getUsername(conf, ele)).ToUpper()))
                {
                    wf = "";
                }
                else
                {
                    if (!wf.Equals("") && isWindows && SharedFunctions.isFolderWindows(wf, LoginHandler.getUsername(conf, ele)))
                    {
                        wf = SharedFunctions.transformWorkingFolder(wf, LoginHandler.getUsername(conf, ele));
                    }
                    else if (!wf.Equals("") && !isWindows && !SharedFunctions.isFolderWindows(wf, LoginHandler.getUsername(conf, ele)))
                    {
                        wf = SharedFunctions.transformWorkingFolder(wf, LoginHandler.getUsername(conf, ele));
                    }
                    else
                    {
                        wf = "";
                    }
                }
			
                //url encode stuff
                itemName = HttpUtility.UrlEncode(itemName);
                // Name, path, user and working folder are encoded one by one, then the whole
                // tagged fragment is encoded again so it travels as a single token.
                name = HttpUtility.UrlEncode(name);
                chkInUser = HttpUtility.UrlEncode(chkInUser);
                wf = HttpUtility.UrlEncode(wf);
			
                return HttpUtility.UrlEncode("<NAME>" + itemName + "</NAME><PATH>" + name + "</PATH><USER>" +chkInUser + "</USER><FOLDER>" + tempWorkingFolder + "</FOLDER><VERSION>"+version+"</VERSION><SHARED>" + shared + "</SHARED><WF>" + wf + "</WF><PINNED></PINNED>");
            }

            return "";
        }

        private string addDirsRecursive(DirectoryInfo currentDir)
        {
            string retStr="";
            // Files with a ".scc" extension in any case are printed to the console and left out of
            // the list.
            foreach(FileInfo file in currentDir.GetFiles())
            {
                if(file.Extension.ToLower().Equals(".scc"))
                {
                    Console.WriteLine(file.FullName);
                }
                else
                {
                    if(retStr.Length!=0)
                    {
                        retStr += "|";
                    }
                    retStr += file.FullName;
                }
            }

            // Files come first, then each subdirectory's list, depth-first. "| " is inserted only
            // when both sides are non-empty, so empty folders add nothing, and a folder with no
            // files returns "".
            foreach(DirectoryInfo dir in currentDir.GetDirectories())
            {
                string tmp = addDirsRecursive(dir);
                if( retStr.Length != 0 && !tmp.Equals(""))
                {
                    retStr += "| ";
                }

                retStr += tmp;
            }

            return retStr;
        }
    }
}
