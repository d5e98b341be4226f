/*
 * Holds the line number, direction, phone number and caller ID of a line update that carried a
 * remote number but no state; all values are set once in the constructor and are read-only
 * afterwards.
 */
using System;

namespace VelroTo.VX
{
    public class VxStudioLinePhoneNumberChangedEventArgs : EventArgs
    {
        private string m_PhoneNumber;
        private string m_CallerID;
        private int m_LineNumber;
        private string m_Direction;

        /// <summary>
        /// When raised from VxStudio's line updates, direction is null if no direction parameter
        /// was sent, and callerID is empty rather than null.
        /// </summary>
        public VxStudioLinePhoneNumberChangedEventArgs(int lineNumber, string direction, string phoneNumber, string callerID)
        {
            LineNumber = lineNumber;
            PhoneNumber = phoneNumber;
            CallerID = callerID;
            Direction = direction;
        }

        /// <summary>
        /// the phone number related to said line
        /// </summary>
        public string PhoneNumber
        {
            get
            {
                return m_PhoneNumber;
            }
            private set
            {
                m_PhoneNumber = value;
            }
        }

        /// <summary>
        /// The caller id
        /// </summary>
        public string CallerID
        {
            get
            {
                return m_CallerID;
            }
            private set
            {
                m_CallerID = value;
            }
        }
        
        /// <summary>
        /// Parsed from the digits after "studio.line#" in the event text, not a position in the
        /// line list.
        /// </summary>
        public int LineNumber
        {
            get
            {
                return m_LineNumber;
            }
            private set
            {
                m_LineNumber = value;
            }
        }

        public string Direction
        {
            get
            {
                return m_Direction;
            }
            private set
            {
                m_Direction = value;
            }
        }
    }
}
