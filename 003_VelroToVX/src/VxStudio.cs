using System;
using System.Collections.Generic;
using System.Net;
using System.Linq;
using VelroTo.Common;

namespace VelroTo.VX
{
    /// <summary>
    /// This class can be used to control a studio on a Telos Zephyr Voice Exchange (VX).
    /// <para/>
    /// Each consumer of the VX class needs to make its own instance of the VXStudio.
    /// </summary>
    public class VxStudio : VxTcpClientAutoConnect  
    {
        private string m_Description;
        private readonly int m_StudioID;
        private string m_CurrentStudioName;
        /// <summary>
        /// Set true by SelectStudio after the select command returns and cleared on disconnect; the
        /// address book methods do nothing while it is false.
        /// </summary>
        public bool m_ConnectedToSelectedStudio;
        private bool m_IsBusy;
        private int m_CurrentShowID;
        private int m_PreviousShowID;
        private string m_CurrentShowName;
        private int m_NumberOfLines;
        private int m_NumberOfHybrids;
        private int m_NumberOfFixedHybrids;
        /// <summary>
        /// List of lines in the currently selected show
        /// </summary>
        private List<string> m_LineList;

        private string m_Comment;
        #region event handling

        /// <summary>
        /// event handling for comment changed event
        /// </summary>
        private event EventHandler<VxStudioLineCommentChangedEventArgs> OnCommentChangedEvent;
        private event EventHandler<VxStudioLineStateChangedEventArgs> OnLineStateChangedEvent;
        private event EventHandler OnStudioLinesChangedEvent;
        private event EventHandler<VxStudioLineEventEventArgs> StudioLineEventEvent;
        private event EventHandler<VxStudioLinePhoneNumberChangedEventArgs> OnLinePhoneNumberChangedEvent;
        #endregion
        #region constructors


        public VxStudio(IPAddress address, string userName, string password, int studioID, string description, TimeSpan waitForResponseTimeout)
            : base(address, userName, password)
        {
            // Empty strings are rejected too, even though the exception type names only null.
            if (string.IsNullOrEmpty(description))
            {
                throw new ArgumentNullException("description", "a description can't be null, it's going to be used on the UI");
            }
            m_StudioID = studioID;
            m_Description = description;
            // The timeout is floored at half a millisecond, so zero or negative values become 0.5
            // ms; DoCheckedCommand's no-wait path for TimeSpan.Zero is therefore never reached
            // from here.
            SendTimeout =  (waitForResponseTimeout > TimeSpan.FromMilliseconds(.5)) ? waitForResponseTimeout : TimeSpan.FromMilliseconds(.5);
            // Subscribing to our own base event lets a disconnect clear the studio selection, so
            // the next connect selects the studio again.
            OnConnectionStateChanged += OnConnectionStateChanged_Handler;
        }

        #endregion
        #region public interface for getting information about the object


        /// <summary>
        /// Only the disconnected case is handled; SelectStudio sets the flag on the way back up.
        /// </summary>
        void OnConnectionStateChanged_Handler(object sender, EventArgs e)
        {
            if (!IsConnected)
            {
                m_ConnectedToSelectedStudio = false;
            }
        }

        /// <summary>
        /// Gets a list of all lines and their states in the currently selected show
        /// </summary>
        public List<String> LineList
        {
            get {return m_LineList; }
        }

        /// <summary>
        /// Overrides the base TCP class to always send pings to the VX to ensure a connection has not been dropped
        /// </summary>
        public override bool PerformAutoPing
        {
            get { return true; }
        }

        /// <summary>
        /// Sets the server line # for the studio.  So in a situation where you have multiple studios we can identify which 
        /// line we should take the call from
        /// </summary>
        public int ServerLineStart { get; set; }

        public string Comment
        {
            get { return m_Comment; }
        }

        public bool IsBusy
        {
            get
            {
                return m_IsBusy;
            }
        }

        public List<String> ShowLines
        {
            get
            {
                return m_LineList;
            }
        }

        public int NumberOfFixedHybrids
        {
            get
            {
                return m_NumberOfFixedHybrids;
            }
        }

        public int NumberOfHybrids
        {
            get
            {
                return m_NumberOfHybrids;
            }
        }

