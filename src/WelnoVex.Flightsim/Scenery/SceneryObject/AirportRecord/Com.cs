/*
 * Represents one airport communication frequency record decoded from a scenery binary record. The
 * constructor fixes the object type and compiler, then decodes the bytes when more than one byte
 * is supplied. Decoding fills in the type, the frequency and an optional name, then replaces the
 * display name. Code turns the fields back into a Com XML element and adds the base SDE attributes
 * only for SDE output. The three properties expose the decoded values for editing.
 */
using System;
using System.ComponentModel;
using WelnoVex.General;
using WelnoVex.Flightsim.Common;
using WelnoVex.Flightsim.Enumerations;
using WelnoVex.Flightsim.Scenery.SceneryFile;

namespace WelnoVex.Flightsim.Scenery.SceneryObject.AirportRecord
{
    [Serializable]
    public class Com : SceneryBase
    {
        private string comName = string.Empty;
        private ComType comType;
        private double frequency;

        public Com(string objectName, byte[] rawdata, int offset, SceneryBase parent)
        {
            this.parent = parent;
            this.offset = offset;
            constructor(objectName);
            // An empty or one-byte array skips decoding, so comType keeps its default, frequency
            // stays 0 and comName stays empty.
            if (rawdata.Length > 1)
            {
                Decompile(rawdata);
            }
        }

        private void constructor(string objectName)
        {
            type = SceneryObjectType.Com;
            if (objectName != string.Empty)
            {
                name = objectName;
            }
            else
            {
                name = type.ToString();
            }
            compiler = FSCompiler.BGLComp;
        }

        public override string Code(FSVersion compileVersion, FileType fileType)
        {
            XmlCode xml = new XmlCode(false);
            xml.OpenElement("Com");
            if (fileType == FileType.SDE)
            {
                xml.Include(base.Code(compileVersion, fileType));
            }
            // Frequency is written with the 000.0000 pattern, so 122.8 becomes 122.8000, and the
            // name is upper-cased on output.
            xml.Attribute("frequency", frequency, "000.0000", false);
            xml.Attribute("type", comType.ToString(), false);
            xml.CloseElement("name", comName.ToUpper());
            return xml.Output;
        }

        public override ObjectDraw Draw()
        {
            throw new Exception("The method or operation is not implemented.");
        }

        public override void Decompile(byte[] rawdata)
        {
            base.Decompile(rawdata);
            // Bytes 2-5 hold the record size, 6-7 the type and 8-11 the encoded frequency, and
            // anything from byte 12 up to the record size is the name.
            int recordSize = BitConverter.ToInt32(rawdata, 2);
            comType = (ComType)BitConverter.ToInt16(rawdata, 6);
            frequency = FSConvert.BglFreqToDecimal(BitConverter.ToInt32(rawdata, 8));
            if (recordSize > 12)
            {
                // The name bytes pass through BitConverter.ToString as dash-separated hex text
                // before ConvertBitString reads them, and addOffset keeps the same slice for the
                // Bgl listing.
                comName = FSConvert.ConvertBitString(BitConverter.ToString(rawdata, 12, recordSize - 12), true);
                addOffset("name", 12, DataType.String, ByteArray.Get(rawdata, 12, recordSize - 12));
            }
            // This replaces any name given to the constructor. A frequency of 122.8 ends the name
            // with 122.800, and the ### pattern drops a leading zero, so 0.5 gives .500.
            name = "COM " + comType.ToString() + " " + frequency.ToString("###.000");
        }

        [Description("Comms Type")]
        [Category("Description")]
        public ComType ComType
        {
            get { return comType; }
            set { comType = value; }
        }

        [Description("Frequency for comms")]
        [Category("Description")]
        public double Frequency
        {
            get { return frequency; }
            set { frequency = value; }
        }

        [Description("Name of Comms")]
        [Category("Description")]
        public string ComName
        {
            get { return comName; }
            set { comName = value; }
        }
    }

}
