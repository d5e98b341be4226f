/*
 * Connects to a VX server over TCP, reads its capabilities, logs in, and then exchanges
 * CRLF-terminated ASCII command lines, each tagged with a rolling " $trxi=N" transaction id. Every
 * send first registers a VxMessageInfo in m_transactions. The socket receive handler splits each
 * read into lines, pulls the id back out, matches the line against that entry's success or failure
 * prefix and sets its status. SendMessageWaitResponse polls that status until its wait time runs
 * out, while holding m_sendLock so one request is in flight at a time. Connection changes go
 * through RaiseOnConnectionStateChanged, which runs the ping timer; the subclasses add timed
 * reconnects or connect from the constructor.
 */
using System;
using System.Collections.Generic;
using System.Text;
using System.Net;
using System.Net.Sockets;
using System.Timers;
using VelroTo.Net;
using VelroTo.Common;

namespace VelroTo.VX
{
    public class VxTcpClient : IDisposable
    {

        #region Fields

        /// <summary>
        /// The TCP port which VX Servers are hosted by
        /// </summary>
        public const int VX_SERVER_PORT = 20518;

        /// <summary>
        /// Interval is in milliseconds. The timer only runs after RaiseOnConnectionStateChanged
        /// starts it for a connected state with PerformAutoPing set, and any disconnected state
        /// stops it. Elapsed fires on a thread-pool thread.
        /// </summary>
        private Timer m_autopingTimer = new Timer(30000); // Check VX connection every 30 seconds by default
        /// <summary>
        /// Requests keyed by transaction id, shared between the sending thread and the socket
        /// receive handler, so every access locks the dictionary itself. The waiting sender removes
        /// its own entry after the wait, and the receive handler removes fire-and-forget entries.
        /// </summary>
        private Dictionary<int, VxMessageInfo> m_transactions = new Dictionary<int, VxMessageInfo>();

        /// <summary>
        /// Fixed per instance and used only to tell instances apart in ToString and log lines.
        /// </summary>
        internal readonly Guid m_clientId = Guid.NewGuid();

        /// <summary>
        /// When set, SendMessage reuses the current m_rollingTRX instead of incrementing it and
        /// empties m_transactions first, leaving at most one entry. The receive handler then skips
        /// $trxi parsing and looks every line up under id 0.
        /// </summary>
        public bool bypassTrxIds;//Bypass transaction IDs to use parameter=data rather than parameter=id data.

        /// <summary>
        /// Last id issued. SendMessage increments it before each normal send, and when it reaches
        /// int.MaxValue it is reset to 1, so the sequence runs ... MaxValue-1, 1, 2.
        /// </summary>
        private int m_rollingTRX = 0;
        /// <summary>
        /// Read and written only through SendTimeout and passed into VxSendTimeoutException; the
        /// wait loops use their own waitTime argument.
        /// </summary>
        private TimeSpan m_timeoutSpan;
        /// <summary>
        /// Connect and Disconnect write this field directly, which raises no event; only the
        /// IsConnected setter raises on change.
        /// </summary>
        private bool m_connected = false;
        /// <summary>
        /// Consulted only when RaiseOnConnectionStateChanged handles a connected state, so changing
        /// it takes effect at the next state change.
        /// </summary>
        private bool m_performAutoPing;

        private IPAddress m_address;
        private string m_user;
        private string m_password;

        /// <summary>
        /// Null whenever there is no live socket. While it is null, SendMessage still registers the
        /// transaction but writes nothing.
        /// </summary>
        private VelroTo.Net.TcpClient m_tcpClientSocketObj = null;
        /// <summary>
        /// Set only when SendMessageWaitResponse returns without throwing.
        /// </summary>
        private string m_lastResponse;

        /// <summary>
        /// Held across both the send and the wait, so a second caller blocks until the first reply
        /// or timeout. Monitor locks are re-entrant, so the nested lock in
        /// SendMessage(VxMessageInfo) does not block.
        /// </summary>
        private object m_sendLock = new object(); //SendMessageWaitResponse will lock this object

        private Timer m_connectionCheckTimer;
        private EventHandler m_connectionStateChanged;
        private EventHandler<VxTcpClientDataRecievedEventArgs> m_dataReceived;

        /// <summary>
        /// Set by Connect from the server caps reply, through ServerCapsContainsI.
        /// </summary>
        private bool m_enableICommandInterface = false;

        #endregion

        #region Logging

        /// <summary>
        /// Static, so every instance and subclass writes to the same log; each constructor call
        /// replaces it with a new SwitchLog built with the same settings.
        /// </summary>
        public static SwitchLog Log = new SwitchLog("VX", "VX", System.Diagnostics.TraceLevel.Info, Common.Log.Instance);

        #endregion

        #region Object Construction

