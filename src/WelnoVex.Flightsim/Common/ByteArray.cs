/*
 * Copies slices out of raw record bytes. A failed copy is reported through RawDataError, prefixed
 * with "ByteArray Error ", and returns the shared empty array instead of throwing.
 */
using System;
using WelnoVex.Flightsim.Scenery.SceneryFile;

namespace WelnoVex.Flightsim.Common
{
	public static class ByteArray
	{
        public static byte[] Empty = new Byte[0];
        public static DecompileLogHandler RawDataError;

		public static byte[] Get(byte[] rawdata, int start, int length) {
            try {
                byte[] tmpArray = new Byte[length];
                Array.Copy(rawdata, start, tmpArray, 0, length);
                return tmpArray;
            }
            catch (Exception ex) {
                onRawDataError(ex.Message);
                return ByteArray.Empty;
            }
        }

        private static void onRawDataError(string error) {
            error = "ByteArray Error " + error;
            if (RawDataError != null) {
                RawDataError.Invoke(error);
            }
        }
        
    }
}
