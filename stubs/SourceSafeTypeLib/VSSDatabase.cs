// Replacement for the SourceSafe automation library (SourceSafeTypeLib): SourceSafe can't be had
// here, so this small working stand-in holds the members that LANLENORFunctions calls.
// A database is the folder of its srcsafe.ini: srcsafe.dat beside the ini holds the whole state,
// and data/ the contents of every file version. Open loads it; every change writes it back.
using System;
using System.Collections.Generic;
using System.IO;
using System.Runtime.InteropServices;
using System.Runtime.Serialization;

namespace SourceSafeTypeLib
{
	public interface VSSDatabase
	{
		void Open(string SrcSafeIni, string Username, string Password);
		string Username { get; }
		string DatabaseName { get; }
		string SrcSafeIni { get; }
		string CurrentProject { get; set; }
		bool ProjectRightsEnabled { get; set; }
		int DefaultProjectRights { get; set; }
		List<VSSUser> Users { get; }
		VSSUser AddUser(string User, string Password, bool ReadOnly);
		VSSUser get_User(string Name);
		VSSItem get_VSSItem(string Spec, bool Deleted);
	}

	public class VSSDatabaseClass : VSSDatabase
	{
		internal Store store;
		internal string folder;
		internal UserRecord user;
		private string ini;
		private string currentProject = "$/";

		public void Open(string SrcSafeIni, string Username, string Password)
		{
			ini = Path.GetFullPath(SrcSafeIni);
			if (!File.Exists(ini))
				throw new COMException("The SourceSafe database path " + SrcSafeIni + " does not exist.");
			folder = Path.GetDirectoryName(ini);
			if (File.Exists(DataFile))
			{
				using (FileStream stream = File.OpenRead(DataFile))
					store = (Store)new DataContractSerializer(typeof(Store)).ReadObject(stream);
			}
			else
			{
				// When srcsafe.dat is missing, this stub makes a new database beside the ini, with
				// a root project and the users Admin and Guest, both without a password.
				// SourceSafe itself opens only a database that already exists and fails otherwise.
				store = new Store();
				Node root = store.NewNode(0, "");
				root.Versions.Add(new VersionRecord { Number = 1, Action = "Created", User = "Admin", Date = DateTime.Now, Comment = "", Label = "", LabelComment = "" });
				store.Users.Add(new UserRecord { Name = "Admin", Password = "" });
				store.Users.Add(new UserRecord { Name = "Guest", Password = "" });
			}
			UserRecord found = FindUser(Username);
			if (found == null || found.Password != (Password ?? ""))
				throw new COMException("Invalid SourceSafe username or password");
			user = found;
		}

		private string DataFile { get { return Path.Combine(folder, "srcsafe.dat"); } }

		internal string ContentFile(int id) { return Path.Combine(Path.Combine(folder, "data"), id.ToString()); }

		internal void Save()
		{
			string temp = DataFile + ".tmp";
			using (FileStream stream = File.Create(temp))
				new DataContractSerializer(typeof(Store)).WriteObject(stream, store);
			if (File.Exists(DataFile)) File.Delete(DataFile);
			File.Move(temp, DataFile);
		}

		/// <summary>Keeps the bytes as a new content file and returns its number.</summary>
		internal int StoreContent(byte[] bytes)
		{
			int id = store.NextId++;
			Directory.CreateDirectory(Path.GetDirectoryName(ContentFile(id)));
			File.WriteAllBytes(ContentFile(id), bytes);
			return id;
		}

		internal UserRecord FindUser(string name)
		{
			return store.Users.Find(u => string.Equals(u.Name, name, StringComparison.OrdinalIgnoreCase));
		}

		public string Username { get { return user.Name; } }

		public string DatabaseName { get { return new DirectoryInfo(folder).Name; } }

		public string SrcSafeIni { get { return ini; } }

		public string CurrentProject
		{
			get { return currentProject; }
			set { currentProject = get_VSSItem(value, false).Spec; }
		}

		public bool ProjectRightsEnabled
		{
			get { return store.ProjectRightsEnabled; }
			set { store.ProjectRightsEnabled = value; Save(); }
		}

		public int DefaultProjectRights
		{
			get { return store.DefaultProjectRights; }
			set { store.DefaultProjectRights = value; Save(); }
		}

		public List<VSSUser> Users
		{
			get { return store.Users.ConvertAll(u => new VSSUser(this, u)); }
		}