        /// <summary>
        /// Only stores the address and credentials; no socket is opened until Connect runs, which
        /// the subclasses do on their own. A null or empty userName throws, and the ping handler is
        /// already hooked by then.
        /// </summary>
        public VxTcpClient(IPAddress address, string userName, string password)
        {
            Log.WriteLine("Creating new VxTcpClient - guid = {0}", m_clientId);
            m_autopingTimer.Elapsed += new ElapsedEventHandler(m_autopingTimer_Elapsed);

            if (string.IsNullOrEmpty(userName))
            {
                throw new ArgumentNullException("userName", "You can't provide a null username for the VX server.");
            }

            Log = new SwitchLog("VX", "VX", System.Diagnostics.TraceLevel.Info, VelroTo.Common.Log.Instance);

            m_address = address;
            m_user = userName;
            m_password = password;
        }

        #endregion

        #region Properties

        /// <summary>
        /// Connect overwrites this on each successful caps query; the public setter lets callers
        /// force it.
        /// </summary>
        public bool ServerCapsContainsI
        {
            get { return m_enableICommandInterface; }
            set { m_enableICommandInterface = value; }
        }

        #endregion

        /// <summary>
        /// Performs a ping operation on the VX Server
        /// </summary>
        private void m_autopingTimer_Elapsed(object sender, ElapsedEventArgs e)
        {
            // Sends "ping cc" and waits up to 3 seconds for a line starting "pong cc". A reply
            // starting "ack cc" throws VxResponseException, and no reply throws a timeout, so
            // either one tears the socket down and raises a disconnected state. That stops this
            // timer, and in the auto-connect subclass it starts a reconnect. The ping queues on
            // m_sendLock behind any request still waiting.
            try
            {
                SendMessageWaitResponse("ping cc", "pong cc", "ack cc", TimeSpan.FromSeconds(3));
            }
            catch (Exception ex)
            {
                Log.WriteWarning("{0} - ping failed - {1}", this, ex.Message);
                Disconnect();
                RaiseOnConnectionStateChanged(false);
            }
        }

        #region Public Members

        /// <summary>
        /// Disposes the ping timer before disconnecting. Disconnect raises no state change, so
        /// subscribers are not told about the close.
        /// </summary>
        public virtual void Dispose()
        {
            Log.WriteLine("{0} - Calling Dispose", ToString());
            m_autopingTimer.Dispose();
            Disconnect();
        }

        public virtual bool PerformAutoPing
        {
            get
            {
                return m_performAutoPing;
            }
            set
            {
                m_performAutoPing = value;
            }
        }

        /// <summary>
        /// Holds the trailer of the most recent SendMessageWaitResponse that did not throw, or an
        /// empty string when that reply carried no success flag.
        /// </summary>
        public string LastResponse
        {
            get { return m_lastResponse; }
        }

        public TimeSpan SendTimeout
        {
            get { return m_timeoutSpan; }
            set { m_timeoutSpan = value; }
        }

        /// <summary>
        /// Exposes the live socket wrapper; null while disconnected or after a failed login.
        /// </summary>
        public Net.TcpClient TcpClient
        {
            get { return m_tcpClientSocketObj; }
        }

        /// <summary>
        /// Gets if the VX interface is connected
        /// </summary>
        public bool IsConnected
        {
            get
            {
                return m_connected;
            }
            // Raises only on an actual change, which also starts or stops the ping timer.
            protected set
            {
                if (m_connected != value)
                {
                    m_connected = value;
                    RaiseOnConnectionStateChanged(value);
                }
            }
        }

        /// <summary>
        /// Raised when the connection state changes
        /// </summary>
        public event EventHandler OnConnectionStateChanged
        {
            // Reads the current delegate and tries to swap in the combined one with
            // CompareExchange, retrying if another thread changed the field in between. Concurrent
            // subscribers therefore cannot overwrite each other.
            add
            {
                EventHandler eventHandler;
                EventHandler eventHandlerCombined;
                eventHandler = m_connectionStateChanged;

                do
                {
                    eventHandlerCombined = eventHandler;
                    eventHandler = System.Threading.Interlocked.CompareExchange<EventHandler>(ref m_connectionStateChanged, eventHandlerCombined + value, eventHandler);
                } while (eventHandler != eventHandlerCombined);
            }
            // Same retry loop as add, but swaps in the delegate with value removed.
            remove
            {
                EventHandler eventHandler;
                EventHandler eventHandlerCombined;
                eventHandler = m_connectionStateChanged;

                do
                {
                    eventHandlerCombined = eventHandler;
                    eventHandler = System.Threading.Interlocked.CompareExchange<EventHandler>(ref m_connectionStateChanged, eventHandlerCombined - value, eventHandler);
                } while (eventHandler != eventHandlerCombined);
            }
        }

