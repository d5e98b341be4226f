namespace VelroTo.VX
{
    /// <summary>
    /// This data structure is used to describe hybrids for a given studio in the VX.
    /// </summary>
    public class VxStudioHybrid
    {
        /// <summary>
        /// The current hybrid send channel number (eg. 4)
        /// </summary>
        public int SendChannel;
        /// <summary>
        /// the current hybrid receiver number (eg. 4)
        /// </summary>
        public int ReceiveChannel;
        /// <summary>
        /// the current hybrid name (often has #x in it)
        /// </summary>
        public string Name;
        /// <summary>
        /// the current hybrid state.  IDLE if its available, USED if a contribution is retrieving data, FIXED if its fixed to a
        /// line, and OFFLINE if its no longer available.
        /// More documentation can be found in  appendix C of the zephyr VX documentation
        /// </summary>
        public VxHybridState State;


        /// <summary>
        /// Keeps the fields from being left at defaults by an argument-free construction.
        /// </summary>
        private VxStudioHybrid()
        {
        }

        /// <summary>
        /// This constructor creates a new VxHybrid that can be used to query information about said hybrids
        /// </summary>
        /// <param name="sendChannel"> the current hybrid send channel number (eg. 4)</param>
        /// <param name="receiveChannel">the current hybrid receiver number (eg. 4)</param>
        /// <param name="name">the current hybrid name (often has #x in it)</param>
        /// <param name="state"> the current hybrid state.  IDLE if its available, USED if a contribution is retrieving data, FIXED if its fixed to a
        /// line, and OFFLINE if its no longer available.</param>
        public VxStudioHybrid(int sendChannel, int receiveChannel, string name, VxHybridState state)
        {
            // The fields are public and mutable, so the state set here can be changed later by any
            // holder.
            SendChannel = sendChannel;
            ReceiveChannel = receiveChannel;
            Name = name;
            State = state;
        }
    }
}
