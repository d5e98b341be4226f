/*
 * Holds one SDP attribute line as a main key and value plus an optional list of key=value
 * parameters. Parse fills these from a line's text and decides whether the line is a bare property
 * (no ':' found) or a key:value attribute. ToString writes them back as an "a=" line ending in
 * CRLF. FindKeyValue searches the parameters read by Parse, and CreateKeyValue builds a
 * non-property attribute directly. The base constructor sets FieldType from the class name.
 */
using System;
using System.CodeDom.Compiler;
using System.Collections.Generic;
using System.Runtime.InteropServices;
using System.Text;

namespace GarriTor.SDP
{
	public class AttributeKeyValue
	{
		private string key_;

		private string value_;

		public string Key
		{
			get
			{
				return key_;
			}
			set
			{
				key_ = value;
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

		public AttributeKeyValue()
		{
			string text = "";
			key_ = text;
			value_ = text;
		}
	}
	public class SDPAttribute : BaseField, IDisposable
	{
		/// <summary>
		/// Chooses the shape ToString writes: key and value run together when true, or key:value
		/// plus parameters when false.
		/// </summary>
		private bool isProperty;

		private AttributeKeyValue kv_ = new AttributeKeyValue();

		/// <summary>
		/// Filled only by Parse, and each Parse call appends without clearing, so parsing twice
		/// keeps the earlier entries.
		/// </summary>
		private readonly List<AttributeKeyValue> keyvalueList = new List<AttributeKeyValue>();

		private void InitializeComponent()
		{
		}

		[return: MarshalAs(UnmanagedType.U1)]
		public override bool Parse(string stringToParse)
		{
			string text = ParserHelper.stripStringFromTerminationCharacters(stringToParse);
			int offset = 0;
			kv_.Key = ParserHelper.NextStringByToken(text, ref offset, ":");
			// True only when a ':' was found and consumed. A line with no ':' sets the key and
			// marks the attribute as a property.
			if (text.IndexOf(":") + 1 == offset)
			{
				isProperty = false;
				if (offset < text.Length)
				{
					string token = " ";
					// The text was already cut at its first CR, so a "\r" token is never found.
					// For keys starting with 'x', the value is therefore the whole rest of the
					// line and no parameters are read.
					if (kv_.Key[0] == 'x')
					{
						token = "\r";
					}
					kv_.Value = ParserHelper.NextStringByToken(text, ref offset, token);
					if (offset < text.Length)
					{
						// Each pass reads a name up to '=' and a value up to ';'. For "fmtp:96
						// a=1; b=2" the value is "96", and the list gets a=1 and b=2, with Trim
						// removing the space before b.
						do
						{
							AttributeKeyValue attributeKeyValue = new AttributeKeyValue();
							string key = ParserHelper.NextStringByToken(text, ref offset, "=");
							string value = ParserHelper.NextStringByToken(text, ref offset, ";");
							attributeKeyValue.Key = key.Trim();
							attributeKeyValue.Value = value;
							keyvalueList.Add(attributeKeyValue);
						}
						while (offset < text.Length);
					}
					return true;
				}
				isProperty = true;
				return true;
			}
			isProperty = true;
			return true;
		}

		public override string ToString()
		{
			StringBuilder stringBuilder = new StringBuilder("a=");
			// A property line writes its key followed by its value, with no ':' between them.
			if (isProperty)
			{
				AttributeKeyValue attributeKeyValue = kv_;
				stringBuilder.AppendFormat("{0}{1}{2}", attributeKeyValue.Key, attributeKeyValue.Value, ParserHelper.CarriageReturnLineFeed);
				return stringBuilder.ToString();
			}
			AttributeKeyValue attributeKeyValue2 = kv_;
			// An empty value drops the ':', so CreateKeyValue("recvonly", "") writes "a=recvonly"
			// and CRLF.
			stringBuilder.AppendFormat(string.IsNullOrEmpty(attributeKeyValue2.Value) ? "{0}" : "{0}:{1}", attributeKeyValue2.Key, attributeKeyValue2.Value);
			if (keyvalueList.Count != 0)
			{
				stringBuilder.Append(" ");
			}
			// Entries are joined by ';' with none after the last one, and a parameter with an
			// empty value is written as its name alone. The example above comes back as "a=fmtp:96
			// a=1;b=2" plus CRLF.
			int num = 0;
			using (List<AttributeKeyValue>.Enumerator enumerator = keyvalueList.GetEnumerator())
			{
				if (enumerator.MoveNext())
				{
					do
					{
						AttributeKeyValue current = enumerator.Current;
						num++;
						stringBuilder.AppendFormat("{0}", current.Key);
						if (current.Value != null && current.Value.Length > 0)
						{
							stringBuilder.AppendFormat("={0}", current.Value);
						}
						if (num < keyvalueList.Count)
						{
							stringBuilder.Append(";");
						}
					}
					while (enumerator.MoveNext());
				}
			}
			stringBuilder.AppendFormat("{0}", ParserHelper.CarriageReturnLineFeed);
			return stringBuilder.ToString();
		}

		/// <summary>
		/// Returns the first parameter whose name equals key exactly (case-sensitive), or null.
		/// </summary>
		public AttributeKeyValue FindKeyValue(string key)
		{
			if (keyvalueList.Count == 0)
			{
				return null;
			}
			int num = 0;
			for (; num < keyvalueList.Count; num++)
			{
				AttributeKeyValue attributeKeyValue = keyvalueList[num];
				if (attributeKeyValue.Key == key)
				{
					return attributeKeyValue;
				}
			}
			return null;
		}

		public static SDPAttribute CreateKeyValue(string key, string value)
		{
			SDPAttribute sDPAttribute = new SDPAttribute();
			sDPAttribute.isProperty = false;
			AttributeKeyValue attributeKeyValue = sDPAttribute.kv_;
			attributeKeyValue.Key = key;
			attributeKeyValue.Value = value;
			return sDPAttribute;
		}

		public AttributeKeyValue KeyValue
		{
			get
			{
				return kv_;
			}
			set
			{
				kv_ = value;
			}
		}

		public List<AttributeKeyValue> KeyValueList => keyvalueList;

		public bool IsProperty
		{
			[return: MarshalAs(UnmanagedType.U1)]
			get
			{
				return isProperty;
			}
			[param: MarshalAs(UnmanagedType.U1)]
			set
			{
				isProperty = value;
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