        /// <summary>
        /// When data is received from the VX Interface
        /// </summary>
        public event EventHandler<VxTcpClientDataRecievedEventArgs> OnDataReceived
        {
            // Same compare-and-swap retry as OnConnectionStateChanged, so subscriptions made from
            // several threads are not lost.
            add
            {
                EventHandler<VxTcpClientDataRecievedEventArgs> eventHandler;
                EventHandler<VxTcpClientDataRecievedEventArgs> eventHandlerCombined;
                eventHandler = m_dataReceived;

                do
                {
                    eventHandlerCombined = eventHandler;
                    eventHandler = System.Threading.Interlocked.CompareExchange<EventHandler<VxTcpClientDataRecievedEventArgs>>(ref m_dataReceived, eventHandlerCombined + value, eventHandler);
                } while (eventHandler != eventHandlerCombined);
            }
            // Removes value with the same compare-and-swap retry loop.
            remove
            {
                EventHandler<VxTcpClientDataRecievedEventArgs> eventHandler;
                EventHandler<VxTcpClientDataRecievedEventArgs> eventHandlerCombined;
                eventHandler = m_dataReceived;

                do
                {
                    eventHandlerCombined = eventHandler;
                    eventHandler = System.Threading.Interlocked.CompareExchange<EventHandler<VxTcpClientDataRecievedEventArgs>>(ref m_dataReceived, eventHandlerCombined - value, eventHandler);
                } while (eventHandler != eventHandlerCombined);
            }
        }

        #endregion

        #region Internal Members

        internal IPAddress  Address
        {
            get { return m_address; }
        }

        #region Event Invokation

        /// <summary>
        /// Raises the OnConnectionStateChanged Event
        /// </summary>
        /// <param name="isConnected"></param>
        protected virtual void RaiseOnConnectionStateChanged(bool isConnected)
        {
            // The ping timer runs only while connected with auto-ping enabled; any false state
            // stops it. Subscribers are then invoked synchronously on the raising thread, which
            // may be the socket or timer thread.
            if (isConnected && this.PerformAutoPing)
            {
                m_autopingTimer.Start();
            }
            else
            {
                m_autopingTimer.Stop();
            }

            if (m_connectionStateChanged != null)
            {
                m_connectionStateChanged(this, EventArgs.Empty);
            }
        }

        #endregion

        #endregion

        #region ToString

        public override string ToString()
        {
            return string.Format("VxTcpClient {0}", m_clientId);
        }

        #endregion

        #region MAC Address

        /// <summary>
        /// Gets the MAC Address and returns it in a string with a seperator, defined by the delimiter parameter, between every two characters
        /// </summary>
        /// <param name="delimiter">The character seperator</param>
        /// <returns>A string containing the MAC Address as formatted with the delimiter as a seperator</returns>
        public string GetMacAddress(char delimiter)
        {
            // Asks "get cc uid" and strips the quotes. It then inserts the delimiter after every
            // odd index except the last, so "001122AABBCC" with ':' gives "00:11:22:AA:BB:CC". The
            // result is empty when there is no socket, and any failure, including a reply starting
            // "ack cc", is logged and also gives an empty string.
            string macAddress = string.Empty;
 
            if (m_tcpClientSocketObj != null)
            {
                try
                {
                    string getMacResult = SendMessageWaitResponse("get cc uid", "indi cc uid=", "ack cc", TimeSpan.FromSeconds(3));

                    //The VX posts back MAC Addresses in a weird way. Fix that here
                    getMacResult = getMacResult.Replace("\"", "");
                    if (!string.IsNullOrEmpty(getMacResult))
                    {
                        for (int i = 0; i < getMacResult.Length; i++)
                        {
                            macAddress += getMacResult[i];
                            if ((i % 2) != 0 && i < (getMacResult.Length - 1))
                            {
                                macAddress += delimiter;
                            }
                        }
                    }
                }
                catch (Exception ex)
                {
                    Log.WriteError("Error retrieving MAC Address - {0}", ex.ToString());
                }
            }

            return macAddress;
        }

        #endregion

        #region Connect / Disconnect

        /// <summary>
        /// Stops the ping timer, unhooks the socket handlers, then disposes the socket and ignores
        /// any exception from doing so. The delegates removed are new instances, but they compare
        /// equal by target and method, so the subscriptions are removed. Connection state is
        /// cleared without raising an event, so callers raise it themselves. With no socket, only
        /// the timer is stopped.
        /// </summary>
        public virtual void Disconnect()
        {
            m_autopingTimer.Stop();
            if (m_tcpClientSocketObj != null)
            {
                Log.WriteLine("{0} - Disconnecting", ToString());
                m_tcpClientSocketObj.DataReceived -= new EventHandler<DataReceivedEventArgs>(m_tcpClientSocketObj_DataReceived);
                m_tcpClientSocketObj.DataSent -= new EventHandler<DataSentEventArgs>(m_tcpClientSocketObj_DataSent);
                m_tcpClientSocketObj.Disconnected -= new EventHandler(m_tcpClientSocketObj_Disconnected);
                try
                {
                    m_tcpClientSocketObj.Dispose();
                }
                catch
                {
                }
                m_tcpClientSocketObj = null;
                m_connected = false;
            }
        }

