/*
 * Declares the .NET side of a COM component: APClass is an imported coclass whose extern methods
 * run in the component itself, and IAP is the dual interface carrying the same 26 methods under
 * the same DispIds. Every IAP method returns void and has no out parameters, so any data the
 * component sends back reaches .NET only through the _IAPEvents dispinterface. The class names
 * _IAPEvents as its event source and also implements _IAPEvents_Event. The delegates at the end
 * copy each event's parameter list so that .NET handlers can bind to those events.
 */
using System;
using System.Runtime.CompilerServices;
using System.Runtime.InteropServices;

namespace AldeBex
{
    [Guid("BCAD3B14-CA2B-40B1-B818-D04F877CD15E")]
    [ClassInterface(ClassInterfaceType.None)]
    [ComImport]
    [TypeLibType(TypeLibTypeFlags.FCanCreate)]
    [ComSourceInterfaces("AldeBex._IAPEvents\0\0")]
    public partial class APClass : IAP, AP, _IAPEvents_Event
    {
/// <summary>
/// InternalCall with extern means there is no managed body: the runtime forwards each call to the
/// COM object. A failing HRESULT from the component becomes a .NET exception here, because none of
/// these members uses PreserveSig. The DispId must match the one on the same IAP member, or
/// late-bound callers that go through IDispatch reach a different method.
/// </summary>
[MethodImpl(MethodImplOptions.InternalCall)]
        [DispId(1)]
        public virtual extern void Connect([MarshalAs(UnmanagedType.BStr)] string strHostPort, [MarshalAs(UnmanagedType.BStr)] string strUser, [MarshalAs(UnmanagedType.BStr)] string strPassword);

        [MethodImpl(MethodImplOptions.InternalCall)]
        [DispId(2)]
        public virtual extern void Disconnect();

        /// <summary>
        /// Returns nothing, so any list of shows can only come back through EnumerateShowsCallback.
        /// That event carries an int bIsLast, which the component passes with each call.
        /// </summary>
        [MethodImpl(MethodImplOptions.InternalCall)]
        [DispId(3)]
        public virtual extern void EnumerateShows();

        [MethodImpl(MethodImplOptions.InternalCall)]
        [DispId(4)]
        public virtual extern void EnumerateHostsForShow([MarshalAs(UnmanagedType.BStr)] string strShowName);

        /// <summary>
        /// nSession is a plain int handed to the component unchanged. Most _IAPEvents members carry
        /// an int nSession as their first argument.
        /// </summary>
        [MethodImpl(MethodImplOptions.InternalCall)]
        [DispId(5)]
        public virtual extern void ChangeShow(int nSession, [MarshalAs(UnmanagedType.BStr)] string strShowName, [MarshalAs(UnmanagedType.BStr)] string strShowPass);

        [MethodImpl(MethodImplOptions.InternalCall)]
        [DispId(6)]
        public virtual extern void ConnectToShow(int nSession, [MarshalAs(UnmanagedType.BStr)] string strShowName, [MarshalAs(UnmanagedType.BStr)] string strShowPassword, [MarshalAs(UnmanagedType.BStr)] string strHostName);

        [MethodImpl(MethodImplOptions.InternalCall)]
        [DispId(7)]
        public virtual extern void EnumerateDirectors(int nSession);

        [MethodImpl(MethodImplOptions.InternalCall)]
        [DispId(8)]
        public virtual extern void AttachToDirector(int nSession, [MarshalAs(UnmanagedType.BStr)] string strDirectorName);

        [MethodImpl(MethodImplOptions.InternalCall)]
        [DispId(9)]
        public virtual extern void AttachAsTalent(int nSession);

        [MethodImpl(MethodImplOptions.InternalCall)]
        [DispId(10)]
        public virtual extern void PostBusyAllButton(int nSession);

        /// <summary>
        /// bDown is an int, not a bool, so no bool marshaling applies and the component receives
        /// the raw 32-bit value.
        /// </summary>
        [MethodImpl(MethodImplOptions.InternalCall)]
        [DispId(11)]
        public virtual extern void PostDelayDumpButton(int nSession, int bDown);

        /// <summary>
        /// chKey is declared int rather than char, so the caller must pass a character's code as an
        /// int. SendDialKey hands back an int chKey in the same form.
        /// </summary>
        [MethodImpl(MethodImplOptions.InternalCall)]
        [DispId(12)]
        public virtual extern void PostDialKey(int nSession, int chKey);

        [MethodImpl(MethodImplOptions.InternalCall)]
        [DispId(13)]
        public virtual extern void PostDropButton(int nSession, int nColumn);

