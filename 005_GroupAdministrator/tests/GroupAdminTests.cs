/*
 * Runs scenarios against the frmGroupAdmin window inside a separate AppDomain. That domain's
 * config file is a copy of the program's own, with its default database connection pointed at a
 * SqlServerStandIn database. xUnit creates one GroupAdminDomain for the test class. Each fact
 * passes a scenario name to Run, which creates a Scenarios object in that domain and calls the
 * private method of that name by reflection. A scenario opens a Window and drives it by typing
 * into the insertion row, editing cells, selecting rows and clicking. It answers the message boxes
 * that appear, then checks the grid and the database through Db. The database is not cleared
 * between scenarios, and their queries select rows by distinct name prefixes.
 */
using System;
using System.Collections.Generic;
using System.Configuration;
using System.Data.SqlClient;
using System.IO;
using System.Linq;
using System.Reflection;
using System.Windows.Forms;
using System.Xml;
using DevComponents.DotNetBar;
using TestSupport;
using Xceed.Grid;
using Xunit;

namespace Group_Administrator.Tests
{
    /// <summary>
    /// The SQL Server stand-in with the schema loaded, and an AppDomain whose config file is the
    /// program's "Group Administrator.exe.config" pointed at it, where the window runs.
    /// </summary>
    public sealed class GroupAdminDomain : IDisposable
    {
        public readonly SqlServerStandIn Sql = new SqlServerStandIn();
        /// <summary>
        /// A Guid makes the temp path unique for each fixture; Dispose deletes the file.
        /// </summary>
        private readonly string config = Path.Combine(Path.GetTempPath(), "groupadmin-" + Guid.NewGuid().ToString("N") + ".config");
        private readonly AppDomain domain;

        public GroupAdminDomain()
        {
            // CodeBase is a URI, so it goes through Uri.LocalPath to get the folder that holds
            // both the test assembly and the program's files.
            string folder = Path.GetDirectoryName(new Uri(typeof(GroupAdminDomain).Assembly.CodeBase).LocalPath);
            XmlDocument doc = new XmlDocument();
            doc.Load(Path.Combine(folder, "Group Administrator.exe.config"));
            // The entry to rewrite is found indirectly: defaultDatabase names a connectionStrings
            // entry. For example, if it reads "Main", the add element with name='Main' gets the
            // new connection string. If either node is absent, SelectSingleNode returns null and
            // the next access throws NullReferenceException.
            string name = doc.SelectSingleNode("/configuration/dataConfiguration/@defaultDatabase").Value;
            ((XmlElement)doc.SelectSingleNode("/configuration/connectionStrings/add[@name='" + name + "']"))
                .SetAttribute("connectionString", Sql.ConnectionString());
            // The edited copy goes to the temp path, so the program's own config file is left as
            // it was.
            doc.Save(config);
            // ConfigurationFile makes ConfigurationManager inside the new domain read the edited
            // copy, which is how both the window and Scenarios.Db reach the test database. The
            // trailing separator makes ApplicationBase a folder.
            domain = AppDomain.CreateDomain("Group Administrator", null, new AppDomainSetup { ApplicationBase = folder + Path.DirectorySeparatorChar, ConfigurationFile = config });
        }

        /// <summary>Runs a scenario of Scenarios inside the program's AppDomain.</summary>
        public void Run(string scenario)
        {
            // Scenarios derives from MarshalByRefObject, so s is a proxy and Run executes inside
            // the other domain with its configuration. A fresh instance is made on every call.
            Scenarios s = (Scenarios)domain.CreateInstanceAndUnwrap(typeof(Scenarios).Assembly.FullName, typeof(Scenarios).FullName);
            s.Run(scenario);
        }

        public void Dispose()
        {
            // The domain is unloaded before Sql is disposed, so nothing running in it is left
            // holding the database.
            AppDomain.Unload(domain);
            Sql.Dispose();
            File.Delete(config);
        }
    }

    /// <summary>The window, driven as a user would: clicks call the controls' own Click, typing
    /// goes into the grid's cells, modal windows are answered in turn.</summary>
    internal sealed class Window : IDisposable
    {
        /// <summary>
        /// The form is shown without Application.Run, so its messages are processed only by the
        /// DoEvents calls in Answer.
        /// </summary>
        public readonly frmGroupAdmin Form = new frmGroupAdmin();