        /// <summary>
        /// Returns true at once if already connected. Otherwise it discards any old socket and
        /// opens a new one to the address on VX_SERVER_PORT. The receive handler is hooked before
        /// the first send so that replies can be matched. Connect then queries the server caps and
        /// logs in, catching and logging every exception and returning false.
        /// </summary>
        public virtual bool Connect()
        {
            Log.WriteLine("{0} - Attempting connect", this.ToString());

            if (m_connected)
            {
                return true;
            }

            bool connected = false;
            Disconnect();

            try
            {
                Log.WriteLine("{0} - connecting to VX on {1}", this, m_address);
                m_tcpClientSocketObj = new Net.TcpClient(new IPEndPoint(m_address, VX_SERVER_PORT), string.Empty);
                m_tcpClientSocketObj.DataReceived += new EventHandler<DataReceivedEventArgs>(m_tcpClientSocketObj_DataReceived);
                m_tcpClientSocketObj.DataSent += new EventHandler<DataSentEventArgs>(m_tcpClientSocketObj_DataSent);
                m_tcpClientSocketObj.Disconnected += new EventHandler(m_tcpClientSocketObj_Disconnected);

                // Get server caps first
                string getServerCapsResult = SendMessageWaitResponse("get cc server_caps", "indi cc", "???", TimeSpan.FromSeconds(3));
                // A caps reply not starting with "indi cc" is marked Unmatched, so the call
                // returns an empty string rather than throwing.
                Log.WriteLine("{0} - ServerCaps value = {1}", this, getServerCapsResult);

                // For a trailer such as ` server_caps="xi"`, removing the key and the quotes
                // leaves " xi".
                getServerCapsResult = getServerCapsResult.Replace("server_caps=", string.Empty).Replace("\"", string.Empty);

                // A plain substring test on the whole caps text, so an 'i' anywhere in it sets the
                // flag.
                ServerCapsContainsI = (getServerCapsResult.Contains("i"));

                // 'cc' in SendMessageWaitResponse is the "client id" param, which is only used for multiple simultaneous connections from a single ip 

                // Log me in.
                string loginResult = SendMessageWaitResponse(string.Format("login cc user=\"{0}\",password=\"{1}\"", m_user, m_password), "ack cc ", "???", TimeSpan.FromSeconds(3));
                // A trailer such as "logged=TRUE" parses to {logged: TRUE}. An unmatched reply
                // returns "", which gives an empty dictionary, and then the "logged" lookup throws
                // KeyNotFoundException; the general catch logs that, and Connect returns false.
                var response = GetParameters(loginResult);
                if (!response["logged"].StartsWith("TRUE"))
                {
                    Log.WriteError("{0} - Login failed - {1}", this, loginResult);
                    m_tcpClientSocketObj.Dispose();
                    m_tcpClientSocketObj = null;
                    connected = m_connected = false;
                }
                else
                {
                    // The field is written directly and the change is raised explicitly, which
                    // starts auto-ping and, in the auto-connect subclass, stops the reconnect
                    // timer.
                    connected = m_connected = true;
                    RaiseOnConnectionStateChanged(m_connected);
                }
            }
            catch (SocketException ex)
            {
                // Timeouts are logged at the normal level and every other socket error as a
                // warning; both leave connected false.
                switch (ex.SocketErrorCode)
                {
                    case SocketError.TimedOut:
                        Log.WriteLine("{0} - Connect failed - {1} ({2})", this, ex.SocketErrorCode, ex.Message);
                        break;
                    default:
                        Log.WriteWarning("{0} - Connect failed - {1} ({2})", this, ex.SocketErrorCode, ex.Message);
                        break;
                }
            }
            catch (Exception ex)
            {
                Log.WriteError("{0} - Connect failed - {1}", this, ex.ToString());
            }
            return connected;
        }

        /// <summary>
        /// The state is read before Disconnect clears it, so a disconnected event is raised only if
        /// a logged-in session was lost, not when a socket that never logged in closes.
        /// </summary>
        void m_tcpClientSocketObj_Disconnected(object sender, EventArgs e)
        {
            bool wasConnected = IsConnected;
            Disconnect();
            if (wasConnected)
            {
                RaiseOnConnectionStateChanged(false);
            }
        }

        /// <summary>
        /// Does nothing with sent data; it exists so that Connect and Disconnect have a handler to
        /// hook and unhook.
        /// </summary>
        void m_tcpClientSocketObj_DataSent(object sender, DataSentEventArgs e)
        {
        }

        #endregion

        #region Events & Event Invokers

        /// <summary>
        /// Raises the OnDataReceived Event
        /// </summary>
        public virtual void RaiseOnDataReceived(string data)
        { 
            // Every received line comes through here. Exceptions thrown by subscribers are logged
            // and swallowed, so one failing handler does not stop the remaining lines of the same
            // read from being processed.
            try
            {
                Log.WriteVerbose("{0} - Received: {1}", this, data);
                if (m_dataReceived != null)
                {
                    m_dataReceived.Invoke(this, new VxTcpClientDataRecievedEventArgs(data));
                }
            }
            catch (Exception ex)
            {
                Log.WriteError(ex.ToString());
            }
        }

        #endregion

        #region Send - With or Without Response Members

