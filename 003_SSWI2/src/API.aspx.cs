/*
 * Serves as the single XML endpoint: it reads an XML request from the SSWIRequest parameter,
 * checks the license, then hands the request element to an IRequestHandler chosen by its Action
 * text, and writes that handler's returned string after an XML declaration. CONNECTIONTEST and
 * GETREPOSITORYLIST are answered before any user check. Every other action, under an EVALUATION or
 * ASPXSOURCECODE license, first needs the username to be a registered user. Handler exceptions and
 * parse failures are turned into error responses instead of escaping. The configuration comes from
 * application state, where Global stores it at start-up and replaces it when SSWIConfig.xml
 * changes.
 */
using System;
using System.ComponentModel;
using System.Web;
using System.Web.SessionState;
using System.Web.UI;
using System.Web.UI.WebControls;
using System.Web.UI.HtmlControls;
using System.Xml;
using SSWI2.Config;
using SSWI2.RequestHandlers;

namespace SSWI2
{
	/// <summary>
	/// Summary description for API.
	/// </summary>
	public class API : System.Web.UI.Page
	{
		private System.ComponentModel.IContainer components;
		
		#region Web Form Designer generated code
		override protected void OnInit(EventArgs e)
		{
			//
			// CODEGEN: This call is required by the ASP.NET Web Form Designer.
			//
			InitializeComponent();
			base.OnInit(e);
		}
		
		/// <summary>
		/// Required method for Designer support - do not modify
		/// the contents of this method with the code editor.
		/// </summary>
		private void InitializeComponent()
        {    

        }
		#endregion

		
		/// <summary>
		/// URL-decodes the text of each Value child of the SSWIRequest root, in document order. The
		/// whole document was already decoded once before parsing, so a client can encode a Value's
		/// text a second time to carry characters that would otherwise break the XML. If the root
		/// has another name, the XPath matches nothing and no Value is touched.
		/// </summary>
		private void prepDoc(ref XmlDocument xml)
		{
			foreach(XmlElement ele in xml.SelectNodes("/SSWIRequest"))
			{
				for(int i=0;i<ele.SelectNodes("Value").Count;i++)
					ele.SelectNodes("Value")[i].InnerText = Server.UrlDecode(ele.SelectNodes("Value")[i].InnerText);
			}

		}

		

