/*
 * Handler type for SendShowChange; the two strings keep their positional order.
 */
namespace AldeBex {
    public delegate void _IAPEvents_SendShowChangeEventHandler(int dwScriptID, string bsOldShowName, string bsNewShowName);
}