        /// <summary>
        /// Assigns the id, appends " $trxi=N" to msgInfo.text, registers the entry and writes the
        /// text with CRLF, returning the id. For example, "ping cc" with the counter at 4 goes out
        /// as "ping cc $trxi=5". msgInfo.text is changed in place.
        /// </summary>
        public int SendMessage(VxMessageInfo msgInfo)
        {
            int ret; 
            lock (m_sendLock)
            {
                if (!bypassTrxIds) {
                    m_rollingTRX++;
                }
                else {
                    lock (m_transactions)
                    {
                        m_transactions.Clear(); //should never be more than 1 pending transaction when trx ids are bypassed.
                    }
                }

                // Checked after incrementing, so an id of int.MaxValue is never sent.
                if (m_rollingTRX == int.MaxValue)
                {
                    m_rollingTRX = 1; // Skip TRX 0, as this will be treated as a 'broadcast' message and all clients will receive it
                }

                msgInfo.TransactionId = m_rollingTRX;
                msgInfo.text = string.Format("{0} $trxi={1}", msgInfo.text, m_rollingTRX.ToString());

                // Dictionary.Add throws if the id is already registered; in bypass mode the Clear
                // above empties the table first.
                lock (m_transactions)
                {
                    m_transactions.Add(msgInfo.TransactionId, msgInfo);
                }

                Log.WriteVerbose("{0} - Sending: {1}", this, msgInfo.ToString());
                // Append the \r\n as per specification
                if (m_tcpClientSocketObj != null)
                {
                    // ASCII encoding turns any non-ASCII character into '?'.
                    m_tcpClientSocketObj.SendPacket(Encoding.ASCII.GetBytes(msgInfo.text + "\r\n"));
                }

                ret = msgInfo.TransactionId;
            }

            return ret;
        }

        /// <summary>
        /// Sends a message without waiting for a response
        /// </summary>
        public void SendMessage(string message, string successPrefix = "", string failurePrefix = "")
        {
            // If not expecting response, mark as 'Fire and forget' response
            int sentTransaction = SendMessage(new VxMessageInfo(message, successPrefix, failurePrefix, null, null));
            // The entry is marked after the send returns; from then on the receive handler deletes
            // it when its reply arrives, and nobody waits for it.
            lock (m_transactions)
            {
                m_transactions[sentTransaction].responseStatus = VxResponseStatus.FireAndForget;

                Log.WriteVerbose("marking message {0} as fire & forget", m_transactions[sentTransaction].ToString());
            }
        }

        /// <summary>
        /// Sends a message and waits for a response from the VX server.
        /// </summary>
        public string SendMessageWaitResponse(string message, string successPrefix, string failurePrefix, TimeSpan waitTime)
        {
            // Returns the reply text after the success prefix. It throws VxResponseException when
            // the reply matches the failure prefix, and VxSendTimeoutException when the entry is
            // still Pending after waitTime. An Unmatched reply returns an empty string. The clock
            // starts before the send, so the time spent sending counts against waitTime; with 3
            // seconds the loop spins until 3.0 seconds have passed.
            string retVal = string.Empty;

            lock (m_sendLock)
            {
                VxMessageInfo msgInfo = new VxMessageInfo(message, successPrefix, failurePrefix, null, null);

                // Wait for return of matching message, including timeout function.
                var startTime = DateTime.Now;
                var transactionId = SendMessage(msgInfo);

                // Busy-waits on the calling thread while holding m_sendLock; the socket receive
                // handler, which does not take this lock, sets the status of msgInfo, the entry
                // stored in m_transactions, so the loop reads it without locking the table.
                do
                {
                    if (msgInfo.responseStatus != VxResponseStatus.Pending)
                    {
                        break;
                    }
                } while ((DateTime.Now - startTime).TotalSeconds < waitTime.TotalSeconds);

                lock (m_transactions)
                {
                    // SendMessage registered this same object, so this read gets the state the
                    // receive handler set; removing the entry means later lines with this id are
                    // no longer matched.
                    msgInfo = m_transactions[transactionId];
                    m_transactions.Remove(transactionId);
                }

                // Success and Failure entries always carry a success flag set by the receive
                // handler, so HasValue is true on this path.
                if (msgInfo.responseStatus == VxResponseStatus.Success || msgInfo.responseStatus == VxResponseStatus.Failure)
                {
                    if (msgInfo.success.HasValue)
                    {
                        if (msgInfo.success.Value)
                        {
                            retVal = msgInfo.trailer;
                        }
                        else
                        {
                            Log.WriteError(string.Format("Command {0} has failed with the response {1}", message, msgInfo.trailer));
                            throw new VxResponseException(msgInfo.ToString(), msgInfo.trailer);
                        }
                    }
                }
                else if (msgInfo.responseStatus == VxResponseStatus.Pending)
                {
                    Log.WriteError(string.Format("Command {0} has timed out after waiting {1} seconds.", message, waitTime.TotalSeconds));
                    throw new VxSendTimeoutException(msgInfo.ToString(), m_timeoutSpan);
                }
            }
            // Not reached when a response or timeout exception is thrown, so LastResponse keeps
            // its older value.
            m_lastResponse = retVal;
            return retVal;
        }

