using System;
using WelnoVex.Flightsim.Common;
using WelnoVex.General;
using WelnoVex.Flightsim.Types;
using WelnoVex.Flightsim.Enumerations;
using WelnoVex.Flightsim.Scenery;
using WelnoVex.Flightsim.Scenery.SceneryFile;

namespace WelnoVex.Flightsim.Scenery.SceneryObject.AirportRecord
{
    [Serializable]
    public class TaxiwayParking : SceneryBase
    {
        public TaxiwayParking(String objectName, int indexer, byte[] rawdata, int offset, SceneryBase parent)
        {
            this.parent = parent;
            this.offset = offset;

            constructor(objectName, indexer);
            // Arrays of zero or one bytes leave every field at its default.
            if (rawdata.Length > 1) Decompile(rawdata);
        }
        private void constructor(String objectName, int indexer)
        {
            index = indexer;
            type = SceneryObjectType.TaxiwayParking;
            if (objectName != String.Empty) { name = objectName; }
                else { name = type.ToString(); }

            compiler = FSCompiler.BGLComp;
        }
    /*------------------------------------------------------------------------------------------------*/	
        public override String Code(FSVersion compileVersion, FileType fileType)
        {
            XmlCode xml = new XmlCode(false);
            xml.OpenElement("TaxiwayParking");
            if (fileType == FileType.SDE) xml.Include(base.Code(compileVersion, fileType));

            xml.Attribute("index", index, false);
            // Bias offsets are written only when both coordinates are exactly zero, so a spot
            // placed at 0°, 0° is also emitted as biasX/biasZ. Otherwise lat and lon are written.
            if (latitude.Decimal == 0 && longitude.Decimal == 0)
            {
                xml.Attribute("biasX", biasX.Meters, false);
                xml.Attribute("biasZ", biasZ.Meters, false);
            }
            else
            {
                xml.Attribute("lat", latitude.Decimal, false);
                xml.Attribute("lon", longitude.Decimal, false);
            }
            xml.Attribute("heading", heading, false);
            // Radius goes out through its Value and Format pair, not as raw meters.
            xml.Attribute("radius", radius.Value, radius.Format, false);
            xml.Attribute("type", parkingType.ToString(), false);
            xml.Attribute("name", parkingName.ToString(), false);
            xml.Attribute("number", number, false);
            xml.Attribute("airlineCodes", AirlineCodes, true);
            xml.Attribute("teeOffset1", teeOffset1, true);
            xml.Attribute("teeOffset2", teeOffset2, true);
            xml.Attribute("teeOffset3", teeOffset3, true);
            xml.Attribute("teeOffset4", teeOffset4, true);

            xml.CloseElement("pushBack", pushback.ToString());

            return xml.Output;
        }
        public override ObjectDraw Draw()
        {
            throw new Exception("The method or operation is not implemented.");
        }
/*------------------------------------------------------------------------------------------------*/	
        public override void Decompile(byte[] rawdata)
        {
            base.Decompile(rawdata);

        // Data Section 1
            int dat = BitConverter.ToInt32(rawdata, 0);
            // Header word layout: bits 0–5 parking name, 6–7 pushback, 8–11 parking type, 12–23
            // spot number, 24–31 number of airline codes.
            int parkingNameValue = (int)BitMath.Unpack(dat,  0,  5);
            // A negative result is moved into the 0–63 range of a 6-bit field by adding 64 before
            // the enum cast.
            if(parkingNameValue<0) parkingNameValue += 64;
                parkingName = (ParkingName)parkingNameValue;
            pushback = (ParkingPushback)BitMath.Unpack(dat,  6,  7);
            parkingType = (ParkingType)BitMath.Unpack(dat,  8, 11);
            number = (int)BitMath.Unpack(dat, 12, 23);
            // The custom format " ####" puts a space before the digits and drops zeros. Number 12
            // gives the type name plus " 12", and number 0 gives the type name plus a single
            // space.
            name = parkingType.ToString() + number.ToString(" ####"); // So we can see what the parking spots are called within the Parking Tree
            airlineCodeCount = (int)BitMath.Unpack(dat, 24, 31);

            radius.Meters = BitConverter.ToSingle(rawdata, 4);
            heading = BitConverter.ToSingle(rawdata, 8);

        // FS9 or FSX check
            fsVersion = "FS9";
            int longStart = 12;
            // Removing the airline codes leaves the fixed part of the record. Only a fixed part of
            // exactly 36 bytes counts as FSX, and every other size is read as FS9. Example: an FSX
            // spot with two codes is 44 bytes long, and 44 − 2×4 = 36.
            int remainder = rawdata.Length - (airlineCodeCount * 4);
            if(remainder == 36)
            {
                fsVersion = "FSX";
                teeOffset1 = BitConverter.ToSingle(rawdata, 12);
                teeOffset2 = BitConverter.ToSingle(rawdata, 16);
                teeOffset3 = BitConverter.ToSingle(rawdata, 20);
                teeOffset4 = BitConverter.ToSingle(rawdata, 24);
                addOffset("teeOffset1", 12, DataType.Float);
                addOffset("teeOffset2", 16, DataType.Float);
                addOffset("teeOffset3", 20, DataType.Float);
                addOffset("teeOffset4", 24, DataType.Float);
                // After the four tee offsets, the coordinates move from byte 12 to byte 28. For
                // FS9 records the tee offsets stay at 0.
                longStart = 28;
            }

            // Longitude comes before latitude in the record, each as a 32-bit integer handed to
            // the coordinate type's Bgl setter.
            longitude.Bgl = BitConverter.ToInt32(rawdata, longStart);
            latitude.Bgl = BitConverter.ToInt32(rawdata, longStart + 4);
            addOffset("longitude", longStart, DataType.DWord);
            addOffset("latitude", longStart + 4, DataType.DWord);

            // longStart now points at the first airline code and then advances 4 bytes per code.
            longStart += 8;

            if (airlineCodeCount > 0) 
            {
                // The whole code block of airlineCodeCount × 4 bytes is registered as one String
                // offset before the codes are decoded one at a time.
                addOffset("airlineCodes", longStart, DataType.String, ByteArray.Get(rawdata, longStart, airlineCodeCount * 4));

                // Data Section 2 (Airline codes imported are 4 letters)
                // Each code takes 4 bytes and is joined with ", "; the last separator is removed
                // afterwards.
                for (int i=0; i<airlineCodeCount; i++)
                {
                    airlineCodes += FSConvert.ConvertBitString(BitConverter.ToString(rawdata, longStart, 4), true) + ", ";
                    longStart += 4;
                }
                airlineCodes = airlineCodes.Substring(0, airlineCodes.Length - 2);
            }
        }
/*************************************************************************************************
 *  PROPERTIES
 *************************************************************************************************/ 
        [System.ComponentModel.Category("Object")]
        public String FSVersion
        {
            get { return fsVersion; }
        }

