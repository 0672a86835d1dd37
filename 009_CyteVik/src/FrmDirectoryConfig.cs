/*
 * Edits the settings used for directory sync against one of two back ends: Azure AD (tenant id,
 * client id, client secret) or on-premises AD over LDAP (path, user name, password). It also edits
 * the lists of property names stored in the local database for the "User" and "Host" group tabs.
 * On load, encrypted values are read from the HKLM registry into the text boxes, and the grid is
 * filled with stored names. The grid's dropdown offers property names found by reflection over the
 * Graph User or Device model, or the attribute names of the first LDAP search hit. Saving one back
 * end's credentials removes the other's, and the isEdited flag drives the save prompt on Exit.
 */
using DevComponents.DotNetBar;
using MiroTo;
using Microsoft.Graph;
using Microsoft.Identity.Client;
using Microsoft.Win32;
using System;
using System.Collections;
using System.Collections.Generic;
using System.Data;
using System.Diagnostics;
using System.DirectoryServices;
using System.Drawing;
using System.IO;
using System.Threading.Tasks;
using System.Timers;
using System.Windows.Forms;
using Xceed.Grid;
using Xceed.Grid.Editors;

namespace CyteVik
{
    public partial class FrmDirectoryConfig : Office2007Form
    {
        /// <summary>
        /// Only leaving one of the three Azure text boxes or changing a grid cell sets this flag.
        /// btnSave_Click clears it once its field checks pass, and btnClose_Click reads it to
        /// decide whether to offer saving.
        /// </summary>
        private bool isEdited;
        /// <summary>
        /// Built once by SetGridStyle and applied to gridGroupAdmin. stcGroup_SelectedTabChanging
        /// applies it again through SetGridStyle on every group tab switch.
        /// </summary>
        private StyleSheet styleSheet = new StyleSheet();
        private static string[] scopes = new string[] { "User.Read" };
        private static IPublicClientApplication publicClientApp;
        /// <summary>
        /// One instance is reused for the life of the form. GridSizeCall clears the footer rows and
        /// adds this row back after every reload, so the grid keeps exactly one row for typing new
        /// property names.
        /// </summary>
        private InsertionRow insertionRow = new InsertionRow();

        /// <summary>
        /// The Xceed licence key is assigned before InitializeComponent creates the grid. The style
        /// sheet is applied only afterwards, because gridGroupAdmin must exist by then.
        /// </summary>
        public FrmDirectoryConfig()
        {
            Licenser.LicenseKey = "YOUR-XCEED-GRID-LICENSE-KEY";
            InitializeComponent();
            SetGridStyle();
        }


        /// <summary>
        /// Sets colours and fonts for each grid part in one style sheet, then applies the whole
        /// sheet to gridGroupAdmin at once. Any exception is shown in a message box and not
        /// rethrown.
        /// </summary>
        private void SetGridStyle()
        {
            try
            {
                styleSheet.Grid.BorderStyle = BorderStyle.None;
                styleSheet.Grid.BackColor = Color.White;
                styleSheet.Grid.ForeColor = Color.Black;
                styleSheet.Grid.Font = new Font("Verdana", 8.25f);
                styleSheet.Grid.SelectionBackColor = Color.FromArgb(87, 104, 169);
                styleSheet.Grid.SelectionForeColor = Color.Black;
                styleSheet.Grid.InactiveSelectionBackColor = Color.FromArgb(176, 183, 214);
                styleSheet.Grid.InactiveSelectionForeColor = Color.Black;
                styleSheet.Grid.GridLineColor = Color.LightGray;
                styleSheet.FixedFooter.ForeColor = Color.FromArgb(23, 40, 111);
                styleSheet.FixedFooter.BackColor = Color.FromArgb(246, 246, 251);
                styleSheet.FixedFooter.Font = new Font(styleSheet.Grid.Font, FontStyle.Bold);
                styleSheet.FixedHeader.ForeColor = styleSheet.FixedFooter.ForeColor;
                styleSheet.FixedHeader.BackColor = styleSheet.FixedFooter.BackColor;
                styleSheet.FixedHeader.Font = styleSheet.FixedFooter.Font;
                styleSheet.GridFooter.BackColor = Color.FromArgb(246, 246, 251);
                styleSheet.GridHeader.BackColor = styleSheet.GridFooter.BackColor;
                styleSheet.ColumnManagerRow.BackColor = Color.FromArgb(232, 233, 239);
                styleSheet.ColumnManagerRow.ForeColor = Color.FromArgb(136, 53, 1);
                styleSheet.ColumnManagerRow.Font = new Font(styleSheet.Grid.Font, FontStyle.Bold);
                styleSheet.RowSelectorPane.BackColor = styleSheet.ColumnManagerRow.BackColor;
                styleSheet.GroupByRow.BackColor = Color.FromArgb(197, 197, 201);
                styleSheet.GroupByRow.CellBackColor = styleSheet.ColumnManagerRow.BackColor;
                styleSheet.GroupByRow.CellForeColor = styleSheet.ColumnManagerRow.ForeColor;
                styleSheet.GroupByRow.CellFont = styleSheet.ColumnManagerRow.Font;
                styleSheet.GroupMargin.BackColor = Color.FromArgb(236, 236, 241);
                styleSheet.GroupManagerRow.BackColor = styleSheet.GroupMargin.BackColor;
                // Two data row styles replace any added before, and data rows cycle through them
                // in order; only the first sets a back colour.
                styleSheet.DataRows.Clear();
                styleSheet.DataRows.Add(new VisualGridElementStyle());
                styleSheet.DataRows[0].ForeColor = Color.FromArgb(23, 40, 111);
                styleSheet.DataRows[0].BackColor = Color.FromArgb(254, 235, 200);
                styleSheet.DataRows.Add(new VisualGridElementStyle());
                styleSheet.DataRows[1].ForeColor = Color.FromArgb(29, 50, 139);
                // Applying the sheet takes over the grid's current look. GroupAdminGridStyle may
                // then override the selection colours set above.
                gridGroupAdmin.ApplyStyleSheet(styleSheet);
            }
            catch (Exception ex)
            {
                MessageBox.Show(ex.Message, "FENROTOR Directory Configurator", MessageBoxButtons.OK, MessageBoxIcon.Error);
            }
        }
        /// <summary>
        /// The registry is read first so the text boxes, and possibly the selected config tab, are
        /// set before the grid loads. The grid always starts on "User" with a null list, so its
        /// first dropdown comes from the Graph User model whichever config tab is selected.
        /// </summary>
        private void FrmDirectoryConfig_Load(object sender, EventArgs e)
        {
            RetriveConfiguration();
            LoadPropertiesGrid("User", null);
        }

