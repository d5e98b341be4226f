namespace VelroTo.VX
{
    /// <summary>
    /// One request sent to the VX server and the state of its reply, kept by transaction id until the
    /// reply arrives (VxTcpClient.SendMessage and the receive handler).
    /// </summary>
    public class VxMessageInfo
    {
        public int TransactionId;
        public string text;
        public string successPrefix;
        public string failurePrefix;
        /// <summary>The reply after its success or failure prefix (the whole reply in pass-through mode).</summary>
        public string trailer;
        /// <summary>True for a success reply, false for a failure reply, null while none has arrived.</summary>
        public bool? success;
        internal VxResponseStatus responseStatus = VxResponseStatus.Pending;

        public VxMessageInfo(string text, string successPrefix, string failurePrefix, string trailer, bool? success)
        {
            this.text = text;
            this.successPrefix = successPrefix;
            this.failurePrefix = failurePrefix;
            this.trailer = trailer;
            this.success = success;
        }

        public override string ToString()
        {
            return string.Format("{0} ({1})", text, responseStatus);
        }
    }
}
