/*
 * Handler type for EnumerateHostsCallback: one string and one int.
 */
namespace AldeBex {
    public delegate void _IAPEvents_EnumerateHostsCallbackEventHandler(string bsHost, int fDefault);
}
