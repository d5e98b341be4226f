/*
 * Holds an SDP bandwidth line as a modifier and a value. Parse splits the line at ':', and
 * ToString writes "b=modifier:value" with CRLF.
 */
using System;
using System.CodeDom.Compiler;
using System.Runtime.InteropServices;
using System.Text;

namespace GarriTor.SDP
{
	public class SDPBandwidth : BaseField, IDisposable
	{
		private string modifier_;

		private string value_;

		private void InitializeComponent()
		{
		}

		[return: MarshalAs(UnmanagedType.U1)]
		public override bool Parse(string stringToParse)
		{
			string text = ParserHelper.stripStringFromTerminationCharacters(stringToParse);
			int offset = 0;
			modifier_ = ParserHelper.NextStringByToken(text, ref offset, ":");
			// The value stops at the first space, so "AS:128 extra" gives modifier "AS" and value
			// "128". A line with no ':' puts everything in the modifier and leaves the value "".
			value_ = ParserHelper.NextStringByToken(text, ref offset, " ");
			return true;
		}

		public override string ToString()
		{
			StringBuilder stringBuilder = new StringBuilder("");
			string value = value_;
			string value2 = modifier_;
			stringBuilder.AppendFormat("b={0}:{1}{2}", value2, value, ParserHelper.CarriageReturnLineFeed);
			return stringBuilder.ToString();
		}

		public string Modifier
		{
			get
			{
				return modifier_;
			}
			set
			{
				modifier_ = value;
			}
		}

		public string Value
		{
			get
			{
				return value_;
			}
			set
			{
				value_ = value;
			}
		}

		protected virtual void Dispose([MarshalAs(UnmanagedType.U1)] bool disposing)
		{
		}

		public void Dispose()
		{
			Dispose(true);
			GC.SuppressFinalize(this);
		}
	}
}
