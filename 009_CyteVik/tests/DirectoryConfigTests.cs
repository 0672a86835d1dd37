using System;
using System.Collections.Generic;
using System.Configuration;
using System.Data.SqlClient;
using System.IO;
using System.Linq;
using System.Reflection;
using System.Threading;
using System.Windows.Forms;
using System.Xml;
using DevComponents.DotNetBar;
using Microsoft.Win32;
using MiroTo;
using TestSupport;
using Xceed.Grid;
using Xunit;

namespace CyteVik.Tests
{
    /// <summary>
    /// The SQL Server stand-in with the schema loaded, the sign-in and Graph stand-in, slapd, and an
    /// AppDomain whose config file is the program's CyteVik.exe.config pointed at the database, where
    /// the window runs. The sync program beside it reads the same database.
    /// </summary>
    public sealed class ConfiguratorDomain : IDisposable
    {
        public readonly SqlServerStandIn Sql = new SqlServerStandIn();
        public readonly GraphStandIn Graph = new GraphStandIn(@"{ ""apps"": [ { ""tenant"": ""contoso"", ""clientId"": ""sync-app"", ""clientSecret"": ""s3cret"" } ],
            ""users"": [ { ""id"": ""u1"", ""displayName"": ""anna"", ""department"": ""Sales"" }, { ""id"": ""u2"", ""displayName"": ""bert"", ""department"": ""Sales"" } ], ""devices"": [] }");
        public readonly Slapd Ad = new Slapd("dn: dc=example,dc=local\nobjectClass: dcObject\nobjectClass: organization\no: example\ndc: example\n\n" +
            "dn: cn=anna,dc=example,dc=local\nobjectClass: user\ncn: anna\ndepartment: Sales\n");
        private readonly string config = Path.Combine(Path.GetTempPath(), "cytevik-" + Guid.NewGuid().ToString("N") + ".config");
        private readonly AppDomain domain;

        public ConfiguratorDomain()
        {
            string folder = Path.GetDirectoryName(new Uri(typeof(ConfiguratorDomain).Assembly.CodeBase).LocalPath);
            SetConnection(Path.Combine(folder, "CyteVik.exe.config"), config);
            string sync = Path.Combine(folder, "FENROTOR Directory Sync.exe.config");
            SetConnection(sync, sync);
            domain = AppDomain.CreateDomain("CyteVik", null, new AppDomainSetup { ApplicationBase = folder + Path.DirectorySeparatorChar, ConfigurationFile = config });
            domain.SetData("AuthorityHost", Graph.AuthorityHost);
            domain.SetData("GraphBaseUrl", Graph.GraphBaseUrl);
            domain.SetData("LdapPath", Ad.LdapPath());
        }

        private void SetConnection(string from, string to)
        {
            XmlDocument doc = new XmlDocument();
            doc.Load(from);
            ((XmlElement)doc.SelectSingleNode("/configuration/connectionStrings/add[@name='Connectionstring']")).SetAttribute("connectionString", Sql.ConnectionString());
            doc.Save(to);
        }

        /// <summary>Runs a scenario of Scenarios inside the program's AppDomain.</summary>
        public void Run(string scenario)
        {
            ((Scenarios)domain.CreateInstanceAndUnwrap(typeof(Scenarios).Assembly.FullName, typeof(Scenarios).FullName)).Run(scenario);
        }

        public void Dispose()
        {
            AppDomain.Unload(domain);
            Sql.Dispose();
            Graph.Dispose();
            Ad.Dispose();
            File.Delete(config);
        }
    }

    /// <summary>The window, driven as a user would: clicks call the buttons' own Click, a tab is
    /// chosen as a click on it does, typing goes into the grid's insertion row, modal windows are
    /// answered in turn while the window's work (some of it awaited) runs on.</summary>
    internal sealed class Window : IDisposable
    {
        public readonly FrmDirectoryConfig Form;

        private readonly List<string> unexpected = new List<string>();
        private readonly System.Windows.Forms.Timer watchdog = new System.Windows.Forms.Timer { Interval = 10000 };