        [System.ComponentModel.Category("Description")]
        public int Index
        {
            get { return index; }
            set { index = value; }
        }

        [System.ComponentModel.Category("Description")]
        public String AirlineCodes
        {
            get { return airlineCodes; }
            set { airlineCodes = value; }
        }

        [System.ComponentModel.Category("Dimensions")]
        public float TeeOffset1
        {
            get { return teeOffset1; }
            set { teeOffset1 = value; }
        }
        [System.ComponentModel.Category("Dimensions")]
        public float TeeOffset2
        {
            get { return teeOffset2; }
            set { teeOffset2 = value; }
        }
        [System.ComponentModel.Category("Dimensions")]
        public float TeeOffset3
        {
            get { return teeOffset3; }
            set { teeOffset3 = value; }
        }
        [System.ComponentModel.Category("Dimensions")]
        public float TeeOffset4
        {
            get { return teeOffset4; }
            set { teeOffset4 = value; }
        }

        [System.ComponentModel.Category("Dimensions")]
        public double BiasX
        {
            get { return biasX.Value; }
            set { biasX.Value = value; }
        }

        [System.ComponentModel.Category("Dimensions")]
        public double BiasZ
        {
            get { return biasZ.Value; }
            set { biasZ.Value = value; }
        }

        [System.ComponentModel.Category("Description")]
        public ParkingName ParkingName
        {
            get { return parkingName; }
            set { parkingName = value; }
        }
        [System.ComponentModel.Category("Description")]
        public ParkingPushback Pushback
        {
            get { return pushback; }
            set { pushback = value; }
        }
        [System.ComponentModel.Category("Description")]
        public ParkingType ParkingType
        {
            get { return parkingType; }
            set { parkingType = value; }
        }
        [System.ComponentModel.Category("Description")]
        public int Number
        {
            get { return number; }
            set { number = value; }
        }

        [System.ComponentModel.Category("Dimensions")]
        public double Radius
        {
            get { return radius.Value; }
            set { radius.Value = value; }
        }

        [System.ComponentModel.Category("Location")]
        public double Heading
        {
            get { return heading; }
            set { heading = value; }
        }

        [System.ComponentModel.Category("Location")]
        public String Latitude
        {
            get { return latitude.Value; }
            set { latitude.Value = value; }
        }
        [System.ComponentModel.Category("Location")]
        public String Longitude
        {
            get { return longitude.Value; }
            set { longitude.Value = value; }
        }

        private String airlineCodes = String.Empty;
        private FSDimension radius = new FSDimension();
        private FSDimension biasX = new FSDimension();
        private FSDimension biasZ = new FSDimension();
        private float teeOffset1;
        private float teeOffset2;
        private float teeOffset3;
        private float teeOffset4;

        private String fsVersion;
        private ParkingName parkingName;
        private ParkingPushback pushback;
        private ParkingType parkingType;
        private int number;
        /// <summary>
        /// Taken from the header word and used both in the version length check and as the bound of
        /// the airline code loop.
        /// </summary>
        private int airlineCodeCount;
        private int index;
    }
}
