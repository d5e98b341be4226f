/*
 * Handler type for SendRecord; it receives two ints exactly as the caller passed them.
 */
namespace AldeBex {
    public delegate void _IAPEvents_SendRecordEventHandler(int dwScriptID, int fActive);
}
