using System.Collections.Generic;
using System.Linq;

namespace VelroTo.VX
{
    /// <summary>
    /// A studio's configuration as read by VxSystem.GetAllStudios and written by VxSystem.CreateStudio.
    /// The Get*LWCPParams methods give the list text inside the brackets of the "set config.studio" command,
    /// in the form GetAllStudios parses.
    /// </summary>
    public class VxConfigStudio
    {
        public int StudioId;
        public string StudioName;
        public int CurrentShowId;
        public VxGeneralState AutoAnswerFixedLines;
        public int ProgramOnHoldLwChannel;
        public VxGeneralState EnableAEC;
        public SerializableDictionary<int, VxStudioHybrid> FixedHybrids;
        public SerializableDictionary<int, VxStudioHybrid> SelectableHybrids;
        public SerializableDictionary<int, VxGPIOChannel> GPIOChannels;
        public int GPIOChannelCount;

        /// <summary>"[send,receive,name,STATE],..." for the fixed hybrids, then the selectable ones.</summary>
        public string GetHybridsListLWCPParams()
        {
            return string.Join(",", FixedHybrids.Values.Concat(SelectableHybrids.Values)
                .Select(h => string.Format("[{0},{1},{2},{3}]", h.SendChannel, h.ReceiveChannel, h.Name, h.State)));
        }

        public string GetAECLWCPParams()
        {
            return EnableAEC.ToString();
        }

        public string GetGPIOLWCPParams()
        {
            return GPIOChannels == null ? string.Empty : string.Join(",", GPIOChannels.Values.Select(c => c.ToLWCP()));
        }
    }

    /// <summary>
    /// One GPIO channel of a studio: the eleven fields of its "gpio" list entry, in order. GetAllStudios reads
    /// an entry as a channel field followed by two nested lists (entries end in "]]"); ToLWCP writes it back
    /// as [f0,[f1..f5],[f6..f10]].
    /// </summary>
    public class VxGPIOChannel
    {
        public readonly int InternalId;
        public readonly string[] Fields;

        public VxGPIOChannel(int internalId, string f0, string f1, string f2, string f3, string f4, string f5, string f6, string f7, string f8, string f9, string f10)
        {
            InternalId = internalId;
            Fields = new[] { f0, f1, f2, f3, f4, f5, f6, f7, f8, f9, f10 };
        }

        internal string ToLWCP()
        {
            return string.Format("[{0},[{1}],[{2}]]", Fields[0], string.Join(",", Fields, 1, 5), string.Join(",", Fields, 6, 5));
        }
    }

    /// <summary>A show's configuration as read by VxSystem.GetAllShows and written by VxSystem.CreateShow.</summary>
    public class VxConfigShow
    {
        public int Id;
        public string Name;
        public Dictionary<int, VxShowLine> ShowLines = new Dictionary<int, VxShowLine>();

        /// <summary>"[...],[...]": each line's six fields, as GetAllShows parses them.</summary>
        public string GetShowLineListLWCPParams()
        {
            return string.Join(",", ShowLines.Values.Select(l => l.ToLWCP()));
        }
    }

    /// <summary>One line of a show: the six fields of its "lines" list entry, in order.</summary>
    public class VxShowLine
    {
        public readonly int Id;
        private readonly object[] _fields;

        public VxShowLine(int id, string f0, string f1, string f2, int f3, VxGeneralState f4, int f5)
        {
            Id = id;
            _fields = new object[] { f0, f1, f2, f3, f4, f5 };
        }

        internal string ToLWCP()
        {
            return "[" + string.Join(",", _fields) + "]";
        }
    }

    /// <summary>The dictionary type of the studio configuration's hybrid and GPIO lists.</summary>
    public class SerializableDictionary<TKey, TValue> : Dictionary<TKey, TValue>
    {
    }
}
