/*
 * Resolves repositories and credentials from the request's Value elements and opens repository
 * sessions. Values 0, 1 and 2 hold the repository name, user name and password, which is why the
 * other handlers read their own arguments from index 3 on. Handle only checks the credentials and
 * closes at once. login returns an open session, which the caller must pass to logout.
 */
using System;
using System.Xml;
using VssFunctions;
using SSWI2.Config;


namespace SSWI2.RequestHandlers
{
    /// <summary>
    /// Summary description for LoginHandler.
    /// </summary>
    public class LoginHandler : IRequestHandler
    {
        public string Handle(XmlElement ele, SSWIConfig conf)
        {
            //For the login handler the argument list is fixed, 
            //the first element is the repository name, followed
            //by the username and the password.

            SSWIRepository repository = null;

            //checks the nbr of args to see if its conistent
            if (ele.SelectNodes("Value").Count != 3 )
            {
                // A LOGIN request must carry exactly three Values; any other count is rejected
                // before the repository lookup.
                return ResponseWriter.writeResponse("LOGIN", true, "Incorrent number of input args", "");
            }

            repository = getRepository(conf, ele);

            //if the repository couldnt be found return an error
            if(repository == null)
            {
                return ResponseWriter.writeResponse("LOGIN", true, "Unable to find repository", "");
            }

            string username = getUsername(conf,ele);
            string password = getPassword(conf,ele);
            LANLENORFunctions vss = new VssFunctions.LANLENORFunctions();
            // OpenDB returns "" on success. The session is closed and disposed whatever the
            // result, so this only verifies the credentials. A failure reply carries "FAILED"
            // followed by the error text.
            string errors = vss.OpenDB(username,password,repository._path);
            vss.CloseDB();
            vss.disposeObject();

            if(errors == "")
            {
                return ResponseWriter.writeResponse("LOGIN", false, "", "OK");
            }
            else
            {
                return ResponseWriter.writeResponse("LOGIN", true, errors, new string[] {"FAILED", errors});
            }
        }

        public static LANLENORFunctions login(SSWIConfig conf, XmlElement ele)
        {
            SSWIRepository repository = null;

            repository = getRepository(conf, ele);
            if(repository == null)
            {
                return null;
            }

            string username = getUsername(conf,ele);
            string password = getPassword(conf,ele);
            LANLENORFunctions vss = new VssFunctions.LANLENORFunctions();
            // On failure the object is closed and disposed and null is returned; each handler
            // shown checks for null and replies "Unable to login".
            string errors = vss.OpenDB(username,password,repository._path);

            if(errors == "")
            {
                return vss;
            }
            else
            {
                vss.CloseDB();
                vss.disposeObject();
                vss = null;
                return null;
            }
        }

        public static void logout(LANLENORFunctions vss)
        {
            vss.CloseDB();
            vss.disposeObject();
            vss = null;
        }

        public static SSWIRepository getRepository(SSWIConfig conf,XmlElement ele)
        {
            SSWIRepository repository = null;
            // Value 0 is matched against configured names case-insensitively; the first match
            // wins, and null means no name matched.
            foreach(SSWIRepository rep in conf._repositories)
            {
                if(ele.SelectNodes("Value").Item(0).InnerText.ToUpper() == rep._name.ToUpper())
                {
                    repository = rep;
                    break;
                }
            }

            return repository;
        }

        public static string getUsername(SSWIConfig conf, XmlElement ele)
        {
            return ele.SelectNodes("Value").Item(1).InnerText;
        }

        public static string getPassword(SSWIConfig conf, XmlElement ele)
        {
            return ele.SelectNodes("Value").Item(2).InnerText;
        }
    }
}
