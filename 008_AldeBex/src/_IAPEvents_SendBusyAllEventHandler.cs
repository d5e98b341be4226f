/*
 * Handler type for SendBusyAll; it takes two ints passed through unchanged.
 */
namespace AldeBex {
    public delegate void _IAPEvents_SendBusyAllEventHandler(int dwScriptID, int fActive);
}
