/*
 * Handler type for SendDialKey; the key value arrives as an int.
 */
namespace AldeBex {
    public delegate void _IAPEvents_SendDialKeyEventHandler(int dwScriptID, int dwKey);
}
