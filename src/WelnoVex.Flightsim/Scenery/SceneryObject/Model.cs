using System;
using Microsoft.VisualBasic;
using WelnoVex.Flightsim.Common;
using WelnoVex.General;
using WelnoVex.Flightsim.Enumerations;
using WelnoVex.Flightsim.Scenery.SceneryFile;

namespace WelnoVex.Flightsim.Scenery.SceneryObject
{

    public class Model : SceneryBase
    {
        public Model(string objectName, byte[] rawdata, int offset, SceneryBase parent)
        {
            this.parent = parent;
            this.offset = offset;

            constructor(objectName);

            if (rawdata.Length > 1) Decompile(rawdata);
        }
        private void constructor(string objectName)
        {
            type = SceneryObjectType.ModelData;
            if (objectName != string.Empty) { name = objectName; }
                else { name = type.ToString(); }

            compiler = FSCompiler.BGLComp;
        }
    /*------------------------------------------------------------------------------------------------*/	
    /*------------------------------------------------------------------------------------------------*/	
        public override string Code(FSVersion compileVersion, FileType fileType)
        {
            XmlCode xml = new XmlCode(false);
            xml.OpenElement("ModelData");
            if (fileType == FileType.SDE) xml.Include(base.Code(compileVersion, fileType));

            xml.Attribute("sourceFile", sourceFile, false);
            xml.CloseElement("fileOffset", fileOffset);

            return xml.Output;
        }
    /*------------------------------------------------------------------------------------------------*/	
        public override void Decompile(byte[] rawdata)
        {
            base.Decompile(rawdata);

            getSections(rawdata);

        // RIFF
            pointer = riffPointer + 4;
            mMDLType = FSConvert.ConvertBitString(BitConverter.ToString(rawdata, pointer, 4), false);
            // Any type string other than "MDL9" or "MDLX" matches neither case, so mdlType, the
            // box sizes and the texture list stay unset.
            switch(mMDLType)
            {
                case "MDL9": //FS9
                    mdlType = "FS9";
                    readMDLH(rawdata);
                    readBBOX(rawdata);
                    readTEXT(rawdata);
                    break;
                case "MDLX": //FSX
                    mdlType = "FSX";
                    readNameX(rawdata);
                    readBBOX(rawdata);
                    readTEXTX(rawdata);
                    break;
            }
        }
        private void getSections(byte[] data)
        {
            // BitConverter.ToString writes each byte as two hex digits plus a dash, so byte k
            // starts at 1-based character 3k + 1 of this string.
            string hexString = BitConverter.ToString(data);	
            riffPointer = 4;

            // Dividing the 1-based InStr position by 3 gives back the byte index k, and + 4 steps
            // over the tag itself. Example: a tag at byte 20 is found at character 61, 61 / 3 =
            // 20, so the pointer is 24. An absent tag gives InStr 0 and so a pointer of 4.
            isftPointer = (Strings.InStr(hexString, "49-53-46-54-", CompareMethod.Binary) / 3) + 4;
            bboxPointer = (Strings.InStr(hexString, "42-42-4F-58-", CompareMethod.Binary) / 3) + 4;
            mdlhPointer = (Strings.InStr(hexString, "4D-44-4C-48-", CompareMethod.Binary) / 3) + 4;
            textPointer = (Strings.InStr(hexString, "54-45-58-54-", CompareMethod.Binary) / 3) + 4;
			
            namePointer = (Strings.InStr(hexString, "4D-44-4C-4E-", CompareMethod.Binary) / 3) + 4;
        }
    /*------------------------------------------------------------------------------------------------*/	
        private void readMDLH(byte[] rawdata)
        {
            pointer = mdlhPointer + 16;
        }
        private void readISFT(byte[] rawdata)
        {
            pointer = isftPointer;
            int length = BitConverter.ToInt32(rawdata, pointer);
            pointer += 4;
            makeMDLVersion = FSConvert.ConvertBitString(BitConverter.ToString(rawdata, pointer, length), false);
        }
        private void readBBOX(byte[] rawdata)
        {
            // The box values start 4 bytes after the end of the tag. Six floats follow in x, z, y
            // order, first for the minimum corner and then for the maximum.
            pointer = bboxPointer + 4;
            x_min = BitConverter.ToSingle(rawdata, pointer);
            z_min = BitConverter.ToSingle(rawdata, pointer + 4);
            y_min = BitConverter.ToSingle(rawdata, pointer + 8);
            x_max = BitConverter.ToSingle(rawdata, pointer + 12);
            z_max = BitConverter.ToSingle(rawdata, pointer + 16);
            y_max = BitConverter.ToSingle(rawdata, pointer + 20);

            // Each size is the extent along one axis; for example, x_min −5 and x_max 15 give
            // xSize 20.
            xSize = x_max - x_min;
            zSize = z_max - z_min;
            ySize = y_max - y_min;
        }
        private void readTEXT(byte[] rawdata)
        {
            pointer = textPointer;
            // The TEXT section starts with a 4-byte length, then a 16-bit value that must equal
            // 183. Any other value leaves textureList untouched.
            textLength = BitConverter.ToInt32(rawdata, pointer);
            pointer += 4;
            int t = BitConverter.ToInt16(rawdata, pointer);		// Should be 183
            pointer += 2;
            if (t != 183) return;
            int cnt = BitConverter.ToInt16(rawdata, pointer);		// Qty of Texture File References
            textureList = new string[cnt];
            pointer += 2;
            // t is reused here only to step over a 32-bit field; the loop below resets it as its
            // counter.
            t = BitConverter.ToInt32(rawdata, pointer);			// Filesize I think
            pointer += 4;
            for (t = 1; t <= cnt; t++)
            {
                // Each FS9 texture entry is 80 bytes: 16 bytes skipped, then a 64-byte file name.
                pointer += 16;
                string fn = FSConvert.ConvertBitString(BitConverter.ToString(rawdata, pointer, 64), false);	// Texture Filename
                // Field 1 of the name split on "." is kept, ".BMP" is appended and the result is
                // lowercased, so every FS9 entry ends in ".bmp".
                textureList[t - 1] = WelnoVex.General.Common.NthField(fn, ".", 1) + ".BMP";
                textureList[t - 1] = textureList[t - 1].ToLower();
                pointer += 64;
            }
        }
        private void readTEXTX(byte[] rawdata)
        {
            // A pointer of 4 is what getSections leaves when the tag is not found.
            if (textPointer == 4) return;                           //No TEXT section
            try
            {
                pointer = textPointer;
                // There doesn't seem to be a 183 check here.
                    int cnt = BitConverter.ToInt32(rawdata, pointer) / 64;	                        // Qty of Texture File References
                    textureList = new string[cnt];
                pointer += 4;
                for (int i = 1; i <= cnt; i++)
                {
                    string fn = FSConvert.ConvertBitString(BitConverter.ToString(rawdata, pointer, 64), false);	// Texture Filename
                    // FSX names get ".DDS" instead of ".BMP" and are lowercased the same way.
                    textureList[i - 1] = WelnoVex.General.Common.NthField(fn, ".", 1) + ".DDS";
                    textureList[i - 1] = textureList[i - 1].ToLower();
                    pointer += 64;
                }
            }
            catch (Exception ex)
            {
                throw (new Exception(ex.Message));
            }
        }
        private void readNameX(byte[] rawdata)
        {
            pointer = namePointer;
            // Reads one byte less than the stored length, and the result replaces the name set by
            // the constructor.
            int nameLength = BitConverter.ToInt32(rawdata, pointer) - 1;
            pointer += 4;
            name = FSConvert.ConvertBitString(BitConverter.ToString(rawdata, pointer, nameLength), false);
        }
    /*------------------------------------------------------------------------------------------------*/	
        private string getTextures()
        {
            string s = string.Empty;
            if (textureList != null && textureList.Length > 0)
            {
                foreach (string texture in textureList)
                {
                    // Every texture is followed by a space, so a non-empty result ends with one; a
                    // null or empty list gives an empty string.
                    s += texture + " ";
                }
            }
            return s;
        }
    /*------------------------------------------------------------------------------------------------*/	
        public string SourceFile
        {
            set { sourceFile = value; }
            get { return sourceFile; }
        }
        public int FileOffset
        {
            set { fileOffset = value; }
            get { return fileOffset; }
        }

