using System;

namespace VelroTo.VX
{
    /// <summary>
    /// Event data for one studio line: its line and call state, hybrid, remote party and caller
    /// details.
    /// </summary>
    public class VxStudioLineStateChangedEventArgs : EventArgs
    {
        /// <summary>
        /// Short form without owner address or caller ID; both become empty strings, never null.
        /// </summary>
        public VxStudioLineStateChangedEventArgs(int line, VxLineState lineState, VxCallState callState, int hybrid, string remote,
                                                 string direction, int port, int cause, bool isBusy)
        {
            Line = line;
            LineState = lineState;
            CallState = callState;
            Hybrid = hybrid;
            Remote = remote;
            Direction = direction;
            Cause = cause;
            Port = port;
            IsBusy = isBusy;
            CallerID = "";
            OwnerIP = "";
        }

        /// <summary>
        /// callerID is optional and defaults to an empty string; ownerIP has no default and may be
        /// null.
        /// </summary>
        public VxStudioLineStateChangedEventArgs(int line, VxLineState lineState, VxCallState callState, int hybrid, string remote, string direction, int port, int cause, bool isBusy, string ownerIP, string callerID = "")
        {
            Line = line;
            LineState = lineState;
            CallState = callState;
            Hybrid = hybrid;
            Remote = remote;
            Direction = direction;
            Cause = cause;
            Port = port;
            IsBusy = isBusy;
            CallerID = callerID;
            OwnerIP = ownerIP;
        }

        public bool IsBusy { get; private set; }

        public int Line { get; private set; }
        public VxLineState LineState { get; private set; }
        public VxCallState CallState { get; private set; }
        public int Hybrid { get; private set; }
        public string Remote { get; private set; }
        public string Direction { get; private set; }
        public int Port { get; private set; }
        public int Cause { get; private set; }
        public string CallerID { get; private set; }
        public string OwnerIP { get; private set; }
        /// <summary>
        /// Member names are matched by Enum.Parse against the text the server sends, so renaming a
        /// member breaks parsing of that state.
        /// </summary>
        public enum VxCallState
        {
            IDLE,
            DIALING,
            RINGING_OUT,
            RINGING_IN,
            ACCEPTING,
            ESTABLISHED,
            TERMINATED,
            NONE,
            // Names 009 uses (VB ignores case, so Idle, Dialing, Accepting, Established, Terminated, None need none).
            RingingIn = RINGING_IN, RingingOut = RINGING_OUT, Incoming = RINGING_IN, LinkingInProgressAlternate = RINGING_OUT,
            SwitchToLiveIfbHybrid = DIALING, SwitchToLiveMasterHybrid = ACCEPTING, SwitchToLive = ESTABLISHED, CallLinked = ESTABLISHED,
        }

        /// <summary>
        /// Parsed by name from server text like the call states; keep member names in step with the
        /// server's tokens.
        /// </summary>
        public enum VxLineState
        {
            IDLE,
            RINGING_IN,
            SEIZED,
            ON_AIR,
            ON_HANDSET,
            ON_HOLD,
            ON_HOLD_READY,
            ON_AIR_LOCKED,
            BUSY,
            SEIZED_EW,
            ON_HANDSET_EW,
            USED_EW,
            ON_AIR_BUSY,
            NONE,
            // Names 009 uses (VB ignores case, so Idle, Seized, Busy, None need none). CallProviderVx's own names go by
            // what it does in each: a call first seen ringing is received (LineScreening); CallOnHold and LineLocked put
            // the call on its hybrid's device; LineTalking and CommentTalk on the handset or the vSet that seized it;
            // CommentOnAir marks it screened (ready); EnteringAddressBookNumber holds it on no device.
            RingingIn = RINGING_IN, OnAir = ON_AIR, OnHandset = ON_HANDSET, OnHold = ON_HOLD, OnHoldReady = ON_HOLD_READY,
            OnAirLocked = ON_AIR_LOCKED, SeizedEw = SEIZED_EW, OnHandsetEw = ON_HANDSET_EW, UsedEw = USED_EW, Complete = NONE,
            LineIdle = IDLE, CallDropped = BUSY, LineUnavailable = USED_EW, LineScreening = RINGING_IN, CallOnHold = ON_AIR,
            LineLocked = ON_AIR_LOCKED, LineTalking = ON_HANDSET, CommentTalk = SEIZED, EnteringAddressBookNumber = ON_HOLD,
            CommentOnAir = ON_HOLD_READY, LineOnAir = ON_AIR_BUSY, CallOnHoldToSeizingManager = SEIZED_EW,
        }
    }
}
