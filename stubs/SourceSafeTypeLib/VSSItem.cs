// Replacement for the SourceSafe automation library (SourceSafeTypeLib): SourceSafe can't be had
// here, so this small working stand-in holds the members that LANLENORFunctions calls.
using System;
using System.Collections.Generic;
using System.IO;
using System.Linq;
using System.Runtime.InteropServices;

namespace SourceSafeTypeLib
{
	/// <summary>
	/// A project or file as reached through a project (its Parent). A live item shows the latest
	/// version, or the version it is pinned at there; one from get_Version shows the item as it
	/// stood at that change (asOf), its children too.
	/// </summary>
	public class VSSItem : IVSSItem
	{
		const int RecursiveYes = 8192, KeepCheckedOutYes = 131072, GetLocalCopyNo = 134217728;
		const int FileTypeBinary = 2097152, FileTypeText = 3145728, SetFileTime = 12, SetFileTimeMod = 8, SetFileTimeUpd = 12;

		private VSSDatabaseClass db;
		internal Node node;
		private Entry entry;
		private VSSItem parent;
		private long asOf = long.MaxValue;

		internal VSSItem(VSSDatabaseClass db, Node node, Entry entry, VSSItem parent)
		{
			this.db = db;
			this.node = node;
			this.entry = entry;
			this.parent = parent;
		}

		private VSSItem At(long stamp)
		{
			return new VSSItem(db, node, entry, parent) { asOf = stamp };
		}

		/// <summary>The history entry this item shows: the latest at asOf, or the pinned one.</summary>
		private VersionRecord Current
		{
			get
			{
				int pin = (asOf == long.MaxValue && entry != null) ? entry.Pin : 0;
				return node.Versions.Last(v => v.Stamp <= asOf && (pin == 0 || v.Number <= pin));
			}
		}

		public string Name
		{
			get { return node.Name; }
			set
			{
				if (parent == null)
					throw new COMException("The root project can't be renamed");
				parent.RefuseTaken(value);
				string old = node.Name;
				node.Name = value;
				parent.Record("Renamed " + old + " to " + value, "");
			}
		}

		public string Spec
		{
			get
			{
				if (parent == null) return "$/";
				return parent.parent == null ? "$/" + Name : parent.Spec + "/" + Name;
			}
		}

		public int Type { get { return node.Type; } }

		public VSSItem Parent { get { return parent; } }

		public int VersionNumber { get { return Current.Number; } }

		public bool Deleted
		{
			get { return entry != null && entry.Deleted; }
			set
			{
				if (entry == null)
					throw new COMException("The root project can't be deleted");
				entry.Deleted = value;
				parent.Record((value ? "Deleted " : "Recovered ") + Name, "");
			}
		}

		public void Destroy()
		{
			if (entry == null)
				throw new COMException("The root project can't be destroyed");
			parent.node.Children.Remove(entry);
			if (!db.store.Nodes.Any(n => n.Children.Any(e => e.NodeId == node.Id)))
				Forget(node);
			parent.Record("Destroyed " + Name, "");
		}

		private void Forget(Node gone)
		{
			db.store.Nodes.Remove(gone);
			foreach (VersionRecord version in gone.Versions)
				if (version.Content != 0) File.Delete(db.ContentFile(version.Content));
			foreach (Entry child in gone.Children)
				Forget(db.store.Get(child.NodeId));
		}

		public bool Binary
		{
			get { return node.Binary; }
			set { node.Binary = value; db.Save(); }
		}

		/// <summary>The working folder the current user set for a project; for a file, its project's joined with its name.</summary>
		public string LocalSpec
		{
			get
			{
				if (node.Type == 1)
					return parent.LocalSpec == "" ? "" : Path.Combine(parent.LocalSpec, Name);
				string folder;
				return db.user.Folders.TryGetValue(node.Id, out folder) ? folder : "";
			}
			set { db.user.Folders[node.Id] = value; db.Save(); }
		}