        public Window()
        {
            // Any box the form opens while loading is pressed OK by Answer's default answers, and
            // its text is discarded.
            Answer(() => Form.Show());
        }

        public T Get<T>(string field)
        {
            // Reads a private instance field by name. A wrong name makes GetField return null and
            // GetValue throw NullReferenceException; a wrong T throws InvalidCastException.
            return (T)typeof(frmGroupAdmin).GetField(field, BindingFlags.Instance | BindingFlags.NonPublic).GetValue(Form);
        }

        public GridControl Grid
        {
            // The grid field is read again on every access rather than cached.
            get { return Get<GridControl>("gridGroupAdmin"); }
        }

        /// <summary>Runs the action, answering the modal windows it opens (any further one with
        /// OK, so that it shows among the texts instead of waiting); returns their texts.</summary>
        public static string[] Answer(Action action, params Action<Form>[] answers)
        {
            Action<Form> ok = ModalAnswers.Press(DialogResult.OK);
            // The caller's answers are used in order, followed by three OK presses, so up to three
            // unplanned boxes close and their texts appear in the result. For example,
            // Click("btnDelete", Yes, Ok) answers the confirmation with Yes, the result box with
            // OK, and any third box with OK.
            using (ModalAnswers a = new ModalAnswers(answers.Concat(new[] { ok, ok, ok }).ToArray()))
            {
                action();
                // Processes messages posted by the action before the texts are collected.
                Application.DoEvents();
                // The texts are read while the ModalAnswers is still alive, before using disposes
                // it.
                return a.Seen.ToArray();
            }
        }

        /// <summary>Clicks a button or a ribbon item (a tab is selected, then clicked).</summary>
        public string[] Click(string field, params Action<Form>[] answers)
        {
            // The control is looked up outside the action, so a wrong field name fails before any
            // box answering starts.
            object control = Get<object>(field);
            return Answer(() =>
            {
                // A ribbon tab is made the selected tab before its click is raised. Any other
                // BaseItem is only clicked. Anything else is cast to Button, which throws
                // InvalidCastException for other control types.
                if (control is RibbonTabItem)
                    Get<RibbonControl>("ribbonControl1").SelectedRibbonTabItem = (RibbonTabItem)control;
                if (control is BaseItem) ((BaseItem)control).RaiseClick();
                else ((Button)control).PerformClick();
            }, answers);
        }

        /// <summary>Types a new row into the insertion row: field, value, field, value...</summary>
        public void Type(params object[] fieldValues)
        {
            // The insertion row is taken to be the grid's first footer row.
            InsertionRow row = (InsertionRow)Grid.FooterRows[0];
            // Arguments come as field/value pairs: Type("AppName", "f1", "MaxLic", 5) sets two
            // cells, at i = 0 and i = 2. With an odd count, fieldValues[i + 1] throws
            // IndexOutOfRangeException.
            for (int i = 0; i < fieldValues.Length; i += 2)
                row.Cells[(string)fieldValues[i]].Value = fieldValues[i + 1];
            // EndEdit commits the insertion row as a new data row. The database is written only on
            // Save, as SaveFailureRollsBack relies on.
            row.EndEdit();
        }

        /// <summary>The data row whose first cell shows the value.</summary>
        public Xceed.Grid.DataRow Row(string first)
        {
            // The first cell is compared as a string. First throws InvalidOperationException when
            // no row matches, and with duplicates the earliest row wins.
            return Grid.DataRows.First(r => (string)r.Cells[0].Value == first);
        }

        public void Select(params string[] firsts)
        {
            // Clearing first leaves exactly the named rows selected.
            Grid.SelectedRows.Clear();
            foreach (string first in firsts) Grid.SelectedRows.Add(Row(first));
        }

        /// <summary>The shown cells of each row, joined with |.</summary>
        public string[] Rows()
        {
            // Uses the visible columns in Columns order; Convert.ToString turns null into an empty
            // string. For example, a row with f2, no description and MaxLic 0 reads "f2||0".
            return Grid.DataRows.Select(r => string.Join("|", Grid.Columns.Where(c => c.Visible).Select(c => Convert.ToString(r.Cells[c.Index].Value)))).ToArray();
        }