        public int NumberOfLines
        {
            get
            {
                return m_NumberOfLines;
            }
        }

        public string CurrentStudioName
        {
            get
            {
                return m_CurrentStudioName;
            }
        }

        public string CurrentShowName
        {
            get
            {
                return m_CurrentShowName;
            }
        }

        public int CurrentShowID
        {
            get
            {
                return m_CurrentShowID;
            }
        }

        public int PreviousShowID
        {
            get
            {
                return m_PreviousShowID;
            }
        }

        public int StudioID
        {
            get
            {
                return m_StudioID;
            }
        }

        public string Description
        {
            get
            {
                return m_Description;
            }
            set
            {
                m_Description = value;
            }
        }

        #endregion
        #region REC6 Events

        /// <summary>
        /// This event fires off when the comment of a line has changed.
        /// </summary>
        public event EventHandler<VxStudioLineCommentChangedEventArgs> OnCommentChanged
        {
            add
            {
                OnCommentChangedEvent += value;
            }
            remove
            {
                OnCommentChangedEvent -= value;
            }
        }

        /// <summary>
        /// This event fires off when the state of a line has changed.
        /// </summary>
        public event EventHandler<VxStudioLineStateChangedEventArgs> OnLineStateChanged
        {
            add
            {
                OnLineStateChangedEvent += value;
            }
            remove
            {
                OnLineStateChangedEvent -= value;
            }
        }

        /// <summary>
        /// This event fires off when the list of studio lines has changed.
        /// </summary>
        public event EventHandler OnStudioLinesChanged
        {
            add
            {
                OnStudioLinesChangedEvent += value;
            }
            remove
            {
                OnStudioLinesChangedEvent -= value;
            }
        }

        public event EventHandler<VxStudioLineEventEventArgs> StudioLineEvent
        {
            add
            {
                StudioLineEventEvent += value;
            }
            remove
            {
                StudioLineEventEvent -= value;
            }
        }

        /// <summary>
        /// This event fires off when the phone number of a line has changed.
        /// </summary>
        public event EventHandler<VxStudioLinePhoneNumberChangedEventArgs> OnLinePhoneNumberChanged
        {
            add
            {
                OnLinePhoneNumberChangedEvent += value;
            }
            remove
            {
                OnLinePhoneNumberChangedEvent -= value;
            }
        }

        #endregion
        #region public entry points

        /// <summary>
        /// Will call the base connect method and on success selecting the correct studio
        /// </summary>
        /// <returns></returns>
        public override bool Connect()
        {
            var retVal = base.Connect();
            if (retVal)
            {
                //Select our current studio
                SelectStudio(m_StudioID);
            }
            else
            {
                // On failure the base connect is not relied on to notify, so listeners are told
                // the connection is down here.
                base.RaiseOnConnectionStateChanged(retVal); //Notify event
            }
            return retVal;
        }

        /// <summary>
        /// Raises the line state changed event
        /// </summary>
        /// <param name="eventArguments"></param>
        public void RaiseOnLineStateChanged(VxStudioLineStateChangedEventArgs eventArguments)
        {
            EventHandler<VxStudioLineStateChangedEventArgs> handler = OnLineStateChangedEvent;
            if (handler != null)
            {
                handler(this, eventArguments);
            }
        }

        /// <summary>
        /// Raises the phone number changed event
        /// </summary>
        public void RaiseOnLinePhoneNumberChanged(int lineNumber, string direction, string phoneNumber, string callerID)
        {
            EventHandler<VxStudioLinePhoneNumberChangedEventArgs> handler = OnLinePhoneNumberChangedEvent;
            if (handler != null)
            {
                handler(this, new VxStudioLinePhoneNumberChangedEventArgs(lineNumber, direction, phoneNumber, callerID));
            }
        }

        /// <summary>
        /// Drops the call on the given line
        /// </summary>
        /// <param name="lineNumber"></param>
        public void DropLine(int lineNumber)
        {
            // Each command passes the event and ack prefixes that SendMessage uses to match its
            // reply.
            SendMessage(string.Format("drop studio.line#{0}", lineNumber), string.Format("event studio.line#{0}", lineNumber), string.Format("ack studio.line#{0}", lineNumber));
        }