        [MethodImpl(MethodImplOptions.InternalCall)]
        [DispId(14)]
        public virtual extern void PostHoldButton(int nSession, int nColumn);

        [MethodImpl(MethodImplOptions.InternalCall)]
        [DispId(15)]
        public virtual extern void PostLineButton(int nSession, int nLine, int nColumn);

        [MethodImpl(MethodImplOptions.InternalCall)]
        [DispId(16)]
        public virtual extern void PostMuteButton(int nSession);

        [MethodImpl(MethodImplOptions.InternalCall)]
        [DispId(17)]
        public virtual extern void PostNextButton(int nSession);

        [MethodImpl(MethodImplOptions.InternalCall)]
        [DispId(18)]
        public virtual extern void PostRecordButton(int nSession);

        [MethodImpl(MethodImplOptions.InternalCall)]
        [DispId(19)]
        public virtual extern void PostSpeakerButton(int nSession);

        /// <summary>
        /// The argument order here is nSession, nTextType, nLine, strText, while the SendText event
        /// delivers nSession, nTextType, strText, nLine. Keep the two orders distinct when matching
        /// calls to events.
        /// </summary>
        [MethodImpl(MethodImplOptions.InternalCall)]
        [DispId(20)]
        public virtual extern void PostText(int nSession, int nTextType, int nLine, [MarshalAs(UnmanagedType.BStr)] string strText);

        [MethodImpl(MethodImplOptions.InternalCall)]
        [DispId(21)]
        public virtual extern void PostTransferButton(int nSession);

        [MethodImpl(MethodImplOptions.InternalCall)]
        [DispId(22)]
        public virtual extern void PostUpdateAll(int nSession);

        /// <summary>
        /// Takes no arguments and returns nothing. Calls reach it by DispId 23 like every other
        /// member.
        /// </summary>
        [MethodImpl(MethodImplOptions.InternalCall)]
        [DispId(23)]
        public virtual extern void _DispatchMsg();

        [MethodImpl(MethodImplOptions.InternalCall)]
        [DispId(24)]
        public virtual extern void OpenControl();

        [MethodImpl(MethodImplOptions.InternalCall)]
        [DispId(25)]
        public virtual extern void CloseControl();

        /// <summary>
        /// This is DispId 26, the highest on this class. Its results arrive through
        /// EnumerateShowsForHostCallback, which has DispId 24 on _IAPEvents.
        /// </summary>
        [MethodImpl(MethodImplOptions.InternalCall)]
        [DispId(26)]
        public virtual extern void EnumerateShowsForHost([MarshalAs(UnmanagedType.BStr)] string strHostName);
    }

    /// <summary>
    /// FDual marks IAP as callable both through its vtable and through IDispatch. Because it is
    /// ComImport, the order in which the members are declared sets their vtable slots.
    /// </summary>
    [Guid("FF06B533-320A-4301-9E0A-1D18DC941393")]
    [TypeLibType(TypeLibTypeFlags.FDispatchable | TypeLibTypeFlags.FDual)]
    [ComImport]
    public interface IAP
    {
/// <summary>
/// Keep these members in the same order and with the same signatures as in the component.
/// Inserting, removing or reordering any of them shifts every later vtable slot, and early-bound
/// calls then land on the wrong method.
/// </summary>
[MethodImpl(MethodImplOptions.InternalCall)]
        [DispId(1)]
        void Connect([MarshalAs(UnmanagedType.BStr)] string strHostPort, [MarshalAs(UnmanagedType.BStr)] string strUser, [MarshalAs(UnmanagedType.BStr)] string strPassword);

        [MethodImpl(MethodImplOptions.InternalCall)]
        [DispId(2)]
        void Disconnect();

        [MethodImpl(MethodImplOptions.InternalCall)]
        [DispId(3)]
        void EnumerateShows();

        [MethodImpl(MethodImplOptions.InternalCall)]
        [DispId(4)]
        void EnumerateHostsForShow([MarshalAs(UnmanagedType.BStr)] string strShowName);

        [MethodImpl(MethodImplOptions.InternalCall)]
        [DispId(5)]
        void ChangeShow(int nSession, [MarshalAs(UnmanagedType.BStr)] string strShowName, [MarshalAs(UnmanagedType.BStr)] string strShowPass);

        [MethodImpl(MethodImplOptions.InternalCall)]
        [DispId(6)]
        void ConnectToShow(int nSession, [MarshalAs(UnmanagedType.BStr)] string strShowName, [MarshalAs(UnmanagedType.BStr)] string strShowPassword, [MarshalAs(UnmanagedType.BStr)] string strHostName);

