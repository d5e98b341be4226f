/*
 * Handler type for SendRingMute; it is separate from SendMute's handler despite the matching
 * shape.
 */
namespace AldeBex {
    public delegate void _IAPEvents_SendRingMuteEventHandler(int dwScriptID, int fActive);
}