        /// <summary>
        /// Rebuilds gridGroupAdmin from nothing. type is the group tab name ("User" or "Host") and
        /// forms both the column header ("User Properties Name") and the database filter. A null
        /// dpItems means the dropdown is built by reflection; a non-null list is used as given, and
        /// an empty list gives an empty dropdown. Errors are shown, not rethrown.
        /// </summary>
        private void LoadPropertiesGrid(string type, List<string> dpItems)
        {
            try
            {
                gridGroupAdmin.DataRows.Clear();
                gridGroupAdmin.Columns.Clear();

                Column col1GroupName = new Column(type + " Properties Name", typeof(string));
                col1GroupName.Width = 320;
                gridGroupAdmin.Columns.Add(col1GroupName);
                gridGroupAdmin.Columns[0].VisibleIndex = 0;

                GroupAdminGridStyle();
                // A null type becomes "" and each single quote is doubled before the value is
                // joined into the SQL, so a value like O'Neil is sent as O''Neil. Only rows whose
                // PropertiesType equals the tab name are read.
                DataSet ds = LocalDbSync.GetDataSetFromQuery("SELECT PropertiesName  FROM tblPropertiesList where PropertiesType ='" + (type ?? "").Replace("'", "''") + "'");
                if (ds.Tables[0].Rows.Count > 0)
                {
                    for (int i = 0; i < ds.Tables[0].Rows.Count; i++)
                    {
                        // Rows were cleared above, so the row made by AddNew on pass i is at index
                        // i. Each loaded name is set once and then marked read-only: stored names
                        // can be removed with the delete button but not edited, and new ones come
                        // through the insertion row.
                        gridGroupAdmin.BeginInit();
                        gridGroupAdmin.DataRows.AddNew();
                        gridGroupAdmin.DataRows[i].BeginEdit();
                        gridGroupAdmin.DataRows[i].Cells[0].Value = ds.Tables[0].Rows[i]["PropertiesName"].ToString();
                        gridGroupAdmin.DataRows[i].EndEdit();
                        gridGroupAdmin.DataRows[i].ReadOnly = true;
                        gridGroupAdmin.EndInit();
                    }
                }

                Xceed.Editors.WinComboBox combo = new Xceed.Editors.WinComboBox();
                if (dpItems == null)
                {
                    // Any type other than "User", such as "Host", takes its choices from the Graph
                    // Device model instead.
                    if (type == "User")
                    {
                        var properties = typeof(Microsoft.Graph.Models.User).GetProperties(System.Reflection.BindingFlags.Public | System.Reflection.BindingFlags.Instance);
                        foreach (var prop in properties)
                        {
                            // Each item is a one-element object array, giving a single-column
                            // combo that holds the public instance property names.
                            combo.Items.Add(new object[] { prop.Name });
                        }
                    }
                    else
                    {
                        var properties = typeof(Microsoft.Graph.Models.Device).GetProperties(System.Reflection.BindingFlags.Public | System.Reflection.BindingFlags.Instance);
                        foreach (var prop in properties)
                        {
                            combo.Items.Add(new object[] { prop.Name });
                        }
                    }


                }
                else
                {
                    foreach (var dpitem in dpItems)
                    {
                        combo.Items.Add(new object[] { dpitem });
                    }
                }

                combo.DropDownSize = new Size(320, 98);
                // The combo becomes the cell editor for the only column, so both typed-in rows and
                // edited rows choose from this list.
                col1GroupName.CellEditorManager = new Xceed.Grid.Editors.ComboBoxEditor(combo);


                Cursor.Current = Cursors.Default;
                // Footer rows are cleared here and again in GridSizeCall, which then adds the
                // shared insertion row back.
                gridGroupAdmin.FooterRows.Clear();
                GridSizeCall();

            }
            catch (Exception ex)
            {
                MessageBox.Show(ex.Message, "FENROTOR Directory Configurator", MessageBoxButtons.OK, MessageBoxIcon.Error);
            }
        }

        /// <summary>
        /// Puts the shared insertion row back as the only footer row and hooks width tracking onto
        /// the columns. Columns are new after each LoadPropertiesGrid, so the handler lands on
        /// fresh columns each time.
        /// </summary>
        private void GridSizeCall()
        {
            try
            {


                insertionRow.Height = 20;
                gridGroupAdmin.FooterRows.Clear();
                gridGroupAdmin.FooterRows.Add(insertionRow);
                gridGroupAdmin.Refresh();

                foreach (Xceed.Grid.Column column in gridGroupAdmin.Columns)
                {
                    // With the single column built by LoadPropertiesGrid, VisibleIndex is 0 and
                    // Count is 1. The test holds, so the handler is attached.
                    if (column.VisibleIndex != gridGroupAdmin.Columns.Count)
                    {
                        column.WidthChanged += new EventHandler(column_WidthChangedGrid);
                    }
                }

            }
            catch (Exception ex)
            {
                MessageBox.Show(ex.Message, "FENROTOR Directory Configurator", MessageBoxButtons.OK, MessageBoxIcon.Error);
            }
        }
        /// <summary>
        /// On Windows NT family systems whose major version is not 3, 4 or 5, replaces the
        /// selection colours from the style sheet with Snow and Black, and gives the selection
        /// visual style blue text. On other systems the style sheet colours stay.
        /// </summary>
        private void GroupAdminGridStyle()
        {
            try
            {
                if (Environment.OSVersion.Platform == PlatformID.Win32NT && Environment.OSVersion.Version.Major != 3 && Environment.OSVersion.Version.Major != 4 && Environment.OSVersion.Version.Major != 5)
                {
                    gridGroupAdmin.SelectionBackColor = Color.Snow;
                    gridGroupAdmin.SelectionForeColor = Color.Black;
                    gridGroupAdmin.SelectionVisualStyle.BackColor = Color.Snow;
                    gridGroupAdmin.SelectionVisualStyle.ForeColor = Color.Blue;
                }
            }
            catch (Exception ex)
            {
                MessageBox.Show(ex.Message, "FENROTOR Directory Configurator", MessageBoxButtons.OK, MessageBoxIcon.Error);
            }
        }