        /// <summary>
        /// Marked PassThrough before sending, so the receive handler stores the whole raw line,
        /// $trxi included, and flips the status to Success. A timeout throws nothing and returns
        /// whatever trailer the entry holds.
        /// </summary>
        public string SendMessagePassThrough(string message, TimeSpan waitTime)
        {
            string retVal = string.Empty;
            VxMessageInfo msgInfo = new VxMessageInfo(message, null, null, null, null);
            msgInfo.responseStatus = VxResponseStatus.PassThrough;

            lock (m_sendLock)
            {
                // Wait for return of matching message, including timeout function.
                var startTime = DateTime.Now;
                var transactionId = SendMessage(msgInfo);

                do
                {
                    if (msgInfo.responseStatus != VxResponseStatus.PassThrough)
                    {
                        break;
                    }
                } while ((DateTime.Now - startTime).TotalSeconds < waitTime.TotalSeconds);

                lock (m_transactions)
                {
                    msgInfo = m_transactions[transactionId];
                    m_transactions.Remove(transactionId);
                }
                retVal = msgInfo.trailer;
            }
            return retVal;
        }

        /// <summary>
        /// Splits a list into elements using delimiter comma (,)
        /// </summary>
        /// <param name="data">A string - eg "COMMODORE,TOSHIBA,CHICONY,VAIO"</param>
        /// <returns>List containing the non delimiter items</returns>
        public List<string> SplitList(string data)
        {
            // Splits on commas that are outside quotes and brackets. Quote characters are kept,
            // the outermost brackets are dropped and inner ones kept, parts are trimmed and empty
            // parts skipped. For example, a, "b,c",[x,[y]] gives a, "b,c" and x,[y]. Bracket
            // counting is paused inside quotes.
            List<string> retList = new List<string>();
            if (string.IsNullOrEmpty(data))
            {
                return retList;
            }

            string part = string.Empty;
            int arrayCounter = 0;
            bool isQuoted = false;

            try
            {
                // The '[' or ']' count is updated before the character is classified, so an outer
                // '[' sees a count of 1 and is dropped. A closing ']' back at 0 is also dropped.
                foreach (char nextChar in data)
                {
                    // Increment or decrement array index
                    if (!isQuoted)
                    {
                        if (nextChar == '[')
                        {
                            arrayCounter++;
                        }
                        else if (nextChar == ']')
                        {
                            arrayCounter--;
                        }
                    }

                    // Are we var-quoted?
                    if (nextChar == '"')
                    {
                        // The toggle happens before the isQuoted test, so an opening quote lands
                        // in the quoted branch and a closing quote in the else branch. Both are
                        // kept in the part.
                        isQuoted = !isQuoted;
                    }

                    // Check for something will will stop splitting - be it array 'start', 'stop', var quoted or comma
                    if (isQuoted)
                    {
                        part += nextChar;
                    }
                    else if (arrayCounter == 0 && nextChar == ',')
                    {
                        if (!string.IsNullOrEmpty(part))
                        {
                            retList.Add(part.Trim());
                        }
                        part = string.Empty;
                    }
                    else if (nextChar != '[' || arrayCounter > 1)
                    {
                        if (!(nextChar == ']' && arrayCounter < 1))
                        {
                            part += nextChar;
                        }
                    }
                }
                if (!string.IsNullOrEmpty(part))
                {
                    retList.Add(part.Trim());
                }
            }
            catch (Exception ex)
            {
                throw new VXParameterSplitException(data, "there was a problem splitting the data, probably a comunication problem from the server. See Inner Exception for details.", ex);
            }

            return retList;
        }

