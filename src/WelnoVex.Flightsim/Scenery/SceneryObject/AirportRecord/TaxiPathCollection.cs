using System;
using WelnoVex.Flightsim.Common;
using WelnoVex.Flightsim.Scenery.SceneryObject;
using WelnoVex.Flightsim.Enumerations;
using WelnoVex.Flightsim.Scenery.SceneryFile;

namespace WelnoVex.Flightsim.Scenery.SceneryObject.AirportRecord
{
    public class TaxiPathCollection : SceneryBase
    {

        public TaxiPathCollection(string objectName,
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
            type = SceneryObjectType.TaxiwayPaths;

            if (objectName != string.Empty)
            {
                name = objectName;
            }
            else
            {
                name = type.ToString();
            }

            compiler = FSCompiler.BGLComp;

            // Registers a metadata entry for TaxiwayPath in children; the parsed paths go into
            // items, not children.
            children.Add(MetaDataFactory.New(SceneryObjectType.TaxiwayPath, 0, -1));

            treeOrder = "TaxiwayPath";

        }

        public override string Code(FSVersion compileVersion, FileType fileType)
        {
            XmlCode xml = new XmlCode(false);

            foreach (SceneryBase ch in items)
            {
                xml.Include(ch.Code(compileVersion, fileType));
            }

            return xml.Output;
        }

        public override WelnoVex.Flightsim.Scenery.SceneryObject.ObjectDraw Draw()
        {
            throw new Exception("The method or operation is not implemented.");
        }


        public override void Decompile(byte[] rawdata)
        {
            base.Decompile(rawdata);

            // Records start at byte 8 and are 20 bytes each: with a count of 3 they sit at 8, 28
            // and 48, and the last one ends at byte 68.
            int pathSize = 20;
            int pos = 8;

            // The count is a signed 16-bit value at byte 6, so a count of zero or a negative count
            // adds no paths.
            int pathCount = System.BitConverter.ToInt16(rawdata, 6);

            for (int i = 0; i < pathCount; i++)
            {
                TaxiwayPath tw = new TaxiwayPath("Taxiway Path",
                                        ByteArray.Get(rawdata, pos, pathSize),
                                        this.offset + pos, this);
                pos += pathSize;
                items.Add(tw);
            }
        }

    }
}
