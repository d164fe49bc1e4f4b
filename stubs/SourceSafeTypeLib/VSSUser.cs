// Replacement for the SourceSafe automation library (SourceSafeTypeLib): SourceSafe can't be had
// here, so this small working stand-in holds the members that LANLENORFunctions calls.
using System;
using System.Runtime.InteropServices;

namespace SourceSafeTypeLib
{
	public class VSSUser : IVSSUser
	{
		private VSSDatabaseClass db;
		private UserRecord record;

		internal VSSUser(VSSDatabaseClass db, UserRecord record)
		{
			this.db = db;
			this.record = record;
		}

		public string Name
		{
			get { return record.Name; }
			set
			{
				UserRecord other = db.FindUser(value);
				if (other != null && other != record)
					throw new COMException("User \"" + value + "\" already exists");
				record.Name = value;
				db.Save();
			}
		}

		public string Password
		{
			set { record.Password = value ?? ""; db.Save(); }
		}

		public bool ReadOnly
		{
			get { return record.ReadOnly; }
			set { record.ReadOnly = value; db.Save(); }
		}

		public void Delete()
		{
			db.store.Users.Remove(record);
			db.Save();
		}

		/// <summary>The rights set on the project or the nearest one above it, else the default.</summary>
		public int get_ProjectRights(string Project)
		{
			for (string spec = Key(Project); ; spec = spec.Substring(0, Math.Max(2, spec.LastIndexOf('/'))))
			{
				if (record.Rights.ContainsKey(spec))
					return record.Rights[spec];
				if (spec == "$/")
					return db.store.DefaultProjectRights;
			}
		}

		public void set_ProjectRights(string Project, int Rights)
		{
			record.Rights[Key(Project)] = Rights;
			db.Save();
		}

		public void RemoveProjectRights(string Project)
		{
			record.Rights.Remove(Key(Project));
			db.Save();
		}

		/// <summary>"$/A/B" for "$/a/b/", "/A//B" and the like.</summary>
		private static string Key(string spec)
		{
			string[] parts = (spec.StartsWith("$") ? spec.Substring(1) : spec).Split(new char[] { '/' }, StringSplitOptions.RemoveEmptyEntries);
			return ("$/" + string.Join("/", parts)).ToUpperInvariant();
		}
	}
}
