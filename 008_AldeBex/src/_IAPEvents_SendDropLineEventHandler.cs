/*
 * Handler type for SendDropLine, called by the sink helper only when set.
 */
namespace AldeBex {
    public delegate void _IAPEvents_SendDropLineEventHandler(int dwScriptID, string bsDevice, int dwLine);
}
