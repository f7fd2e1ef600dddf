using System;
using WelnoVex.General;
using WelnoVex.Flightsim.Types;
using WelnoVex.Flightsim.Enumerations;
using WelnoVex.Flightsim.Scenery.SceneryFile;
using WelnoVex.Flightsim.Common;

namespace WelnoVex.Flightsim.Scenery.SceneryObject
{
    /// <summary>
    /// Windsock with its pole height, sock length, the colours of pole and sock and a lighted flag.
    /// </summary>
    [Serializable]
    public class Windsock : SceneryBase
    {
        private FSDimension poleHeight = new FSDimension();
        private FSDimension sockLength = new FSDimension();
        private byte[] poleColor = new byte[4];
        private byte[] sockColor = new byte[4];
        private bool lighted;

        public Windsock(string objectName, byte[] rawdata, int offset, SceneryBase parent)
        {
            this.parent = parent;
            this.offset = offset;
            this.constructor(objectName);

            // An array of zero or one byte counts as no data, and the default values stay.
            if (rawdata.Length > 1)
                this.Decompile(rawdata);
        }

        private void constructor(string objectName)
        {
            this.type = SceneryObjectType.Windsock;

            // An empty name falls back to the type name, so the object is called Windsock.
            if (objectName != String.Empty)
                this.name = objectName;
            else
                this.name = this.type.ToString();

            this.compiler = FSCompiler.BGLComp;
        }

        public override string Code(WelnoVex.Flightsim.Enumerations.FSVersion compileVersion, WelnoVex.Flightsim.Scenery.SceneryFile.FileType fileType)
        {
            XmlCode xml = new XmlCode(false);
            xml.OpenElement("Windsock");

            if (fileType == FileType.SDE)
                xml.Include(base.Code(compileVersion, fileType));

            xml.Attribute("poleHeight", this.poleHeight.Value, this.poleHeight.Format, false);
            xml.Attribute("sockLength", this.sockLength.Value, this.sockLength.Format, false);
            xml.CloseAttribute("lighted", this.lighted);

            // Each colour is stored blue, green, red, then an unused byte.
            xml.OpenElement("PoleColor");
            xml.Attribute("red", this.poleColor[2], false);
            xml.Attribute("green", this.poleColor[1], false);
            xml.CloseElement("blue", this.poleColor[0]);
            xml.OpenElement("SockColor");
            xml.Attribute("red", this.sockColor[2], false);
            xml.Attribute("green", this.sockColor[1], false);
            xml.CloseElement("blue", this.sockColor[0]);

            xml.CloseElement("Windsock");
            return xml.Output;
        }

        public override void Decompile(byte[] rawdata)
        {
            base.Decompile(rawdata);
            // Pole height and sock length are floats in meters, followed by the two colours and a
            // flags word whose bit 0 is the lighted flag; 18 bytes in all.
            this.poleHeight.Meters = BitConverter.ToSingle(rawdata, 0);
            this.sockLength.Meters = BitConverter.ToSingle(rawdata, 4);
            // These reads replace the default arrays with bytes 8 to 11 and 12 to 15 of the
            // record.
            this.poleColor = ByteArray.Get(rawdata, 8, 4);
            this.sockColor = ByteArray.Get(rawdata, 12, 4);
            // Only bit 0 of the word matters: a flags word of 3 gives true, and 2 gives false.
            this.lighted = new Flags().Get(BitConverter.ToUInt16(rawdata, 16), 0);
        }
    }
}
