/*
 * Models individual SDP description lines as BaseField subclasses, plus the FieldTypes enum that
 * tags each kind. Each class reads the text after the "x=" prefix in Parse, keeps the parts as
 * plain strings, and rebuilds the full line (letter, '=', values and ParserHelper's line
 * terminator) in ToString. SDPMedia is the one composite type: it owns the lines that follow its
 * m= line, and both its lookups and its ToString work over that child list. None of the shown
 * Parse methods check the values, and each returns true.
 */
using System;
using System.Collections.Generic;
using System.Text;

namespace GarriTor.SDP
{
  /// <summary>
  /// One m= line plus the lines grouped under it; its ToString emits the media line followed by
  /// every child line in list order.
  /// </summary>
  public class SDPMedia : BaseField , IDisposable
  {
    private string media_;
    private string port_;
    private string transport_;
    /// <summary>
    /// Format tokens in the order they were parsed or added; they are written back in this same
    /// order after the transport.
    /// </summary>
    private readonly List<string> fmtList;
    /// <summary>
    /// Lines that belong to this media section, filled by SDPMessage.Parse or by callers through
    /// SubFields.
    /// </summary>
    private readonly List<BaseField> subList;
    public SDPMedia()
    {
      fmtList = new List<string>();
      subList = new List<BaseField>();
    }
    #region Methods
    /// <summary>
    /// Splits the text at spaces: three fixed tokens, then everything left as formats, e.g. "audio
    /// 0 RTP/AVP 0 8 97" gives media audio, port 0, transport RTP/AVP and formats 0, 8, 97. New
    /// formats are appended without clearing, so a second Parse on the same object adds to the
    /// earlier list.
    /// </summary>
    public override bool Parse(string stringToParse)
    {
      string stringInput = ParserHelper.stripStringFromTerminationCharacters(stringToParse);
      int offset = 0;

      media_ = ParserHelper.NextStringByToken(stringInput, ref offset, " ");
      port_ = ParserHelper.NextStringByToken(stringInput, ref offset, " ");
      transport_ = ParserHelper.NextStringByToken(stringInput, ref offset, " ");
      
      // The loop ends only once NextStringByToken has moved offset to the end of the input.
      while( offset < stringInput.Length)
      {
        string fmt = ParserHelper.NextStringByToken(stringInput, ref offset, " ");
        fmtList.Add(fmt);
      }

      return true;
    }
    /// <summary>
    /// With media "video", port "0", transport "RTP/AVP" and format "96", this writes "m=video 0
    /// RTP/AVP 96" plus the terminator, then each sub-field's own text.
    /// </summary>
    public override string ToString()
    {
      StringBuilder builder = new StringBuilder("");
      builder.AppendFormat("m={0} {1} {2}",media_,port_,transport_ );
      
      int fmtLen = fmtList.Count;

      for( int i = 0; i < fmtLen; i++)
      {
        List<string> list = fmtList;
        builder.AppendFormat(" {0}",list[i]);
      }
      
      builder.AppendFormat("{0}",ParserHelper.CarriageReturnLineFeed);

      //sub fields
      List<BaseField>.Enumerator e = subList.GetEnumerator();
      // Sub-fields come after the m= line's terminator, so each child's ToString must supply its
      // own line ending.
      while(e.MoveNext())
      {   
        BaseField field = e.Current;
        builder.Append(field.ToString());
      }  

      return builder.ToString();
    }
    #endregion
    #region Properties
    public string Media
    {
      get
      {
        return media_;
      }
      set
      {
        media_ = value;
      }
    }
    public string Port
    {
      get
      {
        return port_;
      }
      set
      {
        port_ = value;
      }
    }
    public string Transport
    {
      get
      {
        return transport_;
      }
      set
      {
        transport_ = value;
      }
    }
    /// <summary>
    /// Returns the live list, not a copy, so adding or removing entries here changes what ToString
    /// writes.
    /// </summary>
    public List<string> MediaFormats
    {
      get
      {
        return fmtList;
      }
    }
    /// <summary>
    /// Also the live list: lines added here are serialized under this media line and searched by
    /// the Find helpers.
    /// </summary>
    public List<BaseField> SubFields
    {
      get
      {
        return subList;
      }
    }
    #endregion
    #region Helper functions
    /// <summary>
    /// Scans children in order and returns the first non-property attribute whose key is "rtpmap"
    /// and whose value equals mediaFormat exactly, or null if none matches.
    /// </summary>
    public SDPAttribute FindRtpMap(string mediaFormat)
    {
      //iterate subfields          
      List<BaseField>.Enumerator e = subList.GetEnumerator();
      while(e.MoveNext())
      {   
        BaseField field = e.Current; 
      
        //find the rtpmap property
        if(field.FieldType == FieldTypes.Attribute)
        { 
          SDPAttribute attribute = (SDPAttribute)field;
          
          if(attribute.IsProperty == false && attribute.KeyValue.Key == "rtpmap" && attribute.KeyValue.Value == mediaFormat)
            return attribute;
        }
      }
      
      
      //no rtpmap with this fmt
      return null;      
    }
    /// <summary>
    /// Unlike FindRtpMap, this ignores IsProperty and the value, returning the first attribute
    /// child whose key matches, or null.
    /// </summary>
    public SDPAttribute FindAttribute(string key)
    {
      //iterate subfields          
      List<BaseField>.Enumerator e = subList.GetEnumerator();
      while(e.MoveNext())
      {   
        BaseField field = e.Current; 
      
        //find the attribute with this key
        if(field.FieldType == FieldTypes.Attribute)
        { 
          SDPAttribute attribute = (SDPAttribute)field;
          
          if(attribute.KeyValue.Key == key)
            return attribute;
        }
      }
      
      
      //no attribute with this key
      return null;      
    }
    #endregion

