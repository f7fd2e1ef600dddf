/*
 * Decodes a record that holds many taxiway signs and turns each one into a TaxiwaySign item. The
 * header gives the record id, the size, a reference position and an image complexity. The layout
 * then depends on the id: id 5 has the sign count at offset 28 and signs from offset 32, while
 * other ids store an instance GUID at 28, the count at 44, and signs from 48. Every sign shares
 * the collection's reference position and complexity. Code writes no element of its own and only
 * joins the output of its items.
 */
using System;
using WelnoVex.Flightsim.Common;
using WelnoVex.Flightsim.Scenery;
using WelnoVex.Flightsim.Enumerations;
using WelnoVex.Flightsim.Types;

namespace WelnoVex.Flightsim.Scenery.SceneryObject.AirportRecord
{
	public class TaxiSignCollection : SceneryBase
	{
		ImageComplexity complexity;
		int signCount;

		#region Constructor
		public TaxiSignCollection(string objectName, byte[] rawdata, int offset, SceneryBase parent) : base()
		{
			this.parent = parent;
			this.offset = offset;
			constructor(objectName);
			if (rawdata.Length > 1) Decompile(rawdata);
		}

		void constructor(string objectName)
		{
			type = SceneryObjectType.TaxiwaySigns;
			if (objectName != string.Empty) name = objectName;
			else name= type.ToString();
			compiler = WelnoVex.Flightsim.Scenery.SceneryFile.FSCompiler.BGLComp;
		}

		#endregion

		
		#region Compiler
		/// <summary>
		/// No wrapper element is written, so the signs appear in the output as siblings.
		/// </summary>
		public override string Code(FSVersion compileVersion, WelnoVex.Flightsim.Scenery.SceneryFile.FileType fileType)
		{
			XmlCode code = new XmlCode();
			// just add the items
			foreach(SceneryBase item in items)
				code.Include(item.Code(compileVersion, fileType));
			return code.Output;
		}
		#endregion

		#region Draw
		public override ObjectDraw Draw()
		{
			throw new Exception("The method or operation is not implemented.");
		}

		#endregion

		#region Decompiler
		public override void Decompile(byte[] rawdata)
		{
			base.Decompile (rawdata);
            bglID = BitConverter.ToInt16(rawdata, 0);
            recordSize = BitConverter.ToInt16(rawdata, 2);
			longitude.Bgl = BitConverter.ToInt32(rawdata, 4);
			latitude.Bgl = BitConverter.ToInt32(rawdata, 8);
			complexity = (ImageComplexity) BitConverter.ToInt16(rawdata, 24);

			// addOffset is given the field name, byte position and DataType for each layout.
			switch (bglID)
			{
				case 5:
					signCount = BitConverter.ToInt32(rawdata, 28);
					addOffset("signCount", 28, DataType.DWord);
					break;
                default:
					signCount = BitConverter.ToInt32(rawdata, 44);
                    addOffset("instanceId", 28, DataType.Guid);
                    addOffset("signCount", 44, DataType.DWord);
					break;
			}
            int row = bglID == 5 ? 32 : 48;
			// The loop stops at the declared record size or at the end of the buffer, whichever
			// comes first. It does not use signCount as its limit.
			int end = Math.Min(recordSize, rawdata.Length);
			// Each sign is a 12-byte header followed by a zero-terminated label.
			while (row < end - 1 && row + 12 < rawdata.Length)
			{
                int pointer = row + 12;
                int labelLength = 0;
                // The label is scanned up to its zero byte, or up to the end of the buffer if no
                // zero byte appears.
                while (pointer + labelLength < rawdata.Length && rawdata[pointer + labelLength] != 0)
					labelLength++;
				// The label plus its padding always has an even length. A one-character label gets
				// 1 byte of padding, for 14 bytes in all, and a two-character label gets 2, for 16
				// bytes.
				int padding = (labelLength % 2 != 0) ? 1 : 2;
				// A label that would run past the buffer stops decoding without adding that sign.
				if (pointer + labelLength + padding > rawdata.Length)
					break;
				// The label bytes are converted to hex text with BitConverter.ToString and then
				// passed to ConvertBitString.
				string label = FSConvert.ConvertBitString(BitConverter.ToString(rawdata, pointer, labelLength  ), false);
				// The sign's offset is absolute: the collection's offset plus the sign's row.
				TaxiwaySign sign = new TaxiwaySign("", WelnoVex.Flightsim.Common.ByteArray.Empty, this.offset + row, this);
				sign.signDecompile(ByteArray.Get(rawdata, row, 12), latitude, longitude, label);
                sign.RecordSize = 12 + labelLength;
                if (labelLength % 2 != 0) sign.RecordSize += 1; else sign.RecordSize += 2;
				sign.Complexity = complexity;
				// RawData covers the header, the label and the padding, and it matches RecordSize.
				sign.RawData = ByteArray.Get(rawdata, row, sign.RecordSize);
				// The next sign starts right after this one's padding, at the same point where
				// RawData ends.
				row = pointer + labelLength;
                if (labelLength % 2 != 0) row++; else row += 2;
                items.Add(sign);
            }
		}
		#endregion

		#region Get / Set
		public double RefLatitude { get { return latitude.Decimal; } }
		public double RefLongitude { get { return longitude.Decimal; } }
		public int SignCount { get { return signCount; } }

		#endregion

	}
}
