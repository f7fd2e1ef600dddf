using System;
using WelnoVex.Flightsim.Common;
using WelnoVex.Flightsim.Enumerations;
using WelnoVex.Flightsim.Types;
using WelnoVex.Flightsim.Scenery.SceneryFile;
using WelnoVex.Flightsim.Scenery.SceneryObject;
using WelnoVex.General;

namespace WelnoVex.Flightsim.Scenery.SceneryElement
{
    public class Route : SceneryBase
    {
        private RouteType routeType;
        private string routeName;
        private RouteNextPrevType nextType;
        private RouteNextPrevType prevType;
        private FSIdent nextIdent = new FSIdent(false);
        private FSRegion nextRegion = new FSRegion();
        private FSIdent nextAirportIdent = new FSIdent(false);
        private FSAltitude nextAltMinimum = new FSAltitude();
        private FSIdent prevIdent = new FSIdent(false);
        private FSRegion prevRegion = new FSRegion();
        private FSIdent prevAirportIdent = new FSIdent(false);
        private FSAltitude prevAltMinimum = new FSAltitude();


        /// <summary>
        /// Initializes a new instance of the <see cref="Route"/> class.
        /// </summary>
        /// <param name="objectName">Name of the object.</param>
        /// <param name="rawdata">The rawdata.</param>
        /// <param name="offset">The offset.</param>
        public Route(string objectName, byte[] rawdata, int offset, SceneryBase parent)
        {
            // Parent and offset are stored before decoding, in the same order that FuelTrigger
            // uses.
            this.parent = parent;
            this.offset = offset;
            this.constructor(objectName);
            if (rawdata.Length > 1) this.Decompile(rawdata);
        }

        private void constructor(string objectName)
        {
            this.type = SceneryObjectType.Route;
            this.Constructor(objectName);
            this.compiler = FSCompiler.BGLComp;
        }

        public override string Code(FSVersion compileVersion, FileType fileType)
        {
            XmlCode returnVal = new XmlCode(false);

            returnVal.OpenElement("Route");
            // Only SDE output includes the base class's code, and it is placed before the route's
            // own attributes.
            if (fileType == FileType.SDE) returnVal.Include(base.Code(compileVersion, fileType));
            returnVal.Attribute("routeType", this.routeType.ToString(), false);
            returnVal.CloseAttribute("name", this.routeName);
            // Both region and ident must be non-empty for a link to be written. The airport ident
            // is decoded and editable, but it never appears in the output.
            if (this.prevRegion.ID != string.Empty && this.prevIdent.ID != string.Empty) 
            {        
                returnVal.OpenElement("Previous");
                returnVal.Attribute("waypointType", this.prevType.ToString(), false);
                returnVal.Attribute("waypointRegion", this.prevRegion.ID, false);
                returnVal.Attribute("waypointIdent", this.prevIdent.ID, false);
                returnVal.CloseElement("altitudeMinimum", this.prevAltMinimum.Value, this.prevAltMinimum.Format);
            }
            if (this.nextRegion.ID != string.Empty && this.nextIdent.ID != string.Empty) 
            {
                returnVal.OpenElement("Next");
                returnVal.Attribute("waypointType", this.nextType.ToString(), false);
                returnVal.Attribute("waypointRegion", this.nextRegion.ID, false);
                returnVal.Attribute("waypointIdent", this.nextIdent.ID, false);
                returnVal.CloseElement("altitudeMinimum", this.nextAltMinimum.Value, this.nextAltMinimum.Format);
            }
            returnVal.CloseElement("Route");
            return returnVal.Output;
            
        }

        public override ObjectDraw Draw()
        {
            return base.Draw();
        }