    protected virtual void Dispose(bool disposing)
    {
    }
    public void Dispose()
    {
      Dispose(true);
      GC.SuppressFinalize(this);
    }
  }
  /// <summary>
  /// Holds the u= text whole, after stripping termination characters, and writes it back unchanged.
  /// </summary>
  public class SDPUri : BaseField , IDisposable
  {
    private string uri_;
    #region Methods
    public override bool Parse(string stringToParse)
    {
      uri_ = ParserHelper.stripStringFromTerminationCharacters(stringToParse);
      return true;
    }
    public override string ToString()
    {
      StringBuilder builder = new StringBuilder("");

      string tmp = uri_;
      builder.AppendFormat("u={0}{1}",tmp,ParserHelper.CarriageReturnLineFeed);

      return builder.ToString();
    }
    #endregion
    #region Properties
    public string Uri
    {
      get
      {
        return uri_;
      }
      set
      {
        uri_ = value;
      }
    }
    #endregion

    protected virtual void Dispose(bool disposing)
    {
    }
    public void Dispose()
    {
      Dispose(true);
      GC.SuppressFinalize(this);
    }
  }
  /// <summary>
  /// Keeps the two t= values as strings with no numeric check, so "0 0" is written back as "t=0 0".
  /// </summary>
  public class SDPTime : BaseField , IDisposable
  {
    private string startTime_;
    private string stopTime_;
    #region Methods
    /// <summary>
    /// The first space-separated token becomes the start time and the second the stop time;
    /// anything after them is dropped.
    /// </summary>
    public override bool Parse(string stringToParse)
    {
      string stringInput = ParserHelper.stripStringFromTerminationCharacters(stringToParse);
      int offset = 0;

      startTime_ = ParserHelper.NextStringByToken(stringInput, ref offset, " ");
      stopTime_ = ParserHelper.NextStringByToken(stringInput, ref offset, " ");

      return true;
    }
    public override string ToString()
    {
      StringBuilder builder = new StringBuilder("");

      string stopTime = stopTime_;
      string startTime = startTime_;
      builder.AppendFormat("t={0} {1}{2}",startTime,stopTime,ParserHelper.CarriageReturnLineFeed);

      return builder.ToString();
    }
    #endregion
    #region Properties
    public string StartTime
    {
      get
      {
        return startTime_;
      }
      set
      {
        startTime_ = value;
      }
    }
    public string StopTime
    {
      get
      {
        return stopTime_;
      }
      set
      {
        stopTime_ = value;
      }
    }
    #endregion

    protected virtual void Dispose(bool disposing)
    {
    }
    public void Dispose()
    {
      Dispose(true);
      GC.SuppressFinalize(this);
    }
  }
  /// <summary>
  /// Stores the p= value as a single unsplit string.
  /// </summary>
  public class SDPPhone : BaseField , IDisposable
  {
    private string phoneNumber_;
    #region Methods
    public override bool Parse(string stringToParse)
    {
      phoneNumber_ = ParserHelper.stripStringFromTerminationCharacters(stringToParse);
      return true;
    }
    public override string ToString()
    {
      StringBuilder builder = new StringBuilder("");

      string tmp = phoneNumber_;
      builder.AppendFormat("p={0}{1}",tmp,ParserHelper.CarriageReturnLineFeed);

      return builder.ToString();
    }
    #endregion
    #region Properties
    public string PhoneNumber
    {
      get
      {
        return phoneNumber_;
      }
      set
      {
        phoneNumber_ = value;
      }
    }
    #endregion

