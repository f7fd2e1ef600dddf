using System;
using WelnoVex.Flightsim.Enumerations;
using WelnoVex.Flightsim.Scenery.SceneryFile;
using WelnoVex.Flightsim.Common;

namespace WelnoVex.Flightsim.Scenery.SceneryObject
{
    /// <summary>
    /// Library model placed by a scenery object: the GUID of the model and its scale.
    /// </summary>
    [Serializable]
    public class LibraryObject : SceneryBase
    {
        private Guid modelName = new Guid();
        private double scale = 1;

        public LibraryObject(string objectName, byte[] rawdata, int offset, SceneryBase parent)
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
            this.type = SceneryObjectType.LibraryObject;

            if (objectName != String.Empty)
                this.name = objectName;
            else
                this.name = this.type.ToString();

            this.compiler = FSCompiler.BGLComp;
        }

        public override string Code(WelnoVex.Flightsim.Enumerations.FSVersion compileVersion, WelnoVex.Flightsim.Scenery.SceneryFile.FileType fileType)
        {
            XmlCode xml = new XmlCode(false);
            xml.OpenElement("LibraryObject");

            // Base attributes are written only for SDE output.
            if (fileType == FileType.SDE)
                xml.Include(base.Code(compileVersion, fileType));

            xml.Attribute("name", "{" + this.modelName.ToString() + "}", false);
            xml.CloseElement("scale", this.scale);

            return xml.Output;
        }

        public override void Decompile(byte[] rawdata)
        {
            base.Decompile(rawdata);
            // Only the first 20 bytes belong to the library object: the model GUID and a float
            // scale. An attached object may follow them in the same array.
            this.modelName = new Guid(ByteArray.Get(rawdata, 0, 16));
            this.scale = BitConverter.ToSingle(rawdata, 16);
        }
    }
}
