using System;
using WelnoVex.Flightsim.Types;
using WelnoVex.Flightsim.Enumerations;
using WelnoVex.Flightsim.Scenery.SceneryFile;
using WelnoVex.Flightsim.Common;

namespace WelnoVex.Flightsim.Scenery.SceneryObject
{
    /// <summary>
    /// Object attached to a library object at a named attach point, with its orientation, bias and
    /// the attached library object, effect or beacon as child.
    /// </summary>
    [Serializable]
    public class AttachedObject : SceneryBase
    {
        private string attachpointName;
        private double pitch;
        private double bank;
        private FSDimension biasX = new FSDimension();
        private FSDimension biasY = new FSDimension();
        private FSDimension biasZ = new FSDimension();

        public AttachedObject(string objectName, byte[] rawdata, int offset, SceneryBase parent)
        {
            this.parent = parent;
            this.offset = offset;
            this.constructor(objectName);

            // Data of one byte or less is treated as a new empty object and is not decoded.
            if (rawdata.Length > 1)
                this.Decompile(rawdata, (int)FSVersion.FSX);
        }

        private void constructor(string objectName)
        {
            this.type = SceneryObjectType.AttachedObject;

            if (objectName != String.Empty)
                this.name = objectName;
            else
                this.name = this.type.ToString();

            this.compiler = FSCompiler.BGLComp;
        }

        public override string Code(WelnoVex.Flightsim.Enumerations.FSVersion compileVersion, WelnoVex.Flightsim.Scenery.SceneryFile.FileType fileType)
        {
            XmlCode xml = new XmlCode(false);
            xml.OpenElement("AttachedObject");

            // Base attributes are written only for SDE output.
            if (fileType == FileType.SDE)
                xml.Include(base.Code(compileVersion, fileType));

            xml.Attribute("attachpointName", this.attachpointName, false);
            xml.Attribute("instanceId", "{" + instanceID.ToString() + "}", false);
            xml.Attribute("pitch", this.pitch, false);
            xml.Attribute("bank", this.bank, false);
            xml.CloseAttribute("heading", this.heading);

            xml.OpenElement("BiasXYZ");
            xml.Attribute("biasX", this.biasX.Meters, false);
            xml.Attribute("biasY", this.biasY.Meters, false);
            xml.CloseElement("biasZ", this.biasZ.Meters);

            foreach (SceneryBase item in items)
            {
                xml.Include(item.Code(compileVersion, fileType));
            }

            xml.CloseElement("AttachedObject");
            return xml.Output;
        }

        /// <summary>
        /// The version is 9 or 10: the FSX record carries a 16-byte instance GUID and 4 more bytes
        /// after the bias, so its object data starts at 44 instead of 24.
        /// </summary>
        public override void Decompile(byte[] rawdata, int fsVersion)
        {
            base.Decompile(rawdata);
            // The type word at 0 holds the scenery object id of the attached object, the word at
            // 4 the offset of the attach point name, which ends the object data.
            int objectId = BitConverter.ToInt16(rawdata, 0);
            int nameOffset = BitConverter.ToInt16(rawdata, 4);
            this.pitch = FSConvert.BglAngleToDegrees(BitConverter.ToInt16(rawdata, 6));
            this.bank = FSConvert.BglAngleToDegrees(BitConverter.ToInt16(rawdata, 8));
            this.heading = FSConvert.BglAngleToDegrees(BitConverter.ToInt16(rawdata, 10));
            this.biasX.Meters = BitConverter.ToSingle(rawdata, 12);
            this.biasY.Meters = BitConverter.ToSingle(rawdata, 16);
            this.biasZ.Meters = BitConverter.ToSingle(rawdata, 20);

            int dataStart = 24;
            if (fsVersion == (int)FSVersion.FSX)
            {
                this.instanceID = new Guid(ByteArray.Get(rawdata, 24, 16));
                dataStart = 44;
            }

            this.attachpointName = FSConvert.ConvertBitString(BitConverter.ToString(rawdata, nameOffset, rawdata.Length - nameOffset), true);

            // Ids as in SceneryObject: 2 and 11 library object, 4 and 13 effect, 8 and 17 beacon.
            // Another id leaves the attached object without a child.
            SceneryObjectType childType;
            switch (objectId)
            {
                case 2:
                case 11:
                    childType = SceneryObjectType.LibraryObject;
                    break;
                case 4:
                case 13:
                    childType = SceneryObjectType.Effect;
                    break;
                case 8:
                case 17:
                    childType = SceneryObjectType.Beacon;
                    break;
                default:
                    return;
            }
            SceneryBase child = ObjectFactory.New(childType, "", ByteArray.Get(rawdata, dataStart, nameOffset - dataStart), this.offset + dataStart, this);
            items.Add(child);
        }
    }
}
