using System;

using WelnoVex.Flightsim.Common;

using WelnoVex.Flightsim.Types;
using WelnoVex.Flightsim.Enumerations;
using WelnoVex.Flightsim.Scenery.SceneryFile;
using WelnoVex.Flightsim.Scenery.SceneryObject;

namespace WelnoVex.Flightsim.Scenery.SceneryElement {
	public class Vertex : SceneryObject.SceneryBase {

        private bool	useBias;
		private FSDimension biasX = new FSDimension();
		private FSDimension biasZ = new FSDimension();

		public Vertex(string objectName, byte[] rawdata, int offset, SceneryBase parent) {
			this.parent = parent;
            this.offset = offset;
			constructor(objectName);
			if (rawdata.Length > 1) {
				Decompile(rawdata);
			}
		}
		private void constructor(string objectName) {
            type = SceneryObjectType.Vertex;
			Constructor(objectName);
			compiler = FSCompiler.BGLComp;
		}
		public override string Code(FSVersion compileVersion, FileType fileType) {
			XmlCode xmlCode = new XmlCode(false);

			xmlCode.OpenElement("Vertex");
			if (fileType == FileType.SDE) {
				xmlCode.Include(base.Code(compileVersion, fileType));
			}

			// Without bias, the lat and lon attributes use the decimal form of the coordinates;
			// with bias, each dimension's stored value and format are written.
			if (!useBias) {
				xmlCode.Attribute("lat", latitude.Decimal, false);
				xmlCode.CloseElement("lon", longitude.Decimal);
			} else {
				xmlCode.Attribute("biasX", biasX.Value, biasX.Format, false);
				xmlCode.CloseElement("biasZ", biasZ.Value, biasZ.Format);
			}

			return xmlCode.Output;
		}
		public override ObjectDraw Draw() {
			return base.Draw();
		}
		public override void Decompile(byte[] rawdata)
		{
			base.Decompile(rawdata);
			// During construction useBias still holds its default of false, so vertices built from
			// rawdata are always decoded as coordinates.
			if (! useBias) {
				// Longitude comes first: bytes 0-3 hold longitude and bytes 4-7 latitude, each a
				// 32-bit integer handed to the Bgl setter.
				longitude.Bgl = BitConverter.ToInt32(rawdata, 0);
				latitude.Bgl = BitConverter.ToInt32(rawdata, 4);
			} else {
				biasX.Meters = BitConverter.ToSingle(rawdata, 0);
				biasZ.Meters = BitConverter.ToSingle(rawdata, 4);
			}
		}
		public bool UseBias {
			get { return useBias; }
			set { useBias = value; }
		}
		public string Latitude {
			get { return latitude.Value; }
			set { latitude.Value = value; }
		}
		public string Longitude {
			get { return longitude.Value; }
			set { longitude.Value = value; }
		}
		public double BiasX {
			get { return biasX.Value; }
			set { biasX.Value = value; }
		}
		public double BiasZ {
			get { return biasZ.Value; }
			set { biasZ.Value = value; }
		}
	}
}