        public override void Decompile(byte[] rawdata)
        {
            base.Decompile(rawdata);

            //type
            this.routeType = (RouteType)rawdata[0];
            //name (8 byte)
            this.routeName = FSConvert.ConvertBitString(BitConverter.ToString(rawdata,1,8), true);
            // The displayed object name is built from the decoded name; a later change through
            // RouteName does not update it.
            this.name = "Route " + this.routeName;
            //next
            uint x = BitConverter.ToUInt32(rawdata, 9);
            // The first word of each link holds the waypoint type in bit range 0 to 2 and the
            // ident in bit range 5 to 31.
            this.nextType = (RouteNextPrevType)BitMath.Unpack(x, 0, 2);
            this.nextIdent.Bgl = BitMath.Unpack(x, 5, 31);
            x = BitConverter.ToUInt32(rawdata, 13);
            // The second word holds the region in bit range 0 to 10 and the airport ident in bit
            // range 11 to 31.
            this.nextRegion.Bgl = (int)BitMath.Unpack(x, 0, 10);
            this.nextAirportIdent.Bgl = BitMath.Unpack(x, 11, 31);
            // The minimum altitude is a 4-byte float in meters at the end of each 12-byte link.
            this.nextAltMinimum.Meters = BitConverter.ToSingle(rawdata, 17);
            //prev
            x = BitConverter.ToUInt32(rawdata, 21);
            this.prevType = (RouteNextPrevType)BitMath.Unpack(x, 0, 2);
            this.prevIdent.Bgl = BitMath.Unpack(x, 5, 31);
            x = BitConverter.ToUInt32(rawdata, 25);
            this.prevRegion.Bgl = (int)BitMath.Unpack(x, 0, 10);
            this.prevAirportIdent.Bgl = BitMath.Unpack(x, 11, 31);
            this.prevAltMinimum.Meters = BitConverter.ToSingle(rawdata, 29);
        }


        #region Properties
        /// <summary>
        /// The altitude properties work through Value, which is the same value that Code writes
        /// with its Format.
        /// </summary>
        [System.ComponentModel.Category("Wpt Previous")]
        public double PrevAltMinimum
        {
            get { return this.prevAltMinimum.Value; }
            set { this.prevAltMinimum.Value = value; }
        }

        [System.ComponentModel.Category("Wpt Previous")]
        public string PrevAirportIdent
        {
            get { return prevAirportIdent.ID; }
            set { prevAirportIdent.ID = value; }
        }

        [System.ComponentModel.Category("Wpt Previous")]
        public string PrevRegion
        {
            get { return prevRegion.ID; }
            set { prevRegion.ID = value; }
        }
        
        [System.ComponentModel.Category("Wpt Previous")]
        public string PrevIdent
        {
            get { return prevIdent.ID; }
            set { prevIdent.ID = value; }
        }

        [System.ComponentModel.Category("Wpt Previous")]
        public RouteNextPrevType PrevType
        {
            get { return this.prevType; }
            set { this.prevType = value; }
        }

        [System.ComponentModel.Category("Wpt Next")]
        public double NextAltMinimum
        {
            get { return this.nextAltMinimum.Value; }
            set { this.nextAltMinimum.Value = value; }
        }
        
        [System.ComponentModel.Category("Wpt Next")]
        public string NextAirportIdent
        {
            get { return this.nextAirportIdent.ID; }
            set { this.nextAirportIdent.ID = value; }
        }

        [System.ComponentModel.Category("Wpt Next")]
        public string NextRegion
        {
            get { return this.nextRegion.ID; }
            set { this.nextRegion.ID = value; }
        }

        [System.ComponentModel.Category("Wpt Next")]
        public string NextIdent
        {
            get { return this.nextIdent.ID; }
            set { this.nextIdent.ID = value; }
        }
        [System.ComponentModel.Category("Wpt Next")]
        public RouteNextPrevType NextType
        {
            get { return this.nextType; }
            set { this.nextType = value; }
        }

        [System.ComponentModel.Category("Description")]
        public RouteType RouteType
        {
            get { return this.routeType; }
            set { this.routeType = value; }
        }

        [System.ComponentModel.Category("Description")]
        public string RouteName
        {
            get { return this.routeName; }
            set { this.routeName = value.ToUpper(); }
        }

        #endregion
    }
}
