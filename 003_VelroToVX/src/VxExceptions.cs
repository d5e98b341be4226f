using System;
using System.Net;

namespace VelroTo.VX
{
    /// <summary>The VX server answered a request with its failure reply.</summary>
    [Serializable]
    public class VxResponseException : Exception
    {
        public readonly string Request;
        public readonly string Response;

        public VxResponseException(string request, string response)
            : base(string.Format("Request '{0}' failed - response '{1}'", request, response))
        {
            Request = request;
            Response = response;
        }
    }

    /// <summary>No reply to a request arrived in time.</summary>
    [Serializable]
    public class VxSendTimeoutException : TimeoutException
    {
        public VxSendTimeoutException(string request, TimeSpan timeout)
            : base(string.Format("Request '{0}' had no response within {1} seconds", request, timeout.TotalSeconds))
        {
        }
    }

    /// <summary>Reply text that could not be split into its parameters.</summary>
    [Serializable]
    public class VXParameterSplitException : Exception
    {
        public readonly string Data;

        public VXParameterSplitException(string data, string message, Exception innerException)
            : base(message, innerException)
        {
            Data = data;
        }
    }

    /// <summary>Connecting or logging in to a VX server failed.</summary>
    [Serializable]
    public class VXConnectionFailedException : Exception
    {
        public VXConnectionFailedException(IPEndPoint endPoint)
            : base(string.Format("Connection to the VX server at {0} failed", endPoint))
        {
        }
    }
}
