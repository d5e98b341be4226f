/*
 * Receives calls made through the _IAPEvents interface and routes each one to a matching delegate
 * stored in a public field. Each of the 24 interface methods checks its own field. When the field
 * is non-null, the method invokes it with the arguments exactly as received. When it is null, the
 * call returns and nothing happens. The handler fields and one int cookie are the only state. A
 * handler runs synchronously on whatever thread made the interface call, because nothing here
 * queues or locks.
 */
using System.Runtime.InteropServices;

namespace AldeBex {
    /// <summary>
    /// ClassInterfaceType.None means COM sees no generated class interface, only the implemented
    /// _IAPEvents. FHidden marks the type as hidden in a type library.
    /// </summary>
    [TypeLibType(TypeLibTypeFlags.FHidden), ClassInterface(ClassInterfaceType.None)]
    public sealed class _IAPEvents_SinkHelper : _IAPEvents {
        /// <summary>
        /// There is one public delegate field per interface method. Assigning a field turns
        /// forwarding on for that event, and setting it back to null turns it off. A multicast
        /// delegate stored here invokes all of its targets in order.
        /// </summary>
        public _IAPEvents_EnumerateShowsCallbackEventHandler m_EnumerateShowsCallbackDelegate;
        public _IAPEvents_EnumerateHostsCallbackEventHandler m_EnumerateHostsCallbackDelegate;
        public _IAPEvents_EnumerateDirectorsCallbackEventHandler m_EnumerateDirectorsCallbackDelegate;
        public _IAPEvents_SendShowInfoEventHandler m_SendShowInfoDelegate;
        public _IAPEvents_SendModeEventHandler m_SendModeDelegate;
        public _IAPEvents_SendShowChangeEventHandler m_SendShowChangeDelegate;
        public _IAPEvents_SendRecordEventHandler m_SendRecordDelegate;
        public _IAPEvents_SendBusyAllEventHandler m_SendBusyAllDelegate;
        public _IAPEvents_SendTransferEventHandler m_SendTransferDelegate;
        public _IAPEvents_SendMuteEventHandler m_SendMuteDelegate;
        public _IAPEvents_SendRingMuteEventHandler m_SendRingMuteDelegate;
        public _IAPEvents_SendDelayDumpEventHandler m_SendDelayDumpDelegate;
        public _IAPEvents_SendHandsetEventHandler m_SendHandsetDelegate;
        public _IAPEvents_SendSpeakerEventHandler m_SendSpeakerDelegate;
        public _IAPEvents_SendLineStateEventHandler m_SendLineStateDelegate;
        public _IAPEvents_SendSeizeLineEventHandler m_SendSeizeLineDelegate;
        public _IAPEvents_SendRingLineEventHandler m_SendRingLineDelegate;
        public _IAPEvents_SendDropLineEventHandler m_SendDropLineDelegate;
        public _IAPEvents_SendAnswerLineEventHandler m_SendAnswerLineDelegate;
        public _IAPEvents_SendSelectLineEventHandler m_SendSelectLineDelegate;
        public _IAPEvents_SendDialKeyEventHandler m_SendDialKeyDelegate;
        public _IAPEvents_SendTextEventHandler m_SendTextDelegate;
        public _IAPEvents_SendErrorEventHandler m_SendErrorDelegate;
        public _IAPEvents_EnumerateShowsForHostCallbackEventHandler m_EnumerateShowsForHostCallbackDelegate;
        /// <summary>
        /// Set to 0 by the constructor; no method in this class reads or changes it.
        /// </summary>
        public int m_dwCookie;

        /// <summary>
        /// The two strings and three ints go on in arrival order. The int flags are not converted
        /// to bool here, so the handler sees each value exactly as it came.
        /// </summary>
        public void EnumerateShowsCallback(string strShowName, int bRequiresPass, int bIsActive, string strHostName, int bIsLast) {
            // A null field means no handler is attached, so the call is dropped without error
            // rather than throwing.
            if ((this.m_EnumerateShowsCallbackDelegate != null)) {
                // Any exception the handler throws is not caught here and goes back to whoever
                // called this method.
                this.m_EnumerateShowsCallbackDelegate(strShowName, bRequiresPass, bIsActive, strHostName, bIsLast);
                return;
            }
        }

        /// <summary>
        /// Same forward-if-set pattern, with one string and one int.
        /// </summary>
        public void EnumerateHostsCallback(string strHostName, int bIsLast) {
            if ((this.m_EnumerateHostsCallbackDelegate != null)) {
                this.m_EnumerateHostsCallbackDelegate(strHostName, bIsLast);
                return;
            }
        }