        public Window()
        {
            // A modal window no answer was given for (open at two ticks) is closed and reported.
            List<Form> open = new List<Form>();
            watchdog.Tick += (s, e) =>
            {
                List<Form> before = open;
                open = Application.OpenForms.Cast<Form>().Where(f => f.Modal).ToList();
                foreach (Form f in open.Intersect(before).ToList())
                {
                    FieldInfo text = f.GetType().GetField("msgbox_text", BindingFlags.NonPublic | BindingFlags.Instance);
                    unexpected.Add(text != null ? (string)text.GetValue(f) : f.Text);
                    f.DialogResult = DialogResult.Cancel;
                }
            };
            watchdog.Start();
            Form = new FrmDirectoryConfig();
            Form.Show();
            Application.DoEvents();
        }

        public T Get<T>(string field) =>
            (T)typeof(FrmDirectoryConfig).GetField(field, BindingFlags.Instance | BindingFlags.NonPublic).GetValue(Form);

        public GridControl Grid => Get<GridControl>("gridGroupAdmin");

        /// <summary>Pumps messages until the condition holds (or a minute has passed).</summary>
        public static void Pump(Func<bool> done)
        {
            DateTime until = DateTime.Now.AddSeconds(60);
            do { Application.DoEvents(); Thread.Sleep(10); } while (!done() && DateTime.Now < until);
            Application.DoEvents();
        }

        /// <summary>Runs the action and answers the modal windows it opens; returns their texts.</summary>
        public static string[] Answer(Action action, params Action<Form>[] answers)
        {
            using (ModalAnswers a = new ModalAnswers(answers))
            {
                action();
                Pump(() => a.Seen.Count == answers.Length);
                return a.Seen.ToArray();
            }
        }

        public string[] Click(string button, params Action<Form>[] answers) => Answer(() => Get<Button>(button).PerformClick(), answers);

        /// <summary>Chooses a tab of sTabConfig or stcGroup, as a click on it does, and lets the work
        /// run (a User/Host switch saves first, then shows the new tab's properties).</summary>
        public void Tab(string tabControl, string tab)
        {
            Get<SuperTabControl>(tabControl).SelectedTab = Get<SuperTabItem>(tab);
            Pump(() => tabControl != "stcGroup" || Grid.Columns[0].FieldName == tab + " Properties Name");
        }

        public void Fill(params string[] fieldTexts)
        {
            for (int i = 0; i < fieldTexts.Length; i += 2) Get<TextBox>(fieldTexts[i]).Text = fieldTexts[i + 1];
        }

        public string[] Texts(params string[] fields) => fields.Select(f => Get<TextBox>(f).Text).ToArray();

        /// <summary>Types a property name into the grid's insertion row.</summary>
        public void Type(string name)
        {
            InsertionRow row = (InsertionRow)Grid.FooterRows[0];
            row.Cells[0].Value = name;
            row.EndEdit();
        }

        public string[] Rows() => Grid.DataRows.Select(r => (string)r.Cells[0].Value).ToArray();

        /// <summary>The names the property column's drop-down offers.</summary>
        public List<object> Choices() => ((Xceed.Grid.Editors.ComboBoxEditor)Grid.Columns[0].CellEditorManager).TemplateControl.Items.FirstValues();

        public void Dispose()
        {
            if (!Form.IsDisposed) Answer(() => Form.Dispose());
            watchdog.Dispose();
            Assert.Empty(unexpected);
        }
    }

    /// <summary>The scenarios, run inside the program's AppDomain.</summary>
    public sealed class Scenarios : MarshalByRefObject
    {
        private const string Ldap = @"SOFTWARE\WOW6432Node\FENROTOR World\FENROTOR FlexReport Core\LDAP\";
        private static readonly Action<Form> Ok = ModalAnswers.Press(DialogResult.OK);
        private static readonly Action<Form> Yes = ModalAnswers.Press(DialogResult.Yes);
        private static readonly string[] Azure = { "txtAzureTenantID", "contoso", "txtAzureClientID", "sync-app", "txtAzureClientSecret", "s3cret" };
        private static readonly string LdapPath = (string)AppDomain.CurrentDomain.GetData("LdapPath");
        private static readonly string[] Ad = { "txtLDAPPath", LdapPath, "txtUserName", Slapd.AdminDn, "txtPassword", Slapd.AdminPassword };

