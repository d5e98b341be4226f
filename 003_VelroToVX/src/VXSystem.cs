/*
 * Talks to the system-level control channel to list, read, create and delete studio and show
 * configurations as text commands. Each call sends one command through SendMessageWaitResponse
 * with a three-second wait, then picks fields out of the reply. The list calls parse nested
 * bracketed lists with GetParameters and SplitList. GetAllStudios and GetAllShows first get the
 * ids from the list calls, query each one, and slice fields out by the text between one field name
 * and the next. Create and delete calls return the command text they sent.
 */
using System;
using System.Collections.Generic;
using System.Linq;
using System.Net;
using System.Text;
using System.Text.RegularExpressions;

namespace VelroTo.VX
{
    public class VxSystem : VxTcpClientImmediateConnect
    {
        /// <summary>
        /// PerformAutoPing is switched off for this connection, so only the explicit requests below
        /// go over it.
        /// </summary>
        public VxSystem(IPAddress address, string userName, string password) : base(address, userName, password)
        {
            PerformAutoPing = false;
        }

        /// <summary>
        /// Maps the first field of each studio row to its second; Dictionary.Add throws if the
        /// reply repeats a key, and a reply without studio_list throws KeyNotFoundException.
        /// </summary>
        public Dictionary<string, string> GetStudioList()
        {
            Dictionary<string, string> result = new Dictionary<string, string>();
            string response = this.SendMessageWaitResponse("get cc studio_list", "indi cc ", "ack cc ", TimeSpan.FromSeconds(3));
            if (response.StartsWith("indi cc"))
            {
                // Strips the reply prefix so GetParameters sees only the name=value pairs.
                response = response.Replace("indi cc", string.Empty).Trim();
            }
            Dictionary<string, string> paramDictionary = GetParameters(response);

            string sList = paramDictionary["studio_list"];
            List<string> studioList = SplitList(sList);

            foreach (string sRow in studioList)
            {
                List<string> lstRow = SplitList(sRow);
                result.Add(lstRow[0].Trim(), lstRow[1].Trim());
            }

            return result;
        }

        public Dictionary<string, string> GetShowList()
        {
            Dictionary<string, string> result = new Dictionary<string, string>();
            string response = this.SendMessageWaitResponse("get cc show_list", "indi cc ", "ack cc ", TimeSpan.FromSeconds(3));
            if (response.StartsWith("indi cc"))
            {
                response = response.Replace("indi cc", string.Empty).Trim();
            }
            Dictionary<string, string> paramDictionary = GetParameters(response);

            string sList = paramDictionary["show_list"];
            List<string> showList = SplitList(sList);

            foreach (string sRow in showList)
            {
                List<string> lstRow = SplitList(sRow);
                // Takes the last two fields of each row as key and value, so rows with extra
                // leading fields still map the same way.
                result.Add(lstRow[lstRow.Count - 2].Trim(), lstRow[lstRow.Count - 1].Trim());
            }

            return result;
        }

        public Dictionary<string, string> GetStudioShows()
        {
            Dictionary<string, string> result = new Dictionary<string, string>();
            // Unlike GetShowList, this asks the studio-scope show_list and accepts any reply
            // beginning with "indi ".
            string response = this.SendMessageWaitResponse("get studio show_list", "indi ", "ack cc ", TimeSpan.FromSeconds(3));
            if (response.StartsWith("indi"))
            {
                response = response.Replace("indi", string.Empty).Trim();
            }
            Dictionary<string, string> paramDictionary = GetParameters(response);

            string sList = paramDictionary["show_list"];
            List<string> showList = SplitList(sList);

            foreach (string sRow in showList)
            {
                List<string> lstRow = SplitList(sRow);
                result.Add(lstRow[lstRow.Count - 2].Trim(), lstRow[lstRow.Count - 1].Trim());
            }

            return result;
        }

        public string CreateStudio(VxConfigStudio vxs)
        {
            StringBuilder sb = new StringBuilder();
            // Fields 0 to 9 are filled in order by the Format call below; the hybrid, AEC and GPIO
            // lists come pre-formatted from the studio object and are wrapped in brackets here.
            sb.Append("set config.studio#{0} name=\"{1}\", show_id={2}, num_hyb_fixed={3}, num_hybrids={4}, auto_answer_fixed={5},");
            sb.Append("hybrid_list=[{6}], phold={7}, aec=[{8}], gpio=[{9}] ");
            string baseCmd = sb.ToString();
            string cmd = string.Format(baseCmd, vxs.StudioId.ToString(), vxs.StudioName, vxs.CurrentShowId.ToString(), vxs.FixedHybrids.Count.ToString(), vxs.SelectableHybrids.Count.ToString(),
                                        vxs.AutoAnswerFixedLines.ToString(), vxs.GetHybridsListLWCPParams(), vxs.ProgramOnHoldLwChannel.ToString(), vxs.GetAECLWCPParams(), vxs.GetGPIOLWCPParams());

            // The reply is not checked, so the returned command text is the same whether the
            // device answered OK or ERR.
            this.SendMessageWaitResponse(cmd, "ack config $status=OK", "ack config $status=ERR", TimeSpan.FromSeconds(3));

            return cmd;
        }

