/*
 * Handler type for SendSeizeLine, taking three ints in the interface's order.
 */
namespace AldeBex {
    public delegate void _IAPEvents_SendSeizeLineEventHandler(int dwScriptID, int dwLine, int fActive);
}
