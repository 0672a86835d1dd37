/*
 * Turns an XML license-status report into two flat tables: one row per licensed feature with its
 * used and total counts, and one row per user holding that feature, each tagged with the server
 * host. GetData first has XMLFileErrorCorection write a repaired copy of the report beside it with
 * a .tmp suffix. It loads that copy as XML, fills FeatureCollection and UserCollection objects
 * from element attributes, then copies them into the tables shaped by GetDataTableForOutPut1 and
 * GetDataTableForOutPut2. Once the copy's path has come back, GetData's finally block deletes it
 * whether parsing succeeds or not, and the report itself is only read.
 */
namespace LM_X_DLL
{
    using System;
    using System.Collections.Generic;
    using System.Data;
    using System.IO;
    using System.Linq;
    using System.Text;
    using System.Xml;

    /// <summary>
    /// The class keeps no fields, so each GetData call builds its own objects and tables and one
    /// instance can serve several reports.
    /// </summary>
    public class ClsLM_X
    {
        //Method for Getting the complete Dataset for Output-1 and Output-2
        #region

        /// <summary>
        /// Method to get the dataset
        /// </summary>
        public DataSet GetData(string FilePath)
        {
            // ReportPath keeps the caller's path so the finally block can tell whether FilePath
            // was replaced by the temporary copy.
            string ReportPath = FilePath;
            try
            {
                FeatureCollection featurecollection = new FeatureCollection();
                UserCollection usercollection = new UserCollection();
                List<FeatureCollection> featurelist = new List<FeatureCollection>();
                DataSet dsresult = new DataSet();
                DataTable featureTable = null;
                DataTable userTable = null;
                string ServerName = string.Empty;

                // A blank or whitespace-only path skips parsing: both tables stay null, none are
                // added, and the caller gets a DataSet with no tables. A null path throws at Trim.
                if (!FilePath.Trim().Equals(string.Empty))
                {
                    // From here FilePath names the repaired .tmp copy, and that copy is what gets
                    // loaded.
                    FilePath = XMLFileErrorCorection(FilePath);

                    XmlDocument doc = new XmlDocument();
                    featureTable = GetDataTableForOutPut1();
                    userTable = GetDataTableForOutPut2();
                    doc.Load(FilePath);
                    // The XPath takes the LM-X root and then any LICENSE_PATH below it. Only the
                    // first match supplies the HOST used as the Server value, while features are
                    // collected from every LICENSE_PATH.
                    XmlNode LicensePathNode = doc.SelectSingleNode("LM-X//LICENSE_PATH");

                    if (LicensePathNode != null)
                    {
                        ServerName = LicensePathNode.Attributes["HOST"].Value;
                    }

                    // Each FEATURE element yields one FeatureCollection. A missing NAME,
                    // USED_LICENSES or TOTAL_LICENSES attribute leaves that property null rather
                    // than failing.
                    foreach (XmlNode nodeLm in doc.SelectNodes("LM-X//LICENSE_PATH//FEATURE"))
                    {
                        featurecollection = new FeatureCollection();

                        if (nodeLm.Attributes != null)
                        {
                            if (nodeLm.Attributes["NAME"] != null)
                            {
                                featurecollection.FeatureName = nodeLm.Attributes["NAME"].Value;
                            }

                            if (nodeLm.Attributes["USED_LICENSES"] != null)
                            {
                                featurecollection.UsedLic = nodeLm.Attributes["USED_LICENSES"].Value;
                            }

                            if (nodeLm.Attributes["TOTAL_LICENSES"] != null)
                            {
                                featurecollection.TotalLic = nodeLm.Attributes["TOTAL_LICENSES"].Value;
                            }

                            XmlNodeList nodeList = nodeLm.ChildNodes;

                            // Only the first child is checked: when it is USED, the loop reads the
                            // USED element's children as users instead of the FEATURE's own
                            // children.
                            if (nodeList != null && nodeList.Count > 0 && nodeList.Item(0).Name == "USED")
                            {
                                nodeList = nodeList.Item(0).ChildNodes;
                            }

                            if (nodeList != null && nodeList.Count > 0)
                            {
                                // The list is created as soon as any child node exists, so a
                                // feature can end up with an empty list. A feature with no
                                // children keeps UserInfo null, which the row-building loop
                                // checks.
                                featurecollection.UserInfo = new List<UserCollection>();

                                foreach (XmlNode userNode in nodeList)
                                {
                                    usercollection = new UserCollection();

                                    // Text and comment nodes have null Attributes and are skipped,
                                    // while any element child becomes a user, with absent
                                    // attributes left null.
                                    if (userNode.Attributes != null)
                                    {
                                        if (userNode.Attributes["NAME"] != null)
                                        {
                                            usercollection.UserName = userNode.Attributes["NAME"].Value;
                                        }

                                        if (userNode.Attributes["HOST"] != null)
                                        {
                                            usercollection.UserHost = userNode.Attributes["HOST"].Value;
                                        }

                                        if (userNode.Attributes["IP"] != null)
                                        {
                                            usercollection.UserIP = userNode.Attributes["IP"].Value;
                                        }

                                        if (userNode.Attributes["USED_LICENSES"] != null)
                                        {
                                            usercollection.UsedLic = userNode.Attributes["USED_LICENSES"].Value;
                                        }

                                        if (userNode.Attributes["LOGIN_TIME"] != null)
                                        {
                                            usercollection.LoginTime = userNode.Attributes["LOGIN_TIME"].Value;
                                        }

                                        if (userNode.Attributes["CHECKOUT_TIME"] != null)
                                        {
                                            usercollection.CheckOutTime = userNode.Attributes["CHECKOUT_TIME"].Value;
                                        }

                                        if (userNode.Attributes["BORROW_EXPIRE_TIME"] != null)
                                        {
                                            usercollection.BorrowExpireTime = userNode.Attributes["BORROW_EXPIRE_TIME"].Value;
                                        }

                                        featurecollection.UserInfo.Add(usercollection);
                                    }
                                }
                            }

                            featurelist.Add(featurecollection);
                        }
                    }
                }

                if (featurelist != null)
                {
                    foreach (FeatureCollection feature in featurelist)
                    {
                        // Rows are filled by position, so dr[0] to dr[3] must stay in step with
                        // the column order in GetDataTableForOutPut1, and dr1[0] to dr1[8] with
                        // GetDataTableForOutPut2.
                        DataRow dr = featureTable.NewRow();
                        // Every row repeats the same server name, which stays empty when no
                        // LICENSE_PATH node exists.
                        dr[0] = ServerName;
                        dr[1] = feature.FeatureName;
                        dr[2] = feature.UsedLic;
                        dr[3] = feature.TotalLic;
                        featureTable.Rows.Add(dr);

                        if (feature.UserInfo != null)
                        {
                            // Each user produces one row carrying its feature's name, so a user
                            // row can be matched back to its feature row through the Server and
                            // Feature columns.
                            foreach (UserCollection user in feature.UserInfo)
                            {
                                DataRow dr1 = userTable.NewRow();
                                dr1[0] = ServerName;
                                dr1[1] = feature.FeatureName;
                                dr1[2] = user.UserName;
                                dr1[3] = user.UserHost;
                                dr1[4] = user.UserIP;
                                dr1[5] = user.UsedLic;
                                dr1[6] = user.LoginTime;
                                dr1[7] = user.CheckOutTime;
                                dr1[8] = user.BorrowExpireTime;
                                userTable.Rows.Add(dr1);
                            }
                        }
                    }
                }

                if (featureTable != null)
                {
                    // The feature table is added first and the user table second, so Tables[0]
                    // holds per-feature output and Tables[1] per-user output.
                    dsresult.Tables.Add(featureTable);
                }

                if (userTable != null)
                {
                    dsresult.Tables.Add(userTable);
                }

                return dsresult;
            }
            catch (System.ArgumentOutOfRangeException sargoex)
            {
                throw sargoex;
            }
            catch (System.IO.IOException sioex)
            {
                throw sioex;
            }
            catch (System.Exception sgeneralex)
            {
                throw sgeneralex;
            }
            finally
            {
                // After the correction step, FilePath holds the temporary copy's path, so this
                // removes the repaired copy rather than the report that was passed in. A blank
                // path, or a correction step that failed, leaves FilePath as passed in, and that
                // file is kept.
                if (FilePath != ReportPath)
                {
                    File.Delete(FilePath);
                }
            }
        }