        [MethodImpl(MethodImplOptions.InternalCall)]
        [DispId(7)]
        void EnumerateDirectors(int nSession);

        [MethodImpl(MethodImplOptions.InternalCall)]
        [DispId(8)]
        void AttachToDirector(int nSession, [MarshalAs(UnmanagedType.BStr)] string strDirectorName);

        [MethodImpl(MethodImplOptions.InternalCall)]
        [DispId(9)]
        void AttachAsTalent(int nSession);

        [MethodImpl(MethodImplOptions.InternalCall)]
        [DispId(10)]
        void PostBusyAllButton(int nSession);

        [MethodImpl(MethodImplOptions.InternalCall)]
        [DispId(11)]
        void PostDelayDumpButton(int nSession, int bDown);

        [MethodImpl(MethodImplOptions.InternalCall)]
        [DispId(12)]
        void PostDialKey(int nSession, int chKey);

        [MethodImpl(MethodImplOptions.InternalCall)]
        [DispId(13)]
        void PostDropButton(int nSession, int nColumn);

        [MethodImpl(MethodImplOptions.InternalCall)]
        [DispId(14)]
        void PostHoldButton(int nSession, int nColumn);

        [MethodImpl(MethodImplOptions.InternalCall)]
        [DispId(15)]
        void PostLineButton(int nSession, int nLine, int nColumn);

        [MethodImpl(MethodImplOptions.InternalCall)]
        [DispId(16)]
        void PostMuteButton(int nSession);

        [MethodImpl(MethodImplOptions.InternalCall)]
        [DispId(17)]
        void PostNextButton(int nSession);

        [MethodImpl(MethodImplOptions.InternalCall)]
        [DispId(18)]
        void PostRecordButton(int nSession);

        [MethodImpl(MethodImplOptions.InternalCall)]
        [DispId(19)]
        void PostSpeakerButton(int nSession);

        [MethodImpl(MethodImplOptions.InternalCall)]
        [DispId(20)]
        void PostText(int nSession, int nTextType, int nLine, [MarshalAs(UnmanagedType.BStr)] string strText);

        [MethodImpl(MethodImplOptions.InternalCall)]
        [DispId(21)]
        void PostTransferButton(int nSession);

        [MethodImpl(MethodImplOptions.InternalCall)]
        [DispId(22)]
        void PostUpdateAll(int nSession);

        /// <summary>
        /// The member order here places _DispatchMsg between PostUpdateAll and OpenControl. Its
        /// slot position matters as much as the DispId.
        /// </summary>
        [MethodImpl(MethodImplOptions.InternalCall)]
        [DispId(23)]
        void _DispatchMsg();

        [MethodImpl(MethodImplOptions.InternalCall)]
        [DispId(24)]
        void OpenControl();

        [MethodImpl(MethodImplOptions.InternalCall)]
        [DispId(25)]
        void CloseControl();

        /// <summary>
        /// Last member, so it holds the final vtable slot of IAP.
        /// </summary>
        [MethodImpl(MethodImplOptions.InternalCall)]
        [DispId(26)]
        void EnumerateShowsForHost([MarshalAs(UnmanagedType.BStr)] string strHostName);
    }

    /// <summary>
    /// InterfaceIsIDispatch means the component calls these members only by DispId through
    /// IDispatch.Invoke. Here the DispIds, not the declaration order, decide which member runs, and
    /// two members must never share a DispId.
    /// </summary>
    [ComImport]
    [Guid("8EC60520-B6A4-48A5-99D9-FDC12AA46D95")]
    [TypeLibType(TypeLibTypeFlags.FDispatchable)]
    [InterfaceType(ComInterfaceType.InterfaceIsIDispatch)]
    public interface _IAPEvents
    {
/// <summary>
/// The int flags bRequiresPass, bIsActive and bIsLast arrive as raw ints, so a handler receives
/// whatever value the component sends. PreserveSig keeps the declared signature exactly as written,
/// with no HRESULT translation.
/// </summary>
[MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall)]
        [DispId(1)]
        void EnumerateShowsCallback([MarshalAs(UnmanagedType.BStr)] string strShowName, int bRequiresPass, int bIsActive, [MarshalAs(UnmanagedType.BStr)] string strHostName, int bIsLast);

