using System;
using System.ComponentModel;
using WelnoVex.General;
using WelnoVex.Flightsim.Common;
using WelnoVex.Flightsim.Enumerations;
using WelnoVex.Flightsim.Scenery.SceneryObject;
using WelnoVex.Flightsim.Scenery.SceneryFile;

namespace WelnoVex.Flightsim.Scenery.SceneryElement
{
    public class DeleteRunway : SceneryBase
    {
        private RunwaySurface surface;
        private RunwayNumber runwayNumber;
        private RunwayDesignator runwayDesignator;

        /// <summary>
        /// A rawdata of zero or one byte skips decoding and leaves the three values at their
        /// defaults; a null array throws at the Length check.
        /// </summary>
        public DeleteRunway(string objectName,
                                 byte[] rawdata, int offset,
                                 SceneryBase parent)
        {
            this.parent = parent;
            this.offset = offset;

            // Do the base constructor stuff
            constructor(objectName);

            // Decompile the data if supplied
            if (rawdata.Length > 1) Decompile(rawdata);
        }

        private void constructor(string objectName)
        {
            type = SceneryObjectType.DeleteRunway;

            this.Constructor(objectName);

            compiler = FSCompiler.BGLComp;
        }

        #region Properties

        [Category("Data")]
        public RunwaySurface Surface
        {
            get { return surface; }
            set { surface = value; }
        }

        [Category("Data")]
        public RunwayNumber Number
        {
            get { return runwayNumber; }
            set { runwayNumber = value; }
        }

        [Category("Data")]
        public RunwayDesignator Designator
        {
            get { return runwayDesignator; }
            set { runwayDesignator = value; }
        }
        #endregion .

        public override string Code(FSVersion compileVersion, FileType fileType)
        {
            XmlCode xml = new XmlCode(false);

            xml.OpenElement("DeleteRunway");

            // Only SDE output carries the base object's code, and it is included right after the
            // element opens, so it comes before the surface and number attributes.
            if (fileType== FileType.SDE) xml.Include(base.Code(compileVersion, fileType));

            xml.Attribute("surface", surface.ToString(), false);
            xml.Attribute("number", runwayNumber.ToString(), false);
            
            // The designator is written through CloseElement, so it is the last value and ends the
            // element.
            xml.CloseElement("designator", runwayDesignator.ToString());

            return xml.Output;
        }


        public override void Decompile(byte[] rawdata)
        {
            
        }

    }
    
}
