/*
 * Handler type for SendError: two ints followed by the error string.
 */
namespace AldeBex {
    public delegate void _IAPEvents_SendErrorEventHandler(int dwScriptID, int dwErrorCode, string bsErrorString);
}
