/*
 * Holds an SDP email line as one string. Parse keeps the text before the first CR or LF, and
 * ToString writes "e=", that text and CRLF.
 */
using System;
using System.CodeDom.Compiler;
using System.Runtime.InteropServices;
using System.Text;

namespace GarriTor.SDP
{
	public class SDPEmail : BaseField, IDisposable
	{
		private string emailAddress_;

		private void InitializeComponent()
		{
		}

		[return: MarshalAs(UnmanagedType.U1)]
		public override bool Parse(string stringToParse)
		{
			// No tokenizing is done, so spaces and all other characters stay in the stored value.
			emailAddress_ = ParserHelper.stripStringFromTerminationCharacters(stringToParse);
			return true;
		}

		public override string ToString()
		{
			StringBuilder stringBuilder = new StringBuilder("");
			string value = emailAddress_;
			stringBuilder.AppendFormat("e={0}{1}", value, ParserHelper.CarriageReturnLineFeed);
			return stringBuilder.ToString();
		}

		public string EmailAddress
		{
			get
			{
				return emailAddress_;
			}
			set
			{
				emailAddress_ = value;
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
