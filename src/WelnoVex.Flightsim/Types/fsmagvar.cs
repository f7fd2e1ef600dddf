using System;
using WelnoVex.Flightsim.Common;
namespace WelnoVex.Flightsim.Types
{
    /// <summary>
    /// Magnetic variation held in degrees, with conversions for the binary and FSUIPC encodings.
    /// </summary>
    [Serializable]
	public struct FSMagVar
	{
		#region Fields (1) 

		private double magVar;

		#endregion Fields 

		#region Properties (4) 

		public double Degrees 
		{
			get 
			{
				return magVar;
			}
			set
			{
				magVar = value;
			}
			
		}

        public double Radians
        {
            get { return FSConvert.DegreesToRadians(magVar); }
            set { magVar = FSConvert.RadiansToDegrees(value); }
        }

		
		/// <summary>
		/// The binary form uses 0 to 360, while the stored value is signed.
		/// </summary>
		public float Bgl
		{
			get 
			{
				// A negative variation is shifted into range, for example -10 becomes 350. The
				// field keeps its signed value.
				return (float)(magVar < 0 ? magVar + 360 : magVar);
			}
			set
			{
				magVar = value;
				// Values of 180 and above become negative, for example 350 becomes -10, so the
				// setter reverses the getter.
				if (magVar >= 180)	magVar -= 360;
			}
			
		}

		public short FSUIPC
		{
			get 
			{
				// A full circle maps to 65536 units, so 90 degrees gives 16384.
				return (short)(magVar / 360 * 65536);
			}
			set
			{
				magVar = value * 360d / 65536d;
			}
			
		}

		#endregion Properties 

        #region Methods (1) 

		/// <summary>
		/// Converts to string.
		/// </summary>
		/// <returns></returns>
		public override string ToString() 
		{
			return Degrees.ToString();
		}

		#endregion Methods 
	}
}
