using System;
using System.ComponentModel;
using WelnoVex.Flightsim.Scenery.SceneryObject;
using WelnoVex.Flightsim.Enumerations;
using WelnoVex.Flightsim.Scenery.SceneryFile;
using WelnoVex.Flightsim.Common;
using WelnoVex.Flightsim.Types;

namespace WelnoVex.Flightsim.Scenery.SceneryElement
{
    public class Circle : WelnoVex.Flightsim.Scenery.SceneryObject.SceneryBase
    {
        int index;
        /// <summary>
        /// Held as an FSDistance. The Radius property reads and writes Value in the configured
        /// display unit, while Code writes Meters.
        /// </summary>
        WelnoVex.Flightsim.Types.FSDistance radius = new FSDistance();
        WelnoVex.Flightsim.Enumerations.BoundaryAltitudeType minimumAltitudeType;
        WelnoVex.Flightsim.Types.FSAltitude altitudeMinimum = new FSAltitude();
        WelnoVex.Flightsim.Enumerations.BoundaryAltitudeType maximumAltitudeType;
        WelnoVex.Flightsim.Types.FSAltitude altitudeMaximum = new FSAltitude();

        public Circle(string objectName, byte[] rawdata, int offset, SceneryObject.SceneryBase parent)
        {
            this.parent = parent;
            this.offset = offset;
            this.constructor(objectName);

            // An empty or one-byte array skips decoding, and a null array throws here.
            if (rawdata.Length > 1)
                this.Decompile(rawdata);
        }

        private void constructor(string objectName)
        {
            this.type = SceneryObjectType.Arc;
            this.Constructor(objectName);
            this.compiler = FSCompiler.BGLComp;
        }

        public override string Code(WelnoVex.Flightsim.Enumerations.FSVersion compileVersion, WelnoVex.Flightsim.Scenery.SceneryFile.FileType fileType)
        {
            XmlCode xml = new XmlCode(false);
            xml.OpenElement("Circle");

            // Base-class attributes are included only for SDE output.
            if (fileType == FileType.SDE)
                xml.Include(base.Code(compileVersion, fileType));

            xml.Attribute("index", this.index);
            xml.Attribute("radius", this.radius.Meters);
            xml.Attribute("minimumAltitudeType", minimumAltitudeType.ToString());
            xml.Attribute("altitudeMinimum", this.altitudeMinimum.Value, this.altitudeMinimum.Format);
            xml.Attribute("maximumAltitudeType", maximumAltitudeType.ToString());
            xml.CloseElement("altitudeMaximum", this.altitudeMaximum.Value, this.altitudeMaximum.Format);

            return xml.Output;
        }

        public override ObjectDraw Draw()
        {
            return base.Draw();
        }

        public override void Decompile(byte[] rawdata)
        {
            base.Decompile(rawdata);
            // Reads a single-precision float at byte offset 6, so rawdata needs at least 10 bytes.
            radius.Meters = BitConverter.ToSingle(rawdata, 6);
        }

        #region Properties

        [Category("Description")]
        public int Index
        {
            get { return index; }
            set { index = value; }
        }

        [Category("Description")]
        public double Radius
        {
            get { return radius.Value; }
            set { radius.Value = value; }
        }

        [Category("Description")]
        public BoundaryAltitudeType MinimumAltitudeType
        {
            get { return minimumAltitudeType; }
            set { minimumAltitudeType = value; }
        }

        [Category("Description")]
        public double AltitudeMinimum
        {
            // AltitudeMinimum and AltitudeMaximum go through FSAltitude.Value, so their unit is
            // set by that type rather than by this class.
            get { return altitudeMinimum.Value; }
            set { altitudeMinimum.Value = value; }
        }

        [Category("Description")]
        public BoundaryAltitudeType MaximumAltitudeType
        {
            get { return maximumAltitudeType; }
            set { maximumAltitudeType = value; }
        }

        [Category("Description")]
        public double AltitudeMaximum
        {
            get { return altitudeMaximum.Value; }
            set { altitudeMaximum.Value = value; }
        }

        #endregion


    }
}