        public void Dispose()
        {
            // Closing may ask whether to save; answering No keeps unsaved rows out of the
            // database. The step is skipped when the form is already disposed, as can happen after
            // btnExit.
            if (!Form.IsDisposed) Answer(() => { Form.Close(); Form.Dispose(); }, ModalAnswers.Press(DialogResult.No));
        }
    }

    /// <summary>The scenarios, run inside the program's AppDomain.</summary>
    public sealed class Scenarios : MarshalByRefObject
    {
        /// <summary>
        /// One shared answer for each button these boxes are pressed with.
        /// </summary>
        private static readonly Action<Form> Ok = ModalAnswers.Press(DialogResult.OK);
        private static readonly Action<Form> Yes = ModalAnswers.Press(DialogResult.Yes);

        public void Run(string scenario)
        {
            try
            {
                // The name must match a private parameterless instance method. An unknown name
                // makes GetMethod return null, and the NullReferenceException is not a
                // TargetInvocationException, so it is not caught here.
                GetType().GetMethod(scenario, BindingFlags.Instance | BindingFlags.NonPublic).Invoke(this, null);
            }
            catch (TargetInvocationException ex)
            {
                // Passed on as a plain exception, which crosses AppDomains.
                throw new Exception(ex.InnerException.ToString());
            }
        }

        private static string[] Db(string query)
        {
            // This runs inside the program's domain, so ConfigurationManager reads the edited
            // config, which must hold an entry named ConnectionStringServer. Each result row comes
            // back with its columns joined by |, as in "f1|first|5".
            return SqlServerFixture.Rows(ConfigurationManager.ConnectionStrings["ConnectionStringServer"].ConnectionString, query, "|");
        }

        /// <summary>
        /// The junction stores the feature's AppID in its AppName column. Only features whose names
        /// start with f are listed, ordered by name.
        /// </summary>
        private const string AppLinks = "SELECT g.AppGroupName, a.AppName FROM tblAppGroupsJunction g JOIN tblAppName a ON a.AppID = g.AppName WHERE a.AppName LIKE 'f%' ORDER BY a.AppName";

        // Jobs 1-4 for features: names, groups, links and names in no group, each added or changed
        // and saved, selected and deleted.
        private void FeatureNamesGroupsAndLinks()
        {
            using (Window w = new Window())
            {
                // Only rows starting with f are kept, so rows other scenarios leave in the shared
                // database do not affect the checks.
                Func<string[]> shown = () => w.Rows().Where(r => r.StartsWith("f")).ToArray();
                // Two rows are typed before a single save. f2 sets no MaxLic, and the next
                // assertion expects it stored as 0.
                w.Type("AppName", "f1", "Description", "first", "MaxLic", 5);
                w.Type("AppName", "f2");
                Assert.Equal(new[] { "Successfully Saved." }, w.Click("btnSave", Ok));
                Assert.Equal(new[] { "f1|first|5", "f2||0" }, Db("SELECT AppName, Description, MaxLic FROM tblAppName WHERE AppName LIKE 'f%' ORDER BY AppName"));

                w.Click("btnFeatureGroup");
                w.Type("AppGroupName", "g1");
                w.Click("btnSave", Ok);
                w.Click("btnFeatureAndGroup");
                // A feature with no link shows None in its group column.
                Assert.Equal(new[] { "f1|None", "f2|None" }, shown());
                // A link is made by editing a feature row's group cell and then saving.
                w.Row("f1").Cells["AppGroupName"].Value = "g1";
                w.Click("btnSave", Ok);
                Assert.Equal(new[] { "g1|f1" }, Db(AppLinks));

                // The filtered view lists only features with no group, so f1 drops out once it is
                // linked.
                w.Click("btnFeatureAndGroupFiltered");
                Assert.Equal(new[] { "f2|None" }, shown());

                w.Click("btnFeatureGroup");
                // The group is renamed in its own view; the existing link then reports g2 for f1.
                w.Row("g1").Cells["AppGroupName"].Value = "g2";
                w.Click("btnSave", Ok);
                Assert.Equal(new[] { "g2|f1" }, Db(AppLinks));

                w.Click("btnFeatureAndGroup");
                w.Select("f1");
                // Deleting in the linked view removes only the link; the later check finds f1
                // still stored.
                Assert.Equal(new[] { "Do you want to delete the selected rows?", "Successfully Deleted." }, w.Click("btnDelete", Yes, Ok));
                Assert.Empty(Db(AppLinks));
                w.Click("btnFeature");
                w.Select("f2");
                w.Click("btnDelete", Yes, Ok);
                Assert.Equal(new[] { "f1" }, Db("SELECT AppName FROM tblAppName WHERE AppName LIKE 'f%'"));
                Assert.Equal(new[] { "f1|first|5" }, shown());
            }
        }

