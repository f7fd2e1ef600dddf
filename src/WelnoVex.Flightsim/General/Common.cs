using System;

namespace WelnoVex.General
{
    public static class Common
    {
        /// <summary>
        /// Returns field fieldNumber (1-based) of text split at delimiter. A number past the last
        /// field gives the last field, so 999 reads the last word; text without the delimiter is
        /// field 1.
        /// </summary>
        public static string NthField(string text, string delimiter, int fieldNumber)
        {
            string[] fields = text.Split(new string[] { delimiter }, StringSplitOptions.None);
            if (fieldNumber > fields.Length)
                fieldNumber = fields.Length;
            if (fieldNumber < 1)
                return string.Empty;
            return fields[fieldNumber - 1];
        }

        public static string ReverseString(string text)
        {
            char[] chars = text.ToCharArray();
            Array.Reverse(chars);
            return new string(chars);
        }
    }
}
