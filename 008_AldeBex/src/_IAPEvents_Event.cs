using System.Runtime.InteropServices;

namespace AldeBex
{
    /// <summary>
    /// The coclass interface: what a caller declares to hold the control. It joins the methods of
    /// IAP with the events of _IAPEvents, and CoClass names the class that New creates.
    /// </summary>
    [ComImport]
    [Guid("FF06B533-320A-4301-9E0A-1D18DC941393")]
    [CoClass(typeof(APClass))]
    public interface AP : IAP, _IAPEvents_Event
    {
    }

    /// <summary>
    /// The events of the outgoing interface _IAPEvents as .NET events; _IAPEvents_EventProvider
    /// adds and removes the sinks behind them.
    /// </summary>
    [ComVisible(false)]
    [ComEventInterface(typeof(_IAPEvents), typeof(_IAPEvents_EventProvider))]
    public interface _IAPEvents_Event
    {
        event _IAPEvents_EnumerateShowsCallbackEventHandler EnumerateShowsCallback;
        event _IAPEvents_EnumerateHostsCallbackEventHandler EnumerateHostsCallback;
        event _IAPEvents_EnumerateDirectorsCallbackEventHandler EnumerateDirectorsCallback;
        event _IAPEvents_SendShowInfoEventHandler SendShowInfo;
        event _IAPEvents_SendModeEventHandler SendMode;
        event _IAPEvents_SendShowChangeEventHandler SendShowChange;
        event _IAPEvents_SendRecordEventHandler SendRecord;
        event _IAPEvents_SendBusyAllEventHandler SendBusyAll;
        event _IAPEvents_SendTransferEventHandler SendTransfer;
        event _IAPEvents_SendMuteEventHandler SendMute;
        event _IAPEvents_SendRingMuteEventHandler SendRingMute;
        event _IAPEvents_SendDelayDumpEventHandler SendDelayDump;
        event _IAPEvents_SendHandsetEventHandler SendHandset;
        event _IAPEvents_SendSpeakerEventHandler SendSpeaker;
        event _IAPEvents_SendLineStateEventHandler SendLineState;
        event _IAPEvents_SendSeizeLineEventHandler SendSeizeLine;
        event _IAPEvents_SendRingLineEventHandler SendRingLine;
        event _IAPEvents_SendDropLineEventHandler SendDropLine;
        event _IAPEvents_SendAnswerLineEventHandler SendAnswerLine;
        event _IAPEvents_SendSelectLineEventHandler SendSelectLine;
        event _IAPEvents_SendDialKeyEventHandler SendDialKey;
        event _IAPEvents_SendTextEventHandler SendText;
        event _IAPEvents_SendErrorEventHandler SendError;
        event _IAPEvents_EnumerateShowsForHostCallbackEventHandler EnumerateShowsForHostCallback;
    }

    public partial class APClass
    {
        public virtual extern event _IAPEvents_EnumerateShowsCallbackEventHandler EnumerateShowsCallback;
        public virtual extern event _IAPEvents_EnumerateHostsCallbackEventHandler EnumerateHostsCallback;
        public virtual extern event _IAPEvents_EnumerateDirectorsCallbackEventHandler EnumerateDirectorsCallback;
        public virtual extern event _IAPEvents_SendShowInfoEventHandler SendShowInfo;
        public virtual extern event _IAPEvents_SendModeEventHandler SendMode;
        public virtual extern event _IAPEvents_SendShowChangeEventHandler SendShowChange;
        public virtual extern event _IAPEvents_SendRecordEventHandler SendRecord;
        public virtual extern event _IAPEvents_SendBusyAllEventHandler SendBusyAll;
        public virtual extern event _IAPEvents_SendTransferEventHandler SendTransfer;
        public virtual extern event _IAPEvents_SendMuteEventHandler SendMute;
        public virtual extern event _IAPEvents_SendRingMuteEventHandler SendRingMute;
        public virtual extern event _IAPEvents_SendDelayDumpEventHandler SendDelayDump;
        public virtual extern event _IAPEvents_SendHandsetEventHandler SendHandset;
        public virtual extern event _IAPEvents_SendSpeakerEventHandler SendSpeaker;
        public virtual extern event _IAPEvents_SendLineStateEventHandler SendLineState;
        public virtual extern event _IAPEvents_SendSeizeLineEventHandler SendSeizeLine;
        public virtual extern event _IAPEvents_SendRingLineEventHandler SendRingLine;
        public virtual extern event _IAPEvents_SendDropLineEventHandler SendDropLine;
        public virtual extern event _IAPEvents_SendAnswerLineEventHandler SendAnswerLine;
        public virtual extern event _IAPEvents_SendSelectLineEventHandler SendSelectLine;
        public virtual extern event _IAPEvents_SendDialKeyEventHandler SendDialKey;
        public virtual extern event _IAPEvents_SendTextEventHandler SendText;
        public virtual extern event _IAPEvents_SendErrorEventHandler SendError;
        public virtual extern event _IAPEvents_EnumerateShowsForHostCallbackEventHandler EnumerateShowsForHostCallback;
    }