    protected virtual void Dispose(bool disposing)
    {
    }
    public void Dispose()
    {
      Dispose(true);
      GC.SuppressFinalize(this);
    }
  }
  /// <summary>
  /// Stores the v= value as given; SDPMessage.Create sets it to "0".
  /// </summary>
  public class SDPVersion : BaseField , IDisposable
  {
    private string version_;
    #region Methods
    public override bool Parse(string stringToParse)
    {
      version_ = ParserHelper.stripStringFromTerminationCharacters(stringToParse);
      return true;
    }
    public override string ToString()
    {
      StringBuilder builder = new StringBuilder("");

      string tmp = version_;
      builder.AppendFormat("v={0}{1}",tmp,ParserHelper.CarriageReturnLineFeed);

      return builder.ToString();
    }
    #endregion
    #region Properties
    public string Version
    {
      get
      {
        return version_;
      }
      set
      {
        version_ = value;
      }
    }
    #endregion

    protected virtual void Dispose(bool disposing)
    {
    }
    public void Dispose()
    {
      Dispose(true);
      GC.SuppressFinalize(this);
    }
  }
  /// <summary>
  /// Holds the s= text whole, spaces included.
  /// </summary>
  public class SDPSession : BaseField , IDisposable
  {
    private string name_;
    #region Methods
    public override bool Parse(string stringToParse)
    {
      name_ = ParserHelper.stripStringFromTerminationCharacters(stringToParse);
      return true;
    }
    public override string ToString()
    {
      StringBuilder builder = new StringBuilder("");

      string tmp = name_;
      builder.AppendFormat("s={0}{1}",tmp,ParserHelper.CarriageReturnLineFeed);

      return builder.ToString();
    }
    #endregion
    #region Properties
    public string Name
    {
      get
      {
        return name_;
      }
      set
      {
        name_ = value;
      }
    }
    #endregion

    protected virtual void Dispose(bool disposing)
    {
    }
    public void Dispose()
    {
      Dispose(true);
      GC.SuppressFinalize(this);
    }
  }
  /// <summary>
  /// Splits the o= line into six space-separated strings in fixed order and writes them back in
  /// that same order.
  /// </summary>
  public class SDPOrigin : BaseField , IDisposable
  {
    private string username_;
    private string sessionID_;
    private string version_;
    private string networkType_;
    private string addressType_;
    private string address_;
    #region Methods
    /// <summary>
    /// Tokens map by position: username, session id, version, network type, address type, address;
    /// any extra tokens are ignored.
    /// </summary>
    public override bool Parse(string stringToParse)
    {
      string stringInput = ParserHelper.stripStringFromTerminationCharacters(stringToParse);
      int offset = 0;

      username_ = ParserHelper.NextStringByToken(stringInput, ref offset, " ");
      sessionID_ = ParserHelper.NextStringByToken(stringInput, ref offset, " ");
      version_ = ParserHelper.NextStringByToken(stringInput, ref offset, " ");
      networkType_ = ParserHelper.NextStringByToken(stringInput, ref offset, " ");
      addressType_ = ParserHelper.NextStringByToken(stringInput, ref offset, " ");
      address_ = ParserHelper.NextStringByToken(stringInput, ref offset, " ");




      return true;
    }
    public override string ToString()
    {
      StringBuilder builder = new StringBuilder("");
      builder.AppendFormat("o={0} {1} {2} {3} {4} {5}{6}",username_,sessionID_,version_,networkType_,addressType_,address_ ,ParserHelper.CarriageReturnLineFeed);

      return builder.ToString();
    }
    #endregion
    #region Properties
    public string Username
    {
      get
      {
        return username_;
      }
      set
      {
        username_ = value;
      }
    }
    public string SessionID
    {
      get
      {
        return sessionID_;
      }
      set
      {
        sessionID_ = value;
      }
    }
    public string Version
    {
      get
      {
        return version_;
      }
      set
      {
        version_ = value;
      }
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
    #endregion

    protected virtual void Dispose(bool disposing)
    {
    }
    public void Dispose()
    {
      Dispose(true);
      GC.SuppressFinalize(this);
    }
  }
  /// <summary>
  /// Each value is assigned explicitly, so reordering the members does not change their numbers;
  /// the shown code compares these only by name.
  /// </summary>
  public enum FieldTypes
  {
    Media = 5,
    Attribute = 0,
    Bandwidth = 1,
    Connection = 2,
    Email = 3,
    Info = 7,
    Origin = 6,
    Phone = 4,
    Session = 8,
    Time = 9,
    Uri = 10,
    Version = 11
  }
}
