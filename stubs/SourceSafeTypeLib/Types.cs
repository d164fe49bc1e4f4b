// Replacement for the SourceSafe automation library (SourceSafeTypeLib): SourceSafe can't be had
// here, so this small working stand-in holds the members that LANLENORFunctions calls.
using System;
using System.Collections;
using System.Collections.Generic;

namespace SourceSafeTypeLib
{
	public enum VSSItemType
	{
		VSSITEM_PROJECT = 0,
		VSSITEM_FILE = 1
	}

	public enum VSSFileStatus
	{
		VSSFILE_NOTCHECKEDOUT = 0
	}

	public interface IVSSItems : IEnumerable
	{
		int Count { get; }
	}

	internal class VSSItems : List<VSSItem>, IVSSItems
	{
	}

	public interface IVSSItem
	{
		bool Deleted { get; set; }
		void Destroy();
		bool get_IsDifferent(string Local);
	}

	public interface IVSSUser
	{
		void Delete();
	}

	/// <summary>One checkout of a file: who has it, where and since when.</summary>
	public class VSSCheckout
	{
		internal CheckoutRecord record;

		public string Username { get { return record.User; } }
		public DateTime Date { get { return record.Date; } }
		public int VersionNumber { get { return record.Version; } }
		public string Machine { get { return record.Machine; } }
		public string LocalSpec { get { return record.LocalSpec; } }
		public string Comment { get { return record.Comment; } }
	}

	/// <summary>One entry of an item's history.</summary>
	public class VSSVersion
	{
		internal VersionRecord record;
		internal VSSItem item;

		public string Action { get { return record.Action; } }
		public int VersionNumber { get { return record.Number; } }
		public string Username { get { return record.User; } }
		public DateTime Date { get { return record.Date; } }
		public string Comment { get { return record.Comment; } }
		public string Label { get { return record.Label; } }
		public string LabelComment { get { return record.LabelComment; } }
		/// <summary>The item as it stood at this version.</summary>
		public VSSItem VSSItem { get { return item; } }
	}
}