        #endregion

        /// <summary>
        /// Method to get the structure of the first output table with customized name
        /// </summary>
        #region

        private DataTable GetDataTableForOutPut1()
        {
            // Builds an empty table of four string columns whose order GetData relies on when it
            // writes rows by index.
            DataTable data = new DataTable();
            DataColumn col1 = new DataColumn("Server");
            col1.DataType = System.Type.GetType("System.String");
            data.Columns.Add(col1);

            DataColumn col2 = new DataColumn("Feature");
            col2.DataType = System.Type.GetType("System.String");
            data.Columns.Add(col2);

            DataColumn col3 = new DataColumn("USED_LICENSES");
            col3.DataType = System.Type.GetType("System.String");
            data.Columns.Add(col3);

            DataColumn col4 = new DataColumn("TOTAL_LICENSES");
            col4.DataType = System.Type.GetType("System.String");
            data.Columns.Add(col4);

            return data;
        }

        private DataTable GetDataTableForOutPut2()
        {
            // Nine string columns in the order GetData writes them: server and feature first, then
            // the user's attribute values as read from the XML.
            DataTable data = new DataTable();
            DataColumn col1 = new DataColumn("Server");
            col1.DataType = System.Type.GetType("System.String");
            data.Columns.Add(col1);

            DataColumn col2 = new DataColumn("Feature");
            col2.DataType = System.Type.GetType("System.String");
            data.Columns.Add(col2);

            DataColumn col3 = new DataColumn("User Name");
            col3.DataType = System.Type.GetType("System.String");
            data.Columns.Add(col3);

            DataColumn col4 = new DataColumn("User Host");
            col4.DataType = System.Type.GetType("System.String");
            data.Columns.Add(col4);

            DataColumn col5 = new DataColumn("User IP");
            col5.DataType = System.Type.GetType("System.String");
            data.Columns.Add(col5);

            DataColumn col6 = new DataColumn("Used Licenses");
            col6.DataType = System.Type.GetType("System.String");
            data.Columns.Add(col6);

            DataColumn col7 = new DataColumn("Login Time");
            col7.DataType = System.Type.GetType("System.String");
            data.Columns.Add(col7);

            DataColumn col8 = new DataColumn("Checkout Time");
            col8.DataType = System.Type.GetType("System.String");
            data.Columns.Add(col8);

            DataColumn col9 = new DataColumn("Borrow Expire Time");
            col9.DataType = System.Type.GetType("System.String");
            data.Columns.Add(col9);
            return data;
        }

