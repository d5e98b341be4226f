/*
 * Declares the COM event interface whose 24 methods _IAPEvents_SinkHelper implements, one per kind
 * of notification. The interface is IUnknown-based, so COM callers reach the methods through
 * vtable slots laid out in declaration order. Reordering, adding or removing members therefore
 * shifts those slots.
 */
using System.Runtime.InteropServices;

namespace AldeBex {
    /// <summary>
    /// The Guid fixes the interface ID that COM uses to request this interface, so changing it
    /// makes requests for the old ID fail. FHidden hides the interface in a type library.
    /// </summary>
    [ComVisible(true), GuidAttribute("D8732E0F-08CA-44D9-BE58-CD42B0C3C0FC"), InterfaceTypeAttribute(ComInterfaceType.InterfaceIsIUnknown), TypeLibType(TypeLibTypeFlags.FHidden)]
        public interface _IAPEvents {
        /// <summary>
        /// DispId values identify members for IDispatch lookup and need only be unique, so the
        /// jumps after 39 and 52 are allowed.
        /// </summary>
        [DispId(19)]
        void EnumerateShowsForHostCallback(string bsShowName, int dwStatus);

        [DispId(20)]
        void SendError(int dwScriptID, int dwErrorCode, string bsErrorString);

        [DispId(21)]
        void SendText(int dwScriptID, int dwID, string bsText, int dwFlags);

        [DispId(22)]
        void SendDialKey(int dwScriptID, int dwKey);

        [DispId(23)]
        void SendSelectLine(int dwScriptID, string bsDevice, int dwLine, int fActive);

        [DispId(24)]
        void SendAnswerLine(int dwScriptID, string bsDevice, int dwLine, int fHost);

        [DispId(25)]
        void SendDropLine(int dwScriptID, string bsDevice, int dwLine);

        [DispId(26)]
        void SendRingLine(int dwScriptID, string bsDevice, int dwLine);

        [DispId(27)]
        void SendSeizeLine(int dwScriptID, int dwLine, int fActive);

        [DispId(28)]
        void SendLineState(int dwScriptID, int dwLevel, int dwHold, int dwMute, int dwConference);

        [DispId(29)]
        void SendSpeaker(int dwScriptID, int fActive);

        [DispId(30)]
        void SendHandset(int dwScriptID, int fActive);

        [DispId(31)]
        void SendDelayDump(int dwScriptID, int fActive);

        [DispId(32)]
        void SendRingMute(int dwScriptID, int fActive);

        [DispId(33)]
        void SendMute(int dwScriptID, int fMute);

        [DispId(34)]
        void SendTransfer(int dwScriptID, int fActive);

        [DispId(35)]
        void SendBusyAll(int dwScriptID, int fActive);

        [DispId(36)]
        void SendRecord(int dwScriptID, int fActive);

        [DispId(37)]
        void SendShowChange(int dwScriptID, string bsOldShowName, string bsNewShowName);

        [DispId(38)]
        void SendMode(int dwScriptID, int dwMode);

        [DispId(39)]
        void SendShowInfo(int dwScriptID, int dwStatus, int dwMode);

        /// <summary>
        /// These last three members use numbers outside the 19 to 39 run that the members above
        /// follow.
        /// </summary>
        [DispId(51)]
        void EnumerateDirectorsCallback(int dwType, string bsDirector, int fMember, int fConsole, int fShow);

        [DispId(52)]
        void EnumerateHostsCallback(string bsHost, int fDefault);

        [DispId(106)]
        void EnumerateShowsCallback(string bsName, int fBureau, int dwPercent, string bsHost, int dwLocation);
    }
}
