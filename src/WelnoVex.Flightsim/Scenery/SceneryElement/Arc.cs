/*
 * Represents one arc record of a scenery element. It is built from a raw byte record, from which
 * it decodes its coordinates, and it is written back out as an Arc XML element whose fields can be
 * edited through its properties.
 */
using System;
using System.Timers;
using Microsoft.Win32;

using WelnoVex.Flightsim.Enumerations;
using WelnoVex.Flightsim.Types;
using WelnoVex.Flightsim.Scenery.SceneryFile;
using WelnoVex.Flightsim.Common;

namespace WelnoVex.Flightsim.Scenery.SceneryElement
{
    public class Arc : SceneryObject.SceneryBase 
    {

        private Rotation rotationType;
        private int index;

        public Arc(string objectName, byte[] rawdata, int offset, SceneryObject.SceneryBase parent)
        {
            this.parent = parent;
            this.offset = offset;
            // Parent and offset are set before the shared setup runs, and decoding happens only
            // for arrays longer than one byte. A zero- or one-byte array therefore yields an arc
            // with default values, and a null array throws.
            this.constructor(objectName);
            if (rawdata.Length > 1)
            {
                this.Decompile(rawdata);
            }

        }
        private void constructor(string objectName)
        {
              this.type = SceneryObjectType.Arc;
              this.Constructor(objectName);
              this.compiler = FSCompiler.BGLComp;
        }

        [System.ComponentModel.Category("Description")]
        public int Index
        {
            get { return this.index; }
            set { this.index = value; }
        }

        [System.ComponentModel.Category("Description")]
        public string Latitude
        {
            get { return this.latitude.Value; }
            set { this.latitude.Value = value; }
        }

        [System.ComponentModel.Category("Description")]
        public string Longitude
        {
            get { return this.longitude.Value; }
            set { this.longitude.Value = value; }
        }

        public Rotation Rotation
        {
            get { return this.rotationType; }
            set { this.rotationType = value; }
        }
        public override string Code(FSVersion compileVersion, FileType fileType)
        {
            XmlCode result = new XmlCode(false);
            result.OpenElement("Arc");
            if (fileType == FileType.SDE)
            {
                // Only SDE output includes the base class's code, and it comes ahead of the arc's
                // own attributes.
                result.Include(base.Code(compileVersion, fileType));
            }
            // Latitude and longitude are written through Value, so their text form follows
            // DefinedUnits.Coordinates at the moment Code runs.
            result.Attribute("type", this.rotationType.ToString(), false);
            result.Attribute("index", this.index, false);
            result.Attribute("lat", this.latitude.Value, false);
            result.CloseElement("lon", this.longitude.Value);
            return result.Output;
        }
        public override SceneryObject.ObjectDraw Draw()
        {
            return base.Draw();
        }
        public override void Decompile(byte[] rawdata)
        {
            // Latitude is the 32-bit integer at bytes 2-5 and longitude the one at bytes 6-9, both
            // in the machine's byte order, so the record needs at least 10 bytes or BitConverter
            // throws. Index and rotation are not read here and keep their current values.
            base.Decompile(rawdata);
            this.latitude.Bgl = BitConverter.ToInt32(rawdata, 2);
            this.longitude.Bgl = BitConverter.ToInt32(rawdata,6);
        }
    }     
}
