/*
 * Handler type for SendRingLine: an int, a string, then an int.
 */
namespace AldeBex {
    public delegate void _IAPEvents_SendRingLineEventHandler(int dwScriptID, string bsDevice, int dwLine);
}