        /// <summary>
        /// Runs whenever the grid prepares a new data row. It ends the grid's initialisation and
        /// repaints.
        /// </summary>
        private void gridGroupAdmin_InitializingNewDataRow(object sender, InitializingNewDataRowEventArgs e)
        {
            try
            {
                gridGroupAdmin.EndInit();
                gridGroupAdmin.Refresh();
            }
            catch (Exception ex)
            {
                MessageBox.Show(ex.Message, "FENROTOR Directory Configurator", MessageBoxButtons.OK, MessageBoxIcon.Error);
            }
        }
        /// <summary>
        /// Fits visible columns to the grid's width. The width handlers are detached first, so the
        /// widths set here do not start column_WidthChangedGrid, and they are attached again at the
        /// end. With the designer's width of 361: 361 - 34 = 327, and columnWidth = 327 - 10 = 317.
        /// </summary>
        private void gridGroupAdmin_Resize(object sender, EventArgs e)
        {
            try
            {
                if (gridGroupAdmin.Columns != null)
                {
                    if (gridGroupAdmin.Columns.Count > 0)
                    {
                        foreach (Xceed.Grid.Column col in gridGroupAdmin.Columns)
                        {
                            col.WidthChanged -= new EventHandler(column_WidthChangedGrid);
                        }

                        int gridwidth = gridGroupAdmin.Size.Width;
                        gridwidth -= 34;
                        int columnWidth = 0;
                        // If the last column is hidden, columnWidth stays 0 and every visible
                        // column is set to width 0.
                        if (gridGroupAdmin.Columns[gridGroupAdmin.Columns.Count - 1].Visible)
                        {
                            columnWidth = gridwidth - 10;
                        }

                        foreach (Xceed.Grid.Column column in gridGroupAdmin.Columns)
                        {
                            if (column.Visible)
                            {
                                column.Width = columnWidth;
                            }
                        }

                        foreach (Xceed.Grid.Column col in gridGroupAdmin.Columns)
                        {
                            col.WidthChanged += new EventHandler(column_WidthChangedGrid);
                        }
                    }
                }
            }
            catch (Exception ex)
            {
                MessageBox.Show(ex.Message, "FENROTOR Directory Configurator", MessageBoxButtons.OK, MessageBoxIcon.Error);
            }
        }
        /// <summary>
        /// When one column's width changes, every other visible column gets the width that is left.
        /// For example, with grid width 361 and a dragged column of 100: 361 - 34 - 100 = 227, and
        /// 227 - 10 = 217 goes to each other visible column. With the single column
        /// LoadPropertiesGrid builds, no other column is changed.
        /// </summary>
        private void column_WidthChangedGrid(object sender, EventArgs e)
        {
            try
            {
                Xceed.Grid.Column column = (Xceed.Grid.Column)sender;
                if (gridGroupAdmin.Columns != null)
                {
                    if (gridGroupAdmin.Columns.Count > 0)
                    {
                        foreach (Xceed.Grid.Column col in gridGroupAdmin.Columns)
                        {
                            col.WidthChanged -= new EventHandler(column_WidthChangedGrid);
                        }

                        int remainingWidth = gridGroupAdmin.Size.Width;
                        remainingWidth -= 34;
                        remainingWidth -= column.Width;
                        int otherWidth = 0;
                        if (gridGroupAdmin.Columns[gridGroupAdmin.Columns.Count - 1].Visible)
                        {
                            otherWidth = remainingWidth - 10;
                        }

                        foreach (Xceed.Grid.Column col in gridGroupAdmin.Columns)
                        {
                            if (col.Index != column.Index)
                            {
                                if (col.Visible)
                                {
                                    col.Width = otherWidth;
                                }
                            }
                        }

                        foreach (Xceed.Grid.Column col in gridGroupAdmin.Columns)
                        {
                            col.WidthChanged += new EventHandler(column_WidthChangedGrid);
                        }
                    }
                }

            }
            catch (Exception ex)
            {
                MessageBox.Show(ex.Message, "FENROTOR Directory Configurator", MessageBoxButtons.OK, MessageBoxIcon.Error);
            }
        }
        /// <summary>
        /// Checks the credentials of the selected config tab and saves nothing. For Azure AD, a
        /// Graph users request that succeeds counts as a working setup. For AD, a subtree search
        /// for user objects runs, and the attribute names of the first hit become the grid's
        /// dropdown for the current group tab. The user filter is used even when that tab is
        /// "Host".
        /// </summary>
        private async void btnConfigureAzure_Click(object sender, EventArgs e)
        {
            try
            {
                if (sTabConfig.SelectedTab.Name == "AzureAD")
                {
                    if (txtAzureTenantID.Text.Trim() == "" || txtAzureClientID.Text.Trim() == "" || txtAzureClientSecret.Text.Trim() == "")
                    {
                        MessageBox.Show(this, "Please enter Tenant ID, Client Id and Client Secret.", "FENROTOR Directory Configurator", MessageBoxButtons.OK, MessageBoxIcon.Information);
                    }
                    else
                    {
                        try
                        {
                            // AzureSetting supplies an optional authority host, and a missing
                            // value reaches GraphHelper as null. The text box values are trimmed,
                            // as they are when saved.
                            var clientSecretCredential = new Azure.Identity.ClientSecretCredential(
                           txtAzureTenantID.Text.Trim(),
                           txtAzureClientID.Text.Trim(),
                           txtAzureClientSecret.Text.Trim(), GraphHelper.CredentialOptions(AzureSetting("AuthorityHost"))
                           );

                            var graphClient = GraphHelper.CreateGraphClient(clientSecretCredential, AzureSetting("GraphBaseUrl"));
                            // The users result is discarded; the call only checks that the
                            // credential and endpoints work. Any exception goes to the inner
                            // catch, so the success message is skipped.
                            await graphClient.Users.GetAsync();

                            MessageBox.Show("Successfully Configured.", "FENROTOR Directory Configurator", MessageBoxButtons.OK, MessageBoxIcon.Information);

                        }
                        catch (Exception ex)
                        {

                            MessageBox.Show(ex.Message, "FENROTOR Directory Configurator", MessageBoxButtons.OK, MessageBoxIcon.Error);
                        }
                    }
                }
                else
                {
                    if (txtLDAPPath.Text.Trim() == "" || txtUserName.Text.Trim() == "" || txtPassword.Text.Trim() == "")
                    {
                        MessageBox.Show(this, "Please enter LDAP path, User Name and Password.", "FENROTOR Directory Configurator", MessageBoxButtons.OK, MessageBoxIcon.Information);
                    }
                    else
                    {
                        using (DirectoryEntry entry = new DirectoryEntry(txtLDAPPath.Text.Trim()))
                        {
                            entry.Username = txtUserName.Text.Trim();
                            entry.Password = txtPassword.Text.Trim();

                            using (DirectorySearcher searcher = new DirectorySearcher(entry))
                            {
                                searcher.Filter = "(objectClass=user)";
                                searcher.SearchScope = SearchScope.Subtree;

                                try
                                {
                                    // The using has no braces, so it covers only the if statement,
                                    // and the result collection is disposed after it.
                                    using (SearchResultCollection results = searcher.FindAll())
                                    if (results.Count > 0)
                                    {
                                        List<string> dpItems = new List<string>();
                                        // Each entry's key is an attribute name. Only attributes
                                        // present on the first returned entry show up in the list.
                                        foreach (DictionaryEntry property in results[0].Properties)
                                        {
                                            dpItems.Add(property.Key.ToString());
                                        }
                                        LoadPropertiesGrid(stcGroup.SelectedTab.Name, dpItems);
                                    }
                                    // This message is shown even when the search found no entries,
                                    // in which case the grid is left as it was.
                                    MessageBox.Show("Successfully Configured.", "FENROTOR Directory Configurator", MessageBoxButtons.OK, MessageBoxIcon.Information);
                                }
                                catch (Exception ex)
                                {
                                    MessageBox.Show(ex.Message, "FENROTOR Directory Configurator", MessageBoxButtons.OK, MessageBoxIcon.Error);
                                }
                            }
                        }
                    }
                }
            }
            catch (Exception ex)
            {
                MessageBox.Show(ex.Message, "FENROTOR Directory Configurator", MessageBoxButtons.OK, MessageBoxIcon.Error);
            }
        }

