/*
 * Handler type for SendShowInfo; its three ints are forwarded without any checks.
 */
namespace AldeBex {
    public delegate void _IAPEvents_SendShowInfoEventHandler(int dwScriptID, int dwStatus, int dwMode);
}