        // Jobs 1-5 for every entity: each view loads, and a row added in it is saved.
        private void EveryViewLoadsAndSaves()
        {
            // These rows exist before the window opens, so the server and host link views have
            // rows to edit.
            Db("INSERT INTO tblServerNames (ServerName) VALUES ('s1')");
            Db("INSERT INTO tblHostDetails (HostName, HostIPv4) VALUES ('h1', '10.0.0.1')");
            using (Window w = new Window())
            {
                // Sixteen views, four for each entity; each must open with no box and show more
                // than one column.
                foreach (string entity in new[] { "Feature", "Server", "User", "Host" })
                    foreach (string view in new[] { "", "Group", "AndGroup", "AndGroupFiltered" })
                    {
                        string button = "btn" + entity + view;
                        Assert.Equal(new string[0], w.Click(button));
                        Assert.True(w.Grid.Columns.Count > 1, button);
                    }
                foreach (string entity in new[] { "Feature", "Server", "User", "Host" })
                {
                    // Each wildcard view is opened, then btnWildcard runs the matching. It must
                    // show exactly one box, ending with the linked-count sentence.
                    Assert.Equal(new string[0], w.Click("btnWildCard" + entity));
                    Assert.EndsWith("were linked to their groups.", Assert.Single(w.Click("btnWildcard")));
                }
                // These saves pass no answers, so the default OK presses close the success box and
                // its text is still returned.
                w.Click("btnServerGroup");
                w.Type("ServerGroupName", "sg1");
                Assert.Equal(new[] { "Successfully Saved." }, w.Click("btnSave"));
                w.Click("btnServerAndGroup");
                w.Row("s1").Cells["ServerGroupName"].Value = "sg1";
                Assert.Equal(new[] { "Successfully Saved." }, w.Click("btnSave"));
                w.Click("btnHostGroup");
                w.Type("HostGroupName", "hg1");
                Assert.Equal(new[] { "Successfully Saved." }, w.Click("btnSave"));
                w.Click("btnHostAndGroup");
                w.Row("h1").Cells["HostGroupName"].Value = "hg1";
                Assert.Equal(new[] { "Successfully Saved." }, w.Click("btnSave"));
                // After h1 is linked to hg1, the filtered view must no longer list it as
                // ungrouped.
                w.Click("btnHostAndGroupFiltered");
                Assert.DoesNotContain("h1|None", w.Rows());
                w.Click("btnHost");
                w.Row("h1").Cells["HostIPv4"].Value = "10.0.0.2";
                Assert.Equal(new[] { "Successfully Saved." }, w.Click("btnSave"));
                w.Click("btnServerAndGroup");
                w.Select("s1");
                Assert.Equal(new[] { "Do you want to delete the selected rows?", "Successfully Deleted." }, w.Click("btnDelete", Yes, Ok));
                // Deleting the host group is followed by a check that h1 and its edited address
                // are still stored.
                w.Click("btnHostGroup");
                w.Select("hg1");
                Assert.Equal(new[] { "Do you want to delete the selected rows?", "Successfully Deleted." }, w.Click("btnDelete", Yes, Ok));
                Assert.Empty(Db("SELECT * FROM tblServerGroupsJunction"));
                Assert.Equal(new[] { "h1|10.0.0.2" }, Db("SELECT HostName, HostIPv4 FROM tblHostDetails WHERE HostName = 'h1'"));
            }
        }

        // A failed save rolls the whole save back: two new names the same.
        private void SaveFailureRollsBack()
        {
            using (Window w = new Window())
            {
                // Two rows share the name r1, so the save fails. One non-success box must appear,
                // no row named r-anything may be stored, and all three rows must stay in the grid.
                w.Type("AppName", "r1");
                w.Type("AppName", "r2");
                w.Type("AppName", "r1");
                string[] seen = w.Click("btnSave", Ok);
                Assert.Single(seen);
                Assert.NotEqual("Successfully Saved.", seen[0]);
                Assert.Empty(Db("SELECT AppName FROM tblAppName WHERE AppName LIKE 'r%'"));
                Assert.Equal(3, w.Grid.DataRows.Count);
            }
        }

