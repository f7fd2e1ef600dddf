using System;
using WelnoVex.Flightsim.Enumerations;
using WelnoVex.Flightsim.Scenery.SceneryFile;
using WelnoVex.Flightsim.Common;

namespace WelnoVex.Flightsim.Scenery.SceneryObject
{
    [Serializable]
    public class Effect : SceneryBase
    {
        private string effectName;
        private string effectParameters;

        public Effect(string objectName, byte[] rawdata, int offset, SceneryBase parent)
        {
            this.parent = parent;
            this.offset = offset;
            this.constructor(objectName);

            // Empty or one-byte input skips decoding and leaves both strings null.
            if (rawdata.Length > 1)
                this.Decompile(rawdata);
        }

        private void constructor(string objectName)
        {
            this.type = SceneryObjectType.Effect;

            if (objectName != String.Empty)
                this.name = objectName;
            else
                this.name = this.type.ToString();

            this.compiler = FSCompiler.BGLComp;
        }

        public override string Code(WelnoVex.Flightsim.Enumerations.FSVersion compileVersion, WelnoVex.Flightsim.Scenery.SceneryFile.FileType fileType)
        {
            XmlCode xml = new XmlCode(false);
            xml.OpenElement("Effect");

            // Base-class attributes are written only for SDE output.
            if (fileType == FileType.SDE)
                xml.Include(base.Code(compileVersion, fileType));
            
            xml.Attribute("effectName", this.effectName);
            xml.CloseElement("effectParams", this.EffectParameters);

            return xml.Output;
        }

        public override ObjectDraw Draw()
        {
            throw new Exception("The method or operation is not implemented.");
        }

        public override void Decompile(byte[] rawdata)
        {
            base.Decompile(rawdata);
            this.effectName = FSConvert.ConvertBitString(BitConverter.ToString(rawdata, 0, 80), true);
            // rawdata must hold at least 80 bytes, and fewer makes BitConverter.ToString throw
            // ArgumentOutOfRangeException. Exactly 80 bytes gives an empty hex string for the
            // parameters.
            this.effectParameters = FSConvert.ConvertBitString(BitConverter.ToString(rawdata, 80, rawdata.Length-80), true);
        }

        #region Properties

        public string EffectName
        {
            get { return effectName; }
            set { effectName = value; }
        }

        public string EffectParameters
        {
            get { return effectParameters; }
            set { effectParameters = value; }
        }

        #endregion
    }
}
