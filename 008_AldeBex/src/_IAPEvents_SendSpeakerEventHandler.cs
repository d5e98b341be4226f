/*
 * Handler type for SendSpeaker; it fires only when the sink's matching field is non-null.
 */
namespace AldeBex {
    public delegate void _IAPEvents_SendSpeakerEventHandler(int dwScriptID, int fActive);
}
