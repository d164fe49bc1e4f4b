/*
 * Lists the files under a VSS project that are checked out to the requesting user.
 * getFilesRecursive fetches the children of one project and keeps file rows whose user column
 * matches the login name case-insensitively. It descends into child projects when the request asks
 * for subfolders, and appends an encoded record per match to the list passed by reference. Handle
 * joins those records with {SSWIDELIM} and logs out after building the reply.
 */
using System;
using SSWI2.Config;
using System.Xml;
using VssFunctions;
using System.Collections;
using System.Web;

namespace SSWI2.RequestHandlers
{
    public class CheckedOutListHandler : IRequestHandler
    {
        public string Handle(XmlElement ele, SSWIConfig conf)
        {
            string msg = "";
            ArrayList files = new ArrayList();
            //Connect to VSS
            LANLENORFunctions vss = LoginHandler.login(conf, ele);
            if (vss == null)
                return ResponseWriter.writeResponse("GETCHECKEDOUTLIST", true, "Unable to login", "");

            // Get params from ele XMLElement
            string path = ele.SelectNodes("Value")[3].InnerText;
            // Boolean.Parse accepts only "true" or "false" in any case, with surrounding
            // whitespace allowed; other text throws FormatException.
            bool checkSubfolders = Boolean.Parse(ele.SelectNodes("Value")[4].InnerText);

            //Call API
             getFilesRecursive(vss, path, ele, conf,checkSubfolders, ref files);

            string fs = "";
            // Records are joined with no trailing delimiter: two records give "r1{SSWIDELIM}r2",
            // and no records give an empty payload.
            foreach (string file in files)
            {
                if (!fs.Equals(""))
                {
                    fs += "{SSWIDELIM}";
                }
                fs += file;
            }

            msg = ResponseWriter.writeResponse("GETCHECKEDOUTLIST", false, "", fs);
           
            
            LoginHandler.logout(vss);
            return msg;
        }

        private void getFilesRecursive(LANLENORFunctions vss, string currentNode, XmlElement ele, SSWIConfig conf, Boolean recursive, ref ArrayList files)
        {
            string[,] children = null;
            // A fresh GUID per call gives each GetChildren call its own scratch folder under the
            // user's temp directory.
            string token = Guid.NewGuid().ToString();

            
            vss.GetChildren(currentNode, false, out children, false, (SharedFunctions.getTempDirectory(LoginHandler.getUsername(conf,ele)) + "\\" + token +"\\"), true, true);

            // GetUpperBound(0) is the last row index, so the loop covers every row.
            for (int i = 0; i <= children.GetUpperBound(0); i++)
            {
                // Rows with "1" in column 1 are handled as files; any other row is treated as a
                // project in the else branch.
                if (children[i, 1] == "1")
                {
                    if (children[i, 6] != null && children[i,6].ToLower().Equals(LoginHandler.getUsername(conf,ele).ToLower()))
                    {
                        string path = "";
                        // Column 11 and the name are joined by exactly one slash, so "$/a/" or
                        // "$/a" with "f.cs" both give "$/a/f.cs".
                        if (children[i, 11].EndsWith("/"))
                        {
                            path = children[i, 11] + children[i, 0];
                        }
                        else
                        {
                            path = children[i, 11] + "/" + children[i, 0];
                        }
                        string user = children[i, 6];
                        string folder = "";
                        folder = children[i, 4];
                        // A folder inside the user's temp directory is mapped by
                        // transformWorkingFolder before it is reported; other folders pass through
                        // unchanged.
                        if (user != null && user.Length > 0 && folder.ToLower().StartsWith(SharedFunctions.getTempDirectory(user).ToLower()))
                        {
                            folder = SharedFunctions.transformWorkingFolder(children[i, 4], user);
                        }
                        
                        string v = children[i, 2];
                        string shared = children[i, 9];
                         string name = children[i, 0];
                         name = HttpUtility.UrlEncode(name);
                        path = HttpUtility.UrlEncode(path);
                        user = HttpUtility.UrlEncode(user);
                        // Name, path and user are URL-encoded inside the record and then the whole
                        // record is encoded again, while folder, version and shared are encoded
                        // once; WF and PINNED are sent empty.
                        files.Add(HttpUtility.UrlEncode("<NAME>"+name+"</NAME><PATH>"+path+"</PATH><USER>"+user+"</USER><FOLDER>"+folder+"</FOLDER><VERSION>"+v+"</VERSION><SHARED>"+shared+"</SHARED><WF></WF><PINNED></PINNED>"));
                    }
                }
                else
                {
                    if (recursive)
                    {
                        // The child project's path is formed with the same one-slash join before
                        // recursing.
                        getFilesRecursive(vss, (children[i, 11].EndsWith("/") ? children[i, 11] : children[i, 11] + "/") + children[i, 0], ele, conf, recursive, ref files);
                    }
                }
            }
        }

    }
}