        public void Run(string scenario)
        {
            try
            {
                SynchronizationContext.SetSynchronizationContext(new WindowsFormsSynchronizationContext());
                TestRegistry.Use();
                using (RegistryKey hklm = Hklm()) hklm.DeleteSubKeyTree(Ldap, false);
                Db("DELETE FROM tblUserNameGroup; DELETE FROM tblGroups; DELETE FROM tblPropertiesList; DELETE FROM tblUserDetails; " +
                   "DELETE FROM tblUserNameHostGroup; DELETE FROM tblHostGroups; DELETE FROM tblHostDetails");
                GetType().GetMethod(scenario, BindingFlags.Instance | BindingFlags.NonPublic).Invoke(this, null);
            }
            catch (TargetInvocationException ex)
            {
                // Passed on as a plain exception, which crosses AppDomains.
                throw new Exception(ex.InnerException.ToString());
            }
        }

        private static RegistryKey Hklm() => RegistryKey.OpenBaseKey(RegistryHive.LocalMachine, RegistryView.Registry64);

        /// <summary>The values of a key under LDAP\ as stored, name=value, sorted.</summary>
        private static string[] Values(string key)
        {
            using (RegistryKey hklm = Hklm())
            using (RegistryKey k = hklm.OpenSubKey(Ldap + key))
                return k == null ? new string[0] : k.GetValueNames().OrderBy(n => n).Select(n => n + "=" + k.GetValue(n)).ToArray();
        }

        private static string[] Encrypted(params string[] namesAndValues) =>
            Enumerable.Range(0, namesAndValues.Length / 2).Select(i => namesAndValues[2 * i] + "=" + GraphHelper.Encrypt(namesAndValues[2 * i + 1])).OrderBy(s => s).ToArray();

        /// <summary>Sign-in and Graph at the stand-in, as the directory sync's README sets them.</summary>
        private static void PointAzureAtStandIn()
        {
            using (RegistryKey hklm = Hklm())
            using (RegistryKey k = hklm.CreateSubKey(Ldap + "AzureAD"))
            {
                k.SetValue("AuthorityHost", (string)AppDomain.CurrentDomain.GetData("AuthorityHost"));
                k.SetValue("GraphBaseUrl", (string)AppDomain.CurrentDomain.GetData("GraphBaseUrl"));
            }
        }

        private static string[] Db(string query)
        {
            return SqlServerFixture.Rows(ConfigurationManager.ConnectionStrings["Connectionstring"].ConnectionString, query, "|");
        }

        private const string Properties = "SELECT PropertiesName, PropertiesType FROM tblPropertiesList ORDER BY PropertiesType, PropertiesName";

        // Jobs 3 and 1: Save writes the Azure values encrypted and the typed User properties; a new
        // window loads them back. Saving the AD values then removes the Azure ones.
        private void SaveAndLoad()
        {
            using (Window w = new Window())
            {
                w.Fill(Azure);
                w.Type("Department");
                w.Type("JobTitle");
                Assert.Equal(new[] { "Successfully Saved." }, w.Click("btnSave", Ok));
            }
            Assert.Equal(Encrypted("ClientId", "sync-app", "ClientSecret", "s3cret", "TenantId", "contoso"), Values("AzureAD"));
            Assert.Equal(new[] { "Department|User", "JobTitle|User" }, Db(Properties));
            using (Window w = new Window())
            {
                Assert.Equal(new[] { "contoso", "sync-app", "s3cret" }, w.Texts("txtAzureTenantID", "txtAzureClientID", "txtAzureClientSecret"));
                Assert.Equal(new[] { "Department", "JobTitle" }, w.Rows());
                w.Fill(Ad);
                w.Tab("sTabConfig", "AD");
                Assert.Equal(new[] { "Successfully Saved." }, w.Click("btnSave", Ok));
            }
            Assert.Empty(Values("AzureAD"));
            Assert.Equal(Encrypted("LDAPPassword", Slapd.AdminPassword, "LDAPPath", LdapPath, "LDAPUserID", Slapd.AdminDn), Values("AD"));
            using (Window w = new Window())
            {
                Assert.Equal("AD", w.Get<SuperTabControl>("sTabConfig").SelectedTab.Name);
                Assert.Equal(new[] { LdapPath, Slapd.AdminDn, Slapd.AdminPassword }, w.Texts("txtLDAPPath", "txtUserName", "txtPassword"));
            }
        }

