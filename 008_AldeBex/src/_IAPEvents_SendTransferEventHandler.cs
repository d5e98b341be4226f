/*
 * Handler type for SendTransfer; the sink helper forwards its two ints unchanged.
 */
namespace AldeBex {
    public delegate void _IAPEvents_SendTransferEventHandler(int dwScriptID, int fActive);
}
