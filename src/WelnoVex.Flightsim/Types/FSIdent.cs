/*
 * Packs an identifier into a base-38 number. Digits map to 2–11 and uppercase letters to 12–37,
 * and a shifted ident moves the value 5 bits left. decode reverses this by taking remainders mod
 * 38 and then reversing the characters.
 */
using WelnoVex.General;

namespace WelnoVex.Flightsim.Types
{
	public class FSIdent
	{
		public FSIdent(bool shiftIt = false)
		{
			shifted = shiftIt;
		}
		public uint Bgl
		{
			get{return icao;}
			set{icao = value;}
		}
		public string ID
		{
			get{return decode(icao);}
			set{icao = encode(value);}
		}
		private string decode(uint input)
		{
			char[] chars = new char[5];
			if(input == 0) return string.Empty;
			if(shifted) input >>= 5;

			for(int i=0; i<5 && input>0; i++)
			{
				int position = (int)(input % 38);
				chars[i] = elements[position];
				input /= 38;
			}

			string result = new string(chars);
			result = WelnoVex.General.Common.NthField(result, "\0", 1);
			return WelnoVex.General.Common.ReverseString(result);
		}
		private uint encode(string ident)
		{
			if(ident.Length == 0) return 0;

			uint result = 0;
			for(int i=0; i<ident.Length; i++)
			{
				char c = ident[i];
				int code = c;
				if(c < ':') code -= 46;
				else if(c > '@') code -= 53;
				result = (uint)((result + code) * 38);
			}
			// Each step multiplies by 38 after adding, so this divide removes the last multiply.
			// Example: "AB" gives 17822 before the divide, then 469 = 12×38 + 13.
			result /= 38;
			if(shifted) result <<= 5;
			return result;
		}

		private uint icao;
		private bool shifted;
		private string elements = "  0123456789ABCDEFGHIJKLMNOPQRSTUVWXYZ";
	}
}
