/*
 * Handler type for SendMode, invoked only when the sink's field is set.
 */
namespace AldeBex {
    public delegate void _IAPEvents_SendModeEventHandler(int dwScriptID, int dwMode);
}