		public IVSSItems get_Items(bool IncludeDeleted)
		{
			VSSItems items = new VSSItems();
			foreach (Entry child in node.Children)
			{
				if ((IncludeDeleted || !child.Deleted) && child.Added <= asOf)
				{
					VSSItem item = new VSSItem(db, db.store.Get(child.NodeId), child, this);
					items.Add(asOf == long.MaxValue ? item : item.At(asOf));
				}
			}
			return items;
		}

		/// <summary>The whole history up to this item's point, newest first.</summary>
		public List<VSSVersion> get_Versions(int Flags)
		{
			List<VSSVersion> versions = new List<VSSVersion>();
			foreach (VersionRecord record in node.Versions)
				if (record.Stamp <= asOf)
					versions.Insert(0, new VSSVersion { record = record, item = At(record.Stamp) });
			return versions;
		}

		/// <summary>A version number (0 for the latest) or a label, set on this item or on a project above it.</summary>
		public VSSItem get_Version(object Version)
		{
			string label = Version as string;
			if (label == null)
			{
				int number = Convert.ToInt32(Version);
				if (number == 0)
					return At(long.MaxValue - 1);
				VersionRecord record = node.Versions.Find(v => v.Number == number);
				if (record == null)
					throw new COMException("Version not found");
				return At(record.Stamp);
			}
			for (VSSItem holder = this; holder != null; holder = holder.parent)
			{
				VersionRecord record = holder.node.Versions.FindLast(v => string.Equals(v.Label, label, StringComparison.OrdinalIgnoreCase));
				if (record != null)
					return At(record.Stamp);
			}
			throw new COMException("Version not found");
		}

		/// <summary>0 not checked out, 1 by another user, 2 by the current user.</summary>
		public int IsCheckedOut
		{
			get
			{
				if (node.Checkouts.Count == 0) return 0;
				return MyCheckout == null ? 1 : 2;
			}
		}

		private CheckoutRecord MyCheckout
		{
			get { return node.Checkouts.Find(c => string.Equals(c.User, db.user.Name, StringComparison.OrdinalIgnoreCase)); }
		}

		public List<VSSCheckout> Checkouts
		{
			get { return node.Checkouts.ConvertAll(c => new VSSCheckout { record = c }); }
		}

		/// <summary>This item as it stands in each project that holds it.</summary>
		public IVSSItems Links
		{
			get
			{
				VSSItems links = new VSSItems();
				foreach (Node project in db.store.Nodes)
					foreach (Entry held in project.Children)
						if (held.NodeId == node.Id && !held.Deleted)
							links.Add(new VSSItem(db, node, held, db.ItemFor(project)));
				return links;
			}
		}

		public bool get_IsDifferent(string Local)
		{
			return !File.ReadAllBytes(Local).SequenceEqual(Content);
		}

		private byte[] Content { get { return File.ReadAllBytes(db.ContentFile(Current.Content)); } }

		public VSSItem NewSubproject(string Name, string Comment)
		{
			Node project = NewChild(0, Name);
			project.ParentId = node.Id;
			return Created(project, Comment, 0, DateTime.MinValue);
		}

		public VSSItem Add(string Local, string Comment, int Flags)
		{
			byte[] bytes = File.ReadAllBytes(Local);
			Node file = NewChild(1, Path.GetFileName(Path.GetFullPath(Local)));
			if ((Flags & FileTypeText) == FileTypeBinary) file.Binary = true;
			else if ((Flags & FileTypeText) != FileTypeText) file.Binary = Array.IndexOf(bytes, (byte)0) >= 0;
			return Created(file, Comment, db.StoreContent(bytes), File.GetLastWriteTimeUtc(Local));
		}

		private Node NewChild(int type, string name)
		{
			if (node.Type != 0)
				throw new COMException(Spec + " is not a project");
			RefuseTaken(name);
			return db.store.NewNode(type, name);
		}

