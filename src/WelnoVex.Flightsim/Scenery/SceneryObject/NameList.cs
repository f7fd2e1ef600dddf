using System;
using System.Collections.Generic;
using WelnoVex.General;
using WelnoVex.Flightsim.Types;
using WelnoVex.Flightsim.Common;
using WelnoVex.Flightsim.Scenery.SceneryFile;
using WelnoVex.Flightsim.Enumerations;

namespace WelnoVex.Flightsim.Scenery.SceneryObject
{
	[Serializable]
	public class NameList : SceneryBase
	{
		private short				numberRegionNames;
		private short				numberCountryNames;
		private short				numberStateNames;
		private short				numberCityNames;
		private short				numberAirportNames;
		private short				numberICAOIdents;
		private int					offsetRegionList;
		private int					offsetCountryList;
		private int					offsetStateList;
		private int					offsetCityList;
		private int					offsetAirportList;
		private int					offsetICAOIdentList;
		/// <summary>
		/// End offset of the ICAO record block. For example, with the list at offset 1000 and 3
		/// identifiers, the value is 1000 + 3 × 20 = 1060.
		/// </summary>
		public	int					ReturnPointer;
		private string[]			regions;
		private string[]			countries;
		private string[]			states;
		private string[]			cities;
		private string[]			airports;
		private int					recordStart;
		private List<FSNameRecord>	nameRecords = new List<FSNameRecord>();

		public NameList(string objectName, byte[] rawdata)
		{
			this.type = SceneryObjectType.NameList;
			this.name = objectName;
			if(rawdata.Length > 1)
			{
				this.Decompile(rawdata);
			}
			this.compiler = FSCompiler.BGLComp;
		}

		public override string Code(FSVersion compileVersion, FileType fileType)
		{
			System.Text.StringBuilder	code = new System.Text.StringBuilder();

			return code.ToString();
		}

		public override ObjectDraw Draw()
		{
			throw new Exception("Not implemented");
		}

		public override void Decompile(byte[] rawdata)
		{
			// Populate variables
			this.numberRegionNames	= BitConverter.ToInt16(rawdata, 6);
			this.numberCountryNames	= BitConverter.ToInt16(rawdata, 8);
			this.numberStateNames	= BitConverter.ToInt16(rawdata, 10);
			this.numberCityNames	= BitConverter.ToInt16(rawdata, 12);
			this.numberAirportNames	= BitConverter.ToInt16(rawdata, 14);
			this.numberICAOIdents	= BitConverter.ToInt16(rawdata, 16);
			// Every offset is used directly as an index into rawdata, so each one counts from the
			// start of this block.
			this.offsetRegionList	= BitConverter.ToInt32(rawdata, 18);
			this.offsetCountryList	= BitConverter.ToInt32(rawdata, 22);
			this.offsetStateList	= BitConverter.ToInt32(rawdata, 26);
			this.offsetCityList		= BitConverter.ToInt32(rawdata, 30);
			this.offsetAirportList	= BitConverter.ToInt32(rawdata, 34);
			this.offsetICAOIdentList= BitConverter.ToInt32(rawdata, 38);
			// Decompile names
			this.regions	= getNames(rawdata, this.numberRegionNames, this.offsetRegionList);
			this.countries	= getNames(rawdata, this.numberCountryNames, this.offsetCountryList);
			this.states		= getNames(rawdata, this.numberStateNames, this.offsetStateList);
			this.cities		= getNames(rawdata, this.numberCityNames, this.offsetCityList);
			this.airports	= getNames(rawdata, this.numberAirportNames, this.offsetAirportList);
			// Decompile ICAO records
			this.getICAO(rawdata);
			// Calculate returnPointer
			this.ReturnPointer = this.offsetICAOIdentList + (this.numberICAOIdents * 20);
		}

		private void getICAO(byte[] rawdata)
		{
			int recordOffset = this.offsetICAOIdentList;
			// The bounds are checked only when there are records, and the arithmetic is done in
			// long so that offset plus count × 20 cannot overflow int.
			if(this.numberICAOIdents > 0 && (recordOffset < 0 || (long)recordOffset + ((long)this.numberICAOIdents * 20) > rawdata.Length))
			{
				throw new ArgumentOutOfRangeException("rawdata");
			}
			for(int indexer=0; indexer<this.numberICAOIdents; indexer++)
			{
				FSNameRecord	record = new FSNameRecord();
				// Record layout: byte 0 is the region index, byte 1 the country index, the short
				// at 2 holds the state, the shorts at 4 and 6 are the city and airport indexes,
				// and the uint at 8 is the ICAO value; bytes 12 to 19 are not read. Region and
				// state fall back to an empty string when their tables are empty.
				if(this.regions.Length > 0)
				{
					record.Region = this.regions[rawdata[recordOffset]];
				}
				else
				{
					record.Region = string.Empty;
				}
				record.Country	= this.countries[rawdata[recordOffset + 1]];
				if(this.states.Length > 0)
				{
					// The state index is taken from a bit field of the short at offset 2 through
					// BitMath.Unpack, not from the whole short.
					record.State	= this.states[BitMath.Unpack(BitConverter.ToInt16(rawdata, recordOffset+2), 4, 15)];
				}
				else
				{
					record.State	= string.Empty;
				}
				record.City		= this.cities[BitConverter.ToInt16(rawdata, recordOffset + 4)];
				record.Airport	= this.airports[BitConverter.ToInt16(rawdata, recordOffset + 6)];
				record.ICAO.Bgl	= BitConverter.ToUInt32(rawdata, recordOffset + 8);
				this.nameRecords.Add(record);
				// Each record takes up 20 bytes.
				recordOffset += 20;
			}
		}

		private string[] getNames(byte[] rawdata, int count, int start)
		{
			// A count of zero gives an empty array, but the bounds check below still runs against
			// start.
			string[]	names = new string[count];
			
			// This check covers only the table of 4-byte name offsets, not the name text that
			// follows it.
			if(start < 0 || (long)start + ((long)count * 4) > rawdata.Length)
			{
				throw new ArgumentOutOfRangeException("start");
			}
			
			// The name text starts just after the offset table and runs to the end of rawdata; for
			// example, with start 100 and count 3 the text begins at byte 112, and each name
			// offset is used as a character position in this string.
			string  bitString = FSConvert.ConvertBitString(BitConverter.ToString(rawdata, start + (count * 4)), false);
			
			int		nameStart;
			int		nameEnd;
			
			for(int indexer=0; indexer<count; indexer++)
			{
				nameStart = BitConverter.ToInt32(rawdata, start + (indexer * 4));
				// Each name ends at the first NUL at or after its start, and a name with no
				// terminator throws.
				nameEnd = bitString.IndexOf('\0', nameStart);
				if(nameEnd < 0)
				{
					throw new ArgumentOutOfRangeException("rawdata");
				}
				names[indexer] = bitString.Substring(nameStart, nameEnd - nameStart);
			}
			
			return names;
		}

		/// <summary>
		/// The live list is returned, so callers can change the decoded records directly.
		/// </summary>
		public List<FSNameRecord> NameRecords
		{
			get{ return this.nameRecords; }
		}
	}
}