		/// <summary>
		/// Render this control to the output parameter specified.
		/// </summary>
		/// <param name="writer"> The HTML writer to write out to </param>
		protected override void Render(HtmlTextWriter writer)
		{
			// Request.Params covers the query string, form, cookies and server variables.
			// Server.Transfer(path) ends this page's execution, so a request without the parameter
			// gets the NoAPI page instead of an XML response.
			if(Request.Params["SSWIRequest"]==null)
			{
				Server.Transfer("NoAPI.aspx");
			}
			// This declaration is written before any check, so every XML response, including
			// license errors, starts with it.
			writer.WriteLine("<?xml version=\"1.0\" encoding=\"utf-8\" ?>");
			// This is the instance Global.loadConfig stored. Handlers receive it as it is.
			SSWIConfig conf = (SSWIConfig)this.Application["SSWIConfig"];
			#region LicenseCheck
			// These two license states end the request before the request is even parsed. For
			// every other license type, processing goes on.
			if(SharedFunctions.getLicenseType()==SharedFunctions.LicType.NONE)
			{
				writer.WriteLine( ResponseWriter.writeResponse( "LICENSEEXCEPTION", true, "No Valid License Found", new string[] { "" } ) );
				return;
			}
			if(SharedFunctions.getLicenseType()==SharedFunctions.LicType.EVALUATIONEXPIRED)
			{
				writer.WriteLine( ResponseWriter.writeResponse( "LICENSEEXCEPTION", true, "Your SSWI Evaluation license has expired.", new string[] { "" } ) );
				return;
			}
			#endregion

			// An empty parameter skips parsing entirely, so the reply is just the XML declaration.
			if(Request.Params["SSWIRequest"] != null && Request.Params["SSWIRequest"].Length!=0)
			{
				XmlDocument requestXml = new XmlDocument();
				// With no resolver, LoadXml fetches no external DTD or entity referenced by the
				// request.
				requestXml.XmlResolver = null;
				try
				{
					
					// Parse errors here jump straight to the outer catch and become a
					// PARSEPREQUEST response.
					requestXml.LoadXml(Server.UrlDecode(Request.Params["SSWIRequest"]));
					prepDoc(ref requestXml);
					// The path only matches a root element named SSWIRequest. A document with
					// another root name produces no output after the declaration.
					foreach(XmlElement ele in requestXml.SelectNodes("/SSWIRequest"))
					{
						try
						{
							// A missing Action element makes SelectSingleNode return null, and the
							// resulting exception surfaces through the inner catch as an
							// INTERNALERRO response. Matching is case-insensitive because the text
							// is upper-cased.
							switch(ele.SelectSingleNode("Action").InnerText.ToUpper())
							{
								case "CONNECTIONTEST":
								{
									IRequestHandler reqH = new ConnectionTest();
									writer.WriteLine( reqH.Handle( ele, conf ) );
									return;
								}
								case "GETREPOSITORYLIST":
								{
									IRequestHandler reqH = new RepositoryList();
									writer.WriteLine( reqH.Handle( ele, conf ) );
									return;
								}
							}
							// The username is obtained through LoginHandler from the configuration
							// and the request. An unregistered name stops the request here, before
							// any action in the second switch runs.
							if(SharedFunctions.getLicenseType()==SharedFunctions.LicType.EVALUATION || SharedFunctions.getLicenseType()==SharedFunctions.LicType.ASPXSOURCECODE)
							{
								if(SharedFunctions.isUserValid(LoginHandler.getUsername(conf, ele))==false)
								{
									writer.WriteLine( ResponseWriter.writeResponse( "INVALIDUSER", true, "The username you specified is not a registered SSWI user.", new string[] { "" } ) );
									return;
								}
							}
							// Each action gets a new handler instance. Its returned string is
							// written as the whole response body, and no other action follows.
							switch( ele.SelectSingleNode("Action").InnerText.ToUpper())
							{
								case "LOGIN":
								{
									IRequestHandler reqH = new LoginHandler();
									writer.WriteLine( reqH.Handle( ele, conf ) );
								}
									break;
								case "GETPROJECTTREE":
								{
									IRequestHandler reqH = new ProjectTreeHandler();
									writer.WriteLine( reqH.Handle( ele, conf ) );
								}
									break;
								case "GETPROJECTFILES":
								{
									IRequestHandler reqH = new ProjectFileHandler();
									writer.WriteLine( reqH.Handle( ele, conf ) );
								}
									break;
								case "GETROOTFOLDER":
								{
									IRequestHandler reqH = new ProjectInfoHandler();
									writer.WriteLine( reqH.Handle( ele, conf ) );
								}
									break;
								case "SETWORKINGFOLDER":
								{
									IRequestHandler reqH = new SetWorkingFolderHandler();
									writer.WriteLine( reqH.Handle( ele, conf ) );
								}
									break;
								case "GETEXCLUSIONPATHS":
								{
									IRequestHandler reqH = new ExclusionPathHandler();
									writer.WriteLine( reqH.Handle( ele, conf ) );
								}
									break;
								case "GETUSERPERMISSIONS":
								{
									IRequestHandler reqH = new UserPermissionHandler();
									writer.WriteLine( reqH.Handle( ele, conf ) );
								}
									break;
								case "UPLOADZIP":
								{
									IRequestHandler reqH = new ZipUploadHandler();
									writer.WriteLine( reqH.Handle( ele, conf ) );
								}
									break;
								case "ADDFILES":
								{
									IRequestHandler reqH = new AddFilesHandler();
									writer.WriteLine( reqH.Handle( ele, conf ) );
								}
									break;
								case "CREATEPROJECT":
								{
									IRequestHandler reqH = new CreateProjectHandler();
									writer.WriteLine( reqH.Handle( ele, conf ) );
								}
									break;
								case "ADDLABEL":
								{
									IRequestHandler reqH = new LabelHandler();
									writer.WriteLine( reqH.Handle( ele, conf ) );
								}
									break;
								case "GETLATESTVERSION":
								{
									IRequestHandler reqH = new GetLatestVersionHandler();
									writer.WriteLine( reqH.Handle( ele, conf ) );
								}
									break;
								case "GETWORKINGFOLDER":
								{
									IRequestHandler reqH = new GetWorkingFolderHandler();
									writer.WriteLine( reqH.Handle( ele, conf ) );
								}
									break;
								case "CHANGEPASSWORD":
								{
									IRequestHandler reqH = new changePasswordHandler();
									writer.WriteLine( reqH.Handle( ele, conf ) );
								}
									break;
								case "CHECKOUT":
								{
									IRequestHandler reqH = new checkOutHandler();
									writer.WriteLine( reqH.Handle( ele, conf ) );
								}
									break;
								case "GETCHECKEDOUTLIST":
								{
									IRequestHandler reqH = new CheckedOutListHandler();
									writer.WriteLine( reqH.Handle( ele, conf ) );
								}
									break;
								case "CHECKINFILES":
								{
									IRequestHandler reqH = new checkInHandler();
									writer.WriteLine( reqH.Handle( ele, conf ) );
								}
									break;
								case "UNDOCHECKOUT":
								{
									IRequestHandler reqH = new UndoCheckOutHandler();
									writer.WriteLine( reqH.Handle( ele, conf ) );
								}
									break;
								case "DELETE":
								{
									IRequestHandler reqH = new DeleteRequestHanlder();
									writer.WriteLine( reqH.Handle( ele, conf ) );
								}
									break;
								case "RENAME":
								{
									IRequestHandler reqH = new RenameRequestHanlder();
									writer.WriteLine( reqH.Handle( ele, conf ) );
								}
									break;
								case "PROJECTPROPERTIESDATA":
								{
									IRequestHandler reqH = new ProjectPropertiesHandler();
									writer.WriteLine( reqH.Handle( ele, conf ) );
								}
									break;
								case "RECOVERITEM":
								{
									IRequestHandler reqH = new RecoverRequestHanlder();
									writer.WriteLine( reqH.Handle( ele, conf ) );
								}
									break;
								case "FILEPROPERTIESDATA":
								{
									IRequestHandler reqH = new FilePropertiesHandler();
									writer.WriteLine( reqH.Handle( ele, conf ) );
								}
									break;
								case "SETFILETYPE":
								{
									IRequestHandler reqH = new SetFileTypeHanlder();
									writer.WriteLine( reqH.Handle( ele, conf ) );
								}
									break;
								case "PROJECTHISTORY":
								{
									IRequestHandler reqH = new ProjectHistoryHandler();
									writer.WriteLine( reqH.Handle( ele, conf ) );
								}
									break;
								case "FILEHISTORY":
								{
									IRequestHandler reqH = new FileHistoryHandler();
									writer.WriteLine( reqH.Handle( ele, conf ) );
								}
									break;
								case "PINFILE":
								{
									IRequestHandler reqH = new PinFileRequestHanlder();
									writer.WriteLine( reqH.Handle( ele, conf ) );
								}
									break;
								case "UNPINFILE":
								{
									IRequestHandler reqH = new UnPinFileRequestHanlder();
									writer.WriteLine( reqH.Handle( ele, conf ) );
								}
									break;
								case "VIEWITEM":
								{
									IRequestHandler reqH = new ViewFileHandler();
									writer.WriteLine( reqH.Handle( ele, conf ) );
								}
									break;
								default:
									// Unknown actions are echoed back upper-cased inside the error
									// message.
									writer.WriteLine( ResponseWriter.writeResponse( "NOSUCHACTION", true, String.Format("This SSWI Server does not support the action : {0}",ele.SelectSingleNode("Action").InnerText.ToUpper()), new string[] { "" } ) );
									break;
							}
						}
						catch(Exception ex)
						{
							// Any exception a handler throws, including a bad Value index or a
							// failed parse of a Value, ends up here. The full exception text is
							// sent as the message.
							writer.WriteLine( ResponseWriter.writeResponse( "INTERNALERRO", true, ex.ToString(), new string[] { "" } ) );
						}
					}
				}
				catch(XmlException ex)
				{
					// Only XmlException is caught at this level. Other exceptions raised while
					// decoding or parsing propagate out of Render.
					writer.WriteLine( ResponseWriter.writeResponse( "PARSEPREQUEST", true, ex.ToString(), new string[] { "" } ) );
				}
			}
		}
	}
}
