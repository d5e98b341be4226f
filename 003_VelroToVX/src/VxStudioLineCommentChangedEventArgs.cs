using System;

namespace VelroTo.VX
{
    /// <summary>
    /// contains information about the changed comment of a studio line
    /// </summary>
    public class VxStudioLineCommentChangedEventArgs : EventArgs
    {
        /// <summary>
        /// The line number that this comment is going to be attached too.
        /// </summary>
        private int m_LineNumber;
        /// <summary>
        /// Stored exactly as received, with no trimming or quote handling.
        /// </summary>
        private string m_Comment;

        /// <summary>
        /// Initializes a new instance of <see cref="VxStudioLineCommentChangedEventArgs"/>
        /// represents the event where the comment of a studio line is changed, provides information about the studio and the line that has been changed
        /// </summary>
        /// <param name="lineNumber">the line number of the line that is going to be changed</param>
        /// <param name="comment">here goes the new comment</param>
        public VxStudioLineCommentChangedEventArgs(int lineNumber, string comment)
        {
            // Set once here; the private setters keep handler code from changing the values.
            LineNumber = lineNumber;
            Comment = comment;
        }

        /// <summary>
        /// the line number that corresponds to this comment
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
        
        /// <summary>
        /// the new comment of a studio line
        /// </summary>
        public string Comment
        {
            get
            {
                return m_Comment;
            }
           private set
            {
                m_Comment = value;
            }
        }
    }
}