        // Jobs 5 and 7: a user wildcard rule added in its view, then Update from Wildcards links
        // the users it matches to its group.
        private void WildcardRuleLinksMatchingUsers()
        {
            // WA2 is upper case, so the rule wa* must match regardless of case for the expected
            // count of 2. wb1 must not match.
            foreach (string user in new[] { "wa1", "WA2", "wb1" })
                Db("INSERT INTO tblUserDetails (UserName) VALUES ('" + user + "')");
            Db("INSERT INTO tblGroups (GroupName) VALUES ('wg')");
            using (Window w = new Window())
            {
                w.Click("btnWildCardUser");
                // The rule is typed in the user wildcard view, and the next assertion expects
                // ItemType stored as User.
                w.Type("Wildcard", "wa*", "ItemGroup", "wg");
                w.Click("btnSave", Ok);
                Assert.Equal(new[] { "User|wa*|wg" }, Db("SELECT ItemType, Wildcard, ItemGroup FROM tblWildcard"));
                Assert.Equal(new[] { "User|wa*|wg" }, w.Rows());
                Assert.Equal(new[] { "2 names matched the wildcards and were linked to their groups." }, w.Click("btnWildcard", Ok));
                // Ordered by UserID, so the names come back in insertion order.
                Assert.Equal(new[] { "wa1", "WA2" }, Db("SELECT u.UserName FROM tblUserNameGroup j JOIN tblUserDetails u ON u.UserID = j.UserName " +
                    "JOIN tblGroups g ON g.GroupId = j.GroupId WHERE g.GroupName = 'wg' ORDER BY u.UserID"));
            }
        }

        // Job 6: an options file's GROUP and HOST_GROUP lines (one continued with \) make the
        // users, hosts, their groups and the links.
        private void OptionsFileMakesUserAndHostGroups()
        {
            string file = Path.Combine(Path.GetTempPath(), "options-" + Guid.NewGuid().ToString("N") + ".opt");
            // The file holds a comment line, a GROUP line continued onto the next line by a
            // trailing backslash, a HOST_GROUP line and an INCLUDE line. The expected message
            // counts one group of each kind.
            File.WriteAllLines(file, new[] { "# groups", "GROUP devs alice \\", "    bob", "HOST_GROUP labs pc1 pc2", "INCLUDE f1 GROUP devs" });
            try
            {
                using (Window w = new Window())
                {
                    // Skip(1) drops the first recorded text, from the window answered by
                    // ChooseFiles; what remains is the count message.
                    Assert.Equal(new[] { "1 user groups and 1 host groups were read from the options file." },
                        w.Click("btnUserReadFromOptionFile", ModalAnswers.ChooseFiles(file), Ok).Skip(1));
                }
                // Checked after the window is disposed, from the database alone.
                Assert.Equal(new[] { "devs|alice", "devs|bob" }, Db("SELECT g.GroupName, u.UserName FROM tblUserNameGroup j JOIN tblUserDetails u ON u.UserID = j.UserName " +
                    "JOIN tblGroups g ON g.GroupId = j.GroupId WHERE g.GroupName = 'devs' ORDER BY u.UserName"));
                Assert.Equal(new[] { "labs|pc1", "labs|pc2" }, Db("SELECT g.HostGroupName, h.HostName FROM tblUserNameHostGroup j JOIN tblHostDetails h ON h.HostID = j.HostName " +
                    "JOIN tblHostGroups g ON g.HostGroupId = j.HostGroupId ORDER BY h.HostName"));
            }
            finally
            {
                // Done in finally, so the temp file is removed even when an assertion throws.
                File.Delete(file);
            }
        }