        // Job 2: Test Connection signs in to the Graph stand-in or binds to slapd; wrong values fail.
        private void TestConnection()
        {
            PointAzureAtStandIn();
            Db("INSERT INTO tblPropertiesList (PropertiesName, PropertiesType) VALUES ('Department', 'User')");
            using (Window w = new Window())
            {
                Assert.Equal(new[] { "Please enter Tenant ID, Client Id and Client Secret." }, w.Click("btnConfigureAzure", Ok));
                w.Fill(Azure);
                Assert.Equal(new[] { "Successfully Configured." }, w.Click("btnConfigureAzure", Ok));
                w.Fill("txtAzureClientSecret", "wrong");
                Assert.NotEqual(new[] { "Successfully Configured." }, w.Click("btnConfigureAzure", Ok));

                w.Fill(Ad);
                w.Tab("sTabConfig", "AD");
                Assert.Equal(new[] { "Successfully Configured." }, w.Click("btnConfigureAzure", Ok));
                // The first user's attributes are now the grid's choices.
                Assert.Contains("department", w.Choices());
                w.Fill("txtPassword", "wrong");
                Assert.NotEqual(new[] { "Successfully Configured." }, w.Click("btnConfigureAzure", Ok));
                // On the Host tab the grid keeps the Host properties, so Save puts no User one under Host.
                w.Fill(Ad);
                w.Tab("stcGroup", "Host");
                w.Click("btnConfigureAzure", Ok);
                Assert.Equal("Host Properties Name", w.Grid.Columns[0].FieldName);
                w.Click("btnSave", Ok);
            }
            Assert.Equal(new[] { "Department|User" }, Db(Properties));
        }

        // Job 4: Delete Configuration, once confirmed, removes both directories' values.
        private void DeleteConfiguration()
        {
            using (Window w = new Window())
            {
                w.Fill(Azure);
                w.Click("btnSave", Ok);
                Assert.Equal(new[] { "Do you want to delete the saved configuration?", "Successfully Deleted." }, w.Click("btnDelete", Yes, Ok));
                Assert.Equal(new[] { "", "", "" }, w.Texts("txtAzureTenantID", "txtAzureClientID", "txtAzureClientSecret"));
            }
            Assert.Empty(Values("AzureAD"));
        }

        /// <summary>Answers the schedule dialog: types the interval, presses the buttons in turn (after
        /// the answering timer's tick, so that a message box they open is answered in turn).</summary>
        private static Action<Form> Interval(string text, params string[] buttons) => f => f.BeginInvoke((Action)(() =>
        {
            f.Controls.OfType<ComboBox>().Single().Text = text;
            foreach (string b in buttons) f.Controls.OfType<Button>().Single(x => x.Text == b).PerformClick();
        }));

        // Job 6: Sync Schedule stores the chosen interval; one outside 1-168 is refused and the stored
        // one kept. With nothing configured it asks for the configuration first.
        private void Schedule()
        {
            using (Window w = new Window())
            {
                Assert.Equal(new[] { "Please Configure first then you schedule sync." }, w.Click("btnSchedule", Ok));
                w.Fill(Azure);
                Assert.Equal(new[] { "Schedule time interval", "Schedule successfully." }, w.Click("btnSchedule", Interval("24 hour", "Schedule"), Ok));
                Assert.Equal(new[] { "TimeInterval=24" }, Values("AzureAccessToken"));
                Assert.Equal(Encrypted("ClientId", "sync-app", "ClientSecret", "s3cret", "TenantId", "contoso"), Values("AzureAD"));
                Assert.Equal(new[] { "Schedule time interval", "Please select valid time interval" },
                    w.Click("btnSchedule", Interval("169 hour", "Schedule", "Cancel"), Ok));
                Assert.Equal(new[] { "TimeInterval=24" }, Values("AzureAccessToken"));
            }
        }

