/*
 * Wraps a single flag byte and exposes its bits as boolean properties through the Flags helper,
 * with Bgl giving the raw byte.
 */
using System;
using System.ComponentModel;
using WelnoVex.Flightsim;
using WelnoVex.General;

namespace WelnoVex.Flightsim.Types
{
    public class FSVorFlags
    {
        private byte data;
        private Flags flags = new Flags();

        #region Properties

        [ReadOnly(true)]
        public byte Bgl
        {
            get { return data; }
            set { data = value; }
        }
        /// <summary>
        /// DMEOnly is the inverse of bit 0: it is true when that bit is clear, and setting it to
        /// true clears the bit.
        /// </summary>
        public bool DMEOnly
        {
            get { return !flags.Get(data, 0); }
            set { flags.Set(ref data, 0, !value); }
        }

        /// <summary>
        /// Bits 1, 6 and 7 have no property here and are reached only through Bgl.
        /// </summary>
        public bool Backcourse
        {
            get { return flags.Get(data, 2); }
            set { flags.Set(ref data, 2, value); }
        }

        public bool GlideSlope
        {
            get { return flags.Get(data, 3); }
            set { flags.Set(ref data, 3, value); }
        }

        /// <summary>
        /// Bit 4 is separate from bit 0, so DMEPresent and DMEOnly are stored and changed
        /// independently.
        /// </summary>
        public bool DMEPresent
        {
            get { return flags.Get(data, 4); }
            set { flags.Set(ref data, 4, value); }
        }

        /// <summary>
        /// NAV is the inverse of bit 5: the bit is cleared when the value is set to true.
        /// </summary>
        public bool NAV
        {
            get { return !flags.Get(data, 5); }
            set { flags.Set(ref data, 5, !value); }
        }

        #endregion .
    }
    
}
