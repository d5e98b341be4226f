/*
 * Polls a studio's show lines and turns each one into a line-state event. RefreshLineStates reads
 * the list from GetShowLines, splits each entry with SplitList, and calls RaiseOnLineStateChanged
 * for every entry whose states parse. The event's line number is the entry's 1-based position in
 * the list, so empty or information-less entries still use up a number. Failures are swallowed,
 * either for one entry or for the whole refresh.
 */
using System;
using System.Collections.Generic;
using System.Net;
using System.Xml.Serialization;

namespace VelroTo.VX
{
    public class VxStudioMaster : VxStudio
    {
        /// <summary>
        /// Passes the fixed studio name "Master" and a three-second span to the base, and keeps
        /// both GUIDs only as read-only properties.
        /// </summary>
        public VxStudioMaster(IPAddress address, string userName, string password, int studioID, Guid studioGuid, Guid deviceLayoutGuid)
            : base(address, userName, password, studioID, "Master", TimeSpan.FromSeconds(3))
        {
            StudioGuid = studioGuid;
            DeviceLayoutGuid = deviceLayoutGuid;
        }

        public Guid StudioGuid { get; private set; }
        public Guid DeviceLayoutGuid { get; private set; }

        public void RefreshLineStates()
        {
            try
            {
                List<string> lstLinesStates = GetShowLines();

                int i = 1;
                foreach (string sLine in lstLinesStates)
                {
                    if (!String.IsNullOrEmpty(sLine))
                    {
                        List<string> lstLine = SplitList(sLine);
                        if (lstLine.Count == 1)
                        {
                            i++;
                            continue; //no info for this line.
                        }

                        // Fields read are 0 (line state), 1 (call state), 4 (remote) and 5
                        // (hybrid); fields 2 and 3 are ignored.
                        int iHybrid = lstLine[5] == null ? 0 : int.Parse(lstLine[5].Trim());
                        string sCallerId = "";
                        try
                        {
                            // Enum.Parse here is case-sensitive, so the device text must match a
                            // member or alias name exactly; an unknown name throws and only this
                            // entry is skipped.
                            RaiseOnLineStateChanged(new VxStudioLineStateChangedEventArgs(i, (VxStudioLineStateChangedEventArgs.VxLineState)Enum.Parse(typeof(VxStudioLineStateChangedEventArgs.VxLineState), lstLine[0].Trim()),
                                                                                     (VxStudioLineStateChangedEventArgs.VxCallState)Enum.Parse(typeof(VxStudioLineStateChangedEventArgs.VxCallState), lstLine[1].Trim()),
                                                                                     iHybrid, lstLine[4].Trim(),
                                                                                     string.Empty, 0, 0, IsBusy, sCallerId));
                        }
                        catch (Exception)
                        {
                            //ignore
                        }
                    }

                    i++;
                }
            }
            catch (Exception)
            {
            }
        }
    }

}