        /// <summary>
        /// Splits a list into elements using delimiter comma (,)
        /// </summary>
        /// <param name="data">A string - eg "COMMODORE,TOSHIBA,CHICONY,foo=bar,baz=\"foo\",korp = [blarp,bleep=blop]"</param>
        /// <returns>Dictionary containing the non delimiter items</returns>
        public Dictionary<string, string> GetParameters(string data)
        {
            // Uses the same scan as SplitList, and a '=' outside quotes and brackets switches from
            // key to value. Keys and values are trimmed and lose their quotes. A duplicate key
            // keeps its first value, and an item with no '=' gets "". For example, logged=TRUE,
            // name="a,b", list=[x,y=z], flag gives logged TRUE, name a,b, list x,y=z and flag "".
            Dictionary<string, string> retList = new Dictionary<string, string>();
            if (string.IsNullOrEmpty(data))
            {
                return retList;
            }

            string part = string.Empty;
            string value = string.Empty;
            bool isValue = false;
            bool isQuoted = false;
            int arrayCounter = 0;

            try
            {
                foreach (char nextChar in data)
                {
                    // Increment or decrement array index
                    if (!isQuoted)
                    {
                        if (nextChar == '[')
                        {
                            arrayCounter++;
                        }
                        else if (nextChar == ']')
                        {
                            arrayCounter--;
                        }
                    }

                    // Are we var-quoted?
                    if (nextChar == '"')
                    {
                        isQuoted = !isQuoted;
                    }

                    // Check for something will will stop splitting - be it array 'start', 'stop', var quoted or comma
                    if (isQuoted)
                    {
                        // If we are building a KeyPair, we need to know if we are in the 'Key' or 'Value' section and add the char as either key or value
                        if (isValue)
                        {
                            value += nextChar;
                        }
                        else
                        {
                            part += nextChar;
                        }
                    }
                    else if (arrayCounter == 0 && nextChar == ',')
                    {
                        if (!string.IsNullOrEmpty(part))
                        {
                            // An item whose key is empty, such as "=x", is dropped because part is
                            // still empty.
                            if (!retList.ContainsKey(part.Replace("\"", string.Empty).Trim()))
                            {
                                retList.Add(part.Replace("\"", string.Empty).Trim(), value.Replace("\"", string.Empty).Trim());
                            }
                        }
                        part = value = string.Empty;
                        isValue = false;
                    }
                    else if (arrayCounter == 0 && nextChar == '=')
                    {
                        // Another top-level '=' only sets the flag again and is not stored, so
                        // a=b=c yields key a with value bc.
                        isValue = true;
                    }
                    else if (nextChar != '[' || arrayCounter > 1)
                    {
                        if (!(nextChar == ']' && arrayCounter < 1))
                        {
                            if (isValue)
                            {
                                value += nextChar;
                            }
                            else
                            {
                                part += nextChar;
                            }
                        }
                    }
                }
                if (!string.IsNullOrEmpty(part))
                {
                    if (!retList.ContainsKey(part.Replace("\"", string.Empty).Trim()))
                    {
                        retList.Add(part.Replace("\"", string.Empty).Trim(), value.Replace("\"", string.Empty).Trim());
                    }
                }
            }
            catch (Exception ex)
            {
                throw new VXParameterSplitException(data, "there was a problem splitting the data, probably a comunication problem from the server. See Inner Exception for details.", ex);
            }

            return retList;
        }

        #endregion

        #region Incoming Data Handler

        /// <summary>
        /// Handles incoming data either from VX Protocol or AMX native commands
        /// </summary>
        void m_tcpClientSocketObj_DataReceived(object sender, DataReceivedEventArgs e)
        {
            try
            {
                // Each read is decoded as ASCII and split on CRLF; empty lines are dropped, and
                // every remaining line is handled on its own.
                var response = Encoding.ASCII.GetString(e.Data);
                var incomingMessages = response.Split(new[] { "\r\n" }, StringSplitOptions.RemoveEmptyEntries);

                // Loop throught all messages received via an atomic socket read
                foreach (string message in incomingMessages)
                {
                    var fullResponse = message;
                    int transactionId = 0;

                    if (fullResponse.Contains("$trxi") && !bypassTrxIds)
                    {

                        // For "ack cc logged=TRUE $trxi=12", the text from "$trxi" up to the next
                        // space is "$trxi=12", which parses to 12. A non-numeric id throws, and
                        // the outer catch logs it, skipping the rest of this read.
                        transactionId = Convert.ToInt32(fullResponse.Substring(fullResponse.IndexOf("$trxi")).Split(' ')[0].Replace("$trxi=", string.Empty));
                        Log.WriteVerbose("{0} - Received data for transaction id: {1} - {2}", this, transactionId, fullResponse);
                        // Every occurrence of the "$trxi=12" token is removed and the line is
                        // trimmed, leaving "ack cc logged=TRUE" for the trailer and the data
                        // event.
                        fullResponse = fullResponse.Replace(fullResponse.Substring(fullResponse.IndexOf("$trxi")).Split(' ')[0], string.Empty).Trim();

                    }
                  
                    // In normal mode only lines with a nonzero id are matched, so lines without
                    // $trxi only reach the data event. In bypass mode every line is looked up
                    // under id 0.
                    lock (m_transactions)
                    if ((!bypassTrxIds && transactionId != 0) || bypassTrxIds)
                    {
                        // If we have an assocated transaction Id for this response, see if the response matches a message awaiting response
                        if (m_transactions.ContainsKey(transactionId))
                        {
                            // Checked in a fixed order: fire-and-forget, then pass-through, then
                            // the success prefix, then the failure prefix. A line with a known id
                            // that fits none of them marks the entry Unmatched.
                            if (m_transactions[transactionId].responseStatus == VxResponseStatus.FireAndForget)
                            {
                                m_transactions.Remove(transactionId);
                            }
                            else if (m_transactions[transactionId].responseStatus == VxResponseStatus.PassThrough)
                            {
                                m_transactions[transactionId].trailer = message; // Return the full data when in AMX passthrough mode
                                m_transactions[transactionId].responseStatus = VxResponseStatus.Success;
                            }
                            else if (!string.IsNullOrEmpty(m_transactions[transactionId].successPrefix) && message.StartsWith(m_transactions[transactionId].successPrefix))
                            {
                                //Strip off the 'prefix' and return only the 'trailer'
                                m_transactions[transactionId].trailer = fullResponse.Substring(m_transactions[transactionId].successPrefix.Length);
                                m_transactions[transactionId].success = true;
                                m_transactions[transactionId].responseStatus = VxResponseStatus.Success;
                            }
                            else if (!string.IsNullOrEmpty(m_transactions[transactionId].failurePrefix) && message.StartsWith(m_transactions[transactionId].failurePrefix))
                            {
                                //Strip off the 'prefix' and return only the 'trailer'
                                m_transactions[transactionId].trailer = fullResponse.Substring(m_transactions[transactionId].failurePrefix.Length);
                                m_transactions[transactionId].success = false;
                                m_transactions[transactionId].responseStatus = VxResponseStatus.Failure;
                            }
                            else
                            {
                                m_transactions[transactionId].responseStatus = VxResponseStatus.Unmatched;
                            }
                        }
                    }
                    // Raised for every line, whether or not it matched a transaction, with the
                    // $trxi token removed.
                    RaiseOnDataReceived(fullResponse);
                }
            }
            catch (Exception ex)
            {
                Log.WriteError("{0} - {1}", this.ToString(), ex.ToString());
            }
        }