        /// <summary>
        /// Builds, for example, "del config.studio#4" for id 4 and returns that text.
        /// </summary>
        public string DeleteStudio(int id)
        {
            string sCmd = string.Format("del config.studio#{0}", id);

            this.SendMessageWaitResponse(sCmd, "ack config $status=OK", "ack config $status=ERR", TimeSpan.FromSeconds(3));

            return sCmd;
        }

        public string CreateShow(VxConfigShow vxShow)
        {
            StringBuilder sb = new StringBuilder();
            sb.Append("set config.show#{0} name=\"{1}\", lines=[{2}]");
            string cmd = string.Format(sb.ToString(), vxShow.Id.ToString(), vxShow.Name, vxShow.GetShowLineListLWCPParams());

            this.SendMessageWaitResponse(cmd, "ack config $status=OK", "ack config $status=ERR", TimeSpan.FromSeconds(3));

            return cmd;
        }

        public string DeleteShow(int id)
        {
            string sCmd = string.Format("del config.show#{0}", id);

            this.SendMessageWaitResponse(sCmd, "ack config $status=OK", "ack config $status=ERR", TimeSpan.FromSeconds(3));

            return sCmd;
        }


        public string GetServerVersion()
        {
            // Quotes and equals signs are removed from the reply text before it is returned.
            string sVersion = SendMessageWaitResponse("get cc server_version", "indi cc server_version", "ack cc $status=ERR", TimeSpan.FromSeconds(3));

            return sVersion.Replace("\"", string.Empty).Replace("=", string.Empty);
        }

        public List<VxConfigStudio> GetAllStudios()
        {
            List<VxConfigStudio> result = new List<VxConfigStudio>();
            foreach (string iId in GetStudioList().Keys)
            {
                // Fields are asked for in a fixed order because GetParam below finds each value by
                // the name that follows it in the reply.
                string cmd = string.Format("get config.studio#{0} id, name, show_id, num_hyb_fixed, num_hybrids, auto_answer_fixed, hybrid_list, phold, aec, gpio", iId);
                string sResp = SendMessageWaitResponse(cmd, string.Format("indi config.studio#{0}", iId), "ack config ", TimeSpan.FromSeconds(3));
                VxConfigStudio vxs = new VxConfigStudio();
                vxs.StudioId = Convert.ToInt32(GetParam("id=", "name=", sResp));
                vxs.StudioName = GetParam("name=", "show_id=", sResp);
                vxs.CurrentShowId = Convert.ToInt32(GetParam("show_id=", "num_hyb_fixed=", sResp));
                // Any text other than the exact name ENABLED is read as DISABLED.
                vxs.AutoAnswerFixedLines = GetParam("auto_answer_fixed=", "hybrid_list=", sResp) == VxGeneralState.ENABLED.ToString() ? VxGeneralState.ENABLED : VxGeneralState.DISABLED;
                vxs.ProgramOnHoldLwChannel = Convert.ToInt32(GetParam("phold=", "aec=", sResp));

                // An empty list arrives as "[]"; otherwise splitting on "]," yields one string per
                // inner list, each holding four comma-separated fields after the brackets are
                // stripped.
                string hls = GetParam("hybrid_list=", "phold=", sResp);
                if (hls != "[]")
                {
                    string[] hlsArray = Regex.Split(hls, "],");
                    foreach (string hlsItem in hlsArray)
                    {
                        string[] hybridFields = hlsItem.Replace("[", string.Empty).Replace("]", string.Empty).Split(',');
                        VxStudioHybrid vxsh = new VxStudioHybrid(Convert.ToInt32(hybridFields[0]), Convert.ToInt32(hybridFields[1]), hybridFields[2], (VxHybridState)Enum.Parse(typeof(VxHybridState), hybridFields[3]));

                        // A hybrid whose third field contains ":Fixed" counts as fixed, all others
                        // as selectable; each dictionary is created on first use and keyed 1, 2, 3
                        // in reply order.
                        if (hybridFields[2].Contains(":Fixed"))
                        {
                            if (vxs.FixedHybrids == null)
                            {
                                vxs.FixedHybrids = new SerializableDictionary<int, VxStudioHybrid>();
                            }
                            vxs.FixedHybrids.Add(vxs.FixedHybrids.Count + 1, vxsh);
                        }
                        else
                        {
                            if (vxs.SelectableHybrids == null)
                            {
                                vxs.SelectableHybrids = new SerializableDictionary<int, VxStudioHybrid>();
                            }
                            vxs.SelectableHybrids.Add(vxs.SelectableHybrids.Count + 1, vxsh);
                        }
                    }
                }

                // Only the first element of the AEC list is kept.
                string aec = GetParam("aec=", "gpio=", sResp);
                string[] aec2 = aec.Replace("[", string.Empty).Replace("]", string.Empty).Split(',');
                vxs.EnableAEC = (VxGeneralState)Enum.Parse(typeof(VxGeneralState), aec2[0]);

                // Takes everything after "gpio="; channels are split on "]]," and each one must
                // give at least 11 comma fields once quotes and brackets are gone.
                string gpio = Regex.Split(sResp, "gpio=")[1];
                string[] gpioarr = Regex.Split(gpio, "]],");
                // A malformed channel ends GPIO parsing silently, keeping the channels already
                // added, while hybrid and AEC errors above throw out of the method.
                try
                {
                    foreach (string item in gpioarr)
                    {
                        if (vxs.GPIOChannels == null)
                        {
                            vxs.GPIOChannels = new SerializableDictionary<int, VxGPIOChannel>();
                        }
                        string[] gpioItemarr = Regex.Split(item.Replace("\"", string.Empty).Replace("[", string.Empty).Replace("]", string.Empty), ",");
                        VxGPIOChannel vgpioItem = new VxGPIOChannel(vxs.GPIOChannels.Count + 1, gpioItemarr[0], gpioItemarr[1], gpioItemarr[2], gpioItemarr[3], gpioItemarr[4], gpioItemarr[5], gpioItemarr[6], gpioItemarr[7], gpioItemarr[8],
                            gpioItemarr[9], gpioItemarr[10]);
                        vxs.GPIOChannels.Add(vgpioItem.InternalId, vgpioItem);
                    }
                }
                catch { }
                // Split always returns at least one element, so the first loop pass creates the
                // dictionary before anything can fail, and this count sees a dictionary.
                vxs.GPIOChannelCount = vxs.GPIOChannels.Count;

                result.Add(vxs);
            }

            return result;
        }

