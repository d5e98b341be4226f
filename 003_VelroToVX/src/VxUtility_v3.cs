/*
 * Enumerations for the VX client: named enable and hybrid states, GPIO indications and actions,
 * channel direction and address-book entry kinds, plus the internal status of a request awaiting
 * its reply.
 */
namespace VelroTo.VX
{
    public enum VxGeneralState
    {
        ENABLED,
        DISABLED
    }

    /// <summary>
    /// Virtual X-Switch Multi/Enhanced only
    /// </summary>
    public enum VxHybridState
    {
        DISABLED,
        LIVE_STEREO
    }

    public enum VxGPIOIndication
    {
        none,
        next,
        ringing,
        hold,
        drop,
        busy_all,
        auto_answer,
        mute,
        delay_dump
    }

    public enum VxGPIOAction
    {
        none,
        next,
        ringing,
        hold,
        drop,
        busy_all,
        auto_answer,
        mute
    }

    public enum VxChannelDirection
    {
        FromSource,
        ToSource
    }

    public enum AddressBookEntryType
    {
        h, // Host
        a, // Audio
        B  // BackChannel
    }

    /// <summary>
    /// Used internally for response processing
    /// </summary>
    internal enum VxResponseStatus
    {
        /// <summary>
        /// SendMessageWaitResponse waits while Pending; the receive handler sets Success, Failure
        /// or Unmatched, deletes FireAndForget entries and turns PassThrough into Success.
        /// </summary>
        Pending,
        Success,
        Failure,
        FireAndForget,
        PassThrough,
        Unmatched
    }

}
