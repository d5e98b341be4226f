// Stands in for the Nx12 phone system behind the AldeBex producer control (008's AP coclass): its
// shows (host, directors, lines, hybrids), the state of each line and the controls (APControl)
// connected to it. A test starts one at an address and makes its lines ring with Ring; a run of the
// program gets one from the ALDEBEX_NX12 environment variable, and rings and hangs up its lines from
// the file ALDEBEX_INPUT names.
using System;
using System.Collections.Generic;
using System.IO;
using System.Linq;
using System.Threading;

namespace AldeBexStandIn
{
    /// <summary>Line-state numbers as the control reports them (009's NxLine.LineState holds the same order).</summary>
    public enum LineState
    {
        Idle, BusyAll, Invalid, Ringing, OnAir, OnAirLocked, Handset, HandsetLocked, Speaker, SpeakerLocked,
        Hold, ReadyHold, ReadyNext, UsedElsewhere
    }

    public class NxLine
    {
        public LineState State;
        public string CallerId = "";
        /// <summary>The control, session and column holding the call (Owner null: not held, e.g. ringing or on hold).</summary>
        internal APControl Owner;
        internal int Session, Column;
        internal bool Seized;
        internal DateTime Since = DateTime.Now;

        internal bool Taken { get { return State >= LineState.OnAir && State <= LineState.SpeakerLocked; } }
        internal bool Locked { get { return State == LineState.OnAirLocked || State == LineState.HandsetLocked || State == LineState.SpeakerLocked; } }
    }

    public class NxShow
    {
        public readonly string Name, Host;
        public readonly int Hybrids;
        /// <summary>Director name → True when the director works in free access mode.</summary>
        public readonly Dictionary<string, bool> Directors = new Dictionary<string, bool>();
        public readonly NxLine[] Lines;
        public bool BusyAll, Recording, DelayDump;

        public NxShow(string name, string host, int lines, int hybrids)
        {
            Name = name;
            Host = host;
            Hybrids = hybrids;
            Lines = Enumerable.Range(0, lines).Select(i => new NxLine()).ToArray();
        }
    }

    public class NxSystem
    {
        static readonly Dictionary<string, NxSystem> Systems = new Dictionary<string, NxSystem>();

        public readonly string Address;
        public readonly List<NxShow> Shows = new List<NxShow>();
        internal readonly List<APControl> Controls = new List<APControl>();

        /// <summary>Puts a system on line at address (replacing one already there); controls connect to it by that address.</summary>
        public static NxSystem Start(string address)
        {
            var system = new NxSystem(address);
            lock (Systems) Systems[address] = system;
            return system;
        }

        internal static NxSystem At(string address)
        {
            NxSystem system;
            lock (Systems) return Systems.TryGetValue(address, out system) ? system : FromEnvironment(address);
        }

        /// <summary>
        /// For a run of the program: ALDEBEX_NX12="127.0.0.5 Morning@nx-a/4/2/Anna,Ben*;Drive@nx-b/6/3/" puts an
        /// Nx12 at that address with those shows (host/lines/hybrids/directors, * = free access mode).
        /// </summary>
        static NxSystem FromEnvironment(string address)
        {
            string[] spec = (Environment.GetEnvironmentVariable("ALDEBEX_NX12") ?? "").Split(' ');
            if (spec[0] != address || spec.Length < 2) return null;
            NxSystem system = Start(address);
            foreach (string text in spec[1].Split(';'))
            {
                string[] f = text.Split('@', '/');
                var show = new NxShow(f[0], f[1], int.Parse(f[2]), int.Parse(f[3]));
                foreach (string d in f[4].Split(new[] { ',' }, StringSplitOptions.RemoveEmptyEntries)) show.Directors[d.TrimEnd('*')] = d.EndsWith("*");
                system.Shows.Add(show);
            }
            string input = Environment.GetEnvironmentVariable("ALDEBEX_INPUT");
            SynchronizationContext context = SynchronizationContext.Current ?? new SynchronizationContext();
            if (input != null) new Thread(() => system.Read(input, context)) { IsBackground = true }.Start();
            return system;
        }

        /// <summary>
        /// The far end in a run, from the lines of the file (a FIFO, opened again after each writer): `ring SHOW NUMBER`
        /// rings a line, `hangup SHOW LINE` (1-based) hangs one up. Each runs on the thread that connected, where the
        /// control's callbacks come.
        /// </summary>
        void Read(string input, SynchronizationContext context)
        {
            while (true)
                foreach (string text in File.ReadLines(input))
                {
                    string[] f = text.Split(new[] { ' ' }, 3, StringSplitOptions.RemoveEmptyEntries);
                    NxShow s = f.Length == 3 ? Show(f[1]) : null;
                    int n;
                    if (s != null && f[0] == "ring") context.Send(_ => Ring(s, f[2]), null);
                    else if (s != null && f[0] == "hangup" && int.TryParse(f[2], out n) && n >= 1 && n <= s.Lines.Length)
                        context.Send(_ => { lock (this) Set(s, n - 1, s.BusyAll ? LineState.BusyAll : LineState.Idle, null, 0, 0); }, null);
                    else Console.Error.WriteLine("AldeBex stand-in: not understood: " + text);
                }
        }

        NxSystem(string address)
        {
            Address = address;
        }

        public NxShow Show(string name)
        {
            return Shows.FirstOrDefault(s => s.Name == name);
        }

        /// <summary>An incoming call from number on the first free line of the show; returns the line (0-based), or -1 when none is free.</summary>
        public int Ring(NxShow s, string number)
        {
            lock (this)
            {
                int n = Array.FindIndex(s.Lines, l => l.State == LineState.Idle);
                if (n < 0) return -1;
                s.Lines[n].CallerId = number;
                Each(s, (c, session) => c.RaiseRing(session, number, n));
                Set(s, n, LineState.Ringing, null, 0, 0);
                return n;
            }
        }

        /// <summary>Gives a line a new state and reports it to every control on the show.</summary>
        internal void Set(NxShow show, int n, LineState state, APControl owner, int session, int column)
        {
            NxLine line = show.Lines[n];
            if (state == LineState.Idle || state == LineState.BusyAll) { line.CallerId = ""; line.Seized = false; }
            line.State = state;
            line.Owner = owner;
            line.Session = session;
            line.Column = column;
            line.Since = DateTime.Now;
            Each(show, (c, s) => c.ReportLine(n, line, s));
        }

        /// <summary>Runs raise for each control with a session on the show, passing its first such session.</summary>
        internal void Each(NxShow show, Action<APControl, int> raise)
        {
            foreach (APControl c in Controls.ToArray())
            {
                int session = c.SessionOn(show);
                if (session >= 0) raise(c, session);
            }
        }
    }
}