        // Job 6: a HOST_GROUP line naming a stored host that has an address links that host.
        private void OptionsFileLinksHostWithAddress()
        {
            // The host is stored with an address beforehand, and the join must show that address
            // through the new link.
            Db("INSERT INTO tblHostDetails (HostName, HostIPv4) VALUES ('oh1', '10.0.0.9')");
            string file = Path.Combine(Path.GetTempPath(), "options-" + Guid.NewGuid().ToString("N") + ".opt");
            File.WriteAllLines(file, new[] { "HOST_GROUP olab oh1" });
            try
            {
                using (Window w = new Window())
                    Assert.Equal(new[] { "0 user groups and 1 host groups were read from the options file." },
                        w.Click("btnUserReadFromOptionFile", ModalAnswers.ChooseFiles(file), Ok).Skip(1));
                Assert.Equal(new[] { "olab|oh1|10.0.0.9" }, Db("SELECT g.HostGroupName, h.HostName, h.HostIPv4 FROM tblUserNameHostGroup j JOIN tblHostDetails h ON h.HostID = j.HostName " +
                    "JOIN tblHostGroups g ON g.HostGroupId = j.HostGroupId WHERE g.HostGroupName = 'olab'"));
            }
            finally
            {
                File.Delete(file);
            }
        }

        // Jobs 8 and 9: a Lists tab fills its lists and its width input sizes them; closing with
        // unsaved rows asks first.
        private void ListsAndClosingPrompt()
        {
            Db("INSERT INTO tblAppName (AppName) VALUES ('lf1')");
            Db("INSERT INTO tblAppGroups (AppGroupName) VALUES ('lg1')");
            using (Window w = new Window())
            {
                // Selecting the tab fills the feature name and group lists from the database.
                w.Click("tabFeatureAndGroup");
                Assert.Contains("lf1", w.Get<ListBox>("lBoxFeatureName").Items.Cast<string>());
                Assert.Equal(new[] { "lg1" }, w.Get<ListBox>("lBoxFeatureGroup").Items.Cast<string>());
                // A width of 200 must size the list to 200 and its ribbon bar to 210, ten pixels
                // wider.
                w.Get<DevComponents.Editors.IntegerInput>("IntInputFeatureName").Value = 200;
                Assert.Equal(200, w.Get<ListBox>("lBoxFeatureName").Width);
                Assert.Equal(210, w.Get<RibbonBar>("ribBarFeatureName").Width);

                w.Type("AppName", "unsaved");
                // Cancel keeps the window open; No then closes it without saving, so 'unsaved'
                // must not reach the table.
                Assert.Equal(new[] { "Do you want to save the changes?" }, w.Click("btnExit", ModalAnswers.Press(DialogResult.Cancel)));
                Assert.True(w.Form.Visible);
                w.Click("btnExit", ModalAnswers.Press(DialogResult.No));
                Assert.True(w.Form.IsDisposed || !w.Form.Visible);
                Assert.Empty(Db("SELECT AppName FROM tblAppName WHERE AppName = 'unsaved'"));
            }
        }
    }

    /// <summary>
    /// xUnit creates one GroupAdminDomain for this class, shares it among the tests, and disposes
    /// it after the last one.
    /// </summary>
    public class GroupAdminTests : IClassFixture<GroupAdminDomain>
    {
        private readonly GroupAdminDomain domain;

        public GroupAdminTests(GroupAdminDomain domain)
        {
            this.domain = domain;
        }

        [Fact]
        public void FeatureNamesGroupsAndLinks()
        {
            // Each fact only names its scenario; a failure inside comes back as an Exception
            // carrying the inner exception's text.
            domain.Run("FeatureNamesGroupsAndLinks");
        }

        [Fact]
        public void EveryViewLoadsAndSaves()
        {
            domain.Run("EveryViewLoadsAndSaves");
        }

        [Fact]
        public void SaveFailureRollsBack()
        {
            domain.Run("SaveFailureRollsBack");
        }

        [Fact]
        public void WildcardRuleLinksMatchingUsers()
        {
            domain.Run("WildcardRuleLinksMatchingUsers");
        }

        [Fact]
        public void OptionsFileMakesUserAndHostGroups()
        {
            domain.Run("OptionsFileMakesUserAndHostGroups");
        }

        [Fact]
        public void OptionsFileLinksHostWithAddress()
        {
            domain.Run("OptionsFileLinksHostWithAddress");
        }

        [Fact]
        public void ListsAndClosingPrompt()
        {
            domain.Run("ListsAndClosingPrompt");
        }
    }
}