        /// <summary>
        /// Argument order is kept: the int first, then the string, then the three remaining ints.
        /// </summary>
        public void EnumerateDirectorsCallback(int nSession, string strDirectorName, int bIsTalent, int bIsFree, int bIsLast) {
            if ((this.m_EnumerateDirectorsCallbackDelegate != null)) {
                this.m_EnumerateDirectorsCallbackDelegate(nSession, strDirectorName, bIsTalent, bIsFree, bIsLast);
                return;
            }
        }

        /// <summary>
        /// The three ints are forwarded in order; nothing is validated or range-checked before the
        /// handler sees them.
        /// </summary>
        public void SendShowInfo(int nSession, int nMaxLines, int nHybrids) {
            if ((this.m_SendShowInfoDelegate != null)) {
                this.m_SendShowInfoDelegate(nSession, nMaxLines, nHybrids);
                return;
            }
        }

        /// <summary>
        /// Both ints are passed through untouched, and no mapping of the second value happens here.
        /// </summary>
        public void SendMode(int nSession, int bTalent) {
            if ((this.m_SendModeDelegate != null)) {
                this.m_SendModeDelegate(nSession, bTalent);
                return;
            }
        }

        /// <summary>
        /// The two strings are handed on by position, so the first string received becomes the
        /// delegate's first string parameter, whatever either side names it.
        /// </summary>
        public void SendShowChange(int nSession, string strNewShowName, string strOldShowName) {
            if ((this.m_SendShowChangeDelegate != null)) {
                this.m_SendShowChangeDelegate(nSession, strNewShowName, strOldShowName);
                return;
            }
        }

        /// <summary>
        /// This method and the next seven share one shape, a leading int and one flag int. Each
        /// uses its own field, so a handler set for one never fires for another.
        /// </summary>
        public void SendRecord(int nSession, int bOn) {
            if ((this.m_SendRecordDelegate != null)) {
                this.m_SendRecordDelegate(nSession, bOn);
                return;
            }
        }

        public void SendBusyAll(int nSession, int bOn) {
            if ((this.m_SendBusyAllDelegate != null)) {
                this.m_SendBusyAllDelegate(nSession, bOn);
                return;
            }
        }

        public void SendTransfer(int nSession, int bOn) {
            if ((this.m_SendTransferDelegate != null)) {
                this.m_SendTransferDelegate(nSession, bOn);
                return;
            }
        }

        /// <summary>
        /// Example: with only m_SendMuteDelegate set, SendMute(2, 1) calls it with (2, 1), while
        /// SendRingMute(2, 1) just returns.
        /// </summary>
        public void SendMute(int nSession, int bOn) {
            if ((this.m_SendMuteDelegate != null)) {
                this.m_SendMuteDelegate(nSession, bOn);
                return;
            }
        }

        public void SendRingMute(int nSession, int bOn) {
            if ((this.m_SendRingMuteDelegate != null)) {
                this.m_SendRingMuteDelegate(nSession, bOn);
                return;
            }
        }

        public void SendDelayDump(int nSession, int bOn) {
            if ((this.m_SendDelayDumpDelegate != null)) {
                this.m_SendDelayDumpDelegate(nSession, bOn);
                return;
            }
        }

        public void SendHandset(int nSession, int bOn) {
            if ((this.m_SendHandsetDelegate != null)) {
                this.m_SendHandsetDelegate(nSession, bOn);
                return;
            }
        }

        public void SendSpeaker(int nSession, int bOn) {
            if ((this.m_SendSpeakerDelegate != null)) {
                this.m_SendSpeakerDelegate(nSession, bOn);
                return;
            }
        }

        /// <summary>
        /// The five ints are forwarded in the order received, and none is checked or combined
        /// before the handler runs.
        /// </summary>
        public void SendLineState(int nSession, int nLine, int nColumn, int nLineState, int lElapsedTimeSec) {
            if ((this.m_SendLineStateDelegate != null)) {
                this.m_SendLineStateDelegate(nSession, nLine, nColumn, nLineState, lElapsedTimeSec);
                return;
            }
        }

        /// <summary>
        /// The three ints go through in order, with no check on the line or column values.
        /// </summary>
        public void SendSeizeLine(int nSession, int nLine, int nColumn) {
            if ((this.m_SendSeizeLineDelegate != null)) {
                this.m_SendSeizeLineDelegate(nSession, nLine, nColumn);
                return;
            }
        }

