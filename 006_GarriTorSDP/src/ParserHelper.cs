/*
 * Static helpers that cut SDP line text into tokens. NextStringByToken walks a string using an
 * offset the caller keeps, and FindKeyValue uses it to read one key=value entry ending at ';'. The
 * field classes call stripStringFromTerminationCharacters to trim a line before they tokenize it.
 */
using System;
using System.Runtime.InteropServices;

namespace GarriTor.SDP
{
	public class ParserHelper
	{
		public static string CarriageReturnLineFeed
		{
			get
			{
				return "\r" + LineFeed;
			}
		}

		public static char CarriageReturnChar
		{
			[return: MarshalAs(UnmanagedType.U2)]
			get
			{
				return '\r';
			}
		}

		public static string CarriageReturn => "\r";

		public static string LineFeed => "\n";

		/// <summary>
		/// Returns the text from offset up to the next token and moves offset one past where the
		/// token starts. With no token left, it returns the rest and sets offset to the length.
		/// Null input gives null, and empty input or an offset at the end gives "". For "a=1;b=2"
		/// from 0 with ";", the result is "a=1" and offset becomes 4.
		/// </summary>
		public static string NextStringByToken(string stringToSearch, ref int offset, string token)
		{
			if (stringToSearch == null)
			{
				return null;
			}
			if (stringToSearch.Length == 0)
			{
				return "";
			}
			int num = offset;
			if (num >= stringToSearch.Length)
			{
				return "";
			}
			int num2 = stringToSearch.IndexOf(token, num);
			if (num2 == -1)
			{
				num = offset;
				string result = stringToSearch.Substring(num, stringToSearch.Length - num);
				offset = stringToSearch.Length;
				return result;
			}
			num = offset;
			string result2 = stringToSearch.Substring(num, num2 - num);
			offset = num2 + 1;
			return result2;
		}

		public static string FindKeyValue(string stringToSearch, string key)
		{
			int offset = 0;
			return FindKeyValue(stringToSearch, ref offset, key);
		}

		/// <summary>
		/// The key must be followed directly by '=', or "" is returned. For "rate=8000;mode=1" and
		/// key "mode", the key is found at 10 and '=' at 14, and "1" is returned.
		/// </summary>
		public static string FindKeyValue(string stringToSearch, ref int offset, string key)
		{
			if (stringToSearch == null)
			{
				return "";
			}
			if (stringToSearch.Length == 0)
			{
				return "";
			}
			int num = stringToSearch.IndexOf(key, offset);
			if (num != -1 && num + 1 != stringToSearch.Length)
			{
				int num2 = (offset = num + key.Length);
				if (num2 >= stringToSearch.Length || stringToSearch[num2] != '=')
				{
					return "";
				}
				offset++;
				return NextStringByToken(stringToSearch, ref offset, ";");
			}
			return "";
		}

		/// <summary>
		/// Cuts at whichever of CR or LF comes first, so "abc\r\n" gives "abc".
		/// </summary>
		public static string stripStringFromTerminationCharacters(string stringToStrip)
		{
			string text = "\n";
			string text2 = "\r";
			int num2 = stringToStrip.IndexOf(text2);
			int num3 = stringToStrip.IndexOf(text);
			int num = (num2 == -1 || (num3 != -1 && num3 < num2)) ? num3 : num2;
			if (num == -1)
			{
				return stringToStrip;
			}
			return stringToStrip.Substring(0, num);
		}

		[return: MarshalAs(UnmanagedType.U1)]
		public static bool isCarriageReturnLineFeed([MarshalAs(UnmanagedType.U2)] char token)
		{
			return token == '\n';
		}
	}
}
