using System;
using System.ComponentModel;

using WelnoVex.General; 
using WelnoVex.Flightsim.Enumerations;
using WelnoVex.Flightsim.Types;
using WelnoVex.Flightsim.Common;

namespace WelnoVex.Flightsim.Scenery.SceneryObject
{
	/// <summary>
	/// Bias values in meters along the X, Y and Z axes for the parent object.
	/// <code>
	/// .</code>
	/// </summary>
	public class BiasXYZ : SceneryBase
	{
        private FSDimension biasX = new FSDimension();
        private FSDimension biasY = new FSDimension();
        private FSDimension biasZ = new FSDimension();

		/// <summary>
		/// Constructor for compiling a new BiasXYZ object.
		/// </summary>
		/// <param name="objectName">The value of the name attribute from the SDE element</param>
		/// <param name="rawdata">a byte array containing the raw scenery data</param>
		/// <param name="offset">local offset pointer</param>
        /// <param name="parent">the parent object</param>
		public BiasXYZ(string objectName, byte[] rawdata, int offset, SceneryBase parent)
		{
            this.parent = parent;
			this.offset = offset;
			constructor(objectName);
		}

		private void constructor(string objectName)
		{
			this.type = SceneryObjectType.BiasXYZ;
			// An empty name falls back to the type name.
			if (objectName != string.Empty)
				this.name = objectName;
			else
				this.name = this.type.ToString();
			this.compiler = SceneryFile.FSCompiler.BGLComp;
		}

        /// <summary>
        /// Constructs the XML code to describe this BGL object
        /// </summary>
        /// <param name="compileVersion">Compile as FS9 or FSX</param>
        /// <param name="fileType">Compile as BGL or SDE</param>
        /// <returns>An XML string describing this SDE object</returns>
        public override string Code(FSVersion compileVersion, SceneryFile.FileType fileType)
        {
            XmlCode code = new XmlCode(false);

            code.OpenElement("BiasXYZ");
            // The base attributes appear only in SDE output.
            if (fileType == SceneryFile.FileType.SDE)
                code.Include(base.Code(compileVersion, fileType));
            // The XML writes the values in meters, while the BiasX, BiasY and BiasZ properties
            // read and write FSDimension.Value.
            code.Attribute("biasX", this.biasX.Meters, false);
            code.Attribute("biasY", this.biasY.Meters, false);
            code.CloseElement("biasZ", this.biasZ.Meters);

            return code.Output;
        }
			
		/// <summary>
		/// Not used in this version
		/// </summary>
		/// <returns>?</returns>
		public override ObjectDraw Draw()
		{
			throw new Exception("The method or operation is not implemented.");
		}
			
		/// <summary>
		/// Decompiles a byte array representation of this object into it's appropriate attributes
		/// </summary>
		/// <param name="rawdata">the byte array</param>
		public override void Decompile(byte[] rawdata)
		{
			// No bias fields are read here; only the base class parsing runs.
			base.Decompile (rawdata);
		}

        /// <summary>
        /// The Category attribute groups the three biases under "Dimensions" in a property grid.
        /// </summary>
        [Category("Dimensions")]
        public double BiasX
        {
            get { return this.biasX.Value; }
            set { this.biasX.Value = value; }
        }

        [Category("Dimensions")]
        public double BiasY
        {
            get { return this.biasY.Value; }
            set { this.biasY.Value = value; }
        }

        [Category("Dimensions")]
        public double BiasZ
        {
            get { return this.biasZ.Value; }
            set { this.biasZ.Value = value; }
        }
	}
}
