/*
 * Builds, parses and serializes an entire SDP description as an ordered list of BaseField lines.
 * Create fills in a fixed default description, and Parse reads text line by line, picking a field
 * class from each line's first letter through GetTypeByFieldName. Once an m= line is seen, the
 * lines after it go into that media's SubFields instead of the top-level list, until the next m=
 * line. ToString concatenates the top-level fields, and each media field writes its own children,
 * so that grouping carries through to the output.
 */
using System;
using System.Collections.Generic;

namespace GarriTor.SDP
{
  /// <summary>
  /// Top-level container; the lines that belong to a media section live inside that SDPMedia, not
  /// in fields_.
  /// </summary>
  public class SDPMessage : IDisposable
  {
    private List<BaseField> fields_;
    #region Construct / Dectruct
    public SDPMessage()
    {
      //create the list
      fields_ = new List<BaseField>();
    }
    #endregion
    #region Methods
    /// <summary>
    /// Adds lines in a fixed order: v, o, c, t, a=control:*, a=range, then video (format 96) if
    /// requested, then audio (format 97); both media use port 0 and RTP/AVP.
    /// </summary>
    public static SDPMessage Create(bool hasVideo, bool hasAudio)
    {
      //create the message
      SDPMessage messageObj = new SDPMessage();
      // Seeded from the tick count, so two messages created within the same tick get the same
      // session id.
      Random random = new Random(Environment.TickCount);
      List<BaseField> fields = messageObj.fields_;
      
      //create standard info
      SDPVersion versionObj = new SDPVersion();
        versionObj.Version = "0";
      fields.Add(versionObj);
      
      SDPOrigin originObj = new SDPOrigin();
        originObj.Address = "127.0.0.1";
        originObj.AddressType = "IP4";
        originObj.NetworkType = "IN";
        // Random.Next returns a non-negative int, so the session id is a string of decimal digits.
        originObj.SessionID = random.Next().ToString();
        originObj.Username = "-";
        originObj.Version = "1";      
      fields.Add(originObj);

      SDPConnection connectionObj = new SDPConnection();
        connectionObj.Address = "0.0.0.0";
        connectionObj.AddressType = "IP4";
        connectionObj.NetworkType = "IN";
      fields.Add(connectionObj);
      
      SDPTime timeObj = new SDPTime();
        timeObj.StartTime = "0";
        timeObj.StopTime = "0";
      fields.Add(timeObj);
            
      //control attribute
      SDPAttribute controlObj = new SDPAttribute();
      // These two attributes are added at the top level before any media, so they stay out of
      // every media's sub-fields.
      controlObj.IsProperty = false;
      controlObj.KeyValue.Key = "control";
      controlObj.KeyValue.Value = "*";
      fields.Add(controlObj);
      //range attribute
      SDPAttribute rangeObj = new SDPAttribute();
      rangeObj.IsProperty = false;
      rangeObj.KeyValue.Key = "range";
      rangeObj.KeyValue.Value = "npt=0-";
      fields.Add(rangeObj);      
      
      
      //create media info for video
      if(hasVideo != false)
      {
        // Media lines go last because a parsed m= line claims the lines that follow it; ordering
        // here matches that layout.
        SDPMedia mediaObj = new SDPMedia();
        mediaObj.Transport = "RTP/AVP";
        mediaObj.Media = "video";
        mediaObj.Port = "0";
        mediaObj.MediaFormats.Add("96");
        fields.Add(mediaObj);
      }
      
      //create media info for audio
      if(hasAudio != false)
      {
        SDPMedia mediaObj = new SDPMedia();
        mediaObj.Transport = "RTP/AVP";
        mediaObj.Media = "audio";
        mediaObj.Port = "0";
        mediaObj.MediaFormats.Add("97");
        fields.Add(mediaObj);
      }
      
      //return the message
      return messageObj;
    }
    /// <summary>
    /// Appends to fields_ without clearing it, so parsing into a message from Create or a second
    /// Parse adds to the existing lines. It always returns true.
    /// </summary>
    public bool Parse(string stringToParse)
    {
      BaseField fieldObj;
      SDPMedia mediaObj = null;
      // Lines are split on "\n" and each is trimmed, so "\r\n" endings and surrounding spaces are
      // both handled.
      string line, stringInput = stringToParse.Trim();
      int offset = 0;
      bool inMedia = false;

      //while not done
      if (stringInput.Length > 0)
      {
        do
        {
          //parse a line
          line  = ParserHelper.NextStringByToken(stringInput, ref offset, "\n");
          // A null line or a blank line stops parsing entirely, so any lines after an empty one
          // are dropped.
          if (line == null) break;            
          
          line = line.Trim();
          if (line.Length == 0) break;
                              
          //determine the type
          Type fieldType = GetTypeByFieldName(line[0]);
          // Lines whose first letter has no matching type, and lines of one letter, are skipped
          // silently.
          if(fieldType != null && line.Length > 1)
          {
            // Substring(2) skips the letter and the character after it, which is assumed to be
            // '='; a two-character line like "s=" passes an empty string.
            fieldObj = (BaseField)Activator.CreateInstance(fieldType);
            
            //defer on class unique parse method
            fieldObj.Parse(line.Substring(2));
            
            //determine media start and media end
            if (inMedia == true)
            {
              // A new m= line closes the current media section and then falls through to be added
              // at the top level and opened below.
              if (fieldObj.FieldType == FieldTypes.Media) inMedia = false;
              else
              {
                //add to subfields then bypass the global field list
                mediaObj.SubFields.Add(fieldObj);
                // The continue skips the top-level add, so fields_ holds only the lines before the
                // first m= line plus each m= line itself.
                continue;
              }                
            }
            
            //add the field
            fields_.Add(fieldObj); 
                                          
            //determine media start and media end
            if (fieldObj.FieldType == FieldTypes.Media)
            {
              // For "v=0", "m=audio 0 RTP/AVP 97", "a=x", "m=video 0 RTP/AVP 96", "a=y", fields_
              // gets v and both media, and "a=x" and "a=y" go under audio and video respectively.
              inMedia = true;
              mediaObj = (SDPMedia)fieldObj;
            }
          }            
        }while(offset < stringInput.Length);        
      }      
      
      return true;
    }
    #endregion
    #region Properties
    /// <summary>
    /// The setter swaps the whole list, and later Parse calls, Find helpers and ToString all use
    /// the new list.
    /// </summary>
    public List<BaseField> Fields
    {
      get
      {
        return fields_;
      }
      set
      {
        fields_ = value;
      }
    }
    #endregion
    #region Helper functions
    /// <summary>
    /// Returns the first top-level media whose Media string equals mediaType exactly, e.g. "audio",
    /// or null if none matches.
    /// </summary>
    public SDPMedia FindMedia(string mediaType)
    {
      //iterate fields          
      List<BaseField>.Enumerator e = fields_.GetEnumerator();
      while(e.MoveNext())
      {   
        BaseField field = e.Current; 
      
        //find the media of the given type
        if(field.FieldType == FieldTypes.Media)
        { 
          SDPMedia media = (SDPMedia)field;
          
          if(media.Media == mediaType)
            return media;
        }
      }
      
      
      //no media of this type
      return null;
    }
    /// <summary>
    /// Searches only top-level attributes, such as control and range; attributes inside a media
    /// section are reached through SDPMedia.FindAttribute.
    /// </summary>
    public SDPAttribute FindAttribute(string key)
    {
      //iterate fields          
      List<BaseField>.Enumerator e = fields_.GetEnumerator();
      while(e.MoveNext())
      {   
        BaseField field = e.Current; 
      
        //find the attribute with this key
        if(field.FieldType == FieldTypes.Attribute)
        { 
          SDPAttribute attribute = (SDPAttribute)field;
          
          if(attribute.KeyValue.Key == key) return attribute;
        }
      }
      
      
      //no attribute with this key
      return null;
    }
    #endregion
    #region Override functions
    /// <summary>
    /// Order is list order, and each media field's text already includes its sub-fields, so the
    /// output restores the section grouping.
    /// </summary>
    public override string ToString()
    {
      string sdpString = "";
      List<BaseField>.Enumerator e = fields_.GetEnumerator();

      while(e.MoveNext())
      {   
        BaseField field = e.Current;      
        
        //process non "letter field" content
        
        //add to string
        sdpString += field.ToString();
      }

      return sdpString;
    }
    #endregion
    
    
    /// <summary>
    /// Maps an SDP line letter to the class Parse instantiates; returning null makes Parse skip
    /// that line. Being virtual, a subclass can add letters, and any type it returns must derive
    /// from BaseField with a parameterless constructor for Activator.CreateInstance.
    /// </summary>
    protected virtual Type GetTypeByFieldName(char c)
    {
      switch(c)
        {
          //attribute
          case 'a':
          return typeof(SDPAttribute);
          //bandwidth
          case 'b':
          return typeof(SDPBandwidth);
          //connection
          case 'c':
          return typeof(SDPConnection);          
          //email
          case 'e':
          return typeof(SDPEmail);          
          //info
          case 'i':
          return typeof(SDPInfo);          
          //media
          case 'm':
          return typeof(SDPMedia);
          //origin
          case 'o':
          return typeof(SDPOrigin);
          //phone
          case 'p':
          return typeof(SDPPhone);
          //session name
          case 's':
          return typeof(SDPSession);          
          //time
          case 't':
          return typeof(SDPTime);
          //uri
          case 'u':
          return typeof(SDPUri);
          //version
          case 'v':
          return typeof(SDPVersion);
          //unknown field
          default:
          break;
        }  
        
        //bad field type
        return null;
    }
    #region Dispose
    protected virtual void Dispose(bool disposing)
    {
    }
    public void Dispose()
    {
      Dispose(true);
      GC.SuppressFinalize(this);
    }
    #endregion

  }
}
