/*
 * Handler type the sink helper calls for EnumerateShowsForHostCallback events.
 */
namespace AldeBex {
    public delegate void _IAPEvents_EnumerateShowsForHostCallbackEventHandler(string bsShowName, int dwStatus);
}