        /// <summary>
        /// Returns a Task rather than void so btnClose_Click can await it; the designer wires the
        /// button with an async lambda. It validates only the fields of the selected config tab. It
        /// then writes that back end to the registry and stores the grid's names under the selected
        /// group tab's name.
        /// </summary>
        private async Task btnSave_Click(object sender, EventArgs e)
        {
            try
            {
                if (sTabConfig.SelectedTab.Name == "AzureAD")
                {
                    if (txtAzureTenantID.Text.Trim() == "" || txtAzureClientID.Text.Trim() == "" || txtAzureClientSecret.Text.Trim() == "")
                    {
                        MessageBox.Show(this, "Please enter Tenant ID, Client Id and Client Secret.", "FENROTOR Directory Configurator", MessageBoxButtons.OK, MessageBoxIcon.Information);
                        return;
                    }
                    else
                    {
                        // The flag is cleared only after the checks above pass. When they fail,
                        // the early return leaves it set, and btnClose_Click uses that to keep the
                        // form open.
                        isEdited = false;
                        SaveConfiguration("Azure");
                        // GetGroupNames includes the read-only loaded rows as well as new ones, so
                        // the full list is handed to SaveProperties for that group type.
                        await LocalDbSync.SaveProperties(GetGroupNames(), stcGroup.SelectedTab.Name);
                    }
                }
                else
                {
                    if (txtLDAPPath.Text.Trim() == "" || txtUserName.Text.Trim() == "" || txtPassword.Text.Trim() == "")
                    {
                        MessageBox.Show(this, "Please enter LDAP path, User Name and Password.", "FENROTOR Directory Configurator", MessageBoxButtons.OK, MessageBoxIcon.Information);
                        return;
                    }
                    else
                    {
                        isEdited = false;
                        SaveConfiguration("AD");
                        await LocalDbSync.SaveProperties(GetGroupNames(), stcGroup.SelectedTab.Name);

                    }
                }

                MessageBox.Show(this, "Successfully Saved.", "FENROTOR Directory Configurator", MessageBoxButtons.OK, MessageBoxIcon.Information);

            }
            catch (Exception ex)
            {
                MessageBox.Show(ex.Message, "FENROTOR Directory Configurator", MessageBoxButtons.OK, MessageBoxIcon.Error);
            }
        }

