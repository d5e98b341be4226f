/*
 * Handler type for EnumerateShowsCallback; its arguments mirror the interface method's order.
 */
namespace AldeBex {
    public delegate void _IAPEvents_EnumerateShowsCallbackEventHandler(string bsName, int fBureau, int dwPercent, string bsHost, int dwLocation);
}
