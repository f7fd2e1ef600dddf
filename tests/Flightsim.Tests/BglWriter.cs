using System;
using System.Collections.Generic;
using System.IO;
using System.Text;

namespace Flightsim.Tests
{
	/// <summary>
	/// One record (or part of one) written little-endian, field by field, at the offsets the
	/// library's classes read.
	/// </summary>
	public class Rec
	{
		readonly MemoryStream ms = new MemoryStream();
		readonly BinaryWriter w;

		public Rec() { w = new BinaryWriter(ms); }

		/// <summary>A record with a WORD id and a DWORD size at +2, filled in by Done.</summary>
		public static Rec Id(int id) { return new Rec().I16(id).I32(0); }

		public Rec I8(int v) { w.Write((byte)v); return this; }
		public Rec I16(int v) { w.Write((short)v); return this; }
		public Rec I32(long v) { w.Write((uint)v); return this; }
		public Rec F(double v) { w.Write((float)v); return this; }
		public Rec B(byte[] v) { w.Write(v); return this; }
		public Rec Zero(int n) { return B(new byte[n]); }
		public Rec Lon(double d) { return I32((long)Math.Round((d + 180) * 805306368.0 / 360)); }
		public Rec Lat(double d) { return I32((long)Math.Round((90 - d) * 536870912.0 / 180)); }
		public Rec Alt(double m) { return I32((long)Math.Round(m * 1000)); }
		public Rec Pos(double lat, double lon) { return Lon(lon).Lat(lat); }
		/// <summary>Zero-terminated text padded to an even length.</summary>
		public Rec Text(string s) { B(Encoding.ASCII.GetBytes(s)); return Zero(s.Length % 2 == 0 ? 2 : 1); }
		/// <summary>Fixed-width text, zero-filled.</summary>
		public Rec Text(string s, int width) { B(Encoding.ASCII.GetBytes(s)); return Zero(width - s.Length); }

		/// <summary>Writes the total length as the DWORD at +2.</summary>
		public byte[] Done() { return Size(4); }
		/// <summary>Writes the total length as the WORD at +2 (scenery objects).</summary>
		public byte[] DoneShort() { return Size(2); }
		public byte[] Raw() { return ms.ToArray(); }

		byte[] Size(int width)
		{
			byte[] b = ms.ToArray();
			Array.Copy(BitConverter.GetBytes(b.Length), 0, b, 2, width);
			return b;
		}

		/// <summary>Base-38 ident; shifted idents sit five bits higher.</summary>
		public static uint Ident(string s, bool shifted)
		{
			uint r = 0;
			foreach (char c in s) r = r * 38 + (uint)(c <= '9' ? c - '0' + 2 : c - 'A' + 12);
			return shifted ? r << 5 : r;
		}

		/// <summary>Region in bits 0-10, airport ident in bits 11-31.</summary>
		public static long RegionAirport(string region, string airport)
		{
			return Ident(region, false) | ((long)Ident(airport, false) << 11);
		}
	}

	/// <summary>
	/// Writes a BGL file: the 56-byte header with both magic numbers, one 20-byte section entry
	/// per section, one 16-byte subsection entry per section, then the records.
	/// </summary>
	public class BglFile
	{
		readonly List<int> types = new List<int>();
		readonly List<byte[][]> records = new List<byte[][]>();
		readonly List<bool> indexed = new List<bool>();

		public int Magic = 0x19920201;
		public int? SectionCount;
		public byte[] Tail = new byte[0];

		public BglFile Section(int type, params byte[][] records) { return Add(type, false, records); }

		/// <summary>
		/// A boundary or geopol section as the library reads one: the section entry points at a
		/// 16-byte header and one (file offset, size) pair per record, and the records follow.
		/// </summary>
		public BglFile Indexed(int type, params byte[][] records) { return Add(type, true, records); }

		BglFile Add(int type, bool index, byte[][] recs)
		{
			types.Add(type);
			indexed.Add(index);
			records.Add(recs);
			return this;
		}

		byte[] Data(int i, int pos)
		{
			Rec r = new Rec();
			if (indexed[i])
			{
				int at = pos + 16 + 8 * records[i].Length;
				r.Zero(16);
				foreach (byte[] rec in records[i]) { r.I32(at).I32(rec.Length); at += rec.Length; }
			}
			foreach (byte[] rec in records[i]) r.B(rec);
			return r.Raw();
		}

		public byte[] ToArray()
		{
			int n = types.Count;
			Rec f = new Rec().I32(Magic).I32(0x38).I32(0).I32(0).I32(0x08051803).I32(SectionCount ?? n).Zero(32);
			int sub = 56 + 20 * n, pos = sub + 16 * n;
			List<byte[]> data = new List<byte[]>();
			List<int> at = new List<int>();
			for (int i = 0; i < n; i++) { at.Add(pos); data.Add(Data(i, pos)); pos += data[i].Length; }
			for (int i = 0; i < n; i++)
				f.I32(types[i]).I32(1).I32(1).I32(indexed[i] ? at[i] : sub + 16 * i).I32(indexed[i] ? 16 + 8 * records[i].Length : 16);
			for (int i = 0; i < n; i++) f.I32(i).I32(records[i].Length).I32(at[i]).I32(data[i].Length);
			foreach (byte[] d in data) f.B(d);
			return f.B(Tail).Raw();
		}

		public string Save(string path)
		{
			File.WriteAllBytes(path, ToArray());
			return path;
		}
	}
}
