using System;
using WelnoVex.Flightsim.Scenery.SceneryElement;
using WelnoVex.Flightsim.Types;
using WelnoVex.General;
using WelnoVex.Flightsim.Enumerations;
using WelnoVex.Flightsim.Scenery.SceneryFile;
using WelnoVex.Flightsim.Common;

namespace WelnoVex.Flightsim.Scenery.SceneryObject
{
	[Serializable]
	public class Waypoint : SceneryBase
	{
		#region Variables
		private WaypointType waypointType;
		/// <summary>
		/// Read from header byte 7. The route loop below does not use it; it advances by byte
		/// position.
		/// </summary>
		private byte routeEntryCount;

		private string routeName;
		
		private bool onAirport;

		private FSMagVar magVar = new FSMagVar();
		private FSIdent waypointIdent = new FSIdent(true);
		private FSRegion region = new FSRegion();
		private FSIdent airportIdent = new FSIdent();
				
		#endregion
		#region Properties
		#region Location
		[System.ComponentModel.Category("Location")]
		public string Latitude 
		{
			get{return latitude.Value;}
			set{latitude.Value = value;}
		}
		[System.ComponentModel.Category("Location")]
		public string Longitude 
		{
			get{return longitude.Value;}
			set{longitude.Value = value;}
		}
		[System.ComponentModel.Category("Location")]
		public double MagVar 
		{
			get{return magVar.Degrees;}
		}
		[System.ComponentModel.Category("Location")]
		public string Region 
		{
			get{return region.ID;}
			set{region.ID = value;}
		}
		/// <summary>
		/// Read-only, decoded from bits 11–31 of the dword at 24. Code does not write it back.
		/// </summary>
		[System.ComponentModel.Category("Location")]
		public string AirportIdent 
		{
			get{return airportIdent.ID;}
		}
		#endregion
		#region Description
		[System.ComponentModel.Category("Description")]
		public WaypointType WaypointType 
		{
			get{return waypointType;}
			set{waypointType=value;}
		}
		[System.ComponentModel.Category("Description")]
		public string WaypointIdent 
		{
			get{return waypointIdent.ID;}
			set{waypointIdent.ID = value;}
		}
		
		[System.ComponentModel.Category("Description")]
		public string RouteName {get{return routeName;}}

		#endregion
		#region Debug
		[System.ComponentModel.Category("Debug")]
		public int RouteEntryCount {get{return routeEntryCount;}}
		#endregion
		[System.ComponentModel.Browsable(false)]
		public bool OnAirport 
		{
			get{return onAirport;}
			set{onAirport=value;}
		}
		#endregion

		#region Constructors

		public Waypoint(string objectName,byte[] rawdata,int offset,SceneryBase parent)
		{
			this.parent = parent;
			this.offset = offset;
			constructor(objectName);
			if(rawdata.Length > 1){Decompile(rawdata);}
		}
		private void constructor(string objectName)
		{
			
			type = SceneryObjectType.Waypoint;
			if(objectName != string.Empty){name = objectName;}
			else{name = type.ToString();}
			compiler = FSCompiler.BGLComp;
			// Marks waypoints as compilable, which the other types here leave unset.
			canCompile=true;
			loadChildren();
		}
		/// <summary>
		/// Declares Route as the only child kind and as the tree order.
		/// </summary>
		protected override void loadChildren()
		{
			base.loadChildren ();
			children.Add(MetaDataFactory.New(SceneryObjectType.Route,0,-1));
			treeOrder = SceneryObjectType.Route.ToString();
		}
		#endregion


		#region Overrides
		public override string Code(FSVersion compileVersion,FileType fileType)
		{
			XmlCode xml = new XmlCode();
			xml.OpenElement("Waypoint");
			if(fileType == FileType.SDE){xml.Include(base.Code(compileVersion,fileType));}
			xml.Attribute("lat",latitude.Decimal);
			xml.Attribute("lon",longitude.Decimal);
			xml.Attribute("waypointType",waypointType.ToString());
			xml.Attribute("magvar",magVar.Degrees);
			xml.Attribute("waypointRegion",region.ID,true);
			xml.CloseAttribute("waypointIdent",waypointIdent.ID);
			foreach(SceneryBase el in items){xml.Include(el.Code(compileVersion,fileType));}
			xml.CloseElement("Waypoint");
			return xml.Output;
		}
		public override ObjectDraw Draw()
		{
			throw new Exception("The method or operation is not implemented.");
		}
		public override void Decompile(byte[] rawdata)
		{
			base.Decompile(rawdata);
			// Header layout after the base decode: byte 6 is the type, byte 7 the route count,
			// Int32 longitude at 8, Int32 latitude at 12, float magnetic variation at 16, and the
			// ident dword at 20.
			waypointType = (WaypointType)rawdata[6];
			routeEntryCount=rawdata[7];
			longitude.Bgl = BitConverter.ToInt32(rawdata,8);
			latitude.Bgl = BitConverter.ToInt32(rawdata,12);
			magVar.Bgl = BitConverter.ToSingle(rawdata,16);
			waypointIdent.Bgl = BitConverter.ToUInt32(rawdata,20);
			// The dword at 24 packs the region in bits 0–10 and the airport ident in bits 11–31,
			// the same packing Transition uses at byte 12.
			region.Bgl = (int)BitMath.Unpack(BitConverter.ToUInt32(rawdata,24),0,10);
			airportIdent.Bgl = BitMath.Unpack(BitConverter.ToUInt32(rawdata,24),11,31);

			// This replaces any objectName given to the constructor, e.g. ident ABC gives
			// "Waypoint ABC".
			name = "Waypoint " + waypointIdent.ID;
			#region Route Data
			// Routes start at byte 28 and are 33 bytes each, so the second route starts at 61.
			// Each route's offset is this record's offset plus its position.
			int pos = 28;
			int length = rawdata.Length - pos;
			int size = 33;
			// length is computed once, as the data length minus the 28 header bytes. pos is
			// compared against it before each 33-byte read.
			while(pos < length)
			{
				Route r = new Route(string.Empty,ByteArray.Get(rawdata,pos,size),offset + pos,this);
				items.Add(r);
				pos += size;
			}

			#endregion
		}
		#endregion
	}
}