		private VSSItem Created(Node child, string comment, int content, DateTime modified)
		{
			Entry held = new Entry { NodeId = child.Id, Added = ++db.store.Stamp };
			node.Children.Add(held);
			VSSItem item = new VSSItem(db, child, held, this);
			item.Record("Created", comment, content, modified);
			Record("Added " + child.Name, comment);
			return item;
		}

		/// <summary>Throws when a live child of this project already has the name.</summary>
		private void RefuseTaken(string name)
		{
			if (node.Children.Exists(e => !e.Deleted && string.Equals(db.store.Get(e.NodeId).Name, name, StringComparison.OrdinalIgnoreCase)))
				throw new COMException("An item with the name " + name + " already exists");
		}

		/// <summary>Adds a history entry with the next version number and saves the database.</summary>
		private void Record(string action, string comment, string label = "", string labelComment = "")
		{
			VersionRecord last = node.Versions.LastOrDefault();
			Record(action, comment, last == null ? 0 : last.Content, last == null ? DateTime.MinValue : last.Modified, label, labelComment);
		}

		private void Record(string action, string comment, int content, DateTime modified, string label = "", string labelComment = "")
		{
			VersionRecord record = new VersionRecord
			{
				Number = node.Versions.Count == 0 ? 1 : node.Versions.Last().Number + 1,
				Stamp = ++db.store.Stamp,
				Action = action,
				User = db.user.Name,
				Date = DateTime.Now,
				Comment = comment ?? "",
				Label = label ?? "",
				LabelComment = labelComment ?? "",
				Content = content,
				Modified = modified
			};
			node.Versions.Add(record);
			db.Save();
		}

		public void Checkout(string Comment, string Local, int Flags)
		{
			if (string.IsNullOrEmpty(Local)) Local = LocalSpec;
			if (node.Type == 0)
			{
				foreach (VSSItem child in Children(Flags))
					if (child.Type == 0 || child.IsCheckedOut == 0)
						child.Checkout(Comment, Path.Combine(Local, child.Name), Flags);
				return;
			}
			if (node.Checkouts.Count > 0)
				throw new COMException(MyCheckout != null ? "You currently have " + Name + " checked out" : Name + " is checked out by another user");
			if ((Flags & GetLocalCopyNo) == 0)
				Write(Local, Flags);
			node.Checkouts.Add(new CheckoutRecord { User = db.user.Name, Machine = Environment.MachineName, Date = DateTime.Now, LocalSpec = Local, Comment = Comment ?? "", Version = VersionNumber });
			db.Save();
		}

		public void Checkin(string Comment, string Local, int Flags)
		{
			if (node.Type == 0)
			{
				if (string.IsNullOrEmpty(Local)) Local = LocalSpec;
				foreach (VSSItem child in Children(Flags))
					if (child.Type == 0 || child.IsCheckedOut == 2)
						child.Checkin(Comment, Path.Combine(Local, child.Name), Flags);
				return;
			}
			CheckoutRecord mine = MyCheckout;
			if (mine == null)
				throw new COMException(Name + " is not checked out to you");
			if (string.IsNullOrEmpty(Local)) Local = mine.LocalSpec;
			byte[] bytes = File.ReadAllBytes(Local);
			if ((Flags & KeepCheckedOutYes) == 0)
				node.Checkouts.Remove(mine);
			Record("Checked in " + parent.Spec, Comment, db.StoreContent(bytes), File.GetLastWriteTimeUtc(Local));
		}

		public void UndoCheckout(string Local, int Flags)
		{
			if (node.Type == 0)
			{
				foreach (VSSItem child in Children(Flags))
					if (child.Type == 0 || child.IsCheckedOut == 2)
						child.UndoCheckout(string.IsNullOrEmpty(Local) ? "" : Path.Combine(Local, child.Name), Flags);
				return;
			}
			CheckoutRecord mine = MyCheckout;
			if (mine == null)
				throw new COMException(Name + " is not checked out to you");
			node.Checkouts.Remove(mine);
			db.Save();
			if (!string.IsNullOrEmpty(Local))
				At(long.MaxValue - 1).Write(Local, Flags);
		}