        #endregion

        /// <summary>
        /// Returns defaultValue only when the key is absent; a present key with an empty value
        /// returns "".
        /// </summary>
        public static string GetParameter(Dictionary<string, string> list, string key, string defaultValue)
        {
            if (!list.ContainsKey(key))
            {
                return defaultValue;
            }
            else
            {
                return list[key];
            }
        }
        /// <summary>
        /// The default covers only a missing key; a present non-numeric value makes int.Parse throw
        /// FormatException.
        /// </summary>
        public static int GetParameter(Dictionary<string, string> list, string key, int defaultValue)
        {
            if (!list.ContainsKey(key))
            {
                return defaultValue;
            }
            else
            {
                return int.Parse(list[key]);
            }
        }
    }

    #region VxTcpClient Sub-Classes

    /// <summary>
    /// Retries the connection every 3000 ms after a disconnected state is raised, until Connect
    /// succeeds. The constructor neither connects nor starts the timer.
    /// </summary>
    public class VxTcpClientAutoConnect : VxTcpClient
    {
        private Timer m_reconnectTimer = new Timer(3000);

        public VxTcpClientAutoConnect(IPAddress address, string userName, string password) : base(address, userName, password)
        {
            m_reconnectTimer.Elapsed += new ElapsedEventHandler(m_reconnectTimer_Elapsed);
        }

        /// <summary>
        /// The reconnect timer is adjusted first, then the base class updates the ping timer and
        /// notifies subscribers.
        /// </summary>
        protected override void RaiseOnConnectionStateChanged(bool isConnected)
        {
            VxTcpClient.Log.WriteLine("{0} - Connected state changed to - {1}", base.ToString(), isConnected);
            if (!isConnected)
            {
                m_reconnectTimer.Start();
            }
            else
            {
                m_reconnectTimer.Stop();
            }
            base.RaiseOnConnectionStateChanged(isConnected);
        }

        public override void Dispose()
        {
            m_reconnectTimer.Dispose();
            base.Dispose();
        }

        /// <summary>
        /// A direct Disconnect stops retries. On a lost socket or failed ping, Disconnect runs
        /// before the false state is raised, so the raise restarts the timer.
        /// </summary>
        public override void Disconnect()
        {
            base.Disconnect();
            m_reconnectTimer.Stop();
        }

        private void m_reconnectTimer_Elapsed(object sender, ElapsedEventArgs e)
        {
            // The timer is stopped before Connect and restarted only on failure, so a slow attempt
            // never overlaps the next tick.
            m_reconnectTimer.Stop();
            if (!Connect())
            {
                m_reconnectTimer.Start();
            }
        }
    }

    /// <summary>
    /// Carries one received line, with its $trxi token removed.
    /// </summary>
    public class VxTcpClientDataRecievedEventArgs : EventArgs
    {
        private string m_data = string.Empty;

        public VxTcpClientDataRecievedEventArgs(string data)
        {
            m_data = data;
        }

        public string Data
        {
            get { return m_data; }
        }
    }

    /// <summary>
    /// Connects from the constructor and throws VXConnectionFailedException on failure, after
    /// Disconnect releases any socket still held.
    /// </summary>
    public class VxTcpClientImmediateConnect : VxTcpClient
    {
        public VxTcpClientImmediateConnect(IPAddress address, string userName, string password) : base(address, userName, password)
        {
            if (!Connect())
            {
                Disconnect();
                throw new VXConnectionFailedException(new IPEndPoint(address, VX_SERVER_PORT));
            }
        }

        public VxTcpClientImmediateConnect(IPAddress address, string userName, string password, bool bypassTrxIds) : base(address, userName, password)
        {
            // Set before Connect, so the caps query and login already run in bypass mode.
            this.bypassTrxIds = bypassTrxIds;
            if (!Connect())
            {
                Disconnect();
                throw new VXConnectionFailedException(new IPEndPoint(address, VX_SERVER_PORT));
            }
        }
    }

    #endregion
}