        /// <summary>
        /// Seizes the given line
        /// </summary>
        /// <param name="lineNumber"></param>
        public void SeizeLine(int lineNumber)
        {
            SendMessage(string.Format("seize studio.line#{0}", lineNumber), string.Format("event studio.line#{0}", lineNumber), string.Format("ack studio.line#{0}", lineNumber));
        }

        /// <summary>
        /// Drops the call on the given hybrid
        /// </summary>
        /// <param name="hybrid"></param>
        public void DropLineOnHybrid(int hybrid)
        {
            // The hybrid number is used in the expected reply prefixes as if it were a line
            // number.
            SendMessage(string.Format("drop studio hybrid = {0}", hybrid), string.Format("event studio.line#{0}", hybrid), string.Format("ack studio.line#{0}", hybrid));
        }

        /// <summary>
        /// Transfers the call on the given line to another number
        /// </summary>
        /// <param name="lineNumber"></param>
        /// <param name="target"></param>
        public void TransferLine(int lineNumber, string target)
        {
            SendMessage(string.Format("xfer studio.line#{0} number=\"{1}\"", lineNumber, SanitizeValue(target)), string.Format("event studio.line#{0}", lineNumber), string.Format("ack studio.line#{0}", lineNumber));
        }

        /// <summary>
        /// Puts the given line on hold
        /// </summary>
        /// <param name="lineNumber"></param>
        /// <param name="ready"></param>
        public void HoldLine(int lineNumber, bool ready)
        {
            SendMessage(string.Format("hold studio.line#{0} ready={1}", lineNumber, ready.ToString().ToUpperInvariant()), string.Format("event studio.line#{0}", lineNumber), string.Format("ack studio.line#{0}", lineNumber));
        }

        /// <summary>
        /// Takes the given line on a handset
        /// </summary>
        /// <param name="lineNumber"></param>
        /// <param name="handsetIP"></param>
        public void TakeLine(int lineNumber, string handsetIP)
        {
            SendMessage(string.Format("take studio.line#{0} handset=TRUE, ip=\"{1}\"", lineNumber, SanitizeValue(handsetIP)), string.Format("event studio.line#{0}", lineNumber), string.Format("ack studio.line#{0}", lineNumber));
        }

        /// <summary>
        /// Takes the given line on a hybrid
        /// </summary>
        /// <param name="lineNumber"></param>
        /// <param name="hybrid"></param>
        public void TakeLine(int lineNumber, int hybrid)
        {
            SendMessage(string.Format("take studio.line#{0} hybrid={1}", lineNumber, hybrid), string.Format("event studio.line#{0}", lineNumber), string.Format("ack studio.line#{0}", lineNumber));
        }

        /// <summary>
        /// Takes the next line
        /// </summary>
        public void TakeNext()
        {
            SendMessage("take studio.line", "event studio next", "ack studio");
        }

        /// <summary>
        /// Sets the line at the given position as the next line
        /// </summary>
        /// <param name="position"></param>
        public void SetNextLine(int position)
        {
            SendMessage(string.Format("raise studio.line#{0}", position), "event studio next", "ack studio");
        }

        /// <summary>
        /// Dials a number on the given line using a handset
        /// </summary>
        public void CallLine(int lineNumber, string number, string handsetIP)
        {
            try
            {
                SendMessage(string.Format("call studio.line#{0} number=\"{1}\", handset=TRUE, ip=\"{2}\"", lineNumber, SanitizeValue(number), SanitizeValue(handsetIP)), string.Format("event studio.line#{0}", lineNumber), "ack studio.line");
            }
            catch (VxResponseException ex)
            {
                ThrowDialFailed(ex);
            }
        }

        /// <summary>
        /// Dials a number on the given line using a hybrid
        /// </summary>
        public void CallLine(int lineNumber, string number, int hybrid)
        {
            try
            {
                SendMessage(string.Format("call studio.line#{0} number=\"{1}\", hybrid={2}", lineNumber, SanitizeValue(number), hybrid), string.Format("event studio.line#{0}", lineNumber), "ack studio.line");
            }
            catch (VxResponseException ex)
            {
                ThrowDialFailed(ex);
            }
        }

