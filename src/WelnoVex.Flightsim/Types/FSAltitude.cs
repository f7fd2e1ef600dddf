/*
 * Keeps one altitude in meters and converts it on demand. Feet use the factor 3.28083989501312,
 * Bgl is whole thousandths of a meter, Xml is read from text with an M or F suffix, and FSUIPC is
 * the value scaled by 2^32. Value and Format follow the current altitude unit setting.
 */
using System;
using WelnoVex.Flightsim.Common;
using WelnoVex.Flightsim.Enumerations;

namespace WelnoVex.Flightsim.Types
{
	public struct FSAltitude
	{
		public string Format 
		{
			get
			{
				// The Meters setting gives meters; every other value gives feet.
				if(DefinedUnits.Altitude == AltitudeUnits.Meters)
					return "#####0.0##M";
				else
					return "#####0.0##F";
			}
		}
		public double Value 
		{
			get
			{
				if(DefinedUnits.Altitude == AltitudeUnits.Meters)
					return Meters;
				else
					return Feet;
			}
			set
			{
				if(DefinedUnits.Altitude == AltitudeUnits.Meters)
					Meters = value;
				else
					Feet = value;
			}
		}
		public double Meters
		{
			get{return Math.Round(altitude, 3, MidpointRounding.ToEven);}
			set{altitude = value;}
		}
		public double Feet
		{
			get{return Math.Round(altitude * 3.28083989501312, 3, MidpointRounding.ToEven);}
			set{altitude = value / 3.28083989501312;}
		}
		public int Bgl
		{
			get{return (int)(altitude * 1000);}
			// Example: Bgl 123456 stores 123.456 m, and the getter multiplies by 1000 and
			// truncates toward zero.
			set{altitude = Math.Round(value / 1000.0, 3, MidpointRounding.ToEven);}
		}
		public string Xml
		{
			set
			{
				string units = value.Substring(value.Length-1,1);

				switch(units.ToUpper())
				{
					case "M":
						// "1000F" stores about 304.8 m, and text without a suffix is parsed as
						// meters.
						altitude = Double.Parse(value.Substring(0,value.Length-1));
						break;
					case "F":
						altitude = Double.Parse(value.Substring(0,value.Length-1)) / 3.28083989501312;
						break;
					default:
						altitude = Double.Parse(value);
						break;
				}
			}
		}
		public long FSUIPC
		{
			get{return (long)(altitude * Math.Pow(2, 32));}
			set{altitude = value / Math.Pow(2, 32);}
		}
		public bool IsAGL 
		{
			get {return isAGL;}
			set {isAGL = value;}
		}

		private double altitude;
		private bool isAGL;
	}
}
