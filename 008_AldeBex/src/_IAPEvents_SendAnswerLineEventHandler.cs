/*
 * Handler type for SendAnswerLine; it receives three ints and one string.
 */
namespace AldeBex {
    public delegate void _IAPEvents_SendAnswerLineEventHandler(int dwScriptID, string bsDevice, int dwLine, int fHost);
}