        /// <summary>
        /// Removes the saved credentials of both back ends after confirmation. Each key is opened
        /// for writing and skipped when absent. DeleteValue with false does not throw when a value
        /// is missing. All six text boxes are emptied, while the grid, the AzureAccessToken key and
        /// isEdited are left unchanged.
        /// </summary>
        private void btnDelete_Click(object sender, EventArgs e)
        {
            try
            {
                if (MessageBox.Show("Do you want to delete the saved configuration?", "Confirm Action", MessageBoxButtons.YesNo, MessageBoxIcon.Question) == DialogResult.Yes)
                {

                    // Opening the 64-bit view and naming WOW6432Node in the path reaches the key
                    // that a 32-bit process sees without that segment, whatever the bitness of
                    // this process. Every registry access in this form uses this pattern.
                    string path = @"SOFTWARE\WOW6432Node\FENROTOR World\FENROTOR FlexReport Core\LDAP\AzureAD\";
                    using (RegistryKey hk = RegistryKey.OpenBaseKey(RegistryHive.LocalMachine, RegistryView.Registry64))
                    {
                        using (RegistryKey key = hk.OpenSubKey(path, true))
                        {
                            if (key != null)
                            {
                                key.DeleteValue("TenantId", false);
                                key.DeleteValue("ClientId", false);
                                key.DeleteValue("ClientSecret", false);
                            }
                        }
                    }

                    path = @"SOFTWARE\WOW6432Node\FENROTOR World\FENROTOR FlexReport Core\LDAP\AD\";
                    using (RegistryKey hk = RegistryKey.OpenBaseKey(RegistryHive.LocalMachine, RegistryView.Registry64))
                    {
                        using (RegistryKey key = hk.OpenSubKey(path, true))
                        {
                            if (key != null)
                            {
                                key.DeleteValue("LDAPPath", false);
                                key.DeleteValue("LDAPUserID", false);
                                key.DeleteValue("LDAPPassword", false);
                            }
                        }
                    }

                    txtAzureTenantID.Text = "";
                    txtAzureClientID.Text = "";
                    txtAzureClientSecret.Text = "";

                    txtLDAPPath.Text = "";
                    txtUserName.Text = "";
                    txtPassword.Text = "";
                    MessageBox.Show("Successfully Deleted.", "FENROTOR Directory Configurator", MessageBoxButtons.OK, MessageBoxIcon.Information);
                }
            }
            catch (Exception ex)
            {
                MessageBox.Show(ex.Message, "FENROTOR Directory Configurator", MessageBoxButtons.OK, MessageBoxIcon.Error);
            }
        }
        /// <summary>
        /// For Azure AD, the credentials are checked against Graph and then saved, which also
        /// removes the AD values. For AD, the LDAP values are saved without a connection test.
        /// Either way, the sync executable is then started. An error caught in the inner Azure
        /// block is shown, but control still reaches the launch below.
        /// </summary>
        private async void btnManually_Click(object sender, EventArgs e)
        {
            try
            {
                if (sTabConfig.SelectedTab.Name == "AzureAD")
                {
                    if (txtAzureTenantID.Text.Trim() == "" || txtAzureClientID.Text.Trim() == "" || txtAzureClientSecret.Text.Trim() == "")
                    {
                        MessageBox.Show(this, "Please enter Tenant ID, Client Id and Client Secret.", "FENROTOR Directory Configurator", MessageBoxButtons.OK, MessageBoxIcon.Information);
                        return;
                    }
                    else
                    {
                        try
                        {
                            var clientSecretCredential = new Azure.Identity.ClientSecretCredential(
                                txtAzureTenantID.Text.Trim(),
                                txtAzureClientID.Text.Trim(),
                                txtAzureClientSecret.Text.Trim(), GraphHelper.CredentialOptions(AzureSetting("AuthorityHost"))
                            );

                            var graphClient = GraphHelper.CreateGraphClient(clientSecretCredential, AzureSetting("GraphBaseUrl"));
                            await graphClient.Users.GetAsync();

                            SaveConfiguration("Azure");
                            MessageBox.Show("Successfully Configured.", "FENROTOR Directory Configurator", MessageBoxButtons.OK, MessageBoxIcon.Information);

                        }
                        catch (Exception ex)
                        {
                            MessageBox.Show(ex.Message, "FENROTOR Directory Configurator", MessageBoxButtons.OK, MessageBoxIcon.Error);
                        }

                    }
                }
                else
                {
                    if (sTabConfig.SelectedTab.Name != "AzureAD")
                    {
                        if (txtLDAPPath.Text.Trim() == "" || txtUserName.Text.Trim() == "" || txtPassword.Text.Trim() == "")
                        {
                            MessageBox.Show(this, "Please enter LDAP path, User Name and Password.", "FENROTOR Directory Configurator", MessageBoxButtons.OK, MessageBoxIcon.Information);
                            return;
                        }
                        // SaveLDAP stores the LDAP values and removes the Azure ones and the
                        // stored access token.
                        SaveLDAP();
                    }
                }


                // The launch does not wait for the process, so the message below reports only that
                // it was started, not that the sync finished.
                ExecuteADService(sender, null);
                MessageBox.Show("Successfully sync.", "FENROTOR Directory Configurator", MessageBoxButtons.OK, MessageBoxIcon.Information);
            }
            catch (Exception ex)
            {
                MessageBox.Show(ex.Message, "FENROTOR Directory Configurator", MessageBoxButtons.OK, MessageBoxIcon.Error);
            }
        }

        /// <summary>
        /// Saves every fully filled credential set, asks for an interval and stores it. When both
        /// sets are complete, SaveLDAP runs first, and SaveConfiguration("Azure") then deletes the
        /// AD values it just wrote. Only the Azure values remain.
        /// </summary>
        private void btnSchedule_Click(object sender, EventArgs e)
        {
            try
            {
                if ((txtLDAPPath.Text.Trim() != "" && txtUserName.Text.Trim() != "" && txtPassword.Text.Trim() != "") || (txtAzureTenantID.Text.Trim() != "" && txtAzureClientID.Text.Trim() != "" && txtAzureClientSecret.Text.Trim() != ""))
                {
                    if (txtLDAPPath.Text.Trim() != "" && txtUserName.Text.Trim() != "" && txtPassword.Text.Trim() != "")
                    {
                        SaveLDAP();
                    }
                    if (txtAzureTenantID.Text.Trim() != "" && txtAzureClientID.Text.Trim() != "" && txtAzureClientSecret.Text.Trim() != "")
                    {
                        SaveConfiguration("Azure");
                    }
                    // Cancelling the dialog, or confirming without a value, returns before
                    // anything is written. A value of 0 or less skips the write and shows no
                    // message.
                    int? timeInterval = 0;
                    using (var inputDialog = new StyledInputDialog())
                    {
                        if (inputDialog.ShowDialog() == DialogResult.OK && inputDialog.UserInput.HasValue)
                        {
                            timeInterval = inputDialog.UserInput.Value;
                        }
                        else
                        {
                            return;
                        }
                    }
                    if (timeInterval != null && timeInterval > 0)
                    {

                        string path = @"SOFTWARE\WOW6432Node\FENROTOR World\FENROTOR FlexReport Core\LDAP\AzureAccessToken\";
                        using (RegistryKey hk = RegistryKey.OpenBaseKey(RegistryHive.LocalMachine, Microsoft.Win32.RegistryView.Registry64))
                        {
                            using (RegistryKey key = hk.CreateSubKey(path))
                            {
                                if (key != null)
                                {
                                    // The interval is stored as a plain decimal string, for
                                    // example "15", in the AzureAccessToken key. Unlike the
                                    // credentials, it is not encrypted.
                                    key.SetValue("TimeInterval", timeInterval.ToString());
                                    key.Close();
                                }
                            }
                        }
                        MessageBox.Show("Schedule successfully.", "FENROTOR Directory Configurator", MessageBoxButtons.OK, MessageBoxIcon.Information);
                    }
                }
                else
                {
                    MessageBox.Show("Please Configure first then you schedule sync.", "FENROTOR Directory Configurator", MessageBoxButtons.OK, MessageBoxIcon.Information);
                }
            }
            catch (Exception ex)
            {
                MessageBox.Show(ex.Message, "FENROTOR Directory Configurator", MessageBoxButtons.OK, MessageBoxIcon.Error);
            }
        }

