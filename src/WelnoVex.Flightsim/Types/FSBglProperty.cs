/*
 * Describes one field of a BGL record: its name, byte offset, DataType, an optional bit range, and
 * the bytes it occupies. Both constructors size the field from its DataType and take that many
 * bytes at offset through ByteArray.Get. String fields instead keep the whole array passed in and
 * use its length as the size. StartBit and EndBit are only stored here, and the four-argument
 * constructor sets both to -1.
 */
using System;
using WelnoVex.Flightsim.Enumerations;
using WelnoVex.Flightsim.Common;

namespace WelnoVex.Flightsim.Types
{
    public struct FSBglProperty
    {
        string name;
        int offset;
        DataType dataType;
        int startBit;
        int endBit;
        int byteCount;
        byte[] rawData;

        /// <summary>
        /// Sizes the field the same way as the four-argument constructor and also records startBit
        /// and endBit as given.
        /// </summary>
        public FSBglProperty(string name, int offset, DataType dataType, byte[] rawdata, int startBit, int endBit)
        {

            this.name = name;
            this.offset = offset;
            this.dataType = dataType;

            // Assigned first so the field is definitely assigned when the switch matches no case,
            // which leaves a size of zero.
            byteCount = 0;

            if (dataType == DataType.String)
            {
                // The struct holds a reference to the caller's array, so later changes to that
                // array show through RawData.
                rawData = rawdata;
                byteCount = rawdata.Length;
            }
            else
            {
                switch (dataType)
                {
                    case DataType.Byte:
                        byteCount = 1;
                        break;

                    case DataType.DWord:
                        byteCount = 4;
                        break;

                    case DataType.Float:
                        byteCount = 4;
                        break;

                    case DataType.PackedByte:
                        byteCount = 1;
                        break;

                    case DataType.PackedDWord:
                        byteCount = 4;
                        break;

                    case DataType.PackedWord:
                        byteCount = 2;
                        break;

                    case DataType.Word:
                        byteCount = 2;
                        break;

                    case DataType.Guid:
                        byteCount = 16;
                        break;

                }

                // For example, a DWord at offset 8 takes four bytes starting at 8, and a Guid
                // takes 16.
                rawData = ByteArray.Get(rawdata, offset, byteCount);
            }

            this.startBit = startBit;
            this.endBit = endBit;

        }

        public FSBglProperty(string name, int offset, DataType dataType, byte[] rawdata)
        {

            this.name = name;
            this.offset = offset;
            this.dataType = dataType;

            byteCount = 0;

            if (dataType == DataType.String)
            {
                rawData = rawdata;
                byteCount = rawdata.Length;
            }
            else
            {
                switch (dataType)
                {
                    case DataType.Byte:
                        byteCount = 1;
                        break;

                    case DataType.DWord:
                        byteCount = 4;
                        break;

                    case DataType.Float:
                        byteCount = 4;
                        break;

                    case DataType.PackedByte:
                        byteCount = 1;
                        break;

                    case DataType.PackedDWord:
                        byteCount = 4;
                        break;

                    case DataType.PackedWord:
                        byteCount = 2;
                        break;

                    case DataType.Word:
                        byteCount = 2;
                        break;

                    case DataType.Guid:
                        byteCount = 16;
                        break;

                }

                rawData = ByteArray.Get(rawdata, offset, byteCount);
            }

            // -1 in both marks that there is no bit range.
            startBit = -1;
            endBit = -1;

        }

        /// <summary>
        /// Maps a type to its size like the constructors' switches do, but returns 0 for Guid and
        /// for any type not listed.
        /// </summary>
        private int getCount(DataType dataType)
        {
            switch (dataType)
            {
                case DataType.Byte:
                    return 1;

                case DataType.DWord:
                    return 4;

                case DataType.Float:
                    return 4;

                case DataType.PackedByte:
                    return 1;

                case DataType.PackedDWord:
                    return 4;

                case DataType.PackedWord:
                    return 2;

                case DataType.Word:
                    return 2;

                default:
                    return 0;
            }
        }

        /// <summary>
        /// The setter changes ByteCount without touching RawData, so the two can disagree after a
        /// set.
        /// </summary>
        public int ByteCount
        {
            get { return byteCount; }
            set { byteCount = value; }
        }

        public byte[] RawData
        {
            get { return rawData; }
            set { rawData = value; }
        }

        public string Name
        {
            get { return name; }
        }

        public int Offset
        {
            get { return offset; }
        }

        public DataType DataType
        {
            get { return dataType; }
        }

        public int StartBit
        {
            get { return startBit; }
        }

        public int EndBit
        {
            get { return endBit; }
        }

        /// <summary>
        /// True only for PackedByte, PackedWord and PackedDWord.
        /// </summary>
        public bool Packed
        {
            get
            {
                switch (dataType)
                {
                    case DataType.PackedByte:
                        return true;
                    case DataType.PackedDWord:
                        return true;
                    case DataType.PackedWord:
                        return true;

                    default:
                        return false;
                }
            }
        }
    }
}
