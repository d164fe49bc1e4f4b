/*
 * Reads and writes the server's configuration as one XML document. Load builds an SSWIConfig from
 * the License attributes and from the Repository and User elements under the SSWIConfig root. Save
 * writes the same fields back in the shape Load reads. The licence fields pass through as
 * unchecked strings, and the public lists can be changed between a Load and a Save.
 */
using System;
using System.Collections.Generic;
using System.Xml;

namespace SSWI2.Config
{
	/// <summary>
	/// The server's configuration, kept in SSWIConfig.xml beside the web folder: the licence, the
	/// SourceSafe databases the API serves and the users it accepts.
	/// </summary>
	public class SSWIConfig
	{
		/// <summary>
		/// Load fills both lists in document order and keeps duplicates; Save writes them back in
		/// list order.
		/// </summary>
		public List<SSWIRepository> _repositories = new List<SSWIRepository>();
		public List<SSWIUser> _users = new List<SSWIUser>();
		/// <summary>
		/// Each licence field starts as "" and stays so when Load finds no License element. A
		/// missing attribute also reads as "", since GetAttribute returns an empty string for it.
		/// </summary>
		private string licensedTo = "";
		private string licenseEmail = "";
		private string licenseType = "";
		private string licenseExpires = "";
		private string licenseUsers = "";

		public string getLicenedTo() { return licensedTo; }
		public string getLicenseEmail() { return licenseEmail; }
		public string getLicenseType() { return licenseType; }
		/// <summary>Day/month/year, as the installer writes it.</summary>
		public string getLicenseExpries() { return licenseExpires; }
		public string getLicenseUsers() { return licenseUsers; }

		public void setLicensedTo(string value) { licensedTo = value; }
		public void setLicenseEmail(string value) { licenseEmail = value; }
		public void setLicenseType(string value) { licenseType = value; }
		public void setLicenseExpires(string value) { licenseExpires = value; }
		public void setLicenseUsers(string value) { licenseUsers = value; }

		public static SSWIConfig Load(string path)
		{
			XmlDocument doc = new XmlDocument();
			// With no resolver, loading fetches no external resource that the document refers to,
			// such as a DTD.
			doc.XmlResolver = null;
			// A missing file or malformed XML throws here, and the exception goes to the caller.
			doc.Load(path);
			SSWIConfig config = new SSWIConfig();
			XmlElement license = (XmlElement)doc.SelectSingleNode("/SSWIConfig/License");
			if (license != null)
			{
				config.licensedTo = license.GetAttribute("licensedTo");
				config.licenseEmail = license.GetAttribute("email");
				config.licenseType = license.GetAttribute("type");
				config.licenseExpires = license.GetAttribute("expires");
				config.licenseUsers = license.GetAttribute("users");
			}
			foreach (XmlElement repository in doc.SelectNodes("/SSWIConfig/Repositories/Repository"))
				config._repositories.Add(new SSWIRepository(repository.GetAttribute("path"), repository.GetAttribute("name")));
			foreach (XmlElement user in doc.SelectNodes("/SSWIConfig/Users/User"))
				config._users.Add(new SSWIUser(user.GetAttribute("name")));
			return config;
		}

		public void Save(string path)
		{
			XmlDocument doc = new XmlDocument();
			// Save builds a new document instead of editing the loaded one, so anything in the
			// file that Load does not read is dropped when the path is written over.
			XmlElement root = (XmlElement)doc.AppendChild(doc.CreateElement("SSWIConfig"));
			// The License element is written even when every field is "", and Load reads that back
			// as the same empty strings.
			XmlElement license = (XmlElement)root.AppendChild(doc.CreateElement("License"));
			license.SetAttribute("licensedTo", licensedTo);
			license.SetAttribute("email", licenseEmail);
			license.SetAttribute("type", licenseType);
			license.SetAttribute("expires", licenseExpires);
			license.SetAttribute("users", licenseUsers);
			XmlElement repositories = (XmlElement)root.AppendChild(doc.CreateElement("Repositories"));
			foreach (SSWIRepository repository in _repositories)
			{
				XmlElement element = (XmlElement)repositories.AppendChild(doc.CreateElement("Repository"));
				element.SetAttribute("name", repository._name);
				element.SetAttribute("path", repository._path);
			}
			XmlElement users = (XmlElement)root.AppendChild(doc.CreateElement("Users"));
			foreach (SSWIUser user in _users)
				((XmlElement)users.AppendChild(doc.CreateElement("User"))).SetAttribute("name", user._name);
			doc.Save(path);
		}
	}

	/// <summary>A SourceSafe database the API serves: its srcsafe.ini path and the name clients use.</summary>
	public class SSWIRepository
	{
		public string _path;
		public string _name;

		public SSWIRepository(string path, string name)
		{
			_path = path;
			_name = name;
		}
	}

	/// <summary>A user the API accepts.</summary>
	public class SSWIUser
	{
		public string _name;

		public SSWIUser(string name)
		{
			_name = name;
		}
	}
}
