using System;
using System.ComponentModel;
using WelnoVex.General;
using WelnoVex.Flightsim.Common;
using WelnoVex.Flightsim.Enumerations;
using WelnoVex.Flightsim.Scenery.SceneryFile;
using WelnoVex.Flightsim.Types;

namespace WelnoVex.Flightsim.Scenery.SceneryObject
{
    /// <summary>
    /// Exclusion area given by its north west and south east corners plus flags for which object
    /// kinds it removes.
    /// </summary>
    [Serializable]
    public class ExclusionRectangle : SceneryBase
    {
        private bool excludeAll = false;
        private bool excludeBeacons = false;
        private bool excludeEffects = false;
        private bool excludeExtrusionBridges = false;
        private bool excludeGenericBuildings = false;
        private bool excludeLibraryObjects = false;
        private bool excludeTaxiwaySigns = false;
        private bool excludeTriggers = false;
        private bool excludeWindsocks = false;


        private FSLatitude latNW = new FSLatitude();
        private FSLongitude lonNW = new FSLongitude();
        private FSLatitude latSE = new FSLatitude();
        private FSLongitude lonSE = new FSLongitude();

        /// <summary>
        /// A rawdata of zero or one byte skips decoding, leaving both corners at their defaults and
        /// every flag false; a null rawdata throws at the length check.
        /// </summary>
        public ExclusionRectangle(string objectName, byte[] rawdata, int offset, SceneryBase parent)
        {
            this.parent = parent;
            this.offset = offset;
            constructor(objectName);
            if (rawdata.Length > 1)
            {
                Decompile(rawdata);
            }
        }

        /// <summary>
        /// Unlike the base Constructor, this only tests for the empty string, so a null objectName
        /// leaves name null instead of falling back to the type name.
        /// </summary>
        private void constructor(string objectName)
        {
            // Type is assigned first because the fallback name below is built from it.
            type = SceneryObjectType.ExclusionRectangle;
            if (objectName != string.Empty)
            {
                name = objectName;
            }
            else
            {
                name = type.ToString();
            }
            compiler = FSCompiler.BGLComp;
            canCompile = true;
        }

        public override string Code(FSVersion compileVersion, FileType fileType)
        {
            XmlCode xml = new XmlCode(false);
            xml.OpenElement("ExclusionRectangle");
            // The sdeName, sdeComment and sdeInstance attributes from the base class go in only
            // for SDE files, so plain XML carries just the rectangle's own attributes.
            if (fileType == FileType.SDE)
            {
                xml.Include(base.Code(compileVersion, fileType));
            }
            // Minimum latitude comes from the south east corner and maximum from the north west
            // one; the longitude minimum is lonNW and maximum lonSE.
            xml.Attribute("latitudeMinimum", latSE.Decimal, false);
            xml.Attribute("latitudeMaximum", latNW.Decimal, false);
            xml.Attribute("longitudeMinimum", lonNW.Decimal, false);
            xml.Attribute("longitudeMaximum", lonSE.Decimal, false);
            // When everything is excluded the single flag is written and the per kind flags are
            // left out.
            if (excludeAll == true)
            {
                xml.CloseElement("excludeAllObjects", excludeAll);
            }
            else
            {
                // In this branch excludeAllObjects is still written, always as false, followed by
                // every per kind flag; the windsock flag closes the element.
                xml.Attribute("excludeAllObjects", excludeAll, false);
                xml.Attribute("excludeBeaconObjects", excludeBeacons, false);
                xml.Attribute("excludeEffectObjects", excludeEffects, false);
                xml.Attribute("excludeExtrusionBridgeObjects", excludeExtrusionBridges, false);
                xml.Attribute("excludeGenericBuildingObjects", excludeGenericBuildings, false);
                xml.Attribute("excludeLibraryObjects", excludeLibraryObjects, false);
                xml.Attribute("excludeTaxiwaySignObjects", excludeTaxiwaySigns, false);
                xml.Attribute("excludeTriggerObjects", excludeTriggers, false);
                xml.CloseElement("excludeWindsockObjects", excludeWindsocks);
            }
                
            return xml.Output;
        }

        public override ObjectDraw Draw()
        {
            throw new Exception("The method or operation is not implemented.");
        }