        /// <summary>
        /// When isEdited is set and the user answers Yes, the full save runs first. Answering No,
        /// or having no edits, closes the form with nothing saved.
        /// </summary>
        private async void btnClose_Click(object sender, EventArgs e)
        {
            try
            {
                if (isEdited)
                {
                    if (MessageBox.Show("Do you want to save the changes?", "Confirm Action", MessageBoxButtons.YesNo, MessageBoxIcon.Question) == DialogResult.Yes)
                    {
                        // btnSave_Click is awaited, so its work is done before the properties are
                        // saved again here; when its checks fail it leaves isEdited set and the form
                        // stays open.
                        await this.btnSave_Click(sender, e);
                        if (isEdited) return;
                        await LocalDbSync.SaveProperties(GetGroupNames(), stcGroup.SelectedTab.Name);
                    }
                }
                this.Close();
            }
            catch (Exception ex)
            {
                MessageBox.Show(ex.Message, "FENROTOR Directory Configurator", MessageBoxButtons.OK, MessageBoxIcon.Error);
            }
        }
        /// <summary>
        /// For each selected row, the name is looked up with GetPropertiesGroupIDs. A non-empty
        /// result sends the name to DeleteGroups_Map; otherwise DeletePropertie removes it. Each
        /// call is awaited in turn, and the grid is then reloaded from the table.
        /// </summary>
        private async void btnDeleteGroup_Click(object sender, EventArgs e)
        {
            try
            {
                if (gridGroupAdmin.SelectedRows.Count == 0)
                {
                    MessageBox.Show(this, "Please select row to delete group name.", "FENROTOR Directory Configurator", MessageBoxButtons.OK, MessageBoxIcon.Information);
                    return;
                }


                if (MessageBox.Show("Do you want to delete the Properties? It will unmap all related groups", "Confirm Action", MessageBoxButtons.YesNo, MessageBoxIcon.Question) == DialogResult.Yes)
                {
                    foreach (Xceed.Grid.DataRow dr in gridGroupAdmin.SelectedRows)
                    {
                        if (LocalDbSync.GetPropertiesGroupIDs(dr.Cells[0].Value.ToString().Trim()) != "")
                        {

                            await LocalDbSync.DeleteGroups_Map((dr.Cells[0].Value.ToString().Trim()));
                        }
                        else
                            await LocalDbSync.DeletePropertie(dr.Cells[0].Value.ToString().Trim());
                    }
                    // The reload passes null, so the dropdown is rebuilt from the Graph models
                    // even when the AD tab is selected.
                    LoadPropertiesGrid(stcGroup.SelectedTab.Name, null);

                    GroupAdminGridStyle();

                    MessageBox.Show(this, "Successfully Deleted.", "FENROTOR Directory Configurator", MessageBoxButtons.OK, MessageBoxIcon.Information);
                }
            }
            catch (Exception ex)
            {
                MessageBox.Show(ex.Message, "FENROTOR Directory Configurator", MessageBoxButtons.OK, MessageBoxIcon.Error);
            }
        }

        private void txtAzureTenantID_Leave(object sender, EventArgs e)
        {
            // Leaving the box sets the flag even when its text was not changed.
            isEdited = true;
        }

        private void txtAzureClientID_Leave(object sender, EventArgs e)
        {
            isEdited = true;
        }

        private void txtAzureClientSecret_Leave(object sender, EventArgs e)
        {
            isEdited = true;
        }
        private void dataRowTemplate1_CellValueChanged(object sender, EventArgs e)
        {
            isEdited = true;
        }

        /// <summary>
        /// Both group tabs share one panel and one grid, so switching tabs saves the grid's names
        /// under the old tab's name and then reloads for the new tab. The grid style is reset
        /// first. With the AD tab selected, the dropdown comes from LDAP user or computer
        /// attributes. An empty list from GetLdapAttributes leaves the dropdown empty.
        /// </summary>
        private async void stcGroup_SelectedTabChanging(object sender, SuperTabStripSelectedTabChangingEventArgs e)
        {
            try
            {
                SetGridStyle();

                await LocalDbSync.SaveProperties(GetGroupNames(), e.OldValue.Name);
                if (sTabConfig.SelectedTab.Name == "AzureAD")
                {
                    LoadPropertiesGrid(e.NewValue.Name, null);
                }
                else
                {
                    var dpItems = await GetLdapAttributes(e.NewValue.Name);
                    LoadPropertiesGrid(e.NewValue.Name, dpItems);
                }
                GroupAdminGridStyle();
            }
            catch (Exception ex)
            {
                MessageBox.Show(ex.Message, "FENROTOR Directory Configurator", MessageBoxButtons.OK, MessageBoxIcon.Error);
            }
        }

        /// <summary>
        /// Reloads the grid for the current group tab with the dropdown source of the config tab
        /// being switched to. The grid is not saved first, so rows typed since the last save are
        /// replaced by what the table holds.
        /// </summary>
        private async void sTabConfig_SelectedTabChanging(object sender, SuperTabStripSelectedTabChangingEventArgs e)
        {
            try
            {
                if (e.NewValue.Name == "AzureAD")
                {
                    LoadPropertiesGrid(stcGroup.SelectedTab.Name, null);
                }
                else
                {
                    var dpItems = await GetLdapAttributes(stcGroup.SelectedTab.Name);
                    LoadPropertiesGrid(stcGroup.SelectedTab.Name, dpItems);
                }
                GroupAdminGridStyle();
            }
            catch (Exception ex)
            {
                MessageBox.Show(ex.Message, "FENROTOR Directory Configurator", MessageBoxButtons.OK, MessageBoxIcon.Error);
            }
        }

