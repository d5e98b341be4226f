/*
 * Holds an SDP connection line as network type, address type and address. Parse reads three
 * space-separated tokens, and ToString writes them back as a "c=" line with CRLF.
 */
using System;
using System.CodeDom.Compiler;
using System.Runtime.InteropServices;
using System.Text;

namespace GarriTor.SDP
{
	public class SDPConnection : BaseField, IDisposable
	{
		private string networkType_;

		private string addressType_;

		private string address_;

		private void InitializeComponent()
		{
		}

		[return: MarshalAs(UnmanagedType.U1)]
		public override bool Parse(string stringToParse)
		{
			string text = ParserHelper.stripStringFromTerminationCharacters(stringToParse);
			int offset = 0;
			// Tokens are taken in order after the line is cut at its first CR or LF. "IN IP4 host"
			// fills all three fields, words past the third are dropped, and any missing ones
			// become "".
			networkType_ = ParserHelper.NextStringByToken(text, ref offset, " ");
			addressType_ = ParserHelper.NextStringByToken(text, ref offset, " ");
			address_ = ParserHelper.NextStringByToken(text, ref offset, " ");
			return true;
		}

		public override string ToString()
		{
			StringBuilder stringBuilder = new StringBuilder("");
			// Fields still null (before Parse or a setter) are written as empty text by
			// AppendFormat, but the spaces between them stay.
			object[] array = new object[4];
			array[0] = networkType_;
			array[1] = addressType_;
			array[2] = address_;
			array[3] = ParserHelper.CarriageReturnLineFeed;
			stringBuilder.AppendFormat("c={0} {1} {2}{3}", array);
			return stringBuilder.ToString();
		}

		public string NetworkType
		{
			get
			{
				return networkType_;
			}
			set
			{
				networkType_ = value;
			}
		}

		public string AddressType
		{
			get
			{
				return addressType_;
			}
			set
			{
				addressType_ = value;
			}
		}

		public string Address
		{
			get
			{
				return address_;
			}
			set
			{
				address_ = value;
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
