/*
 * Handler type for SendText: two ints, the text string, then one int.
 */
namespace AldeBex {
    public delegate void _IAPEvents_SendTextEventHandler(int dwScriptID, int dwID, string bsText, int dwFlags);
}