        /// <summary>
        /// "Azure" deletes the AD values and writes the three Azure values, encrypted, into the
        /// AzureAD key, which CreateSubKey makes when absent. Any other type goes to SaveLDAP.
        /// Errors are shown and not rethrown, so callers continue with their next step.
        /// </summary>
        private void SaveConfiguration(string type)
        {
            if (type == "Azure")
            {
                try
                {
                    string path = @"SOFTWARE\WOW6432Node\FENROTOR World\FENROTOR FlexReport Core\LDAP\AD\";
                    using (RegistryKey hk = RegistryKey.OpenBaseKey(RegistryHive.LocalMachine, RegistryView.Registry64))
                    {
                        using (RegistryKey key = hk.OpenSubKey(path, true))
                        {
                            if (key != null)
                            {
                                key.DeleteValue("LDAPPath", false);
                                key.DeleteValue("LDAPUserID", false);
                                key.DeleteValue("LDAPPassword", false);
                            }
                        }
                    }


                    path = @"SOFTWARE\WOW6432Node\FENROTOR World\FENROTOR FlexReport Core\LDAP\AzureAD\";

                    using (RegistryKey hk = RegistryKey.OpenBaseKey(RegistryHive.LocalMachine, RegistryView.Registry64))
                    {
                        using (RegistryKey key = hk.CreateSubKey(path, true))
                        {
                            if (key != null)
                            {
                                // RetriveConfiguration reverses these with GraphHelper.Decrypt.
                                // The values are trimmed as the connection tests trim them.
                                key.SetValue("TenantId", MiroTo.GraphHelper.Encrypt(txtAzureTenantID.Text.Trim()));
                                key.SetValue("ClientId", MiroTo.GraphHelper.Encrypt(txtAzureClientID.Text.Trim()));
                                key.SetValue("ClientSecret", MiroTo.GraphHelper.Encrypt(txtAzureClientSecret.Text.Trim()));
                            }
                        }
                    }

                }
                catch (Exception ex)
                {
                    MessageBox.Show(ex.Message, "FENROTOR Directory Configurator", MessageBoxButtons.OK, MessageBoxIcon.Error);
                }
            }
            else
            {
                SaveLDAP();
            }

        }
        /// <summary>
        /// Removes the Azure values and the AccessToken value, then writes the three LDAP values
        /// encrypted. CreateSubKey on the token key creates the key if it is absent, so the delete
        /// always has a key to work on. TimeInterval in that key is kept.
        /// </summary>
        private void SaveLDAP()
        {
            try
            {
                string path = @"SOFTWARE\WOW6432Node\FENROTOR World\FENROTOR FlexReport Core\LDAP\AzureAD\";
                using (RegistryKey hk = RegistryKey.OpenBaseKey(RegistryHive.LocalMachine, RegistryView.Registry64))
                {
                    using (RegistryKey key = hk.OpenSubKey(path, true))
                    {
                        if (key != null)
                        {
                            key.DeleteValue("TenantId", false);
                            key.DeleteValue("ClientId", false);
                            key.DeleteValue("ClientSecret", false);
                        }
                    }
                }
                path = @"SOFTWARE\WOW6432Node\FENROTOR World\FENROTOR FlexReport Core\LDAP\AzureAccessToken\";
                using (RegistryKey hk = RegistryKey.OpenBaseKey(RegistryHive.LocalMachine, RegistryView.Registry64))
                {
                    using (RegistryKey key = hk.CreateSubKey(path, true))
                    {
                        if (key != null)
                        {
                            key.DeleteValue("AccessToken", false);
                        }
                    }
                }


                path = @"SOFTWARE\WOW6432Node\FENROTOR World\FENROTOR FlexReport Core\LDAP\AD\";
                using (RegistryKey hk = RegistryKey.OpenBaseKey(RegistryHive.LocalMachine, RegistryView.Registry64))
                {
                    using (RegistryKey key = hk.CreateSubKey(path))
                    {
                        if (key != null)
                        {
                            key.SetValue("LDAPPath", MiroTo.GraphHelper.Encrypt(txtLDAPPath.Text.Trim()));
                            key.SetValue("LDAPUserID", MiroTo.GraphHelper.Encrypt(txtUserName.Text.Trim()));
                            key.SetValue("LDAPPassword", MiroTo.GraphHelper.Encrypt(txtPassword.Text.Trim()));
                            key.Close();
                        }
                    }
                }





            }
            catch (Exception ex)
            {
                MessageBox.Show(ex.Message, "FENROTOR Directory Configurator", MessageBoxButtons.OK, MessageBoxIcon.Error);
            }
        }

        /// <summary>
        /// Reads both keys read-only and fills the text boxes, decrypting only values that are
        /// non-empty strings. A missing value, or one of another registry type, reads as null and
        /// leaves the box empty. Azure values select tab 0, and an LDAP path then selects tab 1, so
        /// when both are stored the AD tab ends up selected.
        /// </summary>
        private void RetriveConfiguration()
        {
            try
            {
                string path = @"SOFTWARE\WOW6432Node\FENROTOR World\FENROTOR FlexReport Core\LDAP\AzureAD\";
                using (RegistryKey hk = RegistryKey.OpenBaseKey(RegistryHive.LocalMachine, RegistryView.Registry64))
                {
                    using (RegistryKey key = hk.OpenSubKey(path))
                    {
                        if (key != null)
                        {
                            txtAzureTenantID.Text = string.IsNullOrEmpty(key.GetValue("TenantId") as string) ? string.Empty : MiroTo.GraphHelper.Decrypt(key.GetValue("TenantId") as string);
                            txtAzureClientID.Text = string.IsNullOrEmpty(key.GetValue("ClientId") as string) ? string.Empty : MiroTo.GraphHelper.Decrypt(key.GetValue("ClientId") as string);
                            txtAzureClientSecret.Text = string.IsNullOrEmpty(key.GetValue("ClientSecret") as string) ? string.Empty : MiroTo.GraphHelper.Decrypt(key.GetValue("ClientSecret") as string);

                            if (txtAzureTenantID.Text != "")
                            {
                                sTabConfig.SelectedTabIndex = 0;
                            }
                        }
                    }
                }

                path = @"SOFTWARE\WOW6432Node\FENROTOR World\FENROTOR FlexReport Core\LDAP\AD\";
                using (RegistryKey hk = RegistryKey.OpenBaseKey(RegistryHive.LocalMachine, RegistryView.Registry64))
                {
                    using (RegistryKey key = hk.OpenSubKey(path))
                    {
                        if (key != null)
                        {
                            txtLDAPPath.Text = string.IsNullOrEmpty(key.GetValue("LDAPPath") as string) ? string.Empty : MiroTo.GraphHelper.Decrypt(key.GetValue("LDAPPath") as string);
                            txtUserName.Text = string.IsNullOrEmpty(key.GetValue("LDAPUserID") as string) ? string.Empty : MiroTo.GraphHelper.Decrypt(key.GetValue("LDAPUserID") as string);
                            txtPassword.Text = string.IsNullOrEmpty(key.GetValue("LDAPPassword") as string) ? string.Empty : MiroTo.GraphHelper.Decrypt(key.GetValue("LDAPPassword") as string);
                            if (txtLDAPPath.Text != "")
                            {
                                sTabConfig.SelectedTabIndex = 1;
                            }
                            key.Close();
                        }
                    }
                }





            }
            catch (Exception ex)
            {
                MessageBox.Show(ex.Message, "FENROTOR Directory Configurator", MessageBoxButtons.OK, MessageBoxIcon.Error);
            }
        }