        public override void Decompile(byte[] rawdata)
        {
            // The base call must come first: it stores the record as RawData with its size, and it
            // throws for fewer than two bytes before the mask is read.
            base.Decompile(rawdata);

            // Example: a mask of 0x0030 sets only bits 4 and 5, giving beacons and effects true
            // and the other six kinds false.
            ushort exclusions = BitConverter.ToUInt16(rawdata, 0);
            // A value of exactly 8 means exclude all; otherwise bits 4 to 11 each flag one kind.
            // Bit 3 alone therefore sets excludeAll, while other values carrying bit 3 do not.
            if (exclusions == 8)
            {
                // Only excludeAll is set here; the per kind flags keep whatever values they held.
                excludeAll = true;
            }
            else
            {
                Flags flags = new Flags();
                excludeBeacons = flags.Get(exclusions, 4);
                excludeEffects = flags.Get(exclusions, 5);
                excludeGenericBuildings = flags.Get(exclusions, 6);
                excludeLibraryObjects = flags.Get(exclusions, 7);
                excludeTaxiwaySigns = flags.Get(exclusions, 8);
                excludeTriggers = flags.Get(exclusions, 9);
                excludeWindsocks = flags.Get(exclusions, 10);
                // Bridges sit at the highest bit read, out of step with the order the attributes
                // are written in Code.
                excludeExtrusionBridges = flags.Get(exclusions, 11);
            }
            // Corners are four 32 bit values at bytes 4 to 19, longitude before latitude, so the
            // record must hold at least 20 bytes.
            lonNW.Bgl = BitConverter.ToInt32(rawdata, 4);
            latNW.Bgl = BitConverter.ToInt32(rawdata, 8);
            lonSE.Bgl = BitConverter.ToInt32(rawdata, 12);
            latSE.Bgl = BitConverter.ToInt32(rawdata, 16);
        }

        /// <summary>
        /// The setters change only the fields: no change event is raised and RawData is not
        /// rewritten, so edits appear only through Code. Setting ExludeAll true makes Code drop the
        /// per kind flags while their fields keep their values.
        /// </summary>
        [Category("Exclusions")]
        public bool ExludeAll
        {
            get { return excludeAll; }
            set { excludeAll = value; }
        }
        [Category("Exclusions")]
        public bool ExludeBeacons
        {
            get { return excludeBeacons; }
            set { excludeBeacons = value; }
        }
        [Category("Exclusions")]
        public bool ExludeEffects
        {
            get { return excludeEffects; }
            set { excludeEffects = value; }
        }
        [Category("Exclusions")]
        public bool ExludeExtrusionBridges
        {
            get { return excludeExtrusionBridges; }
            set { excludeExtrusionBridges = value; }
        }
        [Category("Exclusions")]
        public bool ExludeGenericBuildings
        {
            get { return excludeGenericBuildings; }
            set { excludeGenericBuildings = value; }
        }
        [Category("Exclusions")]
        public bool ExludeLibraryObjects
        {
            get { return excludeLibraryObjects; }
            set { excludeLibraryObjects = value; }
        }
        [Category("Exclusions")]
        public bool ExludeTaxiwaySigns
        {
            get { return excludeTaxiwaySigns; }
            set { excludeTaxiwaySigns = value; }
        }
        [Category("Exclusions")]
        public bool ExludeTriggers
        {
            get { return excludeTriggers; }
            set { excludeTriggers = value; }
        }
        [Category("Exclusions")]
        public bool ExludeWindsocks
        {
            get { return excludeWindsocks; }
            set { excludeWindsocks = value; }
        }

        /// <summary>
        /// The NW corner supplies latitudeMaximum and longitudeMinimum in Code, so swapping the
        /// corners here swaps the written bounds.
        /// </summary>
        [Category("Location")]
        public string LatNW
        {
            get { return latNW.Value; }
            set { latNW.Value = value; }
        }
        [Category("Location")]
        public string LonNW
        {
            get { return lonNW.Value; }
            set { lonNW.Value = value; }
        }

        [Category("Location")]
        public string LatSE
        {
            get { return latSE.Value; }
            set { latSE.Value = value; }
        }
        [Category("Location")]
        public string LonSE
        {
            get { return lonSE.Value; }
            set { lonSE.Value = value; }
        }

    }
}