        public List<VxConfigShow> GetAllShows()
        {
            List<VxConfigShow> result = new List<VxConfigShow>();
            foreach (string iShowId in GetShowList().Keys)
            {
                string cmd = string.Format("get config.show#{0} id, name, lines", iShowId);
                string sResp = SendMessageWaitResponse(cmd, string.Format("indi config.show#{0}", iShowId), "ack config ", TimeSpan.FromSeconds(3));

                VxConfigShow vxsh = new VxConfigShow();
                vxsh.Id = Convert.ToInt32(GetParam("id=", "name=", sResp));
                vxsh.Name = GetParam("name=", "lines=", sResp);

                // Show lines are numbered from 1 in reply order and that number is both the line's
                // own id and its dictionary key.
                int lineCount = 1;
                try
                {
                    // lines is the last requested field, so its value is simply the rest of the
                    // reply.
                    string ln = sResp.Substring(sResp.IndexOf("lines=")).Replace("lines=", string.Empty);
                    if (ln != "[]")
                    {
                        string[] lineArray = Regex.Split(ln, "],");
                        foreach (string str in lineArray)
                        {
                            string[] lineFields = str.Replace("[", string.Empty).Replace("]", string.Empty).Split(',');
                            // Each line needs six fields: three strings, an integer, a general
                            // state and another integer.
                            VxShowLine vxShLn = new VxShowLine(lineCount, lineFields[0], lineFields[1], lineFields[2], Convert.ToInt32(lineFields[3]), (VxGeneralState)Enum.Parse(typeof(VxGeneralState), lineFields[4]), Convert.ToInt32(lineFields[5]));
                            vxsh.ShowLines.Add(lineCount, vxShLn);
                            lineCount++;
                        }
                    }
                }
                catch (Exception)
                { //catch array index out of bounds exception
                }

                result.Add(vxsh);
            }

            return result;
        }
        /// <summary>
        /// Returns the text between param and nextParam; for "id=3, name=..." with "id=" and
        /// "name=", it cuts at "name=" to get "id=3, ", drops the name and quotes, trims to "3,"
        /// and removes the last character to give "3".
        /// </summary>
        private string GetParam(string param, string nextParam, string wholeS)
        {
            string res = wholeS.Substring(wholeS.IndexOf(param));
            // Replace removes every copy of the tail from nextParam onward, which here is the
            // whole rest of the string.
            res = res.Replace(res.Substring(res.IndexOf(nextParam)), String.Empty);

            res = res.Replace(param, string.Empty).Replace("\"", string.Empty).Trim();
            // Removes the comma that separates this value from the next field; it assumes the
            // trimmed value ends with that comma.
            res = res.Substring(0, res.Length - 1);
            return res;
        }

        /// <summary>
        /// Fixed label that tells this system client apart from studio clients in text output.
        /// </summary>
        public override string ToString()
        {
            return "VxTcpClient (System)";
        }
    }


}