        #endregion

        //Method to make the xml file error free
        #region

        /// <summary>
        /// Method to make the xml file error free
        /// </summary>
        private string XMLFileErrorCorection(string FilePath)
        {
            try
            {
                // The repair works on a sibling file named after the report plus .tmp. Any file
                // already at that path is removed and overwritten.
                string newFilePath = FilePath + ".tmp";
                if (File.Exists(newFilePath))
                {
                    File.Delete(newFilePath);
                }

                File.Copy(FilePath, newFilePath, true);

                StringBuilder sbResult = new StringBuilder();
                string[] fileLines = File.ReadAllLines(newFilePath);

                // First pass: only lines holding both angle brackets are kept, trimmed. Blank and
                // text-only lines vanish, and a tag spread over several lines is lost unless one
                // of its lines holds both brackets.
                foreach (string line in fileLines)
                {
                    if (line.Contains('<') && line.Contains('>'))
                    {
                        sbResult.Append(line.Trim() + "\n");
                    }
                }                

                // Every kept line ends in a newline, so the split leaves one trailing empty entry,
                // which fails every StartsWith test and is dropped. The index i advances once per
                // entry so the forward search below can start just after the current line.
                fileLines = sbResult.ToString().Split('\n');
                sbResult = new StringBuilder();
                int i = 0;
                foreach (string sLine in fileLines)
                {
                    // Lines that stand on their own are copied unchanged: processing instructions,
                    // self-closed elements, closing tags, and bare USED and FEATURE tags matched
                    // case-insensitively. A closing LICSTAT line passes this test but is held back
                    // by the inner check.
                    if ((sLine.StartsWith("<?") && sLine.EndsWith("?>"))
                             || (sLine.StartsWith("<") && sLine.EndsWith("/>"))
                             || (sLine.StartsWith("</") && sLine.EndsWith(">")) || sLine.ToUpper().Equals("<USED>") || sLine.ToUpper().Equals("</USED>") || sLine.ToUpper().Equals("</FEATURE>") || sLine.ToUpper().Equals("<FEATURE>"))
                    {
                        if (!sLine.ToUpper().Equals("</LICSTAT>"))
                        {
                            sbResult.Append(sLine + "\r\n");
                            i += 1;
                            continue;
                        }
                    }

                    // Remaining opening tags are checked for a matching close later on. LICSTAT
                    // opening and closing tags fail this test as well, and since no branch appends
                    // them, both are removed. Any line that doesn't start with < and end with > is
                    // also dropped.
                    if (sLine.StartsWith("<") && sLine.EndsWith(">") && !sLine.ToUpper().Equals("</LICSTAT>") && !sLine.ToUpper().Equals("<LICSTAT>"))
                    {
                        string sLstLine = string.Empty;
                        bool bClosed = false;

                        // The element name is the text between < and the first space, or between <
                        // and the final > when there is no space. Example: <USER NAME="a"
                        // HOST="b"> gives USER and the closer </USER>, and <DENIALS> gives
                        // DENIALS.
                        if (sLine.IndexOf(' ') > 0)
                        {
                            sLstLine = sLine.Substring(1, sLine.IndexOf(' ') - 1);
                        }
                        else
                        {
                            sLstLine = sLine.Substring(1, sLine.Length - 2);
                        }

                        sLstLine = "</" + sLstLine + ">";

                        // Any later line equal to the closer, case included, counts as a match.
                        // Nesting isn't tracked, so an unclosed tag is treated as closed if any
                        // later element of the same name closes.
                        for (int j = i + 1; j < fileLines.Length; j++)
                        {
                            if (fileLines[j].Equals(sLstLine))
                            {
                                bClosed = true;
                                break;
                            }
                        }

                        // <DENIALS> is kept exactly as written, even with no </DENIALS> after it.
                        if (sLine == "<DENIALS>")
                        {
                            bClosed = true;
                        }

                        if (!bClosed)
                        {
                            if (sLine.StartsWith("</"))
                            {
                                sLstLine = sLine;
                            }
                            else
                            {
                                // An unclosed opening tag becomes self-closing by replacing each
                                // >, so <USER NAME="a"> becomes <USER NAME="a"/> and no longer
                                // takes the following lines as children.
                                sLstLine = sLine.Replace(">", "/>");
                            }

                            sbResult.Append(sLstLine + "\r\n");
                        }
                        else
                        {
                            sbResult.Append(sLine + "\r\n");
                        }
                    }

                    i += 1;
                }

                // The copy's contents are replaced with the repaired text, one CRLF-ended line per
                // kept entry. Its path is returned for GetData to load and then delete.
                File.Delete(newFilePath);
                File.WriteAllText(newFilePath, sbResult.ToString());
                return newFilePath;
            }
            catch (Exception ex)
            {
                throw ex;
            }
        }

        #endregion

        //Properties of class
        #region USER DEFINED DATATYPES

        /// <summary>
        /// class defined for FEATURECOLLECTION
        /// </summary>
        public class FeatureCollection
        {
            /// <summary>
            /// Holds one FEATURE element's attribute text exactly as read, with no number
            /// conversion. UserInfo stays null when the element had no child nodes.
            /// </summary>
            public string FeatureName { get; set; }
            public string UsedLic { get; set; }
            public string TotalLic { get; set; }
            public List<UserCollection> UserInfo { get; set; }
        }

        /// <summary>
        /// class defined for USERCOLLECTION
        /// </summary>
        public class UserCollection
        {
            /// <summary>
            /// One user entry under a feature. Each property holds the raw attribute string, or
            /// null when that attribute was absent, and GetData copies them into the user table in
            /// this order.
            /// </summary>
            public string UserName { get; set; }
            public string UserHost { get; set; }
            public string UserIP { get; set; }
            public string UsedLic { get; set; }
            public string LoginTime { get; set; }
            public string CheckOutTime { get; set; }
            public string BorrowExpireTime { get; set; }
        }

        #endregion
    }
}
