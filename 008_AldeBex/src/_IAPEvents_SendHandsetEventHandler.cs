/*
 * Handler type for SendHandset; its two int arguments are forwarded as received.
 */
namespace AldeBex {
    public delegate void _IAPEvents_SendHandsetEventHandler(int dwScriptID, int fActive);
}
