/*
 * Builds the XML reply string shared by the request handlers: an SSWIResponse element holding the
 * escaped action, one VALUE element per value, then the error flag and the error message.
 */
using System;
using System.Security;

namespace SSWI2.RequestHandlers
{
    public class ResponseWriter
    {
        public static string writeResponse(string Action, bool isError, string errorMessage, params string[] values)
        {
            string retVal = "<SSWIResponse>";
            retVal += "<ACTION>" + SecurityElement.Escape(Action) + "</ACTION>";
            foreach (string val in values)
            {
                retVal += "<VALUE>" + SecurityElement.Escape(val) + "</VALUE>";
            }
            // bool.ToString writes the flag as "True" or "False", capitalised.
            retVal += "<ISERROR>" + isError.ToString() + "</ISERROR>";
            retVal += "<ERRORMSG>" + SecurityElement.Escape(errorMessage) + "</ERRORMSG>";
            retVal += "</SSWIResponse>";
            return retVal;
        }
    }
}
