/*
 * Handler type for SendSelectLine: an int, a string, then two more ints.
 */
namespace AldeBex {
    public delegate void _IAPEvents_SendSelectLineEventHandler(int dwScriptID, string bsDevice, int dwLine, int fActive);
}
