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
        }
    }
}