        /// <summary>
        /// Wraps the device error so callers see a dial failure with the reply exception kept as
        /// the inner exception.
        /// </summary>
        private void ThrowDialFailed(VxResponseException exception)
        {
            throw new Exception("Dial failed", exception);
        }

        /// <summary>
        /// Locks or unlocks the given line
        /// </summary>
        /// <param name="lineNumber"></param>
        /// <param name="isLocked"></param>
        public void LockLine(int lineNumber, bool isLocked)
        {
            // An empty failure prefix is passed, so no ack prefix is matched for lock commands.
            SendMessage(isLocked ? string.Format("lock studio.line#{0}", lineNumber) : string.Format("unlock studio.line#{0}", lineNumber), string.Format("event studio.line#{0}", lineNumber), "");
        }

        /// <summary>
        /// Sends a DTMF key on the given line
        /// </summary>
        /// <param name="lineNumber"></param>
        /// <param name="key"></param>
        public void SendDTMF(int lineNumber, char key)
        {
            // Fire and forget: no reply prefixes are passed.
            SendMessage(string.Format("dtmf studio.line#{0} keys=\"{1}\" ", lineNumber, key), "", "");
        }

        /// <summary>
        /// Sets the busy state of the whole studio
        /// </summary>
        /// <param name="isBusy"></param>
        public void SetStudioIsBusy(bool isBusy)
        {
            // The command is skipped when the cached state already matches; the cache changes only
            // when a studio event carries busy_all.
            if (m_IsBusy != isBusy)
            {
                SendMessage(string.Format("busy_all studio state={0}", isBusy.ToString().ToUpperInvariant()), "event studio ", "ack studio ");
            }
        }

        /// <summary>
        /// Sets the comment of the given line
        /// </summary>
        /// <param name="lineNumber"></param>
        /// <param name="comment"></param>
        public void SetLineComment(int lineNumber, string comment)
        {
            if (string.IsNullOrEmpty(comment))
            {
                comment = string.Empty;
            }
            comment = SanitizeValue(comment);
            SendMessage(string.Format("set studio.line#{0} comment = \"{1}\"", lineNumber, comment), string.Format("event studio.line#{0}", lineNumber), "ack studio.line");
        }

        /// <summary>
        /// Sets the caller id of the given line
        /// </summary>
        /// <param name="lineNumber"></param>
        /// <param name="callerId"></param>
        public void SetLineCallerId(int lineNumber, string callerId)
        {
            if (string.IsNullOrEmpty(callerId))
            {
                callerId = string.Empty;
            }
            callerId = SanitizeValue(callerId);
            SendMessage(string.Format("set studio.line#{0} caller_id = \"{1}\"", lineNumber, callerId), string.Format("event studio.line#{0}", lineNumber), "ack studio.line");
        }

        public override string ToString()
        {
            return string.Format("VxTcpClient {0} (Studio {1} - {2})", Address, m_StudioID, m_Description);
        }

