using System;
using System.ComponentModel;
using WelnoVex.General;
using WelnoVex.Flightsim.Common;
using WelnoVex.Flightsim.Enumerations;
using WelnoVex.Flightsim.Scenery.SceneryFile;

namespace WelnoVex.Flightsim.Scenery.SceneryObject
{
    [Serializable]
    public class Beacon : SceneryBase
    {
        private BeaconType beaconType;
        private BeaconBaseType beaconBaseType;

        public Beacon(string objectName, byte[] rawdata, int offset, SceneryBase parent)
        {
            this.parent = parent;
            this.offset = offset;
            constructor(objectName);
            // Arrays of zero or one byte skip decoding, so both enums keep their default values.
            if (rawdata.Length > 1)
            {
                Decompile(rawdata);
            }
        }

        private void constructor(string objectName)
        {
            type = SceneryObjectType.Beacon;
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
            xml.OpenElement("Beacon");
            if (fileType == FileType.SDE)
            {
                xml.Include(base.Code(compileVersion, fileType));
            }
            // Only the two enum names are written; the numeric code they were decoded from is not.
            xml.Attribute("type", beaconType.ToString(), false);
            xml.CloseElement("baseType", beaconBaseType.ToString());
            return xml.Output;
        }

        public override ObjectDraw Draw()
        {
            throw new Exception("The method or operation is not implemented.");
        }

        public override void Decompile(byte[] rawdata)
        {
            base.Decompile(rawdata);
            int type = BitConverter.ToInt16(rawdata, 0);
            // Codes 501-503 are civilian and 504-506 military, and each trio runs airport,
            // heliport, sea base; for example, 505 gives MILITARY with HELIPORT.
            switch (type)
            {
                case 501:
                    beaconType = BeaconType.CIVILIAN;
                    beaconBaseType = BeaconBaseType.AIRPORT;
                    break;
                case 502:
                    beaconType = BeaconType.CIVILIAN;
                    beaconBaseType = BeaconBaseType.HELIPORT;
                    break;
                case 503:
                    beaconType = BeaconType.CIVILIAN;
                    beaconBaseType = BeaconBaseType.SEA_BASE;
                    break;
                case 504:
                    beaconType = BeaconType.MILITARY;
                    beaconBaseType = BeaconBaseType.AIRPORT;
                    break;
                case 505:
                    beaconType = BeaconType.MILITARY;
                    beaconBaseType = BeaconBaseType.HELIPORT;
                    break;
                case 506:
                    beaconType = BeaconType.MILITARY;
                    beaconBaseType = BeaconBaseType.SEA_BASE;
                    break;
                default:
                    throw (new Exception("Unexpected Beacon type encountered"));
            }
        }

        [Category("Description")]
        public BeaconType Beacon_Type
        {
            get { return beaconType; }
            set { beaconType = value; }
        }

        [Category("Description")]
        public BeaconBaseType BeaconBase_Type
        {
            get { return beaconBaseType; }
            set { beaconBaseType = value; }
        }
    }
}
