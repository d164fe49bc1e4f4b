// Replacement for nsoftware.IPWorksZip.Zip, a commercial zip component that no registry serves:
// a small working stand-in on System.IO.Compression with the members that the web API calls.
using System;
using System.Collections.Generic;
using System.IO;
using System.IO.Compression;

namespace nsoftware.IPWorksZip
{
	public class Zip
	{
		private byte[] zipData;
		private List<string> decompressedNames = new List<string>();
		private List<string> compressedNames = new List<string>();
		private List<int> attributes = new List<int>();

		public Zip()
		{
			FileDecompressedName = new FileList<string>(decompressedNames);
			FileCompressedName = new FileList<string>(compressedNames);
			FileAttributes = new FileList<int>(attributes);
		}

		/// <summary>The folder ExtractAll writes into.</summary>
		public string ExtractToPath { get; set; }

		/// <summary>The zip file Compress writes.</summary>
		public string ArchiveFile { get; set; }

		public int FileCount { get { return decompressedNames.Count; } }

		/// <summary>Where each entry is read from (Compress) or written to under ExtractToPath (ExtractAll).</summary>
		public FileList<string> FileDecompressedName { get; private set; }

		/// <summary>Each entry's name in the archive.</summary>
		public FileList<string> FileCompressedName { get; private set; }

		/// <summary>Each entry's file attributes; bit 1 is read-only.</summary>
		public FileList<int> FileAttributes { get; private set; }

		/// <summary>Takes an archive to read from memory.</summary>
		public void SetZipData(byte[] data, int offset, int length)
		{
			zipData = new byte[length];
			Array.Copy(data, offset, zipData, 0, length);
		}

		/// <summary>Lists the entries of the archive given to SetZipData.</summary>
		public void Scan()
		{
			Clear();
			using (ZipArchive archive = new ZipArchive(new MemoryStream(zipData), ZipArchiveMode.Read))
			{
				foreach (ZipArchiveEntry entry in archive.Entries)
				{
					decompressedNames.Add(entry.FullName);
					compressedNames.Add(entry.FullName);
					attributes.Add(entry.ExternalAttributes & 0xFF);
				}
			}
		}

		/// <summary>Writes each entry to ExtractToPath joined with its decompressed name.</summary>
		public void ExtractAll()
		{
			using (ZipArchive archive = new ZipArchive(new MemoryStream(zipData), ZipArchiveMode.Read))
			{
				for (int i = 0; i < archive.Entries.Count; i++)
				{
					string path = Path.Combine(ExtractToPath, decompressedNames[i]);
					if (decompressedNames[i].EndsWith("/") || decompressedNames[i].EndsWith("\\"))
					{
						Directory.CreateDirectory(path);
						continue;
					}
					Directory.CreateDirectory(Path.GetDirectoryName(Path.GetFullPath(path)));
					using (Stream source = archive.Entries[i].Open())
					using (FileStream target = File.Create(path))
						source.CopyTo(target);
				}
			}
		}

		/// <summary>Lists files to compress: full paths separated by "|", spaces around them trimmed.</summary>
		public void IncludeFiles(string files)
		{
			Clear();
			foreach (string file in files.Split('|'))
			{
				string path = file.Trim();
				if (path == "") continue;
				decompressedNames.Add(path);
				compressedNames.Add(Path.GetFileName(path));
				attributes.Add((int)File.GetAttributes(path));
			}
		}

		/// <summary>Writes the included files to ArchiveFile under their compressed names.</summary>
		public void Compress()
		{
			using (ZipArchive archive = new ZipArchive(File.Create(ArchiveFile), ZipArchiveMode.Create))
			{
				for (int i = 0; i < FileCount; i++)
				{
					ZipArchiveEntry entry = archive.CreateEntry(compressedNames[i]);
					entry.ExternalAttributes = attributes[i] & 0xFF;
					using (Stream target = entry.Open())
					using (FileStream source = File.OpenRead(decompressedNames[i]))
						source.CopyTo(target);
				}
			}
		}

		private void Clear()
		{
			decompressedNames.Clear();
			compressedNames.Clear();
			attributes.Clear();
		}
	}

	/// <summary>One value for each file of the archive, by index.</summary>
	public class FileList<T>
	{
		private List<T> values;

		internal FileList(List<T> values)
		{
			this.values = values;
		}

		public T this[int index]
		{
			get { return values[index]; }
			set { values[index] = value; }
		}
	}
}