        /// <summary>
        /// This method will hook into base class RaiseOnDataReceived so we can parse output from the server and watch for changes to studio lines
        /// </summary>
        /// <param name="data"></param>
        public override void RaiseOnDataReceived(string data)
        {
            if (data.StartsWith("event studio "))  //Studio Info
            {
                // 13 is the length of "event studio ", so the remainder holds only the key=value
                // pairs.
                string data1 = data.Substring(13);
                Dictionary<string, string> parameters = GetParameters(data1);

                // Every studio event shifts the current show into the previous one, even when
                // show_id is absent, so after two events without a show change both values are
                // equal.
                m_PreviousShowID = m_CurrentShowID;

                // Each GetParameter call is given the old value as its default, so a key missing
                // from this event keeps what the last event reported.
                m_CurrentStudioName = GetParameter(parameters, "name", m_CurrentStudioName);
                m_CurrentShowID = GetParameter(parameters, "show_id", m_CurrentShowID);
                m_CurrentShowName = GetParameter(parameters, "show_name", m_CurrentShowName);
                m_NumberOfLines = GetParameter(parameters, "num_lines", m_NumberOfLines);
                m_NumberOfHybrids = GetParameter(parameters, "num_hybrids", m_NumberOfHybrids);
                m_NumberOfFixedHybrids = GetParameter(parameters, "num_hyb_fixed", m_NumberOfFixedHybrids);
                string ownerIp = GetParameter(parameters, "owner_ip", ""); 

                // The line list is replaced only when the event carries line_list; other studio
                // events leave it as it was.
                if (parameters.ContainsKey("line_list"))
                {
                    m_LineList = SplitList(GetParameter(parameters, "line_list", string.Empty));

                    EventHandler studioLines = OnStudioLinesChangedEvent;
                    if (studioLines != null)
                        studioLines(this, EventArgs.Empty);

                    // Any parse failure, such as an unknown state name in Enum.Parse, is logged
                    // and drops the whole batch rather than escaping into the receive path.
                    try
                    {
                        // Per-line arguments are built only when someone listens, because this
                        // parsing costs work on every line-list update.
                        if (StudioLineEventEvent != null)
                        {// we have a listener to the event
                            List<VxStudioLineStateChangedEventArgs> myList = new List<VxStudioLineStateChangedEventArgs>();
                            int lineNumber = 0;
                            foreach (string line in m_LineList)
                            {
                                lineNumber++;
                                // From the documentation:
                                //studio.line_list WRITE ONLY list = "'state','callstate','direction','caller_id','remote','cause','rport','hybrid','comment'; ..."
                                // 'state' - OFFHOOK / RINGING / BUSY	line is idle/available,incoming ringing signal, or in use
                                // 'callstate' - IDLE / RINGING / BUSY	call is idle/ringing (dialing), or active (talking)
                                // 'direction' - IN / OUT	call is incoming, or outgoing
                                // 'remote' - "1234"	remote number dialed / called back by caller
                                // 'caller_id' - "CID etc"	optional. Could contain anything to prepend to caller_id from caller_name to misc
                                // 'cause'	0 or an integer	Reason for the last disconnection
                                // 'rport'	0 or an integer	TCP port of connection
                                // 'hybrid'	0 or an integer	assigned hybrid
                                // 'comment' - ""	line's description/comment
                                string[] lineParms = line.Split(',');
                                // Entries with fewer than nine fields are skipped, so the event
                                // list can be shorter than m_LineList.
                                if (lineParms.Length >= 9)
                                {
                                    // Line numbers are 1-based positions in the list, so entries
                                    // with identical text each get their own number.
                                    VxStudioLineStateChangedEventArgs lineStateChanged = new VxStudioLineStateChangedEventArgs(lineNumber,
                                        (VxStudioLineStateChangedEventArgs.VxLineState)Enum.Parse(typeof(VxStudioLineStateChangedEventArgs.VxLineState), lineParms[0]),
                                        (VxStudioLineStateChangedEventArgs.VxCallState)Enum.Parse(typeof(VxStudioLineStateChangedEventArgs.VxCallState), lineParms[1]),
                                        Convert.ToInt32(lineParms[5]),
                                        lineParms[4],
                                        lineParms[8],
                                        0, //This cant be set here. Only seems to be reported per line not when getting the whole studio info
                                        0, //This cant be set here. Only seems to be reported per line not when getting the whole studio info
                                        false,//This cant be set here. Only seems to be reported per line not when getting the whole studio info
                                        ownerIp,
                                        "");

                                    myList.Add(lineStateChanged);
                                }
                            }
                            StudioLineEventEvent(this, new VxStudioLineEventEventArgs(myList));
                        }
                    }
                    catch (Exception e)
                    {
                        Log.WriteError("Error when processing StudioLineEvent - " + e);
                    }

                }

                if (parameters.ContainsKey("busy_all"))
                {
                    m_IsBusy = (parameters["busy_all"] == "TRUE");
                }
            }
            else if (data.StartsWith("event studio.line#")) //Line Info
            {
                // 18 is the length of "event studio.line#"; the line number runs up to the next
                // space, e.g. "event studio.line#3 state=BUSY" gives 3.
                int i = data.IndexOf(' ', 18);
                int index = int.Parse(data.Substring(18, i - 18));

                Dictionary<string, string> parameters = GetParameters(data.Substring(i + 1));
                string phoneNumber = GetRemote(parameters);

                string direction = parameters.ContainsKey("direction") ? parameters["direction"] : null;
                string callerId = parameters.ContainsKey("caller_id") ? parameters["caller_id"] : string.Empty;

                // Hx6 sends the state when they go off hook - NXD does not send the state when its off hook
                if (parameters.ContainsKey("state")) 
                {
                    // Unlike the studio branch, parse errors here are not caught and propagate to
                    // the caller of RaiseOnDataReceived.
                    int receptionPort = parameters.ContainsKey("rport") ? int.Parse(parameters["rport"]) : 0;
                    int hybrid = parameters.ContainsKey("hybrid") ? int.Parse(parameters["hybrid"]) : 0;
                    int cause = parameters.ContainsKey("cause") ? int.Parse(parameters["cause"]) : 0;
                    string lineState = parameters["state"];
                    // A state without callstate throws KeyNotFoundException; the two are expected
                    // together.
                    string callState = parameters["callstate"];
                    // An explicit busy flag wins; otherwise the line counts as busy only when its
                    // state parses to BUSY.
                    bool busy = parameters.ContainsKey("busy")
                        ? parameters["busy"].Trim().ToUpper() == "TRUE"
                        : (VxStudioLineStateChangedEventArgs.VxLineState)Enum.Parse(typeof(VxStudioLineStateChangedEventArgs.VxLineState), lineState) ==
                          VxStudioLineStateChangedEventArgs.VxLineState.BUSY;
                    string ownerIp = parameters.ContainsKey("owner_ip") ? parameters["owner_ip"] : "";
                    RaiseOnLineStateChanged(new VxStudioLineStateChangedEventArgs(index,
                        (VxStudioLineStateChangedEventArgs.VxLineState)Enum.Parse(typeof(VxStudioLineStateChangedEventArgs.VxLineState), lineState),
                        (VxStudioLineStateChangedEventArgs.VxCallState)Enum.Parse(typeof(VxStudioLineStateChangedEventArgs.VxCallState), callState),
                        hybrid, phoneNumber, direction, receptionPort, cause, busy, ownerIp, callerId));
                }
                //NXD behaviour - we should try to raise phone number changed for all end points
                else if (!String.IsNullOrEmpty(phoneNumber))
                {
                    Log.WriteVerbose("Raising new OnLinePhoneNumberChanged for hx6 analog lines. Data command is: "+data);
                    RaiseOnLinePhoneNumberChanged(index, direction, phoneNumber, callerId);
                }
                // m_Comment keeps only the last comment received for any line, not one per line.
                if (parameters.ContainsKey("comment"))
                {
                    m_Comment = parameters["comment"];
                    EventHandler<VxStudioLineCommentChangedEventArgs> commentChanged = OnCommentChangedEvent;
                    if (commentChanged != null)
                    {
                        commentChanged(this, new VxStudioLineCommentChangedEventArgs(index, m_Comment));
                    }
                }
            }
            // The base handler runs last, after the studio fields are updated, so its listeners
            // see current values.
            base.RaiseOnDataReceived(data);
        }

