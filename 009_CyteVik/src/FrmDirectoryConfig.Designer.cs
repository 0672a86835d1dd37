using Xceed.Editors;

namespace CyteVik
{
    partial class FrmDirectoryConfig
    {
        /// <summary>
        /// Required designer variable.
        /// </summary>
        private System.ComponentModel.IContainer components = null;

        private DevComponents.DotNetBar.SuperTabControl sTabConfig;
        private DevComponents.DotNetBar.Controls.GroupPanel gpMain;
        private DevComponents.DotNetBar.SuperTabControlPanel superTabControlPanel2;
        private DevComponents.DotNetBar.SuperTabControlPanel superTabControlPanel1;
        private DevComponents.DotNetBar.SuperTabItem Config1;
        private DevComponents.DotNetBar.SuperTabItem Config2;
        private DevComponents.DotNetBar.Controls.GroupPanel gpAzureConfig;
        private DevComponents.DotNetBar.LabelX lblAzureTenantId;
        private DevComponents.DotNetBar.LabelX lblAzureClientId;
        private DevComponents.DotNetBar.LabelX lblAzureClientSecret;
        private DevComponents.DotNetBar.Controls.TextBoxX txtAzureTenantID;
        private DevComponents.DotNetBar.Controls.TextBoxX txtAzureClientID;
        private DevComponents.DotNetBar.Controls.TextBoxX txtAzureClientSecret;
        private DevComponents.DotNetBar.Controls.GroupPanel gpAADGroups;
        private DevComponents.DotNetBar.Controls.GroupPanel groupPanel1;
        private DevComponents.DotNetBar.SuperTabControl stcGroup;
        private DevComponents.DotNetBar.SuperTabControlPanel stcpGroup;
        private DevComponents.DotNetBar.SuperTabItem GroupItem1;
        private DevComponents.DotNetBar.SuperTabItem GroupItem2;
        private DevComponents.DotNetBar.Controls.GroupPanel grpPanelAdministrator;
        private Xceed.Grid.GridControl gridGroupAdmin;
        private Xceed.Grid.DataRow dataRowTemplate1;
        private Xceed.Grid.ColumnManagerRow columnManagerRow1;
        private DevComponents.DotNetBar.ButtonX btnConfigureAzure;
        private DevComponents.DotNetBar.ButtonX btnClose;
        private DevComponents.DotNetBar.ButtonX btnDelete;
        private DevComponents.DotNetBar.ButtonX btnSave;
        private DevComponents.DotNetBar.ButtonX btnManually;
        private DevComponents.DotNetBar.ButtonX btnSchedule;
        private DevComponents.DotNetBar.ButtonX btnDeleteGroup;
        private DevComponents.DotNetBar.SuperTabItem User;
        private DevComponents.DotNetBar.SuperTabItem Host;
        private DevComponents.DotNetBar.LabelX LblLDAPPath;
        private DevComponents.DotNetBar.LabelX lblUserName;
        private DevComponents.DotNetBar.LabelX lblPassword;
        private DevComponents.DotNetBar.Controls.TextBoxX txtLDAPPath;
        private DevComponents.DotNetBar.Controls.TextBoxX txtUserName;
        private DevComponents.DotNetBar.Controls.TextBoxX txtPassword;
        private DevComponents.DotNetBar.SuperTabItem AzureAD;
        private DevComponents.DotNetBar.SuperTabItem AD;

        /// <summary>
        /// Clean up any resources being used.
        /// </summary>
        /// <param name="disposing">true if managed resources should be disposed; otherwise, false.</param>
        protected override void Dispose(bool disposing)
        {
            if (disposing && (components != null))
            {
                components.Dispose();
            }
            base.Dispose(disposing);
        }

        #region Windows Form Designer generated code

