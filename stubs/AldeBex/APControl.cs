// Stands in for the Nx12 AldeBex producer control (008's COM coclass APClass, ProgId AldeBex.AP): a
// managed class that CreateObject("AldeBex.AP") finds by its ProgId. It joins sessions to the shows of
// the NxSystem at the Connect address and turns the button presses into line states on that system,
// raising the control's callbacks synchronously inside the calls.
using System;
using System.Collections.Generic;
using System.Linq;
using System.Runtime.InteropServices;
using AldeBex;

namespace AldeBexStandIn
{
    [ProgId("AldeBex.AP")]
    public class APControl : AP
    {
        class Session
        {
            public NxShow Show;
            public string Director;   // null: a talent session
        }

        NxSystem _system;
        readonly Dictionary<int, Session> _sessions = new Dictionary<int, Session>();
        /// <summary>Per line, the session and column this control was last told it sits on.</summary>
        readonly Dictionary<NxLine, int[]> _told = new Dictionary<NxLine, int[]>();
        bool _speaker;

        public event _IAPEvents_EnumerateShowsCallbackEventHandler EnumerateShowsCallback;
        public event _IAPEvents_EnumerateHostsCallbackEventHandler EnumerateHostsCallback;
        public event _IAPEvents_EnumerateDirectorsCallbackEventHandler EnumerateDirectorsCallback;
        public event _IAPEvents_SendShowInfoEventHandler SendShowInfo;
        public event _IAPEvents_SendModeEventHandler SendMode;
        public event _IAPEvents_SendShowChangeEventHandler SendShowChange;
        public event _IAPEvents_SendRecordEventHandler SendRecord;
        public event _IAPEvents_SendBusyAllEventHandler SendBusyAll;
        public event _IAPEvents_SendTransferEventHandler SendTransfer;
        public event _IAPEvents_SendMuteEventHandler SendMute;
        public event _IAPEvents_SendRingMuteEventHandler SendRingMute;
        public event _IAPEvents_SendDelayDumpEventHandler SendDelayDump;
        public event _IAPEvents_SendHandsetEventHandler SendHandset;
        public event _IAPEvents_SendSpeakerEventHandler SendSpeaker;
        public event _IAPEvents_SendLineStateEventHandler SendLineState;
        public event _IAPEvents_SendSeizeLineEventHandler SendSeizeLine;
        public event _IAPEvents_SendRingLineEventHandler SendRingLine;
        public event _IAPEvents_SendDropLineEventHandler SendDropLine;
        public event _IAPEvents_SendAnswerLineEventHandler SendAnswerLine;
        public event _IAPEvents_SendSelectLineEventHandler SendSelectLine;
        public event _IAPEvents_SendDialKeyEventHandler SendDialKey;
        public event _IAPEvents_SendTextEventHandler SendText;
        public event _IAPEvents_SendErrorEventHandler SendError;
        public event _IAPEvents_EnumerateShowsForHostCallbackEventHandler EnumerateShowsForHostCallback;

        NxSystem Sys
        {
            get { return _system ?? throw new COMException("Not connected to an Nx12", unchecked((int)0x80004005)); }
        }

        public void Connect(string strHostPort, string strUser, string strPassword)
        {
            _system = NxSystem.At(strHostPort.Split(':')[0]) ?? throw new COMException("No Nx12 answers at " + strHostPort, unchecked((int)0x800706BA));
            lock (_system) _system.Controls.Add(this);
        }

        public void Disconnect()
        {
            if (_system != null) lock (_system) _system.Controls.Remove(this);
            _system = null;
            _sessions.Clear();
        }

        public void EnumerateShows()
        {
            lock (Sys)
            {
                List<NxShow> shows = _system.Shows;
                for (int i = 0; i < shows.Count; i++) EnumerateShowsCallback?.Invoke(shows[i].Name, 0, 1, shows[i].Host, i == shows.Count - 1 ? 1 : 0);
                if (shows.Count == 0) EnumerateShowsCallback?.Invoke("", 0, 0, "", 1);
            }
        }