        /// <summary>
        /// Returns the remote bit from the parameter list.  Ware of multiple studio addressing from REC6/NXD
        /// </summary>
        /// <param name="parameterList"></param>
        /// <returns></returns>
        private string GetRemote(Dictionary<string, string> parameterList)
        {
            string phoneNumber = parameterList.ContainsKey("remote") ? parameterList["remote"] : "";
            //Massage the phone number in REC6/NXD as it can appear differently
            if (ServerCapsContainsI && !string.IsNullOrEmpty(phoneNumber) && phoneNumber.Contains("@") && phoneNumber.Contains(":"))
            {
                phoneNumber = phoneNumber.Split('@')[0];
                phoneNumber = phoneNumber.Split(':')[1];
            }
            return phoneNumber;
        }

        /// <summary>
        /// Selecting before the base raise means listeners see the studio already selected when
        /// they are told the connection is up.
        /// </summary>
        protected override void RaiseOnConnectionStateChanged(bool isConnected)
        {
            if (isConnected)
            {
                SelectStudio(m_StudioID);
            }
            base.RaiseOnConnectionStateChanged(isConnected);
        }

        /// <summary>
        /// Gets a list of studio hybrids
        /// </summary>
        /// <returns></returns>
        public List<string> GetHybridList()
        {
            string command = SendMessageWaitResponse("get studio hybrid_list", "indi studio ", "ack studio ", SendTimeout);
            Dictionary<string, string> parameterList = GetParameters(command);
            // Throws KeyNotFoundException if the reply has no hybrid_list key.
            return SplitList(parameterList["hybrid_list"]);
        }

