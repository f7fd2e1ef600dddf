using System;
using WelnoVex.Flightsim.Types;
using WelnoVex.Flightsim.Enumerations;
using WelnoVex.Flightsim.Scenery.SceneryFile;
using WelnoVex.Flightsim.Common;

namespace WelnoVex.Flightsim.Scenery.SceneryObject
{
    /// <summary>
    /// Trigger area of a scenery object: its type and height, with a fuel or weather trigger child
    /// that holds the data and the vertices.
    /// </summary>
    [Serializable]
    public class Trigger : SceneryBase
    {
        private string triggerType = "REFUEL_REPAIR";
        private FSDimension triggerHeight = new FSDimension();

        public Trigger(string objectName, byte[] rawdata, int offset, SceneryBase parent)
        {
            this.parent = parent;
            this.offset = offset;
            this.constructor(objectName);

            // Data of one byte or less is treated as a new empty object and is not decoded.
            if (rawdata.Length > 1)
                this.Decompile(rawdata);
        }

        private void constructor(string objectName)
        {
            this.type = SceneryObjectType.Trigger;

            if (objectName != String.Empty)
                this.name = objectName;
            else
                this.name = this.type.ToString();

            this.compiler = FSCompiler.BGLComp;
        }

        public override string Code(WelnoVex.Flightsim.Enumerations.FSVersion compileVersion, WelnoVex.Flightsim.Scenery.SceneryFile.FileType fileType)
        {
            XmlCode xml = new XmlCode(false);
            xml.OpenElement("Trigger");

            // Base attributes are written only for SDE output.
            if (fileType == FileType.SDE)
                xml.Include(base.Code(compileVersion, fileType));

            xml.Attribute("type", this.triggerType, false);
            xml.CloseAttribute("triggerHeight", this.triggerHeight.Value, this.triggerHeight.Format);

            foreach (SceneryBase item in items)
            {
                xml.Include(item.Code(compileVersion, fileType));
            }

            xml.CloseElement("Trigger");
            return xml.Output;
        }

        public override void Decompile(byte[] rawdata)
        {
            base.Decompile(rawdata);
            // A type word of 0 is a refuel and repair trigger, any other value a weather trigger.
            SceneryObjectType childType = SceneryObjectType.FuelTrigger;
            if (BitConverter.ToInt16(rawdata, 0) != 0)
            {
                this.triggerType = "WEATHER";
                childType = SceneryObjectType.WeatherTrigger;
            }
            this.triggerHeight.Meters = BitConverter.ToSingle(rawdata, 2);

            // The trigger data from byte 6 to the end of the record belongs to the child.
            SceneryBase child = ObjectFactory.New(childType, "", ByteArray.Get(rawdata, 6, rawdata.Length - 6), this.offset + 6, this);
            items.Add(child);
        }
    }
}