        /// <summary>
        /// Required method for Designer support - do not modify
        /// the contents of this method with the code editor.
        /// </summary>
        private void InitializeComponent()
        {
            System.ComponentModel.ComponentResourceManager resources = new System.ComponentModel.ComponentResourceManager(typeof(FrmDirectoryConfig));
            this.gpMain = new DevComponents.DotNetBar.Controls.GroupPanel();
            this.gpAzureConfig = new DevComponents.DotNetBar.Controls.GroupPanel();
            this.sTabConfig = new DevComponents.DotNetBar.SuperTabControl();
            this.superTabControlPanel1 = new DevComponents.DotNetBar.SuperTabControlPanel();
            this.lblAzureTenantId = new DevComponents.DotNetBar.LabelX();
            this.lblAzureClientId = new DevComponents.DotNetBar.LabelX();
            this.lblAzureClientSecret = new DevComponents.DotNetBar.LabelX();
            this.txtAzureTenantID = new DevComponents.DotNetBar.Controls.TextBoxX();
            this.txtAzureClientID = new DevComponents.DotNetBar.Controls.TextBoxX();
            this.txtAzureClientSecret = new DevComponents.DotNetBar.Controls.TextBoxX();
            this.AzureAD = new DevComponents.DotNetBar.SuperTabItem();
            this.superTabControlPanel2 = new DevComponents.DotNetBar.SuperTabControlPanel();
            this.LblLDAPPath = new DevComponents.DotNetBar.LabelX();
            this.lblUserName = new DevComponents.DotNetBar.LabelX();
            this.lblPassword = new DevComponents.DotNetBar.LabelX();
            this.txtLDAPPath = new DevComponents.DotNetBar.Controls.TextBoxX();
            this.txtUserName = new DevComponents.DotNetBar.Controls.TextBoxX();
            this.txtPassword = new DevComponents.DotNetBar.Controls.TextBoxX();
            this.AD = new DevComponents.DotNetBar.SuperTabItem();
            this.gpAADGroups = new DevComponents.DotNetBar.Controls.GroupPanel();
            this.stcGroup = new DevComponents.DotNetBar.SuperTabControl();
            this.stcpGroup = new DevComponents.DotNetBar.SuperTabControlPanel();
            this.grpPanelAdministrator = new DevComponents.DotNetBar.Controls.GroupPanel();
            this.gridGroupAdmin = new Xceed.Grid.GridControl();
            this.dataRowTemplate1 = new Xceed.Grid.DataRow();
            this.columnManagerRow1 = new Xceed.Grid.ColumnManagerRow();
            this.Host = new DevComponents.DotNetBar.SuperTabItem();
            this.User = new DevComponents.DotNetBar.SuperTabItem();
            this.btnDeleteGroup = new DevComponents.DotNetBar.ButtonX();
            this.groupPanel1 = new DevComponents.DotNetBar.Controls.GroupPanel();
            this.btnClose = new DevComponents.DotNetBar.ButtonX();
            this.btnDelete = new DevComponents.DotNetBar.ButtonX();
            this.btnSave = new DevComponents.DotNetBar.ButtonX();
            this.btnManually = new DevComponents.DotNetBar.ButtonX();
            this.btnSchedule = new DevComponents.DotNetBar.ButtonX();
            this.btnConfigureAzure = new DevComponents.DotNetBar.ButtonX();
            this.gpMain.SuspendLayout();
            this.gpAzureConfig.SuspendLayout();
            ((System.ComponentModel.ISupportInitialize)(this.sTabConfig)).BeginInit();
            this.sTabConfig.SuspendLayout();
            this.superTabControlPanel1.SuspendLayout();
            this.superTabControlPanel2.SuspendLayout();
            this.gpAADGroups.SuspendLayout();
            ((System.ComponentModel.ISupportInitialize)(this.stcGroup)).BeginInit();
            this.stcGroup.SuspendLayout();
            this.stcpGroup.SuspendLayout();
            this.grpPanelAdministrator.SuspendLayout();
            ((System.ComponentModel.ISupportInitialize)(this.gridGroupAdmin)).BeginInit();
            ((System.ComponentModel.ISupportInitialize)(this.dataRowTemplate1)).BeginInit();
            ((System.ComponentModel.ISupportInitialize)(this.columnManagerRow1)).BeginInit();
            this.groupPanel1.SuspendLayout();
            this.SuspendLayout();
            // 
            // gpMain
            // 
            this.gpMain.BackColor = System.Drawing.Color.FromArgb(((int)(((byte)(194)))), ((int)(((byte)(217)))), ((int)(((byte)(247)))));
            // 
            // 
            // 
            this.gpMain.BackgroundStyle.BackColor2SchemePart = DevComponents.DotNetBar.eColorSchemePart.PanelBackground2;
            this.gpMain.BackgroundStyle.BackColorGradientAngle = 90;
            this.gpMain.BackgroundStyle.BackColorSchemePart = DevComponents.DotNetBar.eColorSchemePart.PanelBackground;
            this.gpMain.BackgroundStyle.BorderBottom = DevComponents.DotNetBar.eStyleBorderType.Solid;
            this.gpMain.BackgroundStyle.BorderBottomWidth = 1;
            this.gpMain.BackgroundStyle.BorderColorSchemePart = DevComponents.DotNetBar.eColorSchemePart.PanelBorder;
            this.gpMain.BackgroundStyle.BorderLeft = DevComponents.DotNetBar.eStyleBorderType.Solid;
            this.gpMain.BackgroundStyle.BorderLeftWidth = 1;
            this.gpMain.BackgroundStyle.BorderRight = DevComponents.DotNetBar.eStyleBorderType.Solid;
            this.gpMain.BackgroundStyle.BorderRightWidth = 1;
            this.gpMain.BackgroundStyle.BorderTop = DevComponents.DotNetBar.eStyleBorderType.Solid;
            this.gpMain.BackgroundStyle.BorderTopWidth = 1;
            this.gpMain.BackgroundStyle.CornerDiameter = 4;
            this.gpMain.BackgroundStyle.CornerType = DevComponents.DotNetBar.eCornerType.Rounded;
            this.gpMain.BackgroundStyle.TextColorSchemePart = DevComponents.DotNetBar.eColorSchemePart.ItemText;
            this.gpMain.BackgroundStyle.TextLineAlignment = DevComponents.DotNetBar.eStyleTextAlignment.Near;
            // 
            // 
            // 
            this.gpMain.CanvasColor = System.Drawing.SystemColors.Control;
            this.gpMain.ColorSchemeStyle = DevComponents.DotNetBar.eDotNetBarStyle.StyleManagerControlled;
            this.gpMain.Controls.Add(this.gpAzureConfig);
            this.gpMain.Controls.Add(this.gpAADGroups);
            this.gpMain.Controls.Add(this.btnDeleteGroup);
            this.gpMain.Controls.Add(this.groupPanel1);
            this.gpMain.DisabledBackColor = System.Drawing.Color.Empty;
            this.gpMain.DrawTitleBox = false;
            this.gpMain.Location = new System.Drawing.Point(0, 0);
            this.gpMain.Margin = new System.Windows.Forms.Padding(2, 2, 2, 2);
            this.gpMain.Name = "gpMain";
            this.gpMain.Size = new System.Drawing.Size(767, 358);
            // 
            // 
            // 
            this.gpMain.Style.BackColor2SchemePart = DevComponents.DotNetBar.eColorSchemePart.PanelBackground2;
            this.gpMain.Style.BackColorGradientAngle = 90;
            this.gpMain.Style.BackColorSchemePart = DevComponents.DotNetBar.eColorSchemePart.PanelBackground;
            this.gpMain.Style.BorderBottom = DevComponents.DotNetBar.eStyleBorderType.Solid;
            this.gpMain.Style.BorderBottomWidth = 1;
            this.gpMain.Style.BorderColorSchemePart = DevComponents.DotNetBar.eColorSchemePart.PanelBorder;
            this.gpMain.Style.BorderLeft = DevComponents.DotNetBar.eStyleBorderType.Solid;
            this.gpMain.Style.BorderLeftWidth = 1;
            this.gpMain.Style.BorderRight = DevComponents.DotNetBar.eStyleBorderType.Solid;
            this.gpMain.Style.BorderRightWidth = 1;
            this.gpMain.Style.BorderTop = DevComponents.DotNetBar.eStyleBorderType.Solid;
            this.gpMain.Style.BorderTopWidth = 1;
            this.gpMain.Style.CornerDiameter = 4;
            this.gpMain.Style.CornerType = DevComponents.DotNetBar.eCornerType.Rounded;
            this.gpMain.Style.TextColorSchemePart = DevComponents.DotNetBar.eColorSchemePart.ItemText;
            this.gpMain.Style.TextLineAlignment = DevComponents.DotNetBar.eStyleTextAlignment.Near;
            // 
            // 
            // 
            this.gpMain.StyleMouseDown.CornerType = DevComponents.DotNetBar.eCornerType.Rounded;
            // 
            // 
            // 
            this.gpMain.StyleMouseOver.CornerType = DevComponents.DotNetBar.eCornerType.Rounded;
            this.gpMain.TabIndex = 3;
            this.gpMain.Text = "Configurations";
            // 
            // gpAzureConfig
            // 
            this.gpAzureConfig.BackColor = System.Drawing.Color.FromArgb(((int)(((byte)(194)))), ((int)(((byte)(217)))), ((int)(((byte)(247)))));
            // 
            // 
            // 
            this.gpAzureConfig.BackgroundStyle.BackColor2SchemePart = DevComponents.DotNetBar.eColorSchemePart.PanelBackground2;
            this.gpAzureConfig.BackgroundStyle.BackColorGradientAngle = 90;
            this.gpAzureConfig.BackgroundStyle.BackColorSchemePart = DevComponents.DotNetBar.eColorSchemePart.PanelBackground;
            this.gpAzureConfig.BackgroundStyle.BorderBottom = DevComponents.DotNetBar.eStyleBorderType.Solid;
            this.gpAzureConfig.BackgroundStyle.BorderBottomWidth = 1;
            this.gpAzureConfig.BackgroundStyle.BorderColorSchemePart = DevComponents.DotNetBar.eColorSchemePart.PanelBorder;
            this.gpAzureConfig.BackgroundStyle.BorderLeft = DevComponents.DotNetBar.eStyleBorderType.Solid;
            this.gpAzureConfig.BackgroundStyle.BorderLeftWidth = 1;
            this.gpAzureConfig.BackgroundStyle.BorderRight = DevComponents.DotNetBar.eStyleBorderType.Solid;
            this.gpAzureConfig.BackgroundStyle.BorderRightWidth = 1;
            this.gpAzureConfig.BackgroundStyle.BorderTop = DevComponents.DotNetBar.eStyleBorderType.Solid;
            this.gpAzureConfig.BackgroundStyle.BorderTopWidth = 1;
            this.gpAzureConfig.BackgroundStyle.CornerDiameter = 4;
            this.gpAzureConfig.BackgroundStyle.CornerType = DevComponents.DotNetBar.eCornerType.Rounded;
            this.gpAzureConfig.BackgroundStyle.TextColorSchemePart = DevComponents.DotNetBar.eColorSchemePart.ItemText;
            this.gpAzureConfig.BackgroundStyle.TextLineAlignment = DevComponents.DotNetBar.eStyleTextAlignment.Near;
            // 
            // 
            // 
            this.gpAzureConfig.CanvasColor = System.Drawing.SystemColors.Control;
            this.gpAzureConfig.ColorSchemeStyle = DevComponents.DotNetBar.eDotNetBarStyle.StyleManagerControlled;
            this.gpAzureConfig.Controls.Add(this.sTabConfig);
            this.gpAzureConfig.DisabledBackColor = System.Drawing.Color.Empty;
            this.gpAzureConfig.DrawTitleBox = false;
            this.gpAzureConfig.Location = new System.Drawing.Point(13, 13);
            this.gpAzureConfig.Margin = new System.Windows.Forms.Padding(2, 2, 2, 2);
            this.gpAzureConfig.Name = "gpAzureConfig";
            this.gpAzureConfig.Size = new System.Drawing.Size(367, 208);
            // 
            // 
            // 
            this.gpAzureConfig.Style.BackColor2SchemePart = DevComponents.DotNetBar.eColorSchemePart.PanelBackground2;
            this.gpAzureConfig.Style.BackColorGradientAngle = 90;
            this.gpAzureConfig.Style.BackColorSchemePart = DevComponents.DotNetBar.eColorSchemePart.PanelBackground;
            this.gpAzureConfig.Style.BorderBottom = DevComponents.DotNetBar.eStyleBorderType.Solid;
            this.gpAzureConfig.Style.BorderBottomWidth = 1;
            this.gpAzureConfig.Style.BorderColorSchemePart = DevComponents.DotNetBar.eColorSchemePart.PanelBorder;
            this.gpAzureConfig.Style.BorderLeft = DevComponents.DotNetBar.eStyleBorderType.Solid;
            this.gpAzureConfig.Style.BorderLeftWidth = 1;
            this.gpAzureConfig.Style.BorderRight = DevComponents.DotNetBar.eStyleBorderType.Solid;
            this.gpAzureConfig.Style.BorderRightWidth = 1;
            this.gpAzureConfig.Style.BorderTop = DevComponents.DotNetBar.eStyleBorderType.Solid;
            this.gpAzureConfig.Style.BorderTopWidth = 1;
            this.gpAzureConfig.Style.CornerDiameter = 4;
            this.gpAzureConfig.Style.CornerType = DevComponents.DotNetBar.eCornerType.Rounded;
            this.gpAzureConfig.Style.TextColorSchemePart = DevComponents.DotNetBar.eColorSchemePart.ItemText;
            this.gpAzureConfig.Style.TextLineAlignment = DevComponents.DotNetBar.eStyleTextAlignment.Near;
            // 
            // 
            // 
            this.gpAzureConfig.StyleMouseDown.CornerType = DevComponents.DotNetBar.eCornerType.Rounded;
            // 
            // 
            // 
            this.gpAzureConfig.StyleMouseOver.CornerType = DevComponents.DotNetBar.eCornerType.Rounded;
            this.gpAzureConfig.TabIndex = 0;
            // 
            // sTabConfig
            // 
            // 
            // 
            // 
            this.sTabConfig.ControlBox.CloseBox.Name = "";
            // 
            // 
            // 
            this.sTabConfig.ControlBox.MenuBox.Name = "";
            this.sTabConfig.ControlBox.Name = "";
            this.sTabConfig.ControlBox.SubItems.AddRange(new DevComponents.DotNetBar.BaseItem[] {
            this.sTabConfig.ControlBox.MenuBox,
            this.sTabConfig.ControlBox.CloseBox});
            this.sTabConfig.Controls.Add(this.superTabControlPanel1);
            this.sTabConfig.Controls.Add(this.superTabControlPanel2);
            this.sTabConfig.Location = new System.Drawing.Point(0, 0);
            this.sTabConfig.Name = "sTabConfig";
            this.sTabConfig.ReorderTabsEnabled = true;
            this.sTabConfig.SelectedTabFont = new System.Drawing.Font("Microsoft Sans Serif", 8.25F, System.Drawing.FontStyle.Bold);
            this.sTabConfig.SelectedTabIndex = 0;
            this.sTabConfig.Size = new System.Drawing.Size(367, 208);
            this.sTabConfig.TabFont = new System.Drawing.Font("Microsoft Sans Serif", 8.25F);
            this.sTabConfig.TabIndex = 15;
            this.sTabConfig.Tabs.Add(this.AzureAD);
            this.sTabConfig.Tabs.Add(this.AD);
            this.sTabConfig.Text = "Configuration";
            this.sTabConfig.SelectedTabChanging += new System.EventHandler<DevComponents.DotNetBar.SuperTabStripSelectedTabChangingEventArgs>(this.sTabConfig_SelectedTabChanging);
            // 
            // superTabControlPanel1
            // 
            this.superTabControlPanel1.Controls.Add(this.lblAzureTenantId);
            this.superTabControlPanel1.Controls.Add(this.lblAzureClientId);
            this.superTabControlPanel1.Controls.Add(this.lblAzureClientSecret);
            this.superTabControlPanel1.Controls.Add(this.txtAzureTenantID);
            this.superTabControlPanel1.Controls.Add(this.txtAzureClientID);
            this.superTabControlPanel1.Controls.Add(this.txtAzureClientSecret);
            this.superTabControlPanel1.Dock = System.Windows.Forms.DockStyle.Fill;
            this.superTabControlPanel1.Location = new System.Drawing.Point(0, 25);
            this.superTabControlPanel1.Name = "superTabControlPanel1";
            this.superTabControlPanel1.Size = new System.Drawing.Size(367, 183);
            this.superTabControlPanel1.TabIndex = 1;
            this.superTabControlPanel1.TabItem = this.AzureAD;
            // 
            // lblAzureTenantId
            // 
            this.lblAzureTenantId.BackColor = System.Drawing.Color.Transparent;
            // 
            // 
            // 
            this.lblAzureTenantId.BackgroundStyle.CornerType = DevComponents.DotNetBar.eCornerType.Rounded;
            this.lblAzureTenantId.Location = new System.Drawing.Point(20, 32);
            this.lblAzureTenantId.Margin = new System.Windows.Forms.Padding(2, 2, 2, 2);
            this.lblAzureTenantId.Name = "lblAzureTenantId";
            this.lblAzureTenantId.Size = new System.Drawing.Size(67, 20);
            this.lblAzureTenantId.TabIndex = 0;
            this.lblAzureTenantId.Text = "Tenant Id";
            // 
            // lblAzureClientId
            // 
            this.lblAzureClientId.BackColor = System.Drawing.Color.Transparent;
            // 
            // 
            // 
            this.lblAzureClientId.BackgroundStyle.CornerType = DevComponents.DotNetBar.eCornerType.Rounded;
            this.lblAzureClientId.Location = new System.Drawing.Point(20, 65);
            this.lblAzureClientId.Margin = new System.Windows.Forms.Padding(2, 2, 2, 2);
            this.lblAzureClientId.Name = "lblAzureClientId";
            this.lblAzureClientId.Size = new System.Drawing.Size(67, 20);
            this.lblAzureClientId.TabIndex = 1;
            this.lblAzureClientId.Text = "Client Id";
            // 
            // lblAzureClientSecret
            // 
            this.lblAzureClientSecret.BackColor = System.Drawing.Color.Transparent;
            // 
            // 
            // 
            this.lblAzureClientSecret.BackgroundStyle.CornerType = DevComponents.DotNetBar.eCornerType.Rounded;
            this.lblAzureClientSecret.Location = new System.Drawing.Point(20, 98);
            this.lblAzureClientSecret.Margin = new System.Windows.Forms.Padding(2, 2, 2, 2);
            this.lblAzureClientSecret.Name = "lblAzureClientSecret";
            this.lblAzureClientSecret.Size = new System.Drawing.Size(67, 20);
            this.lblAzureClientSecret.TabIndex = 2;
            this.lblAzureClientSecret.Text = "Client Secret";
            // 
            // txtAzureTenantID
            // 
            // 
            // 
            // 
            this.txtAzureTenantID.Border.Class = "TextBoxBorder";
            this.txtAzureTenantID.Border.CornerType = DevComponents.DotNetBar.eCornerType.Rounded;
            this.txtAzureTenantID.Location = new System.Drawing.Point(100, 32);
            this.txtAzureTenantID.Margin = new System.Windows.Forms.Padding(2, 2, 2, 2);
            this.txtAzureTenantID.Name = "txtAzureTenantID";
            this.txtAzureTenantID.Size = new System.Drawing.Size(233, 20);
            this.txtAzureTenantID.TabIndex = 3;
            this.txtAzureTenantID.Leave += new System.EventHandler(this.txtAzureTenantID_Leave);
            // 
            // txtAzureClientID
            // 
            // 
            // 
            // 
            this.txtAzureClientID.Border.Class = "TextBoxBorder";
            this.txtAzureClientID.Border.CornerType = DevComponents.DotNetBar.eCornerType.Rounded;
            this.txtAzureClientID.Location = new System.Drawing.Point(100, 65);
            this.txtAzureClientID.Margin = new System.Windows.Forms.Padding(2, 2, 2, 2);
            this.txtAzureClientID.Name = "txtAzureClientID";
            this.txtAzureClientID.Size = new System.Drawing.Size(233, 20);
            this.txtAzureClientID.TabIndex = 4;
            this.txtAzureClientID.Leave += new System.EventHandler(this.txtAzureClientID_Leave);
            // 
            // txtAzureClientSecret
            // 
            // 
            // 
            // 
            this.txtAzureClientSecret.Border.Class = "TextBoxBorder";
            this.txtAzureClientSecret.Border.CornerType = DevComponents.DotNetBar.eCornerType.Rounded;
            this.txtAzureClientSecret.Location = new System.Drawing.Point(100, 98);
            this.txtAzureClientSecret.Margin = new System.Windows.Forms.Padding(2, 2, 2, 2);
            this.txtAzureClientSecret.Name = "txtAzureClientSecret";
            this.txtAzureClientSecret.Size = new System.Drawing.Size(233, 20);
            this.txtAzureClientSecret.TabIndex = 5;
            this.txtAzureClientSecret.UseSystemPasswordChar = true;
            this.txtAzureClientSecret.Leave += new System.EventHandler(this.txtAzureClientSecret_Leave);
            // 
            // AzureAD
            // 
            this.AzureAD.AttachedControl = this.superTabControlPanel1;
            this.AzureAD.GlobalItem = false;
            this.AzureAD.Name = "AzureAD";
            this.AzureAD.Text = "Azure AD Configuration";
            // 
            // superTabControlPanel2
            // 
            this.superTabControlPanel2.Controls.Add(this.LblLDAPPath);
            this.superTabControlPanel2.Controls.Add(this.lblUserName);
            this.superTabControlPanel2.Controls.Add(this.lblPassword);
            this.superTabControlPanel2.Controls.Add(this.txtLDAPPath);
            this.superTabControlPanel2.Controls.Add(this.txtUserName);
            this.superTabControlPanel2.Controls.Add(this.txtPassword);
            this.superTabControlPanel2.Dock = System.Windows.Forms.DockStyle.Fill;
            this.superTabControlPanel2.Location = new System.Drawing.Point(0, 0);
            this.superTabControlPanel2.Name = "superTabControlPanel2";
            this.superTabControlPanel2.Size = new System.Drawing.Size(367, 208);
            this.superTabControlPanel2.TabIndex = 1;
            this.superTabControlPanel2.TabItem = this.AD;
            this.superTabControlPanel2.Visible = false;
            // 
            // LblLDAPPath
            // 
            this.LblLDAPPath.BackColor = System.Drawing.Color.Transparent;
            // 
            // 
            // 
            this.LblLDAPPath.BackgroundStyle.CornerType = DevComponents.DotNetBar.eCornerType.Rounded;
            this.LblLDAPPath.Location = new System.Drawing.Point(20, 32);
            this.LblLDAPPath.Margin = new System.Windows.Forms.Padding(2, 2, 2, 2);
            this.LblLDAPPath.Name = "LblLDAPPath";
            this.LblLDAPPath.Size = new System.Drawing.Size(67, 20);
            this.LblLDAPPath.TabIndex = 0;
            this.LblLDAPPath.Text = "LDAP Path";
            // 
            // lblUserName
            // 
            this.lblUserName.BackColor = System.Drawing.Color.Transparent;
            // 
            // 
            // 
            this.lblUserName.BackgroundStyle.CornerType = DevComponents.DotNetBar.eCornerType.Rounded;
            this.lblUserName.Location = new System.Drawing.Point(20, 65);
            this.lblUserName.Margin = new System.Windows.Forms.Padding(2, 2, 2, 2);
            this.lblUserName.Name = "lblUserName";
            this.lblUserName.Size = new System.Drawing.Size(67, 20);
            this.lblUserName.TabIndex = 1;
            this.lblUserName.Text = "User Name";
            // 
            // lblPassword
            // 
            this.lblPassword.BackColor = System.Drawing.Color.Transparent;
            // 
            // 
            // 
            this.lblPassword.BackgroundStyle.CornerType = DevComponents.DotNetBar.eCornerType.Rounded;
            this.lblPassword.Location = new System.Drawing.Point(20, 98);
            this.lblPassword.Margin = new System.Windows.Forms.Padding(2, 2, 2, 2);
            this.lblPassword.Name = "lblPassword";
            this.lblPassword.Size = new System.Drawing.Size(67, 20);
            this.lblPassword.TabIndex = 1;
            this.lblPassword.Text = "Password";
            // 
            // txtLDAPPath
            // 
            // 
            // 
            // 
            this.txtLDAPPath.Border.Class = "TextBoxBorder";
            this.txtLDAPPath.Border.CornerType = DevComponents.DotNetBar.eCornerType.Rounded;
            this.txtLDAPPath.Location = new System.Drawing.Point(100, 32);
            this.txtLDAPPath.Margin = new System.Windows.Forms.Padding(2, 2, 2, 2);
            this.txtLDAPPath.Name = "txtLDAPPath";
            this.txtLDAPPath.Size = new System.Drawing.Size(233, 20);
            this.txtLDAPPath.TabIndex = 3;
            // 
            // txtUserName
            // 
            // 
            // 
            // 
            this.txtUserName.Border.Class = "TextBoxBorder";
            this.txtUserName.Border.CornerType = DevComponents.DotNetBar.eCornerType.Rounded;
            this.txtUserName.Location = new System.Drawing.Point(100, 65);
            this.txtUserName.Margin = new System.Windows.Forms.Padding(2, 2, 2, 2);
            this.txtUserName.Name = "txtUserName";
            this.txtUserName.Size = new System.Drawing.Size(233, 20);
            this.txtUserName.TabIndex = 4;
            // 
            // txtPassword
            // 
            // 
            // 
            // 
            this.txtPassword.Border.Class = "TextBoxBorder";
            this.txtPassword.Border.CornerType = DevComponents.DotNetBar.eCornerType.Rounded;
            this.txtPassword.Location = new System.Drawing.Point(100, 98);
            this.txtPassword.Margin = new System.Windows.Forms.Padding(2, 2, 2, 2);
            this.txtPassword.Name = "txtPassword";
            this.txtPassword.Size = new System.Drawing.Size(233, 20);
            this.txtPassword.TabIndex = 5;
            this.txtPassword.UseSystemPasswordChar = true;
            // 
            // AD
            // 
            this.AD.AttachedControl = this.superTabControlPanel2;
            this.AD.GlobalItem = false;
            this.AD.Name = "AD";
            this.AD.Text = "AD Configuration";
            // 
            // gpAADGroups
            // 
            this.gpAADGroups.BackColor = System.Drawing.Color.FromArgb(((int)(((byte)(194)))), ((int)(((byte)(217)))), ((int)(((byte)(247)))));
            // 
            // 
            // 
            this.gpAADGroups.BackgroundStyle.BackColor2SchemePart = DevComponents.DotNetBar.eColorSchemePart.PanelBackground2;
            this.gpAADGroups.BackgroundStyle.BackColorGradientAngle = 90;
            this.gpAADGroups.BackgroundStyle.BackColorSchemePart = DevComponents.DotNetBar.eColorSchemePart.PanelBackground;
            this.gpAADGroups.BackgroundStyle.BorderBottom = DevComponents.DotNetBar.eStyleBorderType.Solid;
            this.gpAADGroups.BackgroundStyle.BorderBottomWidth = 1;
            this.gpAADGroups.BackgroundStyle.BorderColorSchemePart = DevComponents.DotNetBar.eColorSchemePart.PanelBorder;
            this.gpAADGroups.BackgroundStyle.BorderLeft = DevComponents.DotNetBar.eStyleBorderType.Solid;
            this.gpAADGroups.BackgroundStyle.BorderLeftWidth = 1;
            this.gpAADGroups.BackgroundStyle.BorderRight = DevComponents.DotNetBar.eStyleBorderType.Solid;
            this.gpAADGroups.BackgroundStyle.BorderRightWidth = 1;
            this.gpAADGroups.BackgroundStyle.BorderTop = DevComponents.DotNetBar.eStyleBorderType.Solid;
            this.gpAADGroups.BackgroundStyle.BorderTopWidth = 1;
            this.gpAADGroups.BackgroundStyle.CornerDiameter = 4;
            this.gpAADGroups.BackgroundStyle.CornerType = DevComponents.DotNetBar.eCornerType.Rounded;
            this.gpAADGroups.BackgroundStyle.TextColorSchemePart = DevComponents.DotNetBar.eColorSchemePart.ItemText;
            this.gpAADGroups.BackgroundStyle.TextLineAlignment = DevComponents.DotNetBar.eStyleTextAlignment.Near;
            // 
            // 
            // 
            this.gpAADGroups.CanvasColor = System.Drawing.SystemColors.Control;
            this.gpAADGroups.ColorSchemeStyle = DevComponents.DotNetBar.eDotNetBarStyle.StyleManagerControlled;
            this.gpAADGroups.Controls.Add(this.stcGroup);
            this.gpAADGroups.DisabledBackColor = System.Drawing.Color.Empty;
            this.gpAADGroups.DrawTitleBox = false;
            this.gpAADGroups.Location = new System.Drawing.Point(387, 13);
            this.gpAADGroups.Name = "gpAADGroups";
            this.gpAADGroups.Size = new System.Drawing.Size(367, 208);
            // 
            // 
            // 
            this.gpAADGroups.Style.BackColor2SchemePart = DevComponents.DotNetBar.eColorSchemePart.PanelBackground2;
            this.gpAADGroups.Style.BackColorGradientAngle = 90;
            this.gpAADGroups.Style.BackColorSchemePart = DevComponents.DotNetBar.eColorSchemePart.PanelBackground;
            this.gpAADGroups.Style.BorderBottom = DevComponents.DotNetBar.eStyleBorderType.Solid;
            this.gpAADGroups.Style.BorderBottomWidth = 1;
            this.gpAADGroups.Style.BorderColorSchemePart = DevComponents.DotNetBar.eColorSchemePart.PanelBorder;
            this.gpAADGroups.Style.BorderLeft = DevComponents.DotNetBar.eStyleBorderType.Solid;
            this.gpAADGroups.Style.BorderLeftWidth = 1;
            this.gpAADGroups.Style.BorderRight = DevComponents.DotNetBar.eStyleBorderType.Solid;
            this.gpAADGroups.Style.BorderRightWidth = 1;
            this.gpAADGroups.Style.BorderTop = DevComponents.DotNetBar.eStyleBorderType.Solid;
            this.gpAADGroups.Style.BorderTopWidth = 1;
            this.gpAADGroups.Style.CornerDiameter = 4;
            this.gpAADGroups.Style.CornerType = DevComponents.DotNetBar.eCornerType.Rounded;
            this.gpAADGroups.Style.TextColorSchemePart = DevComponents.DotNetBar.eColorSchemePart.ItemText;
            this.gpAADGroups.Style.TextLineAlignment = DevComponents.DotNetBar.eStyleTextAlignment.Near;
            // 
            // 
            // 
            this.gpAADGroups.StyleMouseDown.CornerType = DevComponents.DotNetBar.eCornerType.Rounded;
            // 
            // 
            // 
            this.gpAADGroups.StyleMouseOver.CornerType = DevComponents.DotNetBar.eCornerType.Rounded;
            this.gpAADGroups.TabIndex = 0;
            // 
            // stcGroup
            // 
            // 
            // 
            // 
            this.stcGroup.ControlBox.CloseBox.Name = "";
            // 
            // 
            // 
            this.stcGroup.ControlBox.MenuBox.Name = "";
            this.stcGroup.ControlBox.Name = "";
            this.stcGroup.ControlBox.SubItems.AddRange(new DevComponents.DotNetBar.BaseItem[] {
            this.stcGroup.ControlBox.MenuBox,
            this.stcGroup.ControlBox.CloseBox});
            this.stcGroup.Controls.Add(this.stcpGroup);
            this.stcGroup.Dock = System.Windows.Forms.DockStyle.Fill;
            this.stcGroup.Location = new System.Drawing.Point(0, 0);
            this.stcGroup.Name = "stcGroup";
            this.stcGroup.ReorderTabsEnabled = true;
            this.stcGroup.SelectedTabFont = new System.Drawing.Font("Microsoft Sans Serif", 8.25F, System.Drawing.FontStyle.Bold);
            this.stcGroup.SelectedTabIndex = 0;
            this.stcGroup.Size = new System.Drawing.Size(365, 206);
            this.stcGroup.TabFont = new System.Drawing.Font("Microsoft Sans Serif", 8.25F);
            this.stcGroup.TabIndex = 15;
            this.stcGroup.Tabs.Add(this.User);
            this.stcGroup.Tabs.Add(this.Host);
            this.stcGroup.Text = "Configuration";
            this.stcGroup.SelectedTabChanging += new System.EventHandler<DevComponents.DotNetBar.SuperTabStripSelectedTabChangingEventArgs>(this.stcGroup_SelectedTabChanging);
            // 
            // stcpGroup
            // 
            this.stcpGroup.Controls.Add(this.grpPanelAdministrator);
            this.stcpGroup.Dock = System.Windows.Forms.DockStyle.Fill;
            this.stcpGroup.Location = new System.Drawing.Point(0, 20);
            this.stcpGroup.Name = "stcpGroup";
            this.stcpGroup.Size = new System.Drawing.Size(365, 187);
            this.stcpGroup.TabIndex = 1;
            this.stcpGroup.TabItem = this.User;
            this.stcpGroup.Visible = false;
            // 
            // grpPanelAdministrator
            // 
            this.grpPanelAdministrator.BackColor = System.Drawing.Color.Transparent;
            // 
            // 
            // 
            this.grpPanelAdministrator.BackgroundStyle.BackColor2SchemePart = DevComponents.DotNetBar.eColorSchemePart.PanelBackground2;
            this.grpPanelAdministrator.BackgroundStyle.BackColorGradientAngle = 90;
            this.grpPanelAdministrator.BackgroundStyle.BackColorSchemePart = DevComponents.DotNetBar.eColorSchemePart.PanelBackground;
            this.grpPanelAdministrator.BackgroundStyle.BorderBottom = DevComponents.DotNetBar.eStyleBorderType.Solid;
            this.grpPanelAdministrator.BackgroundStyle.BorderBottomWidth = 1;
            this.grpPanelAdministrator.BackgroundStyle.BorderColorSchemePart = DevComponents.DotNetBar.eColorSchemePart.PanelBorder;
            this.grpPanelAdministrator.BackgroundStyle.BorderLeft = DevComponents.DotNetBar.eStyleBorderType.Solid;
            this.grpPanelAdministrator.BackgroundStyle.BorderLeftWidth = 1;
            this.grpPanelAdministrator.BackgroundStyle.BorderRight = DevComponents.DotNetBar.eStyleBorderType.Solid;
            this.grpPanelAdministrator.BackgroundStyle.BorderRightWidth = 1;
            this.grpPanelAdministrator.BackgroundStyle.BorderTop = DevComponents.DotNetBar.eStyleBorderType.Solid;
            this.grpPanelAdministrator.BackgroundStyle.BorderTopWidth = 1;
            this.grpPanelAdministrator.BackgroundStyle.CornerDiameter = 4;
            this.grpPanelAdministrator.BackgroundStyle.CornerType = DevComponents.DotNetBar.eCornerType.Square;
            this.grpPanelAdministrator.BackgroundStyle.TextAlignment = DevComponents.DotNetBar.eStyleTextAlignment.Center;
            this.grpPanelAdministrator.BackgroundStyle.TextColorSchemePart = DevComponents.DotNetBar.eColorSchemePart.ItemText;
            this.grpPanelAdministrator.BackgroundStyle.TextLineAlignment = DevComponents.DotNetBar.eStyleTextAlignment.Near;
            // 
            // 
            // 
            this.grpPanelAdministrator.CanvasColor = System.Drawing.SystemColors.Control;
            this.grpPanelAdministrator.ColorSchemeStyle = DevComponents.DotNetBar.eDotNetBarStyle.StyleManagerControlled;
            this.grpPanelAdministrator.Controls.Add(this.gridGroupAdmin);
            this.grpPanelAdministrator.DisabledBackColor = System.Drawing.Color.Empty;
            this.grpPanelAdministrator.Dock = System.Windows.Forms.DockStyle.Fill;
            this.grpPanelAdministrator.Location = new System.Drawing.Point(0, 0);
            this.grpPanelAdministrator.Margin = new System.Windows.Forms.Padding(2, 2, 2, 2);
            this.grpPanelAdministrator.Name = "grpPanelAdministrator";
            this.grpPanelAdministrator.Size = new System.Drawing.Size(365, 187);
            // 
            // 
            // 
            this.grpPanelAdministrator.Style.BackColor2SchemePart = DevComponents.DotNetBar.eColorSchemePart.PanelBackground2;
            this.grpPanelAdministrator.Style.BackColorGradientAngle = 90;
            this.grpPanelAdministrator.Style.BackColorSchemePart = DevComponents.DotNetBar.eColorSchemePart.PanelBackground;
            this.grpPanelAdministrator.Style.BorderBottom = DevComponents.DotNetBar.eStyleBorderType.Solid;
            this.grpPanelAdministrator.Style.BorderBottomWidth = 1;
            this.grpPanelAdministrator.Style.BorderColorSchemePart = DevComponents.DotNetBar.eColorSchemePart.PanelBorder;
            this.grpPanelAdministrator.Style.BorderLeft = DevComponents.DotNetBar.eStyleBorderType.Solid;
            this.grpPanelAdministrator.Style.BorderLeftWidth = 1;
            this.grpPanelAdministrator.Style.BorderRight = DevComponents.DotNetBar.eStyleBorderType.Solid;
            this.grpPanelAdministrator.Style.BorderRightWidth = 1;
            this.grpPanelAdministrator.Style.BorderTop = DevComponents.DotNetBar.eStyleBorderType.Solid;
            this.grpPanelAdministrator.Style.BorderTopWidth = 1;
            this.grpPanelAdministrator.Style.CornerDiameter = 4;
            this.grpPanelAdministrator.Style.CornerType = DevComponents.DotNetBar.eCornerType.Square;
            this.grpPanelAdministrator.Style.TextAlignment = DevComponents.DotNetBar.eStyleTextAlignment.Center;
            this.grpPanelAdministrator.Style.TextColorSchemePart = DevComponents.DotNetBar.eColorSchemePart.ItemText;
            this.grpPanelAdministrator.Style.TextLineAlignment = DevComponents.DotNetBar.eStyleTextAlignment.Near;
            // 
            // 
            // 
            this.grpPanelAdministrator.StyleMouseDown.CornerType = DevComponents.DotNetBar.eCornerType.Rounded;
            // 
            // 
            // 
            this.grpPanelAdministrator.StyleMouseOver.CornerType = DevComponents.DotNetBar.eCornerType.Rounded;
            this.grpPanelAdministrator.TabIndex = 0;
            // 
            // gridGroupAdmin
            // 
            this.gridGroupAdmin.AllowDrop = true;
            this.gridGroupAdmin.DataRowTemplate = this.dataRowTemplate1;
            this.gridGroupAdmin.FixedColumnSplitter.Visible = false;
            this.gridGroupAdmin.FixedHeaderRows.Add(this.columnManagerRow1);
            this.gridGroupAdmin.Location = new System.Drawing.Point(0, 0);
            this.gridGroupAdmin.Margin = new System.Windows.Forms.Padding(2, 2, 2, 2);
            this.gridGroupAdmin.Name = "gridGroupAdmin";
            this.gridGroupAdmin.OverrideUIStyle = false;
            this.gridGroupAdmin.ScrollBars = Xceed.Grid.GridScrollBars.Both;
            this.gridGroupAdmin.SelectionMode = System.Windows.Forms.SelectionMode.MultiExtended;
            this.gridGroupAdmin.SingleClickEdit = true;
            this.gridGroupAdmin.Size = new System.Drawing.Size(361, 183);
            this.gridGroupAdmin.TabIndex = 0;
            this.gridGroupAdmin.UIVirtualizationMode = Xceed.Grid.UIVirtualizationMode.None;
            this.gridGroupAdmin.InitializingNewDataRow += new Xceed.Grid.InitializingNewDataRowEventHandler(this.gridGroupAdmin_InitializingNewDataRow);
            this.gridGroupAdmin.Resize += new System.EventHandler(this.gridGroupAdmin_Resize);
            this.dataRowTemplate1.CellValueChanged += new System.EventHandler(this.dataRowTemplate1_CellValueChanged);
            // 
            // Host
            // 
            this.Host.AttachedControl = this.stcpGroup;
            this.Host.GlobalItem = false;
            this.Host.Name = "Host";
            this.Host.Text = "Host Groups";
            // 
            // User
            // 
            this.User.AttachedControl = this.stcpGroup;
            this.User.GlobalItem = false;
            this.User.Name = "User";
            this.User.Text = "User Groups";
            // 
            // btnDeleteGroup
            // 
            this.btnDeleteGroup.AccessibleRole = System.Windows.Forms.AccessibleRole.PushButton;
            this.btnDeleteGroup.BackColor = System.Drawing.Color.White;
            this.btnDeleteGroup.ColorTable = DevComponents.DotNetBar.eButtonColor.Magenta;
            this.btnDeleteGroup.Location = new System.Drawing.Point(633, 221);
            this.btnDeleteGroup.Name = "btnDeleteGroup";
            this.btnDeleteGroup.Size = new System.Drawing.Size(120, 23);
            this.btnDeleteGroup.TabIndex = 21;
            this.btnDeleteGroup.Text = "Delete Selected Group";
            this.btnDeleteGroup.Click += new System.EventHandler(this.btnDeleteGroup_Click);
            // 
            // groupPanel1
            // 
            this.groupPanel1.BackColor = System.Drawing.Color.FromArgb(((int)(((byte)(194)))), ((int)(((byte)(217)))), ((int)(((byte)(247)))));
            // 
            // 
            // 
            this.groupPanel1.BackgroundStyle.BackColor2SchemePart = DevComponents.DotNetBar.eColorSchemePart.PanelBackground2;
            this.groupPanel1.BackgroundStyle.BackColorGradientAngle = 90;
            this.groupPanel1.BackgroundStyle.BackColorSchemePart = DevComponents.DotNetBar.eColorSchemePart.PanelBackground;
            this.groupPanel1.BackgroundStyle.BorderBottom = DevComponents.DotNetBar.eStyleBorderType.Solid;
            this.groupPanel1.BackgroundStyle.BorderBottomWidth = 1;
            this.groupPanel1.BackgroundStyle.BorderColorSchemePart = DevComponents.DotNetBar.eColorSchemePart.PanelBorder;
            this.groupPanel1.BackgroundStyle.BorderLeft = DevComponents.DotNetBar.eStyleBorderType.Solid;
            this.groupPanel1.BackgroundStyle.BorderLeftWidth = 1;
            this.groupPanel1.BackgroundStyle.BorderRight = DevComponents.DotNetBar.eStyleBorderType.Solid;
            this.groupPanel1.BackgroundStyle.BorderRightWidth = 1;
            this.groupPanel1.BackgroundStyle.BorderTop = DevComponents.DotNetBar.eStyleBorderType.Solid;
            this.groupPanel1.BackgroundStyle.BorderTopWidth = 1;
            this.groupPanel1.BackgroundStyle.CornerDiameter = 4;
            this.groupPanel1.BackgroundStyle.CornerType = DevComponents.DotNetBar.eCornerType.Rounded;
            this.groupPanel1.BackgroundStyle.TextColorSchemePart = DevComponents.DotNetBar.eColorSchemePart.ItemText;
            this.groupPanel1.BackgroundStyle.TextLineAlignment = DevComponents.DotNetBar.eStyleTextAlignment.Near;
            // 
            // 
            // 
            this.groupPanel1.CanvasColor = System.Drawing.SystemColors.Control;
            this.groupPanel1.ColorSchemeStyle = DevComponents.DotNetBar.eDotNetBarStyle.StyleManagerControlled;
            this.groupPanel1.Controls.Add(this.btnClose);
            this.groupPanel1.Controls.Add(this.btnDelete);
            this.groupPanel1.Controls.Add(this.btnSave);
            this.groupPanel1.Controls.Add(this.btnManually);
            this.groupPanel1.Controls.Add(this.btnSchedule);
            this.groupPanel1.Controls.Add(this.btnConfigureAzure);
            this.groupPanel1.DisabledBackColor = System.Drawing.Color.Empty;
            this.groupPanel1.DrawTitleBox = false;
            this.groupPanel1.Location = new System.Drawing.Point(13, 244);
            this.groupPanel1.Margin = new System.Windows.Forms.Padding(2, 2, 2, 2);
            this.groupPanel1.Name = "groupPanel1";
            this.groupPanel1.Size = new System.Drawing.Size(740, 52);
            // 
            // 
            // 
            this.groupPanel1.Style.BackColor2SchemePart = DevComponents.DotNetBar.eColorSchemePart.PanelBackground2;
            this.groupPanel1.Style.BackColorGradientAngle = 90;
            this.groupPanel1.Style.BackColorSchemePart = DevComponents.DotNetBar.eColorSchemePart.PanelBackground;
            this.groupPanel1.Style.BorderBottom = DevComponents.DotNetBar.eStyleBorderType.Solid;
            this.groupPanel1.Style.BorderBottomWidth = 1;
            this.groupPanel1.Style.BorderColorSchemePart = DevComponents.DotNetBar.eColorSchemePart.PanelBorder;
            this.groupPanel1.Style.BorderLeft = DevComponents.DotNetBar.eStyleBorderType.Solid;
            this.groupPanel1.Style.BorderLeftWidth = 1;
            this.groupPanel1.Style.BorderRight = DevComponents.DotNetBar.eStyleBorderType.Solid;
            this.groupPanel1.Style.BorderRightWidth = 1;
            this.groupPanel1.Style.BorderTop = DevComponents.DotNetBar.eStyleBorderType.Solid;
            this.groupPanel1.Style.BorderTopWidth = 1;
            this.groupPanel1.Style.CornerDiameter = 4;
            this.groupPanel1.Style.CornerType = DevComponents.DotNetBar.eCornerType.Rounded;
            this.groupPanel1.Style.TextColorSchemePart = DevComponents.DotNetBar.eColorSchemePart.ItemText;
            this.groupPanel1.Style.TextLineAlignment = DevComponents.DotNetBar.eStyleTextAlignment.Near;
            // 
            // 
            // 
            this.groupPanel1.StyleMouseDown.CornerType = DevComponents.DotNetBar.eCornerType.Rounded;
            // 
            // 
            // 
            this.groupPanel1.StyleMouseOver.CornerType = DevComponents.DotNetBar.eCornerType.Rounded;
            this.groupPanel1.TabIndex = 3;
            // 
            // btnClose
            // 
            this.btnClose.AccessibleRole = System.Windows.Forms.AccessibleRole.PushButton;
            this.btnClose.ColorTable = DevComponents.DotNetBar.eButtonColor.Magenta;
            this.btnClose.Location = new System.Drawing.Point(627, 14);
            this.btnClose.Name = "btnClose";
            this.btnClose.Size = new System.Drawing.Size(107, 23);
            this.btnClose.TabIndex = 21;
            this.btnClose.Text = "Exit";
            this.btnClose.Click += new System.EventHandler(this.btnClose_Click);
            // 
            // btnDelete
            // 
            this.btnDelete.AccessibleRole = System.Windows.Forms.AccessibleRole.PushButton;
            this.btnDelete.ColorTable = DevComponents.DotNetBar.eButtonColor.Magenta;
            this.btnDelete.Location = new System.Drawing.Point(499, 14);
            this.btnDelete.Name = "btnDelete";
            this.btnDelete.Size = new System.Drawing.Size(122, 23);
            this.btnDelete.TabIndex = 21;
            this.btnDelete.Text = "Delete Configuration";
            this.btnDelete.Click += new System.EventHandler(this.btnDelete_Click);
            // 
            // btnSave
            // 
            this.btnSave.AccessibleRole = System.Windows.Forms.AccessibleRole.PushButton;
            this.btnSave.ColorTable = DevComponents.DotNetBar.eButtonColor.Magenta;
            this.btnSave.Location = new System.Drawing.Point(91, 14);
            this.btnSave.Margin = new System.Windows.Forms.Padding(1, 3, 1, 3);
            this.btnSave.Name = "btnSave";
            this.btnSave.Size = new System.Drawing.Size(172, 23);
            this.btnSave.TabIndex = 21;
            this.btnSave.Text = "Save Groups and Configuration";
            this.btnSave.Click += new System.EventHandler(async (s, e) => await this.btnSave_Click(s, e));
            // 
            // btnManually
            // 
            this.btnManually.AccessibleRole = System.Windows.Forms.AccessibleRole.PushButton;
            this.btnManually.ColorTable = DevComponents.DotNetBar.eButtonColor.Magenta;
            this.btnManually.Location = new System.Drawing.Point(267, 14);
            this.btnManually.Name = "btnManually";
            this.btnManually.Size = new System.Drawing.Size(113, 23);
            this.btnManually.TabIndex = 21;
            this.btnManually.Text = "Run Sync Manually";
            this.btnManually.Click += new System.EventHandler(this.btnManually_Click);
            // 
            // btnSchedule
            // 
            this.btnSchedule.AccessibleRole = System.Windows.Forms.AccessibleRole.PushButton;
            this.btnSchedule.ColorTable = DevComponents.DotNetBar.eButtonColor.Magenta;
            this.btnSchedule.Location = new System.Drawing.Point(386, 14);
            this.btnSchedule.Name = "btnSchedule";
            this.btnSchedule.Size = new System.Drawing.Size(107, 23);
            this.btnSchedule.TabIndex = 21;
            this.btnSchedule.Text = "Sync Schedule";
            this.btnSchedule.Click += new System.EventHandler(this.btnSchedule_Click);
            // 
            // btnConfigureAzure
            // 
            this.btnConfigureAzure.AccessibleRole = System.Windows.Forms.AccessibleRole.PushButton;
            this.btnConfigureAzure.ColorTable = DevComponents.DotNetBar.eButtonColor.Magenta;
            this.btnConfigureAzure.Location = new System.Drawing.Point(7, 14);
            this.btnConfigureAzure.Name = "btnConfigureAzure";
            this.btnConfigureAzure.Size = new System.Drawing.Size(80, 23);
            this.btnConfigureAzure.TabIndex = 21;
            this.btnConfigureAzure.Text = "Configure";
            this.btnConfigureAzure.Click += new System.EventHandler(this.btnConfigureAzure_Click);
            // 
            // FrmDirectoryConfig
            // 
            this.AutoScaleDimensions = new System.Drawing.SizeF(6F, 13F);
            this.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font;
            this.ClientSize = new System.Drawing.Size(769, 332);
            this.Controls.Add(this.gpMain);
            this.DoubleBuffered = true;
            this.Icon = ((System.Drawing.Icon)(resources.GetObject("$this.Icon")));
            this.MaximumSize = new System.Drawing.Size(785, 371);
            this.MinimumSize = new System.Drawing.Size(785, 371);
            this.Name = "FrmDirectoryConfig";
            this.SizeGripStyle = System.Windows.Forms.SizeGripStyle.Hide;
            this.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen;
            this.Text = "FENROTOR Directory Configurator";
            this.Load += new System.EventHandler(this.FrmDirectoryConfig_Load);
            this.gpMain.ResumeLayout(false);
            this.gpAzureConfig.ResumeLayout(false);
            ((System.ComponentModel.ISupportInitialize)(this.sTabConfig)).EndInit();
            this.sTabConfig.ResumeLayout(false);
            this.superTabControlPanel1.ResumeLayout(false);
            this.superTabControlPanel2.ResumeLayout(false);
            this.gpAADGroups.ResumeLayout(false);
            ((System.ComponentModel.ISupportInitialize)(this.stcGroup)).EndInit();
            this.stcGroup.ResumeLayout(false);
            this.stcpGroup.ResumeLayout(false);
            this.grpPanelAdministrator.ResumeLayout(false);
            ((System.ComponentModel.ISupportInitialize)(this.gridGroupAdmin)).EndInit();
            ((System.ComponentModel.ISupportInitialize)(this.dataRowTemplate1)).EndInit();
            ((System.ComponentModel.ISupportInitialize)(this.columnManagerRow1)).EndInit();
            this.groupPanel1.ResumeLayout(false);
            this.ResumeLayout(false);

        }
        #endregion
    }
}
