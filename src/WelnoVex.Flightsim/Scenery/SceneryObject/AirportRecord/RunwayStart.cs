/*
 * Represents a runway start position: a position, altitude, heading and runway end that can be
 * edited and written as a RunwayStart XML element. The start type is fixed at RUNWAY.
 */
namespace WelnoVex.Flightsim.Scenery.SceneryObject.AirportRecord
{
    using System;

    using Enumerations;
    using Common;
    using Scenery.SceneryFile;
    using Types;

    /// <summary>
    /// The type is marked Serializable, so the end field and the base class must also be
    /// serializable for an instance to serialize.
    /// </summary>
    [Serializable]
    public class RunwayStart : SceneryBase
    {

        /// <summary>
        /// There is no setter, so every start written by Code carries the RUNWAY type.
        /// </summary>
        private StartType startType = StartType.RUNWAY;
        private RunwayEnd end;
        
        /// <summary>
        /// Gives an empty name the type name as a fallback and selects the BGLComp compiler. A null
        /// name is stored unchanged.
        /// </summary>
        private void constructor(string objectName)
        {
            this.type = SceneryObjectType.Start;
            if (objectName != String.Empty)
            {
                this.name = objectName;
            }
            else
            {
                this.name = this.type.ToString();
            }
            this.compiler = FSCompiler.BGLComp;

        }

        [System.ComponentModel.Category("Description")]
        public RunwayEnd End
        {
            get { return this.end; }
            set { this.end = value; }
        }

        [System.ComponentModel.Category("Description")]
        public StartType StartType
        {
            get { return this.startType;  }
        }

        [System.ComponentModel.Category("Location")]
        public string Latitude
        {
            get { return this.latitude.Value; }
            set { this.latitude.Value = value; }
        }

        [System.ComponentModel.Category("Location")]
        public string Longitude
        {
            get { return this.longitude.Value; }
            set { this.longitude.Value = value; }
        }

        [System.ComponentModel.Category("Location")]
        public double Altitude
        {
            get { return this.altitude.Value; }
            set { this.altitude.Value = value; }
        }
        [System.ComponentModel.Category("Description")]
        public double Heading
        {
            get { return this.heading; }
            set { this.heading = value; }
        }
        public override string Code(FSVersion compileVersion, FileType fileType)
        {
            XmlCode result = new XmlCode(false);
            result.OpenElement("RunwayStart");
            if (fileType == FileType.SDE)
            {
                result.Include(base.Code(compileVersion, fileType));
            }
            result.Attribute("type", this.startType.ToString(), false);
            // Decimal degrees are written directly, so the output format does not follow
            // DefinedUnits.Coordinates.
            result.Attribute("lat", this.latitude.Decimal, false);
            result.Attribute("lon", this.longitude.Decimal, false);
            result.Attribute("alt", this.altitude.Value, this.altitude.Format, false);
            result.Attribute("heading", this.heading, false);
            // The end value is written as its ToString result, and the two-argument CloseElement
            // makes it the element's final attribute.
            result.CloseElement("end", this.end.ToString());
            return result.Output;
        }
        public override ObjectDraw Draw()
        {
            throw new Exception("The method or operation is not implemented.");
        }
    }
}
