/*
 * Holds an SDP information line as one string, exposed as Title. Parse keeps the text before the
 * first CR or LF, and ToString writes "i=", the text and CRLF.
 */
using System;
using System.CodeDom.Compiler;
using System.Runtime.InteropServices;
using System.Text;

namespace GarriTor.SDP
{
	public class SDPInfo : BaseField, IDisposable
	{
		private string title_;

		private void InitializeComponent()
		{
		}

		[return: MarshalAs(UnmanagedType.U1)]
		public override bool Parse(string stringToParse)
		{
			title_ = ParserHelper.stripStringFromTerminationCharacters(stringToParse);
			return true;
		}

		public override string ToString()
		{
			StringBuilder stringBuilder = new StringBuilder("");
			string value = title_;
			// A null title, as before any Parse or set, is written as an empty value, giving "i="
			// and CRLF.
			stringBuilder.AppendFormat("i={0}{1}", value, ParserHelper.CarriageReturnLineFeed);
			return stringBuilder.ToString();
		}

		public string Title
		{
			get
			{
				return title_;
			}
			set
			{
				title_ = value;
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
