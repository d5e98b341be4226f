/*
 * Handler type for EnumerateDirectorsCallback, stored and invoked by the sink helper.
 */
namespace AldeBex {
    public delegate void _IAPEvents_EnumerateDirectorsCallbackEventHandler(int dwType, string bsDirector, int fMember, int fConsole, int fShow);
}
