/*
 * Handler type for SendDelayDump; it receives the two ints the interface call carried.
 */
namespace AldeBex {
    public delegate void _IAPEvents_SendDelayDumpEventHandler(int dwScriptID, int fActive);
}
