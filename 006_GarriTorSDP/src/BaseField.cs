using System.CodeDom.Compiler;
using System.Runtime.InteropServices;

namespace GarriTor.SDP
{
	/// <summary>
	/// A single line whose text after the type letter is given to Parse; ToString writes the line
	/// back.
	/// </summary>
	public abstract class BaseField
	{
		private FieldTypes fieldType_;

		// Each field class is named SDP plus its FieldTypes name (SDPMedia is Media, ...).
		protected BaseField()
		{
			fieldType_ = (FieldTypes)System.Enum.Parse(typeof(FieldTypes), GetType().Name.Substring(3));
		}

		public FieldTypes FieldType
		{
			get
			{
				return fieldType_;
			}
			set
			{
				fieldType_ = value;
			}
		}

		[return: MarshalAs(UnmanagedType.U1)]
		public abstract bool Parse(string stringToParse);

		public override string ToString()
		{
			return "";
		}
	}
}
