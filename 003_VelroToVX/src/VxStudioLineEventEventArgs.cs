/*
 * Carries the whole studio line list as state entries in one event; VxStudio builds it when a
 * studio event has a line_list, skipping entries with fewer than nine fields.
 */
using System;
using System.Collections.Generic;

namespace VelroTo.VX
{
    public class VxStudioLineEventEventArgs : EventArgs
    {
        private List<VxStudioLineStateChangedEventArgs> m_LineList;
        public VxStudioLineEventEventArgs(List<VxStudioLineStateChangedEventArgs> lineList)
        {
            LineList = lineList;
        }

        public List<VxStudioLineStateChangedEventArgs> LineList
        {
            get
            {
                return m_LineList;
            }
            private set
            {
                m_LineList = value;
            }
        }
    }
}