        /// <summary>
        /// The string argument is passed on as is, with no null or empty check here.
        /// </summary>
        public void SendRingLine(int nSession, string strCallerId, int nLine) {
            if ((this.m_SendRingLineDelegate != null)) {
                this.m_SendRingLineDelegate(nSession, strCallerId, nLine);
                return;
            }
        }

        /// <summary>
        /// Same shape as SendRingLine but with its own field, so each event needs its own handler.
        /// </summary>
        public void SendDropLine(int nSession, string strCallerId, int nLine) {
            if ((this.m_SendDropLineDelegate != null)) {
                this.m_SendDropLineDelegate(nSession, strCallerId, nLine);
                return;
            }
        }

        /// <summary>
        /// The four arguments are forwarded positionally: an int, a string, then two ints.
        /// </summary>
        public void SendAnswerLine(int nSession, string strCallerId, int nLine, int nColumn) {
            if ((this.m_SendAnswerLineDelegate != null)) {
                this.m_SendAnswerLineDelegate(nSession, strCallerId, nLine, nColumn);
                return;
            }
        }

        public void SendSelectLine(int nSession, string strCallerId, int nLine, int nColumn) {
            if ((this.m_SendSelectLineDelegate != null)) {
                this.m_SendSelectLineDelegate(nSession, strCallerId, nLine, nColumn);
                return;
            }
        }

        /// <summary>
        /// The key arrives as an int and stays an int; no conversion to char happens before the
        /// handler.
        /// </summary>
        public void SendDialKey(int nSession, int chKey) {
            if ((this.m_SendDialKeyDelegate != null)) {
                this.m_SendDialKeyDelegate(nSession, chKey);
                return;
            }
        }

        /// <summary>
        /// The text string sits third among the arguments, between two ints, and keeps that
        /// position in the call to the handler.
        /// </summary>
        public void SendText(int nSession, int nTextType, string strText, int nLine) {
            if ((this.m_SendTextDelegate != null)) {
                this.m_SendTextDelegate(nSession, nTextType, strText, nLine);
                return;
            }
        }

        /// <summary>
        /// The error string is forwarded unchanged after the two ints; nothing is logged or raised
        /// here if no handler is set.
        /// </summary>
        public void SendError(int nSession, int nErrorNumber, string strErrorText) {
            if ((this.m_SendErrorDelegate != null)) {
                this.m_SendErrorDelegate(nSession, nErrorNumber, strErrorText);
                return;
            }
        }

        /// <summary>
        /// This enumeration callback takes one string and one int, forwarded in that order.
        /// </summary>
        public void EnumerateShowsForHostCallback(string strShowName, int bIsLast) {
            if ((this.m_EnumerateShowsForHostCallbackDelegate != null)) {
                this.m_EnumerateShowsForHostCallbackDelegate(strShowName, bIsLast);
                return;
            }
        }

        /// <summary>
        /// The constructor is internal, so only code in this assembly can create a sink. It leaves
        /// every handler unset and the cookie at 0, so events arriving before handlers are assigned
        /// fall through the null checks.
        /// </summary>
        internal _IAPEvents_SinkHelper() {
            this.m_dwCookie = 0;
            this.m_EnumerateShowsCallbackDelegate = null;
            this.m_EnumerateHostsCallbackDelegate = null;
            this.m_EnumerateDirectorsCallbackDelegate = null;
            this.m_SendShowInfoDelegate = null;
            this.m_SendModeDelegate = null;
            this.m_SendShowChangeDelegate = null;
            this.m_SendRecordDelegate = null;
            this.m_SendBusyAllDelegate = null;
            this.m_SendTransferDelegate = null;
            this.m_SendMuteDelegate = null;
            this.m_SendRingMuteDelegate = null;
            this.m_SendDelayDumpDelegate = null;
            this.m_SendHandsetDelegate = null;
            this.m_SendSpeakerDelegate = null;
            this.m_SendLineStateDelegate = null;
            this.m_SendSeizeLineDelegate = null;
            this.m_SendRingLineDelegate = null;
            this.m_SendDropLineDelegate = null;
            this.m_SendAnswerLineDelegate = null;
            this.m_SendSelectLineDelegate = null;
            this.m_SendDialKeyDelegate = null;
            this.m_SendTextDelegate = null;
            this.m_SendErrorDelegate = null;
            this.m_EnumerateShowsForHostCallbackDelegate = null;
        }
    }
}