        public void EnumerateHostsForShow(string strShowName)
        {
            lock (Sys) EnumerateHostsCallback?.Invoke(_system.Show(strShowName)?.Host ?? "", 1);
        }

        public void EnumerateShowsForHost(string strHostName)
        {
            lock (Sys)
            {
                NxShow[] shows = _system.Shows.Where(s => s.Host == strHostName).ToArray();
                for (int i = 0; i < shows.Length; i++) EnumerateShowsForHostCallback?.Invoke(shows[i].Name, i == shows.Length - 1 ? 1 : 0);
                if (shows.Length == 0) EnumerateShowsForHostCallback?.Invoke("", 1);
            }
        }

        public void ChangeShow(int nSession, string strShowName, string strShowPass)
        {
            ConnectToShow(nSession, strShowName, strShowPass, null);
        }

        /// <summary>Joins the session to the show (host null: any) and reports the change.</summary>
        public void ConnectToShow(int nSession, string strShowName, string strShowPassword, string strHostName)
        {
            lock (Sys)
            {
                NxShow show = _system.Show(strShowName);
                if (show == null || strHostName != null && strHostName != show.Host) { SendError?.Invoke(nSession, 2, "No show " + strShowName + " on " + strHostName); return; }
                Session old;
                _sessions.TryGetValue(nSession, out old);
                _sessions[nSession] = new Session { Show = show };
                SendShowChange?.Invoke(nSession, show.Name, old?.Show.Name ?? "");
            }
        }

        public void EnumerateDirectors(int nSession)
        {
            lock (Sys)
            {
                Session s = Joined(nSession);
                if (s == null) return;
                string[] names = s.Show.Directors.Keys.ToArray();
                for (int i = 0; i < names.Length; i++) EnumerateDirectorsCallback?.Invoke(nSession, names[i], 0, s.Show.Directors[names[i]] ? 1 : 0, i == names.Length - 1 ? 1 : 0);
                if (names.Length == 0) EnumerateDirectorsCallback?.Invoke(nSession, "", 0, 0, 1);
            }
        }

        public void AttachToDirector(int nSession, string strDirectorName)
        {
            lock (Sys)
            {
                Session s = Joined(nSession);
                if (s == null) return;
                if (!s.Show.Directors.ContainsKey(strDirectorName)) { SendError?.Invoke(nSession, 3, "No director " + strDirectorName); return; }
                Attach(nSession, s, strDirectorName);
            }
        }

        public void AttachAsTalent(int nSession)
        {
            lock (Sys)
            {
                Session s = Joined(nSession);
                if (s != null) Attach(nSession, s, null);
            }
        }

        /// <summary>Mode, the size of the line grid, then every line's state.</summary>
        void Attach(int nSession, Session s, string director)
        {
            s.Director = director;
            SendMode?.Invoke(nSession, director == null ? 1 : 0);
            SendShowInfo?.Invoke(nSession, s.Show.Lines.Length, s.Show.Hybrids);
            if (director != null) SendSpeaker?.Invoke(nSession, _speaker ? 1 : 0);
            PostUpdateAll(nSession);
        }

        public void PostUpdateAll(int nSession)
        {
            lock (Sys)
            {
                Session s = Joined(nSession);
                if (s != null) for (int n = 0; n < s.Show.Lines.Length; n++) ReportLine(n, s.Show.Lines[n], SessionOn(s.Show));
            }
        }

        public void PostBusyAllButton(int nSession)
        {
            lock (Sys)
            {
                Session s = Joined(nSession);
                if (s == null) return;
                NxShow show = s.Show;
                show.BusyAll = !show.BusyAll;
                _system.Each(show, (c, session) => c.SendBusyAll?.Invoke(session, show.BusyAll ? 1 : 0));
                for (int n = 0; n < show.Lines.Length; n++)
                    if (show.Lines[n].State == (show.BusyAll ? LineState.Idle : LineState.BusyAll)) _system.Set(show, n, show.BusyAll ? LineState.BusyAll : LineState.Idle, null, 0, 0);
            }
        }

