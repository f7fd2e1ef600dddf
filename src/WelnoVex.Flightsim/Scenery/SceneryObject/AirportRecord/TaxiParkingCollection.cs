using System;
using WelnoVex.Flightsim.Enumerations;
using WelnoVex.Flightsim.Scenery.SceneryFile;
using WelnoVex.Flightsim.Common;
using WelnoVex.General;

namespace WelnoVex.Flightsim.Scenery.SceneryObject.AirportRecord
{
    public class TaxiParkingCollection : WelnoVex.Flightsim.Scenery.SceneryObject.SceneryBase
    {
        public TaxiParkingCollection(string objectName, byte[] rawdata, int offset, SceneryBase parent)
        {
            this.parent = parent;
            this.offset = offset;
            this.constructor(objectName);

            if (rawdata.Length > 1)
                this.Decompile(rawdata);
        }

        private void constructor(string objectName)
        {
            this.type = SceneryObjectType.TaxiwayParkings;

            if (objectName != String.Empty)
                this.name = objectName;
            else
                this.name = this.type.ToString();

            this.compiler = FSCompiler.BGLComp;

            // Registers a TaxiwayParking entry from MetaDataFactory in children, which is separate
            // from the decoded items list.
            this.children.Add(MetaDataFactory.New(SceneryObjectType.TaxiwayParking, 0, -1));

            this.treeOrder = "TaxiwayParking";
        }

        public override string Code(WelnoVex.Flightsim.Enumerations.FSVersion compileVersion, WelnoVex.Flightsim.Scenery.SceneryFile.FileType fileType)
        {
            XmlCode xml = new XmlCode(false);

            foreach (SceneryBase child in this.items)
                xml.Include(child.Code(compileVersion, fileType));

            return xml.Output;
        }

        public override ObjectDraw Draw()
        {
            throw new Exception("The method or operation is not implemented.");
        }

        public override void Decompile(byte[] rawdata)
        {
            base.Decompile(rawdata);

            this.bglID = BitConverter.ToInt16(rawdata, 0);
            int fixedBytes = 20;

            // ParkingX records (id 61) use a 36-byte fixed part per parking instead of 20.
            if ((AirportElementID)this.bglID == AirportElementID.ParkingX)
                fixedBytes = 36;

            int itemCount = 0;
            // The parking count is the 16-bit value at offset 6. Entries start at offset 8 and
            // follow one another with no gaps.
            int numItems = BitConverter.ToInt16(rawdata, 6);

            int pos = 8;

            for (int i = 0; i < numItems; i++)
            {
                int def = BitConverter.ToInt32(rawdata, pos);
                // The entry length is the fixed part plus four bytes per unit of the field
                // unpacked from def with bounds 24 and 31. For example, a value of 3 gives 20 + 12
                // = 32 bytes, or 36 + 12 = 48 bytes for ParkingX.
                int entryBytes = fixedBytes + (int)BitMath.Unpack(def, 24, 31) * 4;

                // Taxi Parking
                TaxiwayParking taxiParking = new TaxiwayParking(String.Empty, itemCount, ByteArray.Get(rawdata, pos, entryBytes), this.offset + pos, this);
                pos += entryBytes;
                this.items.Add(taxiParking);
                itemCount++;
            }

        }
    }
}