        /// <summary>
        /// Gets the studio address book and converts it to an array of AddressBookEntries
        /// </summary>
        /// <returns></returns>
        public List<AddressBookEntry> GetAddressBookList()
        {
            List<AddressBookEntry> addressBook = new List<AddressBookEntry>();
            if (m_ConnectedToSelectedStudio)
            {
                string bookCommand = SendMessageWaitResponse("get studio.book list", "indi studio.book range=[1,", "ack studio ", SendTimeout);
                if (bookCommand.Contains("list="))
                {
                    // Takes everything after "list=["; if the reply has "list=" but not "list=[",
                    // IndexOf gives -1 and the substring starts near the beginning instead.
                    string bookList = bookCommand.Substring(bookCommand.IndexOf("list=[") + "list=[".Length);
                    List<string> splitBooks = SplitList(bookList);
                    foreach (string book in splitBooks)
                    {
                        string[] bookParams = book.Split(',');
                        // Fields are split on commas without regard to quotes, so a name with a
                        // comma shifts the number into the wrong field.
                        AddressBookEntry entry = new AddressBookEntry(Convert.ToInt32(bookParams[0]), bookParams[1].Replace("\"", string.Empty), bookParams[2].Replace("\"", string.Empty));
                        addressBook.Add(entry);
                        // One extra request goes out per entry to read its type, so loading costs
                        // one round trip per address book entry plus one.
                        string typeCommand = SendMessageWaitResponse("get studio.book#" + entry.Id + " type", "indi studio.book#" + entry.Id + " type=", "ack studio ", SendTimeout);
                        // Enum.Parse is given the whole reply text, so the reply is expected to be
                        // just the type name.
                        entry.Level = (AddressBookEntryType)Enum.Parse(typeof(AddressBookEntryType), typeCommand);
                    }
                }
            }
            return addressBook;
        }

        /// <summary>
        /// Adds a new address book entry
        /// </summary>
        /// <param name="newEntry"></param>
        public void AddAddressBookEntry(AddressBookEntry newEntry)
        {
            if (m_ConnectedToSelectedStudio)
            {
                DoCheckedCommand(string.Format("add studio.book type={0}, name=\"{1}\", number=\"{2}\"", newEntry.Level.ToString().ToUpper(), SanitizeValue(newEntry.Name), SanitizeValue(newEntry.Number)));    
            }
        }

        /// <summary>
        /// Updates an existing address book entry
        /// </summary>
        /// <param name="updateEntry"></param>
        public void UpdateAddressBookEntry(AddressBookEntry updateEntry)
        {
            if (m_ConnectedToSelectedStudio)
            {
                DoCheckedCommand(string.Format("set studio.book#{0} type={1}, name=\"{2}\", number=\"{3}\"", updateEntry.Id, updateEntry.Level.ToString().ToUpper(), SanitizeValue(updateEntry.Name), SanitizeValue(updateEntry.Number)));
            }
        }

        /// <summary>
        /// Deletes an existing address book entry
        /// </summary>
        /// <param name="id"></param>
        public void DeleteAddressBookEntry(int id)
        {
            if (m_ConnectedToSelectedStudio)
            {
                DoCheckedCommand(string.Format("del studio.book#{0}", id.ToString()));
            }
        }

        /// <summary>
        /// Sends a chat message to the VX studio that it came from
        /// </summary>
        /// <param name="username"></param>
        /// <param name="message"></param>
        public void SendChatMessage(string username, string message)
        {
            string command = string.Format("im studio message =\"{0}\", from=\"{1}\"", SanitizeValue(message), SanitizeValue(username));
            SendMessage(command);
        }