        public void PostDelayDumpButton(int nSession, int bDown)
        {
            lock (Sys)
            {
                Session s = Joined(nSession);
                if (s == null) return;
                s.Show.DelayDump = bDown != 0;
                _system.Each(s.Show, (c, session) => c.SendDelayDump?.Invoke(session, bDown != 0 ? 1 : 0));
            }
        }

        public void PostRecordButton(int nSession)
        {
            lock (Sys)
            {
                Session s = Joined(nSession);
                if (s == null) return;
                s.Show.Recording = !s.Show.Recording;
                _system.Each(s.Show, (c, session) => c.SendRecord?.Invoke(session, s.Show.Recording ? 1 : 0));
            }
        }

        /// <summary>A key on the session's calls: a seized line dials it.</summary>
        public void PostDialKey(int nSession, int chKey)
        {
            lock (Sys)
            {
                Session s = Joined(nSession);
                if (s == null) return;
                NxLine[] calls = s.Show.Lines.Where(l => l.Owner == this && l.Session == nSession && l.Taken).ToArray();
                if (calls.Length == 0) { SendError?.Invoke(nSession, 4, "No line to dial on"); return; }
                foreach (NxLine line in calls) if (line.Seized) line.CallerId += (char)chKey;
                SendDialKey?.Invoke(nSession, chKey);
            }
        }

        public void PostDropButton(int nSession, int nColumn)
        {
            lock (Sys)
            {
                Session s = Joined(nSession);
                if (s == null) return;
                foreach (int n in OnColumn(s.Show, nSession, nColumn))
                {
                    SendDropLine?.Invoke(nSession, s.Show.Lines[n].CallerId, n);
                    _system.Set(s.Show, n, s.Show.BusyAll ? LineState.BusyAll : LineState.Idle, null, nSession, nColumn);
                }
            }
        }

        public void PostHoldButton(int nSession, int nColumn)
        {
            lock (Sys)
            {
                Session s = Joined(nSession);
                if (s == null) return;
                foreach (int n in OnColumn(s.Show, nSession, nColumn)) _system.Set(s.Show, n, LineState.Hold, null, nSession, nColumn);
            }
        }

        /// <summary>
        /// A line button. A director's column 0 is its handset (or speaker), column 1 marks the call
        /// screened; a talent's columns are the hybrids. Pressed on the column holding the call it
        /// toggles the lock; otherwise it takes the line there (seizing an idle one, answering a ringing
        /// one) and puts the column's other unlocked calls on hold.
        /// </summary>
        public void PostLineButton(int nSession, int nLine, int nColumn)
        {
            lock (Sys)
            {
                Session s = Joined(nSession);
                if (s == null) return;
                NxShow show = s.Show;
                bool director = s.Director != null;
                if (nLine < 0 || nLine >= show.Lines.Length || nColumn < 0 || nColumn >= (director ? 2 : show.Hybrids)) { SendError?.Invoke(nSession, 5, "No button " + nLine + "/" + nColumn); return; }
                NxLine line = show.Lines[nLine];
                if (line.Owner == this && line.Session == nSession && line.Column == nColumn && line.Taken)
                {
                    _system.Set(show, nLine, line.Locked ? line.State - 1 : line.State + 1, this, nSession, nColumn);
                    return;
                }
                if (line.Locked || line.State == LineState.Invalid) { SendError?.Invoke(nSession, 6, "Line " + (nLine + 1) + " is locked"); return; }
                bool idle = line.State == LineState.Idle || line.State == LineState.BusyAll, ringing = line.State == LineState.Ringing;
                if (director && nColumn == 1)
                {
                    if (!idle) _system.Set(show, nLine, LineState.ReadyHold, null, nSession, nColumn);
                    return;
                }
                foreach (int n in OnColumn(show, nSession, nColumn)) _system.Set(show, n, LineState.Hold, null, nSession, nColumn);
                if (idle)
                {
                    line.Seized = true;
                    SendSeizeLine?.Invoke(nSession, nLine, nColumn);
                }
                _system.Set(show, nLine, !director ? LineState.OnAir : _speaker ? LineState.Speaker : LineState.Handset, this, nSession, nColumn);
                if (ringing) SendAnswerLine?.Invoke(nSession, line.CallerId, nLine, nColumn);
            }
        }