    internal sealed partial class _IAPEvents_EventProvider
    {
        /// <summary>
        /// The finalizer body that Dispose runs: unadvises every sink still connected and releases
        /// the connection point.
        /// </summary>
        private void Finalize()
        {
            System.Threading.Monitor.Enter(this);
            try
            {
                if (m_ConnectionPoint == null) return;
                foreach (_IAPEvents_SinkHelper sink in m_aEventSinkHelpers)
                    m_ConnectionPoint.Unadvise(sink.m_dwCookie);
                Marshal.ReleaseComObject(m_ConnectionPoint);
                m_ConnectionPoint = null;
                m_aEventSinkHelpers = null;
            }
            finally
            {
                System.Threading.Monitor.Exit(this);
            }
        }

        event _IAPEvents_EnumerateShowsCallbackEventHandler _IAPEvents_Event.EnumerateShowsCallback { add { add_EnumerateShowsCallback(value); } remove { remove_EnumerateShowsCallback(value); } }
        event _IAPEvents_EnumerateHostsCallbackEventHandler _IAPEvents_Event.EnumerateHostsCallback { add { add_EnumerateHostsCallback(value); } remove { remove_EnumerateHostsCallback(value); } }
        event _IAPEvents_EnumerateDirectorsCallbackEventHandler _IAPEvents_Event.EnumerateDirectorsCallback { add { add_EnumerateDirectorsCallback(value); } remove { remove_EnumerateDirectorsCallback(value); } }
        event _IAPEvents_SendShowInfoEventHandler _IAPEvents_Event.SendShowInfo { add { add_SendShowInfo(value); } remove { remove_SendShowInfo(value); } }
        event _IAPEvents_SendModeEventHandler _IAPEvents_Event.SendMode { add { add_SendMode(value); } remove { remove_SendMode(value); } }
        event _IAPEvents_SendShowChangeEventHandler _IAPEvents_Event.SendShowChange { add { add_SendShowChange(value); } remove { remove_SendShowChange(value); } }
        event _IAPEvents_SendRecordEventHandler _IAPEvents_Event.SendRecord { add { add_SendRecord(value); } remove { remove_SendRecord(value); } }
        event _IAPEvents_SendBusyAllEventHandler _IAPEvents_Event.SendBusyAll { add { add_SendBusyAll(value); } remove { remove_SendBusyAll(value); } }
        event _IAPEvents_SendTransferEventHandler _IAPEvents_Event.SendTransfer { add { add_SendTransfer(value); } remove { remove_SendTransfer(value); } }
        event _IAPEvents_SendMuteEventHandler _IAPEvents_Event.SendMute { add { add_SendMute(value); } remove { remove_SendMute(value); } }
        event _IAPEvents_SendRingMuteEventHandler _IAPEvents_Event.SendRingMute { add { add_SendRingMute(value); } remove { remove_SendRingMute(value); } }
        event _IAPEvents_SendDelayDumpEventHandler _IAPEvents_Event.SendDelayDump { add { add_SendDelayDump(value); } remove { remove_SendDelayDump(value); } }
        event _IAPEvents_SendHandsetEventHandler _IAPEvents_Event.SendHandset { add { add_SendHandset(value); } remove { remove_SendHandset(value); } }
        event _IAPEvents_SendSpeakerEventHandler _IAPEvents_Event.SendSpeaker { add { add_SendSpeaker(value); } remove { remove_SendSpeaker(value); } }
        event _IAPEvents_SendLineStateEventHandler _IAPEvents_Event.SendLineState { add { add_SendLineState(value); } remove { remove_SendLineState(value); } }
        event _IAPEvents_SendSeizeLineEventHandler _IAPEvents_Event.SendSeizeLine { add { add_SendSeizeLine(value); } remove { remove_SendSeizeLine(value); } }
        event _IAPEvents_SendRingLineEventHandler _IAPEvents_Event.SendRingLine { add { add_SendRingLine(value); } remove { remove_SendRingLine(value); } }
        event _IAPEvents_SendDropLineEventHandler _IAPEvents_Event.SendDropLine { add { add_SendDropLine(value); } remove { remove_SendDropLine(value); } }
        event _IAPEvents_SendAnswerLineEventHandler _IAPEvents_Event.SendAnswerLine { add { add_SendAnswerLine(value); } remove { remove_SendAnswerLine(value); } }
        event _IAPEvents_SendSelectLineEventHandler _IAPEvents_Event.SendSelectLine { add { add_SendSelectLine(value); } remove { remove_SendSelectLine(value); } }
        event _IAPEvents_SendDialKeyEventHandler _IAPEvents_Event.SendDialKey { add { add_SendDialKey(value); } remove { remove_SendDialKey(value); } }
        event _IAPEvents_SendTextEventHandler _IAPEvents_Event.SendText { add { add_SendText(value); } remove { remove_SendText(value); } }
        event _IAPEvents_SendErrorEventHandler _IAPEvents_Event.SendError { add { add_SendError(value); } remove { remove_SendError(value); } }
        event _IAPEvents_EnumerateShowsForHostCallbackEventHandler _IAPEvents_Event.EnumerateShowsForHostCallback { add { add_EnumerateShowsForHostCallback(value); } remove { remove_EnumerateShowsForHostCallback(value); } }
    }
}
