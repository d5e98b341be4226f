/*
 * Handler type for SendMute; the flag stays an int, not a bool.
 */
namespace AldeBex {
    public delegate void _IAPEvents_SendMuteEventHandler(int dwScriptID, int fMute);
}
