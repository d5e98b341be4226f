// Stands in for the Telos VX studio server: its model of shows, studios, lines, hybrids and address book,
// and the text each is reported in (formats as 003_VelroToVX/src VxStudio.cs / VXSystem.cs parse them).
using System.Collections.Generic;
using System.Linq;

namespace VxServerStandIn
{
    public class Show
    {
        public int Id, Lines;
        public string Name;
    }

    public class BookEntry
    {
        public int Id;
        public string Type, Name, Number;   // Type is h, a or B (VxUtility_v3.cs AddressBookEntryType)
    }

    public class Line
    {
        public string State = "IDLE", CallState = "IDLE", Direction = "IN", Remote = "", CallerId = "", Comment = "", OwnerIp = "";
        public int Hybrid;
        public bool Locked;
        public SipCall Sip;   // the call to the master softphone while the line is on it (Clear leaves it for the BYE)

        public bool HasCall { get { return CallState != "IDLE"; } }

        public string ShownState { get { return Locked && State == "ON_AIR" ? "ON_AIR_LOCKED" : State; } }

        public void Clear()
        {
            State = CallState = "IDLE";
            Remote = CallerId = Comment = OwnerIp = "";
            Hybrid = 0;
            Locked = false;
        }
    }

    public class Studio
    {
        public int Id, Hybrids = 2, NextLine;
        public string Name, OwnerIp = "";
        public bool BusyAll;
        public Show Show;
        public Line[] Lines;
        public List<BookEntry> Book = new List<BookEntry>();

        public void SelectShow(Show show)
        {
            Show = show;
            Lines = Enumerable.Range(0, show.Lines).Select(i => new Line()).ToArray();
            NextLine = 0;
        }

        public Line GetLine(int number)
        {
            return number >= 1 && number <= Lines.Length ? Lines[number - 1] : null;
        }

        /// <summary>Livewire channel of a hybrid: odd = caller (send), even = air (receive).</summary>
        public int Channel(int hybrid, bool air)
        {
            return Id * 100 + hybrid * 2 - (air ? 0 : 1);
        }

        // Line event; VxStudio.RaiseOnDataReceived needs state with callstate, int hybrid/rport/cause.
        public string LineEvent(int number)
        {
            Line l = Lines[number - 1];
            return string.Format("event studio.line#{0} state={1}, callstate={2}, direction={3}, remote=\"{4}\", caller_id=\"{5}\", hybrid={6}, rport=0, cause=0, busy={7}, owner_ip=\"{8}\", comment=\"{9}\"",
                number, l.ShownState, l.CallState, l.Direction, l.Remote, l.CallerId, l.Hybrid, Bool(BusyAll), l.OwnerIp, l.Comment);
        }

        // line_list entry: VxStudio reads [0] state, [1] callstate, [4] remote, [5] hybrid (int), [8] direction.
        public string LineList()
        {
            return "[" + string.Join(",", Lines.Select(l => string.Format("[{0},{1},{2},\"{3}\",\"{4}\",{5},0,0,{2}]",
                l.ShownState, l.CallState, l.Direction, l.CallerId, l.Remote, l.Hybrid))) + "]";
        }

        public string HybridList()
        {
            return "[" + string.Join(",", Enumerable.Range(1, Hybrids).Select(h => string.Format("[{0},{1},\"Hybrid {2}\",LIVE_STEREO]", Channel(h, false), Channel(h, true), h))) + "]";
        }

        public string StudioEvent()
        {
            return string.Format("event studio name=\"{0}\", show_id={1}, show_name=\"{2}\", num_lines={3}, num_hybrids={4}, num_hyb_fixed=0, owner_ip=\"{5}\", busy_all={6}, line_list={7}",
                Name, Show.Id, Show.Name, Lines.Length, Hybrids, OwnerIp, Bool(BusyAll), LineList());
        }

        public static string Bool(bool value)
        {
            return value ? "TRUE" : "FALSE";
        }
    }

    public class Model
    {
        public readonly List<Show> Shows = new List<Show>
        {
            new Show { Id = 1, Name = "Morning", Lines = 4 },
            new Show { Id = 2, Name = "Drive", Lines = 6 },
        };
        public readonly List<Studio> Studios = new List<Studio>();

        public Model()
        {
            foreach (var s in new[] { "Studio A", "Studio B" })
            {
                var studio = new Studio { Id = Studios.Count + 1, Name = s };
                studio.SelectShow(Shows[0]);
                studio.Book.Add(new BookEntry { Id = 1, Type = "h", Name = "Newsroom", Number = "5550100" });
                Studios.Add(studio);
            }
        }

        public static string IdNameList(IEnumerable<KeyValuePair<int, string>> rows)
        {
            return "[" + string.Join(",", rows.Select(r => string.Format("[{0},\"{1}\"]", r.Key, r.Value))) + "]";
        }

        public string ShowList()
        {
            return IdNameList(Shows.Select(s => new KeyValuePair<int, string>(s.Id, s.Name)));
        }

        public string StudioList()
        {
            return IdNameList(Studios.Select(s => new KeyValuePair<int, string>(s.Id, s.Name)));
        }
    }
}