        [MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall)]
        [DispId(2)]
        void EnumerateHostsCallback([MarshalAs(UnmanagedType.BStr)] string strHostName, int bIsLast);

        /// <summary>
        /// Carries nSession, so a handler can tell which session, opened by the nSession-taking IAP
        /// calls, the director entry belongs to.
        /// </summary>
        [MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall)]
        [DispId(3)]
        void EnumerateDirectorsCallback(int nSession, [MarshalAs(UnmanagedType.BStr)] string strDirectorName, int bIsTalent, int bIsFree, int bIsLast);

        /// <summary>
        /// nMaxLines and nHybrids are delivered as ints with no range checks on this side.
        /// </summary>
        [MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall)]
        [DispId(4)]
        void SendShowInfo(int nSession, int nMaxLines, int nHybrids);

        [MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall)]
        [DispId(5)]
        void SendMode(int nSession, int bTalent);

        [MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall)]
        [DispId(6)]
        void SendShowChange(int nSession, [MarshalAs(UnmanagedType.BStr)] string strNewShowName, [MarshalAs(UnmanagedType.BStr)] string strOldShowName);

        [MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall)]
        [DispId(7)]
        void SendRecord(int nSession, int bOn);

        [MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall)]
        [DispId(8)]
        void SendBusyAll(int nSession, int bOn);

        [MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall)]
        [DispId(9)]
        void SendTransfer(int nSession, int bOn);

        [MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall)]
        [DispId(10)]
        void SendMute(int nSession, int bOn);

        [MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall)]
        [DispId(11)]
        void SendRingMute(int nSession, int bOn);

        [MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall)]
        [DispId(12)]
        void SendDelayDump(int nSession, int bOn);

        [MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall)]
        [DispId(13)]
        void SendHandset(int nSession, int bOn);

        [MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall)]
        [DispId(14)]
        void SendSpeaker(int nSession, int bOn);

        /// <summary>
        /// Reports a line by nLine and nColumn, the same pair that PostLineButton takes.
        /// lElapsedTimeSec is an int, despite its l prefix.
        /// </summary>
        [MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall)]
        [DispId(15)]
        void SendLineState(int nSession, int nLine, int nColumn, int nLineState, int lElapsedTimeSec);

        [MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall)]
        [DispId(16)]
        void SendSeizeLine(int nSession, int nLine, int nColumn);

        /// <summary>
        /// Ring, drop, answer and select events all pass strCallerId as a BSTR, which arrives as a
        /// .NET string. Ring and drop give only nLine, while answer and select also give nColumn.
        /// </summary>
        [MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall)]
        [DispId(17)]
        void SendRingLine(int nSession, [MarshalAs(UnmanagedType.BStr)] string strCallerId, int nLine);

        [MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall)]
        [DispId(18)]
        void SendDropLine(int nSession, [MarshalAs(UnmanagedType.BStr)] string strCallerId, int nLine);

        [MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall)]
        [DispId(19)]
        void SendAnswerLine(int nSession, [MarshalAs(UnmanagedType.BStr)] string strCallerId, int nLine, int nColumn);

        [MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall)]
        [DispId(20)]
        void SendSelectLine(int nSession, [MarshalAs(UnmanagedType.BStr)] string strCallerId, int nLine, int nColumn);

        [MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall)]
        [DispId(21)]
        void SendDialKey(int nSession, int chKey);

        /// <summary>
        /// Here strText comes before nLine, the reverse of PostText. The matching delegate keeps
        /// this same order.
        /// </summary>
        [MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall)]
        [DispId(22)]
        void SendText(int nSession, int nTextType, [MarshalAs(UnmanagedType.BStr)] string strText, int nLine);

        /// <summary>
        /// Errors reach .NET as this event, separate from any HRESULT a method call returns.
        /// </summary>
        [MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall)]
        [DispId(23)]
        void SendError(int nSession, int nErrorNumber, [MarshalAs(UnmanagedType.BStr)] string strErrorText);

        /// <summary>
        /// Unlike every other member of _IAPEvents, this one has InternalCall without PreserveSig.
        /// It is also the only event whose DispId, 24, comes after the Send members.
        /// </summary>
        [MethodImpl(MethodImplOptions.InternalCall)]
        [DispId(24)]
        void EnumerateShowsForHostCallback([MarshalAs(UnmanagedType.BStr)] string strShowName, int bIsLast);
    }

    /// <summary>
    /// ComVisible(false) keeps these delegates from being exposed to COM. Each one mirrors,
    /// parameter for parameter and with the same BStr marshaling, the _IAPEvents member it is named
    /// after. If a parameter list here drifts from its event, binding a handler to that event will
    /// not match.
    /// </summary>
    [ComVisible(false)]
    public delegate void _IAPEvents_EnumerateDirectorsCallbackEventHandler(int nSession, [MarshalAs(UnmanagedType.BStr)] string strDirectorName, int bIsTalent, int bIsFree, int bIsLast);
    [ComVisible(false)]
    public delegate void _IAPEvents_EnumerateHostsCallbackEventHandler([MarshalAs(UnmanagedType.BStr)] string strHostName, int bIsLast);
    [ComVisible(false)]
    public delegate void _IAPEvents_EnumerateShowsCallbackEventHandler([MarshalAs(UnmanagedType.BStr)] string strShowName, int bRequiresPass, int bIsActive, [MarshalAs(UnmanagedType.BStr)] string strHostName, int bIsLast);
    [ComVisible(false)]
    public delegate void _IAPEvents_EnumerateShowsForHostCallbackEventHandler([MarshalAs(UnmanagedType.BStr)] string strShowName, int bIsLast);
    /// <summary>
    /// Same parameters as SendAnswerLine, and SendSelectLine's delegate below has the same shape,
    /// so a handler written for one signature fits both.
    /// </summary>
    [ComVisible(false)]
    public delegate void _IAPEvents_SendAnswerLineEventHandler(int nSession, [MarshalAs(UnmanagedType.BStr)] string strCallerId, int nLine, int nColumn);
    [ComVisible(false)]
    public delegate void _IAPEvents_SendBusyAllEventHandler(int nSession, int bOn);
    [ComVisible(false)]
    public delegate void _IAPEvents_SendDelayDumpEventHandler(int nSession, int bOn);
    [ComVisible(false)]
    public delegate void _IAPEvents_SendDialKeyEventHandler(int nSession, int chKey);
    [ComVisible(false)]
    public delegate void _IAPEvents_SendDropLineEventHandler(int nSession, [MarshalAs(UnmanagedType.BStr)] string strCallerId, int nLine);
    [ComVisible(false)]
    public delegate void _IAPEvents_SendErrorEventHandler(int nSession, int nErrorNumber, [MarshalAs(UnmanagedType.BStr)] string strErrorText);
    [ComVisible(false)]
    public delegate void _IAPEvents_SendHandsetEventHandler(int nSession, int bOn);
    /// <summary>
    /// Five int parameters in the order nSession, nLine, nColumn, nLineState, lElapsedTimeSec,
    /// copied from SendLineState.
    /// </summary>
    [ComVisible(false)]
    public delegate void _IAPEvents_SendLineStateEventHandler(int nSession, int nLine, int nColumn, int nLineState, int lElapsedTimeSec);
    [ComVisible(false)]
    public delegate void _IAPEvents_SendModeEventHandler(int nSession, int bTalent);
    [ComVisible(false)]
    public delegate void _IAPEvents_SendMuteEventHandler(int nSession, int bOn);
    [ComVisible(false)]
    public delegate void _IAPEvents_SendRecordEventHandler(int nSession, int bOn);
    [ComVisible(false)]
    public delegate void _IAPEvents_SendRingLineEventHandler(int nSession, [MarshalAs(UnmanagedType.BStr)] string strCallerId, int nLine);
    [ComVisible(false)]
    public delegate void _IAPEvents_SendRingMuteEventHandler(int nSession, int bOn);
    [ComVisible(false)]
    public delegate void _IAPEvents_SendSeizeLineEventHandler(int nSession, int nLine, int nColumn);
    [ComVisible(false)]
    public delegate void _IAPEvents_SendSelectLineEventHandler(int nSession, [MarshalAs(UnmanagedType.BStr)] string strCallerId, int nLine, int nColumn);
    [ComVisible(false)]
    public delegate void _IAPEvents_SendShowChangeEventHandler(int nSession, [MarshalAs(UnmanagedType.BStr)] string strNewShowName, [MarshalAs(UnmanagedType.BStr)] string strOldShowName);
    [ComVisible(false)]
    public delegate void _IAPEvents_SendShowInfoEventHandler(int nSession, int nMaxLines, int nHybrids);
    [ComVisible(false)]
    public delegate void _IAPEvents_SendSpeakerEventHandler(int nSession, int bOn);
    /// <summary>
    /// Keeps SendText's order, with strText before nLine, not PostText's order.
    /// </summary>
    [ComVisible(false)]
    public delegate void _IAPEvents_SendTextEventHandler(int nSession, int nTextType, [MarshalAs(UnmanagedType.BStr)] string strText, int nLine);
    /// <summary>
    /// Last delegate. Each event method of _IAPEvents has exactly one delegate in this list, 24 in
    /// all.
    /// </summary>
    [ComVisible(false)]
    public delegate void _IAPEvents_SendTransferEventHandler(int nSession, int bOn);
}