        // Job 7: deleting the selected properties removes them, and a property's groups with their
        // members; on the Host tab, a property's host groups with their hosts.
        private void DeleteProperty()
        {
            Db(@"INSERT INTO tblPropertiesList (PropertiesName, PropertiesType) VALUES ('Manufacturer', 'Host');
                INSERT INTO tblHostGroups (HostGroupName, PropertiesID) SELECT 'Dell', PropertiesID FROM tblPropertiesList WHERE PropertiesName = 'Manufacturer';
                INSERT INTO tblHostGroups (HostGroupName) VALUES ('Lab');
                INSERT INTO tblHostDetails (HostName) VALUES ('ws-01');
                INSERT INTO tblUserNameHostGroup (HostName, HostGroupId) SELECT h.HostID, g.HostGroupId FROM tblHostDetails h, tblHostGroups g;
                INSERT INTO tblPropertiesList (PropertiesName, PropertiesType) VALUES ('Department', 'User');
                INSERT INTO tblPropertiesList (PropertiesName, PropertiesType) VALUES ('JobTitle', 'User');
                INSERT INTO tblPropertiesList (PropertiesName, PropertiesType) VALUES ('City', 'User');
                INSERT INTO tblGroups (GroupName, PropertiesID) SELECT 'Sales', PropertiesID FROM tblPropertiesList WHERE PropertiesName = 'Department';
                INSERT INTO tblGroups (GroupName) VALUES ('Manual');
                INSERT INTO tblUserDetails (UserName) VALUES ('anna');
                INSERT INTO tblUserNameGroup (UserName, GroupId) SELECT u.UserID, g.GroupId FROM tblUserDetails u, tblGroups g");
            using (Window w = new Window())
            {
                foreach (Xceed.Grid.DataRow r in w.Grid.DataRows.Where(r => (string)r.Cells[0].Value != "City").ToList()) w.Grid.SelectedRows.Add(r);
                Assert.Equal(new[] { "Do you want to delete the Properties? It will unmap all related groups", "Successfully Deleted." },
                    w.Click("btnDeleteGroup", Yes, Ok));
                Assert.Equal(new[] { "City" }, w.Rows());
            }
            Assert.Equal(new[] { "Manufacturer|Host", "City|User" }, Db(Properties));
            Assert.Equal(new[] { "Manual|anna" }, Db("SELECT g.GroupName, u.UserName FROM tblGroups g LEFT JOIN tblUserNameGroup m ON m.GroupId = g.GroupId LEFT JOIN tblUserDetails u ON u.UserID = m.UserName"));

            using (Window w = new Window())
            {
                w.Tab("stcGroup", "Host");
                w.Grid.SelectedRows.Add(w.Grid.DataRows.Single());
                Assert.Equal(new[] { "Do you want to delete the Properties? It will unmap all related groups", "Successfully Deleted." },
                    w.Click("btnDeleteGroup", Yes, Ok));
            }
            Assert.Equal(new[] { "City|User" }, Db(Properties));
            Assert.Equal(new[] { "Lab|ws-01" }, Db("SELECT g.HostGroupName, h.HostName FROM tblHostGroups g LEFT JOIN tblUserNameHostGroup m ON m.HostGroupId = g.HostGroupId LEFT JOIN tblHostDetails h ON h.HostID = m.HostName"));
        }

        // Job 8: leaving the User tab saves its properties; the Host tab shows the Host ones with
        // the Graph device model's names to choose from; back on User its saved ones show again.
        private void SwitchUserHost()
        {
            Db("INSERT INTO tblPropertiesList (PropertiesName, PropertiesType) VALUES ('OperatingSystem', 'Host')");
            using (Window w = new Window())
            {
                w.Type("Department");
                w.Tab("stcGroup", "Host");
                Assert.Equal(new[] { "OperatingSystem" }, w.Rows());
                Assert.Equal("Host Properties Name", w.Grid.Columns[0].FieldName);
                Assert.Contains("OperatingSystemVersion", w.Choices());
                Assert.Equal(new[] { "OperatingSystem|Host", "Department|User" }, Db(Properties));
                w.Tab("stcGroup", "User");
                Assert.Equal(new[] { "Department" }, w.Rows());
            }
        }

        // Job 9: on the AD tab the choices are the attributes of the directory's first user; back on
        // the Azure tab, the Graph user model's property names.
        private void SwitchAzureAd()
        {
            using (Window w = new Window())
            {
                w.Fill(Ad);
                w.Tab("sTabConfig", "AD");
                Assert.Equal(new[] { "cn", "department", "objectclass" }, w.Choices().Cast<string>().Select(s => s.ToLowerInvariant()).Intersect(new[] { "cn", "department", "objectclass" }).OrderBy(s => s));
                Assert.DoesNotContain("JobTitle", w.Choices());
                w.Tab("sTabConfig", "AzureAD");
                Assert.Contains("JobTitle", w.Choices());
            }
        }

        // Job 5: Run Sync Manually checks the Azure values, saves them and starts the sync program,
        // which then groups the users by their saved property.
        private void RunSyncNow()
        {
            PointAzureAtStandIn();
            Db(@"INSERT INTO tblUserDetails (UserName) VALUES ('anna'); INSERT INTO tblUserDetails (UserName) VALUES ('bert');
                INSERT INTO tblPropertiesList (PropertiesName, PropertiesType) VALUES ('Department', 'User')");
            const string groups = "SELECT g.GroupName, u.UserName FROM tblGroups g JOIN tblUserNameGroup m ON m.GroupId = g.GroupId JOIN tblUserDetails u ON u.UserID = m.UserName ORDER BY u.UserName";
            using (Window w = new Window())
            {
                w.Fill(Azure);
                Assert.Equal(new[] { "Successfully Configured.", "Successfully sync." }, w.Click("btnManually", Ok, Ok));
                Window.Pump(() => Db(groups).Length == 2);
            }
            Assert.Equal(new[] { "Sales|anna", "Sales|bert" }, Db(groups));
        }

        // Job 10: Exit after a change asks to save: No closes the window unsaved; Yes saves the values
        // and properties, then closes it, but leaves it open, unsaved, when Save's own check fails.
        private void ExitAsksToSave()
        {
            using (Window w = new Window())
            {
                w.Fill(Azure);
                w.Type("Department");
                Assert.Equal(new[] { "Do you want to save the changes?" }, w.Click("btnClose", ModalAnswers.Press(DialogResult.No)));
                Assert.True(w.Form.IsDisposed);
            }
            Assert.Empty(Values("AzureAD"));
            Assert.Empty(Db(Properties));
            using (Window w = new Window())
            {
                w.Type("Department");
                Assert.Equal(new[] { "Do you want to save the changes?", "Please enter Tenant ID, Client Id and Client Secret." }, w.Click("btnClose", Yes, Ok));
                DateTime until = DateTime.Now.AddSeconds(3);
                Window.Pump(() => w.Form.IsDisposed || DateTime.Now > until);
                Assert.False(w.Form.IsDisposed);
                Assert.Empty(Db(Properties));
                w.Fill(Azure);
                Assert.Equal(new[] { "Do you want to save the changes?", "Successfully Saved." }, w.Click("btnClose", Yes, Ok));
                Window.Pump(() => w.Form.IsDisposed);
                Assert.True(w.Form.IsDisposed);
            }
            Assert.Equal(Encrypted("ClientId", "sync-app", "ClientSecret", "s3cret", "TenantId", "contoso"), Values("AzureAD"));
            Assert.Equal(new[] { "Department|User" }, Db(Properties));
        }
    }

    public class DirectoryConfigTests : IClassFixture<ConfiguratorDomain>
    {
        private readonly ConfiguratorDomain domain;

        public DirectoryConfigTests(ConfiguratorDomain domain)
        {
            this.domain = domain;
        }

        [Fact] public void SaveAndLoad() => domain.Run("SaveAndLoad");
        [Fact] public void TestConnection() => domain.Run("TestConnection");
        [Fact] public void DeleteConfiguration() => domain.Run("DeleteConfiguration");
        [Fact] public void Schedule() => domain.Run("Schedule");
        [Fact] public void DeleteProperty() => domain.Run("DeleteProperty");
        [Fact] public void SwitchUserHost() => domain.Run("SwitchUserHost");
        [Fact] public void SwitchAzureAd() => domain.Run("SwitchAzureAd");
        [Fact] public void RunSyncNow() => domain.Run("RunSyncNow");
        [Fact] public void ExitAsksToSave() => domain.Run("ExitAsksToSave");
    }
}