		public VSSUser AddUser(string User, string Password, bool ReadOnly)
		{
			if (FindUser(User) != null)
				throw new COMException("User \"" + User + "\" already exists");
			UserRecord record = new UserRecord { Name = User, Password = Password ?? "", ReadOnly = ReadOnly };
			store.Users.Add(record);
			Save();
			return new VSSUser(this, record);
		}

		public VSSUser get_User(string Name)
		{
			UserRecord record = FindUser(Name);
			if (record == null)
				throw new COMException("User \"" + Name + "\" not found");
			return new VSSUser(this, record);
		}

		/// <summary>
		/// Finds "$/A/B/f.txt"; empty parts and a leading "$"
		/// are passed over. Deleted items are found only when Deleted is true, and a live item wins
		/// over a deleted one of its name.
		/// </summary>
		public VSSItem get_VSSItem(string Spec, bool Deleted)
		{
			VSSItem item = ItemFor(store.Nodes[0]);
			foreach (string part in (Spec.StartsWith("$") ? Spec.Substring(1) : Spec).Split('/'))
			{
				if (part == "") continue;
				Entry found = null;
				foreach (Entry entry in item.node.Children)
				{
					if (string.Equals(store.Get(entry.NodeId).Name, part, StringComparison.OrdinalIgnoreCase) && (found == null || found.Deleted))
						found = entry;
				}
				if (found == null || (found.Deleted && !Deleted))
					throw new COMException("File or project not found");
				item = new VSSItem(this, store.Get(found.NodeId), found, item);
			}
			return item;
		}

		/// <summary>The live item of a project node, reached through its parents.</summary>
		internal VSSItem ItemFor(Node project)
		{
			if (project.ParentId == 0)
				return new VSSItem(this, project, null, null);
			Node parent = store.Get(project.ParentId);
			return new VSSItem(this, project, parent.Children.Find(e => e.NodeId == project.Id), ItemFor(parent));
		}
	}

	[DataContract]
	internal class Store
	{
		[DataMember] public int NextId = 1;
		[DataMember] public long Stamp;
		[DataMember] public bool ProjectRightsEnabled;
		[DataMember] public int DefaultProjectRights = 15;
		[DataMember] public List<UserRecord> Users = new List<UserRecord>();
		[DataMember] public List<Node> Nodes = new List<Node>();

		public Node Get(int id) { return Nodes.Find(n => n.Id == id); }

		public Node NewNode(int type, string name)
		{
			Node node = new Node { Id = NextId++, Type = type, Name = name, Children = new List<Entry>(), Versions = new List<VersionRecord>(), Checkouts = new List<CheckoutRecord>() };
			Nodes.Add(node);
			return node;
		}
	}

	/// <summary>A project or a file; a shared file is one node that several projects hold.</summary>
	[DataContract]
	internal class Node
	{
		[DataMember] public int Id;
		[DataMember] public int Type;
		[DataMember] public string Name;
		[DataMember] public int ParentId;
		[DataMember] public bool Binary;
		[DataMember] public List<Entry> Children;
		[DataMember] public List<VersionRecord> Versions;
		[DataMember] public List<CheckoutRecord> Checkouts;
	}

	/// <summary>A project's hold on a child: deleted or not, and the version it is pinned at (0 none).</summary>
	[DataContract]
	internal class Entry
	{
		[DataMember] public int NodeId;
		[DataMember] public bool Deleted;
		[DataMember] public int Pin;
		[DataMember] public long Added;
	}

	[DataContract]
	internal class VersionRecord
	{
		[DataMember] public int Number;
		[DataMember] public long Stamp;
		[DataMember] public string Action;
		[DataMember] public string User;
		[DataMember] public DateTime Date;
		[DataMember] public string Comment;
		[DataMember] public string Label;
		[DataMember] public string LabelComment;
		[DataMember] public int Content;
		[DataMember] public DateTime Modified;

		public VersionRecord Copy() { return (VersionRecord)MemberwiseClone(); }
	}

	[DataContract]
	internal class CheckoutRecord
	{
		[DataMember] public string User;
		[DataMember] public string Machine;
		[DataMember] public DateTime Date;
		[DataMember] public string LocalSpec;
		[DataMember] public string Comment;
		[DataMember] public int Version;
	}

	[DataContract]
	internal class UserRecord
	{
		[DataMember] public string Name;
		[DataMember] public string Password;
		[DataMember] public bool ReadOnly;
		[DataMember] public Dictionary<string, int> Rights = new Dictionary<string, int>();
		[DataMember] public Dictionary<int, string> Folders = new Dictionary<int, string>();
	}
}