        [System.ComponentModel.Category("Description"), System.ComponentModel.ReadOnly(true)]
        public Guid Guid
        {
            get { return guid; }
            // Setting the Guid also overwrites sourceFile with its string form, which Code then
            // writes as the sourceFile attribute.
            set { guid = value; sourceFile = guid.ToString(); }
        }
        [System.ComponentModel.Category("Dimensions")]
        public float Length
        {
            // Length maps to xSize, Width to ySize and Height to zSize, so Width is the third
            // value read from the box, not the second.
            set { xSize = value; }
            get { return xSize; }
        }
        [System.ComponentModel.Category("Dimensions")]
        public float Width
        {
            set { ySize = value; }
            get { return ySize; }
        }
        [System.ComponentModel.Category("Dimensions")]
        public float Height
        {
            set { zSize = value; }
            get { return zSize; }
        }
        [System.ComponentModel.Category("Textures"), System.ComponentModel.Browsable(false)]
        public string[] TextureList 
        {
            get { return textureList; }
        }

        private string[] textureList;
        private Guid guid;
        private string sourceFile;
        private int fileOffset;

        private int riffPointer;
        private int bboxPointer;
        private int textPointer;
        private int mdlhPointer;
        private int isftPointer;
        private int namePointer;

        private float x_min;		// BBOX
        private	float z_min;
        private float y_min;
        private	float x_max;
        private float z_max;
        private	float y_max;

        /// <summary>
        /// Shared cursor moved by every reader; its value only has meaning within the reader that
        /// last set it.
        /// </summary>
        private int pointer;
        private int textLength;

        private string mMDLType;
        private string mdlType;
        private float xSize;		// DIAMETER - DIMENSION
        private float ySize;
        private float zSize;

        private string makeMDLVersion;	// Version of MakeMDL used to create it
    }
}