		public void Get(ref string Local, int Flags)
		{
			if (string.IsNullOrEmpty(Local)) Local = LocalSpec;
			if (node.Type == 1)
			{
				Write(Local, Flags);
				return;
			}
			Directory.CreateDirectory(Local);
			foreach (VSSItem child in Children(Flags))
			{
				string local = Path.Combine(Local, child.Name);
				child.Get(ref local, Flags);
			}
		}

		/// <summary>A project's live children: its files, and its subprojects with RecursiveYes.</summary>
		private IEnumerable<VSSItem> Children(int flags)
		{
			return get_Items(false).Cast<VSSItem>().Where(c => c.Type == 1 || (flags & RecursiveYes) != 0);
		}

		/// <summary>Writes this version's content to the local file, stamped as the flags ask.</summary>
		private void Write(string local, int flags)
		{
			Directory.CreateDirectory(Path.GetDirectoryName(Path.GetFullPath(local)));
			File.WriteAllBytes(local, Content);
			if ((flags & SetFileTime) == SetFileTimeMod && Current.Modified != DateTime.MinValue)
				File.SetLastWriteTimeUtc(local, Current.Modified);
			else if ((flags & SetFileTime) == SetFileTimeUpd)
				File.SetLastWriteTime(local, Current.Date);
		}

		public void Label(string Label, string Comment)
		{
			Record("Labeled", "", Label, Comment);
		}

		/// <summary>
		/// This stub moves files as well as projects, while SourceSafe's own Move takes only a
		/// project.
		/// </summary>
		public void Move(VSSItem Project)
		{
			VSSItem from = parent;
			for (VSSItem above = Project; above != null; above = above.parent)
				if (above.node.Id == node.Id)
					throw new COMException("A project can't be moved into itself");
			Project.RefuseTaken(Name);
			from.node.Children.Remove(entry);
			Project.node.Children.Add(entry);
			node.ParentId = Project.node.Id;
			parent = Project;
			from.Record("Moved " + Name + " to " + Project.Spec, "");
			Project.Record("Moved " + Name + " from " + from.Spec, "");
		}

		/// <summary>
		/// Shares the item into this project; a version of a file that already stands here pins
		/// it at that version, and its latest version unpins it. The item itself is refused there.
		/// </summary>
		public void Share(VSSItem Item, string Comment, int Flags)
		{
			Entry held = node.Children.Find(e => e.NodeId == Item.node.Id && !e.Deleted);
			if (held == null || Item.asOf == long.MaxValue)
			{
				RefuseTaken(Item.Name);
				node.Children.Add(new Entry { NodeId = Item.node.Id, Added = ++db.store.Stamp });
				Record("Shared " + Item.Name, Comment);
				return;
			}
			int latest = Item.node.Versions.Last().Number;
			held.Pin = Item.VersionNumber == latest ? 0 : Item.VersionNumber;
			Record((held.Pin == 0 ? "Unpinned " : "Pinned ") + Item.Name, Comment);
		}

		/// <summary>This project's copy of a shared file goes its own way, with its history.</summary>
		public void Branch(string Comment, int Flags)
		{
			Node copy = db.store.NewNode(node.Type, node.Name);
			copy.Binary = node.Binary;
			foreach (VersionRecord record in node.Versions)
			{
				VersionRecord kept = record.Copy();
				kept.Content = db.StoreContent(File.ReadAllBytes(db.ContentFile(record.Content)));
				copy.Versions.Add(kept);
			}
			entry.NodeId = copy.Id;
			entry.Pin = 0;
			node = copy;
			Record("Branched", Comment);
		}
	}
}
