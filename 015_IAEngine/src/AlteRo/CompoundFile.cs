using System;
using System.Collections;
using System.IO;
using OpenMcdf;

namespace AlteRo
{
	/// <summary>
	/// Reads the streams of an OLE2 compound file (an .xls rendered by the report server) held in
	/// memory.
	/// </summary>
	internal class ReadCompoundFile
	{
		static readonly byte[] _signature = { 0xD0, 0xCF, 0x11, 0xE0, 0xA1, 0xB1, 0x1A, 0xE1 };
		private readonly byte[] _file;

		internal ReadCompoundFile(byte[] aFile)
		{
			_file = aFile;
		}

		/// <summary>
		/// True when the bytes start with the compound file signature.
		/// </summary>
		internal static bool IsOLE2Format(byte[] aFile)
		{
			if (aFile == null || aFile.Length < _signature.Length)
				return false;
			for (int i = 0; i < _signature.Length; i++)
				if (aFile[i] != _signature[i])
					return false;
			return true;
		}

		/// <summary>
		/// The names of the streams in the root storage.
		/// </summary>
		internal string[] GetPropertySetNames()
		{
			ArrayList names = new ArrayList();
			using (RootStorage root = RootStorage.Open(new MemoryStream(_file, false)))
				foreach (EntryInfo e in root.EnumerateEntries())
					if (e.Type == EntryType.Stream)
						names.Add(e.Name);
			return (string[])names.ToArray(typeof(string));
		}

		internal byte[] GetStream(string aName)
		{
			using (RootStorage root = RootStorage.Open(new MemoryStream(_file, false)))
			using (CfbStream s = root.OpenStream(aName))
			{
				MemoryStream m = new MemoryStream();
				s.CopyTo(m);
				return m.ToArray();
			}
		}
	}

	/// <summary>
	/// Writes a workbook stream as an OLE2 compound file (.xls) to a writer.
	/// </summary>
	internal class WriteCompoundFile
	{
		private readonly byte[] _workbook;
		private readonly int _length;
		private readonly BinaryWriter _to;

		internal WriteCompoundFile(byte[] aWorkbook, int aLength, BinaryWriter aWriter)
		{
			_workbook = aWorkbook;
			_length = aLength;
			_to = aWriter;
		}

		internal void write()
		{
			MemoryStream m = new MemoryStream();
			using (RootStorage root = RootStorage.Create(m, OpenMcdf.Version.V3, StorageModeFlags.LeaveOpen))
			using (CfbStream s = root.CreateStream("Workbook"))
				s.Write(_workbook, 0, _length);
			_to.Write(m.ToArray());
		}
	}
}
