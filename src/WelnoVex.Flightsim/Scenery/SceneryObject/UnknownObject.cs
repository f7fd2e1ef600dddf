/*
 * Holds a scenery record of unrecognised kind, keeping only the base fields. The constructor sets
 * the Unknown type and the name, then decodes any non-null byte array, which stores the raw bytes,
 * the first 16-bit value and the length. Code emits only the base SDE attributes, with no element
 * of its own, for every file type.
 */
using System;
using System.ComponentModel;
using WelnoVex.General;
using WelnoVex.Flightsim.Common;
using WelnoVex.Flightsim.Enumerations;
using WelnoVex.Flightsim.Scenery.SceneryFile;


namespace WelnoVex.Flightsim.Scenery.SceneryObject
{
    [Serializable]
    public class UnknownObject : SceneryBase
    {
        /// <summary>
        /// Decoding here never sets id; it changes only through the ID property.
        /// </summary>
        private int id;
        public UnknownObject(string objectName, byte[] rawdata, int offset, SceneryBase parent)
        {
            this.parent = parent;
            this.offset = offset;
            type = SceneryObjectType.Unknown;
            if (objectName != string.Empty)
            {
                name = objectName;
            }
            else
            {
                name = type.ToString();
            }
            // Only null is checked, not length, and the base decoding reads a 16-bit value, so the
            // array needs at least two bytes.
            if (rawdata != null)
            {
                Decompile(rawdata);
            }
        }

        [Browsable(false)]
        public int ID
        {
            get { return id; }
            set { id = value; }
        }

        public override string Code(FSVersion compileVersion, FileType fileType)
        {
            XmlCode xml = new XmlCode(false);
            xml.Include(base.Code(compileVersion, fileType));
            return xml.Output;
        }

        public override ObjectDraw Draw()
        {
            throw new Exception("The method or operation is not implemented.");
        }

        public override void Decompile(byte[] rawdata)
        {
            base.Decompile(rawdata);
        }
    }
}