        /// <summary>A director's Next marks the call on its handset ready for air; a talent's takes the next ready call on air.</summary>
        public void PostNextButton(int nSession)
        {
            lock (Sys)
            {
                Session s = Joined(nSession);
                if (s == null) return;
                if (s.Director != null)
                    foreach (int n in OnColumn(s.Show, nSession, 0)) _system.Set(s.Show, n, LineState.ReadyNext, null, nSession, 0);
                else
                {
                    int next = Array.FindIndex(s.Show.Lines, l => l.State == LineState.ReadyNext);
                    if (next >= 0) PostLineButton(nSession, next, 0);
                }
            }
        }

        /// <summary>The director's speaker toggles; a call on its handset column moves between handset and speaker.</summary>
        public void PostSpeakerButton(int nSession)
        {
            lock (Sys)
            {
                Session s = Joined(nSession);
                if (s == null || s.Director == null) return;
                _speaker = !_speaker;
                SendSpeaker?.Invoke(nSession, _speaker ? 1 : 0);
                for (int n = 0; n < s.Show.Lines.Length; n++)
                {
                    NxLine line = s.Show.Lines[n];
                    if (line.Owner == this && line.Session == nSession && line.State >= LineState.Handset && line.Taken && (line.State >= LineState.Speaker) != _speaker)
                        _system.Set(s.Show, n, line.State + (_speaker ? 2 : -2), this, nSession, 0);
                }
            }
        }

        // Not used by the program.
        public void PostMuteButton(int nSession) { }
        public void PostText(int nSession, int nTextType, int nLine, string strText) { }
        public void PostTransferButton(int nSession) { }
        public void _DispatchMsg() { }
        public void OpenControl() { }
        public void CloseControl() { }

        Session Joined(int nSession)
        {
            Session s;
            if (_sessions.TryGetValue(nSession, out s)) return s;
            SendError?.Invoke(nSession, 1, "Session " + nSession + " has no show");
            return null;
        }

        /// <summary>The unlocked calls this session holds on a column.</summary>
        List<int> OnColumn(NxShow show, int nSession, int nColumn)
        {
            return Enumerable.Range(0, show.Lines.Length).Where(n => show.Lines[n].Owner == this && show.Lines[n].Session == nSession && show.Lines[n].Column == nColumn && show.Lines[n].Taken && !show.Lines[n].Locked).ToList();
        }

        /// <summary>This control's first session on the show, or -1.</summary>
        internal int SessionOn(NxShow show)
        {
            return _sessions.Where(p => p.Value.Show == show).Select(p => p.Key).DefaultIfEmpty(-1).Min();
        }

        internal void RaiseRing(int nSession, string number, int nLine)
        {
            SendRingLine?.Invoke(nSession, number, nLine);
        }

        /// <summary>
        /// A line's state as this control sees it: on its own column with that session and column;
        /// held by another control as used elsewhere; otherwise on the column it was last seen on.
        /// </summary>
        internal void ReportLine(int n, NxLine line, int first)
        {
            int[] told;
            if (!_told.TryGetValue(line, out told)) told = new[] { first, 0 };
            LineState state = line.State;
            if (line.Owner == this) told = new[] { line.Session, line.Column };
            else if (line.Owner != null) { state = LineState.UsedElsewhere; told = new[] { first, 0 }; }
            _told[line] = told;
            SendLineState?.Invoke(told[0], n, told[1], (int)state, (int)(DateTime.Now - line.Since).TotalSeconds);
        }
    }
}