        /// <summary>
        /// Collects the first cell of every data row that is not null or blank. Values are tested
        /// trimmed but stored as they are. If an error occurs, the names gathered so far are
        /// returned after a message.
        /// </summary>
        private List<string> GetGroupNames()
        {
            List<string> groupNames = new List<string>();

            try
            {
                foreach (Xceed.Grid.DataRow drow in gridGroupAdmin.DataRows)
                {
                    if (drow.Cells[0].Value != null && drow.Cells[0].Value.ToString().Trim() != "")
                    {
                        groupNames.Add((drow.Cells[0].Value.ToString()));
                    }
                }
                return groupNames;
            }
            catch (Exception ex)
            {
                MessageBox.Show(ex.Message, "FENROTOR Directory Configurator", MessageBoxButtons.OK, MessageBoxIcon.Error);
                return groupNames;
            }
        }
        /// <summary>
        /// Is marked async but awaits nothing, so it runs on the calling thread before returning a
        /// finished task. It searches the subtree for user objects when type is "User" and for
        /// computer objects otherwise, and returns the attribute names of the first hit. Missing
        /// fields (after a message), no hits, or an error each give an empty list.
        /// </summary>
        private async Task<List<string>> GetLdapAttributes(string type)
        {


            try
            {
                if (txtLDAPPath.Text.Trim() == "" || txtUserName.Text.Trim() == "" || txtPassword.Text.Trim() == "")
                {
                    MessageBox.Show(this, "Please enter LDAP path, User Name and Password to get properties list on dropdown.", "FENROTOR Directory Configurator", MessageBoxButtons.OK, MessageBoxIcon.Information);
                    return new List<string>();
                }
                else
                {
                    using (DirectoryEntry entry = new DirectoryEntry(txtLDAPPath.Text.Trim()))
                    {
                        entry.Username = txtUserName.Text.Trim();
                        entry.Password = txtPassword.Text.Trim();

                        using (DirectorySearcher searcher = new DirectorySearcher(entry))
                        {
                            if (type == "User")
                            {
                                searcher.Filter = "(objectClass=user)";
                            }
                            else
                            {
                                searcher.Filter = "(objectClass=computer)";
                            }
                            searcher.SearchScope = SearchScope.Subtree;

                            try
                            {
                                using (SearchResultCollection results = searcher.FindAll())
                                if (results.Count > 0)
                                {
                                    List<string> dpItems = new List<string>();
                                    foreach (DictionaryEntry property in results[0].Properties)
                                    {
                                        dpItems.Add(property.Key.ToString());
                                    }
                                    return dpItems;
                                }
                            }
                            catch (Exception ex)
                            {
                                MessageBox.Show(ex.Message, "FENROTOR Directory Configurator", MessageBoxButtons.OK, MessageBoxIcon.Error);
                            }
                        }
                    }
                    return new List<string>();
                }

            }
            catch (Exception ex)
            {
                MessageBox.Show(ex.Message, "FENROTOR Directory Configurator", MessageBoxButtons.OK, MessageBoxIcon.Error);
                return new List<string>();
            }
        }

        // AuthorityHost and GraphBaseUrl under the AzureAD key point sign-in and Graph elsewhere, as
        // for the sync program (GraphHelper.CreateGraphClient); unset, the SDK's defaults.
        private static string AzureSetting(string name)
        {
            // Opens the key read-only on every call. It returns null when the key is absent or the
            // value is not a string, and GraphHelper receives that null as it is.
            using (RegistryKey hk = RegistryKey.OpenBaseKey(RegistryHive.LocalMachine, RegistryView.Registry64))
            using (RegistryKey key = hk.OpenSubKey(@"SOFTWARE\WOW6432Node\FENROTOR World\FENROTOR FlexReport Core\LDAP\AzureAD\"))
                return key == null ? null : key.GetValue(name) as string;
        }

        /// <summary>
        /// Has the signature of a System.Timers elapsed handler, but here it is called directly
        /// with null arguments for the event. It looks for the sync executable in the folder of the
        /// running assembly, starts it with that folder as its working directory, and does not wait
        /// for it. A missing file only shows a message.
        /// </summary>
        private void ExecuteADService(object sender, ElapsedEventArgs e)
        {
            try
            {
                string filePath = Path.Combine(Path.GetDirectoryName(System.Reflection.Assembly.GetExecutingAssembly().Location), "FENROTOR Directory Sync.exe");
                if (File.Exists(filePath))
                {
                    ProcessStartInfo startInfo = new ProcessStartInfo
                    {
                        FileName = filePath,
                        WorkingDirectory = Path.GetDirectoryName(filePath),
                    };

                    Process.Start(startInfo);
                }
                else
                {
                    MessageBox.Show("FENROTOR Directory Sync.exe not found.", "FENROTOR Directory Configurator", MessageBoxButtons.OK, MessageBoxIcon.Error);
                }
            }
            catch (Exception ex)
            {
                MessageBox.Show("An error occurred: " + ex.Message, "Error", MessageBoxButtons.OK, MessageBoxIcon.Error);
            }

        }
    }
}