        /// <summary>
        /// Keeps a value from breaking out of its quoted parameter or the command line
        /// </summary>
        private static string SanitizeValue(string value)
        {
            // Null and empty values are returned as they are; String.Format then writes nothing
            // between the quotes.
            if (string.IsNullOrEmpty(value))
            {
                return value;
            }
            return value.Replace('"', '\'').Replace("\r", string.Empty).Replace("\n", string.Empty);
        }

        /// <summary>
        /// we need to wait for the stack to process such commands, so new commands don't stack
        /// if the timeout is <see cref="TimeSpan.Zero"/>, no wait will be performed
        /// </summary>
        /// <param name="message">message to be sent</param>
        /// <param name="successPrefix">the prefix of the success marker</param>
        /// <param name="failurePrefix">the prefix of the failure marker</param>
        private void DoCheckedCommand(string message, string successPrefix = "", string failurePrefix = "")
        {
            // With a non-zero timeout the command blocks until a reply, so address book commands
            // do not pile up on the device.
            if (SendTimeout != TimeSpan.Zero)
            {
                SendMessageWaitResponse(message, successPrefix, failurePrefix, SendTimeout);
            }
            else
            {
                SendMessage(message);
            }
        }



        /// <summary>
        /// Selects the studio to be controlled
        /// </summary>
        /// <param name="ID"></param>
        public void SelectStudio(int ID)
        {
            // Guards against sending a second select when both Connect and
            // RaiseOnConnectionStateChanged call this for the same connection.
            if (!m_ConnectedToSelectedStudio)
            {
                // The flag is set after this call returns; if the call throws, the flag stays
                // false and a later call retries the select.
                SendMessageWaitResponse("select studio id = " + ID, "event studio", "ack studio", TimeSpan.FromSeconds(3)); //Subscribe to this studio 
                m_ConnectedToSelectedStudio = true;
            }
        }

        /// <summary>
        /// Sets the current show
        /// </summary>
        /// <param name="ID"></param>
        public void SetShow(int ID)
        {
            string command = string.Format("select_show studio id = {0}", ID);
            SendMessage(command);
        }

        /// <summary>
        /// Gets a list of studio lines for the currently selected show
        /// </summary>
        /// <returns></returns>
        public List<String> GetShowLines()
        {
            string command = SendMessageWaitResponse("get studio line_list", "indi studio ", "ack studio ", SendTimeout);
            Dictionary<string, string> parameterList = GetParameters(command);
            return SplitList(parameterList["line_list"]);
        }

        /// <summary>
        /// Gets a list of all available shows
        /// </summary>
        /// <returns></returns>
        public Dictionary<int, string> GetShows()
        {
            var retVal = new Dictionary<int, string>();
            string command = SendMessageWaitResponse("get studio show_list", "indi studio ", "ack studio ", SendTimeout);
            Dictionary<string, string> parameterList = GetParameters(command);
            List<string> list = SplitList(parameterList["show_list"]);
            foreach (string show in list)
            {
                List<string> value = SplitList(show);
                // Each show entry is split again into id and name; a duplicate id throws from
                // Dictionary.Add.
                retVal.Add(int.Parse(value[0].Trim()), value[1].Trim());
            }
            return retVal;
        }


        #endregion
        #region equality support
        public static bool operator ==(VxStudio studio1, VxStudio studio2)
        {
            if (ReferenceEquals(studio1, studio2))
            {
                return true;
            }
            if ((object)studio1 == null || (object)studio2 == null)
            {
                return false;
            }
            // Two instances are equal when they control the same studio id on the same address,
            // whatever their description.
            return (studio1.StudioID == studio2.StudioID) && (Equals(studio1.Address, studio2.Address));
        }

        public static bool operator !=(VxStudio studio1, VxStudio studio2)
        {
            return !(studio1 == studio2);
        }

        public override bool Equals(object obj)
        {
            VxStudio other = obj as VxStudio;
            if (other == null)
            {
                return false;
            }
            return other == this;
        }

        public override int GetHashCode()
        {
            // Only the studio id is hashed; this agrees with equality because equal studios share
            // an id.
            return m_StudioID;
        }
        #endregion
    }
}
