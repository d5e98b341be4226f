/*
 * Handler type for SendLineState: five ints in the interface method's order.
 */
namespace AldeBex {
    public delegate void _IAPEvents_SendLineStateEventHandler(int dwScriptID, int dwLevel, int dwHold, int dwMute, int dwConference);
}
