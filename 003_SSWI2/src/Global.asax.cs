using System;
using System.ComponentModel;
using System.Web;
using System.Web.SessionState;
using SSWI2.RequestHandlers;
using SSWI2.Config;
using System.IO;
using System.Web.Security;
namespace SSWI2
{
	/// <summary>
	/// Summary description for Global.
	/// </summary>
	public class Global : System.Web.HttpApplication
	{
		FileSystemWatcher watcher=null;
		private System.ComponentModel.IContainer components = null;
		private static string AppPath = "";
		public Global()
		{
			InitializeComponent();
		}	
		
		protected void Application_Start(Object sender, EventArgs e)
		{
			AppPath = new DirectoryInfo(Server.MapPath("~/")).Parent.FullName;
			loadConfig();
			SharedFunctions._TempFolder = Server.MapPath("~/TempFiles");
			//Monitor for any changes to SSWIConfig.xml
			watcher = new FileSystemWatcher(new DirectoryInfo(Server.MapPath("~/")).Parent.FullName,"SSWIConfig.xml");
			watcher.IncludeSubdirectories=false;
			watcher.Changed+=new FileSystemEventHandler(watcher_Changed);
			watcher.EnableRaisingEvents=true;
		}

		private void loadConfig()
		{
			try
			{
				SSWIConfig conf = SSWIConfig.Load(AppPath+@"\SSWIConfig.xml");
				// One set replaces the old configuration, so no request finds none in between.
				this.Application["SSWIConfig"] = conf;
			}
			catch{}
		}
		protected void Session_Start(Object sender, EventArgs e)
		{

		}

		protected void Application_BeginRequest(Object sender, EventArgs e)
		{

		}

		protected void Application_EndRequest(Object sender, EventArgs e)
		{

		}

		protected void Application_AuthenticateRequest(Object sender, EventArgs e)
		{

		}

		protected void Application_Error(Object sender, EventArgs e)
		{

		}

		protected void Session_End(Object sender, EventArgs e)
		{

		}

		protected void Application_End(Object sender, EventArgs e)
		{
		}
		#region Web Form Designer generated code
		/// <summary>
		/// Required method for Designer support - do not modify
		/// the contents of this method with the code editor.
		/// </summary>
		private void InitializeComponent()
		{    
			this.components = new System.ComponentModel.Container();
		}
		#endregion

		private void watcher_Changed(object sender, FileSystemEventArgs e)
		{
			System.Threading.Thread.Sleep(2000);
			loadConfig();
		}
	}
}
