namespace Group_Administrator
{
    public partial class frmGroupAdmin
    {
        private void InitializeComponent() {
            this.components = new System.ComponentModel.Container();
            System.ComponentModel.ComponentResourceManager resources = new System.ComponentModel.ComponentResourceManager(typeof(frmGroupAdmin));
            this.buttonItem1 = new DevComponents.DotNetBar.ButtonItem();
            this.ribbonTabItem4 = new DevComponents.DotNetBar.RibbonTabItem();
            this.ribbonTabItem3 = new DevComponents.DotNetBar.RibbonTabItem();
            this.ribbonTabItem2 = new DevComponents.DotNetBar.RibbonTabItem();
            this.ribbonTabItem1 = new DevComponents.DotNetBar.RibbonTabItem();
            this.qatCustomizeItem1 = new DevComponents.DotNetBar.QatCustomizeItem();
            this.buttonItem2 = new DevComponents.DotNetBar.ButtonItem();
            this.ribbonControl1 = new DevComponents.DotNetBar.RibbonControl();
            this.ribPanelHost = new DevComponents.DotNetBar.RibbonPanel();
            this.ribBarHost = new DevComponents.DotNetBar.RibbonBar();
            this.btnHost = new DevComponents.DotNetBar.ButtonItem();
            this.btnHostGroup = new DevComponents.DotNetBar.ButtonItem();
            this.itemContainer35 = new DevComponents.DotNetBar.ItemContainer();
            this.btnHostAndGroup = new DevComponents.DotNetBar.ButtonItem();
            this.btnHostAndGroupFiltered = new DevComponents.DotNetBar.ButtonItem();
            this.btnWildCardHost = new DevComponents.DotNetBar.ButtonItem();
            this.btnHostReadFromOptionFile = new DevComponents.DotNetBar.ButtonItem();
            this.ribPanelUser = new DevComponents.DotNetBar.RibbonPanel();
            this.ribBarUser = new DevComponents.DotNetBar.RibbonBar();
            this.btnUser = new DevComponents.DotNetBar.ButtonItem();
            this.btnUserGroup = new DevComponents.DotNetBar.ButtonItem();
            this.itemContainer34 = new DevComponents.DotNetBar.ItemContainer();
            this.btnUserAndGroup = new DevComponents.DotNetBar.ButtonItem();
            this.btnUserAndGroupFiltered = new DevComponents.DotNetBar.ButtonItem();
            this.btnWildCardUser = new DevComponents.DotNetBar.ButtonItem();
            this.btnUserReadFromOptionFile = new DevComponents.DotNetBar.ButtonItem();
            this.ribPanelServer = new DevComponents.DotNetBar.RibbonPanel();
            this.ribBarServer = new DevComponents.DotNetBar.RibbonBar();
            this.btnServer = new DevComponents.DotNetBar.ButtonItem();
            this.btnServerGroup = new DevComponents.DotNetBar.ButtonItem();
            this.itemContainer33 = new DevComponents.DotNetBar.ItemContainer();
            this.btnServerAndGroup = new DevComponents.DotNetBar.ButtonItem();
            this.btnServerAndGroupFiltered = new DevComponents.DotNetBar.ButtonItem();
            this.btnWildCardServer = new DevComponents.DotNetBar.ButtonItem();
            this.ribPanelFeature = new DevComponents.DotNetBar.RibbonPanel();
            this.ribBarFeature = new DevComponents.DotNetBar.RibbonBar();
            this.btnFeature = new DevComponents.DotNetBar.ButtonItem();
            this.btnFeatureGroup = new DevComponents.DotNetBar.ButtonItem();
            this.itemContainer32 = new DevComponents.DotNetBar.ItemContainer();
            this.btnFeatureAndGroup = new DevComponents.DotNetBar.ButtonItem();
            this.btnFeatureAndGroupFiltered = new DevComponents.DotNetBar.ButtonItem();
            this.btnWildCardFeature = new DevComponents.DotNetBar.ButtonItem();
            this.ribPanelHostAndGroupList = new DevComponents.DotNetBar.RibbonPanel();
            this.ribBarHostRFOptionFile = new DevComponents.DotNetBar.RibbonBar();
            this.btnHostListRFOptionFile = new DevComponents.DotNetBar.ButtonItem();
            this.ribBarHostGroup = new DevComponents.DotNetBar.RibbonBar();
            this.lblHGWidth = new DevComponents.DotNetBar.LabelX();
            this.IntInputHostGroup = new DevComponents.Editors.IntegerInput();
            this.lBoxHostGroup = new System.Windows.Forms.ListBox();
            this.itemContainer26 = new DevComponents.DotNetBar.ItemContainer();
            this.itemContainer27 = new DevComponents.DotNetBar.ItemContainer();
            this.controlContainerItem22 = new DevComponents.DotNetBar.ControlContainerItem();
            this.controlContainerItem23 = new DevComponents.DotNetBar.ControlContainerItem();
            this.itemContainer28 = new DevComponents.DotNetBar.ItemContainer();
            this.controlContainerItem24 = new DevComponents.DotNetBar.ControlContainerItem();
            this.ribBarHostName = new DevComponents.DotNetBar.RibbonBar();
            this.lblHostWidth = new DevComponents.DotNetBar.LabelX();
            this.IntInputHostName = new DevComponents.Editors.IntegerInput();
            this.lBoxHostName = new System.Windows.Forms.ListBox();
            this.itemContainer29 = new DevComponents.DotNetBar.ItemContainer();
            this.itemContainer30 = new DevComponents.DotNetBar.ItemContainer();
            this.controlContainerItem25 = new DevComponents.DotNetBar.ControlContainerItem();
            this.controlContainerItem26 = new DevComponents.DotNetBar.ControlContainerItem();
            this.itemContainer31 = new DevComponents.DotNetBar.ItemContainer();
            this.controlContainerItem27 = new DevComponents.DotNetBar.ControlContainerItem();
            this.ribPanelUserAndGroupList = new DevComponents.DotNetBar.RibbonPanel();
            this.ribBarUserRFOptionFile = new DevComponents.DotNetBar.RibbonBar();
            this.btnUserListRFOptionFile = new DevComponents.DotNetBar.ButtonItem();
            this.ribBarUserGroup = new DevComponents.DotNetBar.RibbonBar();
            this.lblUGWidth = new DevComponents.DotNetBar.LabelX();
            this.IntInputUserGroup = new DevComponents.Editors.IntegerInput();
            this.lBoxUserGroup = new System.Windows.Forms.ListBox();
            this.itemContainer20 = new DevComponents.DotNetBar.ItemContainer();
            this.itemContainer21 = new DevComponents.DotNetBar.ItemContainer();
            this.controlContainerItem16 = new DevComponents.DotNetBar.ControlContainerItem();
            this.controlContainerItem17 = new DevComponents.DotNetBar.ControlContainerItem();
            this.itemContainer22 = new DevComponents.DotNetBar.ItemContainer();
            this.controlContainerItem18 = new DevComponents.DotNetBar.ControlContainerItem();
            this.ribBarUserName = new DevComponents.DotNetBar.RibbonBar();
            this.lblUserWidth = new DevComponents.DotNetBar.LabelX();
            this.IntInputUserName = new DevComponents.Editors.IntegerInput();
            this.lBoxUserName = new System.Windows.Forms.ListBox();
            this.itemContainer23 = new DevComponents.DotNetBar.ItemContainer();
            this.itemContainer24 = new DevComponents.DotNetBar.ItemContainer();
            this.controlContainerItem19 = new DevComponents.DotNetBar.ControlContainerItem();
            this.controlContainerItem20 = new DevComponents.DotNetBar.ControlContainerItem();
            this.itemContainer25 = new DevComponents.DotNetBar.ItemContainer();
            this.controlContainerItem21 = new DevComponents.DotNetBar.ControlContainerItem();
            this.ribPanelServerAndGroupList = new DevComponents.DotNetBar.RibbonPanel();
            this.ribBarServerGroup = new DevComponents.DotNetBar.RibbonBar();
            this.lblSGWidth = new DevComponents.DotNetBar.LabelX();
            this.IntInputServerGroup = new DevComponents.Editors.IntegerInput();
            this.lBoxServerGroup = new System.Windows.Forms.ListBox();
            this.itemContainer14 = new DevComponents.DotNetBar.ItemContainer();
            this.itemContainer15 = new DevComponents.DotNetBar.ItemContainer();
            this.controlContainerItem10 = new DevComponents.DotNetBar.ControlContainerItem();
            this.controlContainerItem11 = new DevComponents.DotNetBar.ControlContainerItem();
            this.itemContainer16 = new DevComponents.DotNetBar.ItemContainer();
            this.controlContainerItem12 = new DevComponents.DotNetBar.ControlContainerItem();
            this.ribBarServerName = new DevComponents.DotNetBar.RibbonBar();
            this.lblServerWidth = new DevComponents.DotNetBar.LabelX();
            this.IntInputServerName = new DevComponents.Editors.IntegerInput();
            this.lBoxServerName = new System.Windows.Forms.ListBox();
            this.itemContainer17 = new DevComponents.DotNetBar.ItemContainer();
            this.itemContainer18 = new DevComponents.DotNetBar.ItemContainer();
            this.controlContainerItem13 = new DevComponents.DotNetBar.ControlContainerItem();
            this.controlContainerItem14 = new DevComponents.DotNetBar.ControlContainerItem();
            this.itemContainer19 = new DevComponents.DotNetBar.ItemContainer();
            this.controlContainerItem15 = new DevComponents.DotNetBar.ControlContainerItem();
            this.ribPanelFeatureAndGroup = new DevComponents.DotNetBar.RibbonPanel();
            this.ribBarFeatureGroup = new DevComponents.DotNetBar.RibbonBar();
            this.lblFGWidth = new DevComponents.DotNetBar.LabelX();
            this.IntInputFeatureGroup = new DevComponents.Editors.IntegerInput();
            this.lBoxFeatureGroup = new System.Windows.Forms.ListBox();
            this.itemContainer11 = new DevComponents.DotNetBar.ItemContainer();
            this.itemContainer12 = new DevComponents.DotNetBar.ItemContainer();
            this.controlContainerItem7 = new DevComponents.DotNetBar.ControlContainerItem();
            this.controlContainerItem8 = new DevComponents.DotNetBar.ControlContainerItem();
            this.itemContainer13 = new DevComponents.DotNetBar.ItemContainer();
            this.controlContainerItem9 = new DevComponents.DotNetBar.ControlContainerItem();
            this.ribBarFeatureName = new DevComponents.DotNetBar.RibbonBar();
            this.lblFeatureWidth = new DevComponents.DotNetBar.LabelX();
            this.IntInputFeatureName = new DevComponents.Editors.IntegerInput();
            this.lBoxFeatureName = new System.Windows.Forms.ListBox();
            this.itemContainer8 = new DevComponents.DotNetBar.ItemContainer();
            this.itemContainer9 = new DevComponents.DotNetBar.ItemContainer();
            this.controlContainerItem4 = new DevComponents.DotNetBar.ControlContainerItem();
            this.controlContainerItem5 = new DevComponents.DotNetBar.ControlContainerItem();
            this.itemContainer10 = new DevComponents.DotNetBar.ItemContainer();
            this.controlContainerItem6 = new DevComponents.DotNetBar.ControlContainerItem();
            this.tabFeature = new DevComponents.DotNetBar.RibbonTabItem();
            this.ribTabFeatureGroup = new DevComponents.DotNetBar.RibbonTabItemGroup();
            this.tabFeatureAndGroup = new DevComponents.DotNetBar.RibbonTabItem();
            this.tabServer = new DevComponents.DotNetBar.RibbonTabItem();
            this.ribTabServerGroup = new DevComponents.DotNetBar.RibbonTabItemGroup();
            this.tabServerAndGroupList = new DevComponents.DotNetBar.RibbonTabItem();
            this.tabUser = new DevComponents.DotNetBar.RibbonTabItem();
            this.ribTabUserGroup = new DevComponents.DotNetBar.RibbonTabItemGroup();
            this.tabUserAndGroupList = new DevComponents.DotNetBar.RibbonTabItem();
            this.tabHost = new DevComponents.DotNetBar.RibbonTabItem();
            this.ribTabHostGroup = new DevComponents.DotNetBar.RibbonTabItemGroup();
            this.tabHostAndGroupList = new DevComponents.DotNetBar.RibbonTabItem();
            this.office2007StartButton1 = new DevComponents.DotNetBar.Office2007StartButton();
            this.itemContainer1 = new DevComponents.DotNetBar.ItemContainer();
            this.itemContainer2 = new DevComponents.DotNetBar.ItemContainer();
            this.itemContainer3 = new DevComponents.DotNetBar.ItemContainer();
            this.labelItem1 = new DevComponents.DotNetBar.LabelItem();
            this.itemContainer4 = new DevComponents.DotNetBar.ItemContainer();
            this.btnExit = new DevComponents.DotNetBar.ButtonItem();
            this.qatCustomizeItem2 = new DevComponents.DotNetBar.QatCustomizeItem();
            this.itemContainer5 = new DevComponents.DotNetBar.ItemContainer();
            this.itemContainer6 = new DevComponents.DotNetBar.ItemContainer();
            this.controlContainerItem1 = new DevComponents.DotNetBar.ControlContainerItem();
            this.controlContainerItem2 = new DevComponents.DotNetBar.ControlContainerItem();
            this.itemContainer7 = new DevComponents.DotNetBar.ItemContainer();
            this.controlContainerItem3 = new DevComponents.DotNetBar.ControlContainerItem();
            this.itemContainer131 = new DevComponents.DotNetBar.ItemContainer();
            this.itemContainer132 = new DevComponents.DotNetBar.ItemContainer();
            this.controlContainerItem140 = new DevComponents.DotNetBar.ControlContainerItem();
            this.controlContainerItem141 = new DevComponents.DotNetBar.ControlContainerItem();
            this.itemContainer133 = new DevComponents.DotNetBar.ItemContainer();
            this.controlContainerItem142 = new DevComponents.DotNetBar.ControlContainerItem();
            this.buttonItem18 = new DevComponents.DotNetBar.ButtonItem();
            this.grpPanelAdministrator = new DevComponents.DotNetBar.Controls.GroupPanel();
            this.gridGroupAdmin = new Xceed.Grid.GridControl();
            this.dataRowTemplate1 = new Xceed.Grid.DataRow();
            this.columnManagerRow1 = new Xceed.Grid.ColumnManagerRow();
            this.panelAdministrator = new System.Windows.Forms.Panel();
            this.btnWildcard = new DevComponents.DotNetBar.ButtonX();
            this.btnDelete = new DevComponents.DotNetBar.ButtonX();
            this.btnSave = new DevComponents.DotNetBar.ButtonX();
            this.GrpPanel = new System.Windows.Forms.Panel();
            this.expandableSplitter1 = new DevComponents.DotNetBar.ExpandableSplitter();
            this.styleManager1 = new DevComponents.DotNetBar.StyleManager(this.components);
            this.ribbonControl1.SuspendLayout();
            this.ribPanelHost.SuspendLayout();
            this.ribPanelUser.SuspendLayout();
            this.ribPanelServer.SuspendLayout();
            this.ribPanelFeature.SuspendLayout();
            this.ribPanelHostAndGroupList.SuspendLayout();
            this.ribBarHostGroup.SuspendLayout();
            ((System.ComponentModel.ISupportInitialize)(this.IntInputHostGroup)).BeginInit();
            this.ribBarHostName.SuspendLayout();
            ((System.ComponentModel.ISupportInitialize)(this.IntInputHostName)).BeginInit();
            this.ribPanelUserAndGroupList.SuspendLayout();
            this.ribBarUserGroup.SuspendLayout();
            ((System.ComponentModel.ISupportInitialize)(this.IntInputUserGroup)).BeginInit();
            this.ribBarUserName.SuspendLayout();
            ((System.ComponentModel.ISupportInitialize)(this.IntInputUserName)).BeginInit();
            this.ribPanelServerAndGroupList.SuspendLayout();
            this.ribBarServerGroup.SuspendLayout();
            ((System.ComponentModel.ISupportInitialize)(this.IntInputServerGroup)).BeginInit();
            this.ribBarServerName.SuspendLayout();
            ((System.ComponentModel.ISupportInitialize)(this.IntInputServerName)).BeginInit();
            this.ribPanelFeatureAndGroup.SuspendLayout();
            this.ribBarFeatureGroup.SuspendLayout();
            ((System.ComponentModel.ISupportInitialize)(this.IntInputFeatureGroup)).BeginInit();
            this.ribBarFeatureName.SuspendLayout();
            ((System.ComponentModel.ISupportInitialize)(this.IntInputFeatureName)).BeginInit();
            this.grpPanelAdministrator.SuspendLayout();
            ((System.ComponentModel.ISupportInitialize)(this.gridGroupAdmin)).BeginInit();
            ((System.ComponentModel.ISupportInitialize)(this.dataRowTemplate1)).BeginInit();
            ((System.ComponentModel.ISupportInitialize)(this.columnManagerRow1)).BeginInit();
            this.panelAdministrator.SuspendLayout();
            this.GrpPanel.SuspendLayout();
            this.SuspendLayout();
// buttonItem1
            this.buttonItem1.Name = "buttonItem1";
            this.buttonItem1.Text = "buttonItem1";
// ribbonTabItem4
            this.ribbonTabItem4.Checked = true;
            this.ribbonTabItem4.Name = "ribbonTabItem4";
            this.ribbonTabItem4.Text = "Host";
// ribbonTabItem3
            this.ribbonTabItem3.Name = "ribbonTabItem3";
            this.ribbonTabItem3.Text = "User";
// ribbonTabItem2
            this.ribbonTabItem2.Name = "ribbonTabItem2";
            this.ribbonTabItem2.Text = "Server";
// ribbonTabItem1
            this.ribbonTabItem1.Name = "ribbonTabItem1";
            this.ribbonTabItem1.Text = "Feature";
// qatCustomizeItem1
            this.qatCustomizeItem1.Name = "qatCustomizeItem1";
// buttonItem2
            this.buttonItem2.Name = "buttonItem2";
            this.buttonItem2.Text = "buttonItem2";
// ribbonControl1
            this.ribbonControl1.BackgroundStyle.CornerType = DevComponents.DotNetBar.eCornerType.Square;
            this.ribbonControl1.CaptionVisible = true;
            this.ribbonControl1.Controls.Add(this.ribPanelFeature);
            this.ribbonControl1.Controls.Add(this.ribPanelHost);
            this.ribbonControl1.Controls.Add(this.ribPanelUser);
            this.ribbonControl1.Controls.Add(this.ribPanelServer);
            this.ribbonControl1.Controls.Add(this.ribPanelHostAndGroupList);
            this.ribbonControl1.Controls.Add(this.ribPanelUserAndGroupList);
            this.ribbonControl1.Controls.Add(this.ribPanelServerAndGroupList);
            this.ribbonControl1.Controls.Add(this.ribPanelFeatureAndGroup);
            this.ribbonControl1.Dock = System.Windows.Forms.DockStyle.Top;
            this.ribbonControl1.Items.AddRange(new DevComponents.DotNetBar.BaseItem[] {
            this.office2007StartButton1,
            this.tabFeature,
            this.tabFeatureAndGroup,
            this.tabServer,
            this.tabServerAndGroupList,
            this.tabUser,
            this.tabUserAndGroupList,
            this.tabHost,
            this.tabHostAndGroupList});
            this.ribbonControl1.KeyTipsFont = new System.Drawing.Font("Tahoma", 7F);
            this.ribbonControl1.Location = new System.Drawing.Point(5, 1);
            this.ribbonControl1.MouseWheelTabScrollEnabled = false;
            this.ribbonControl1.Name = "ribbonControl1";
            this.ribbonControl1.QuickToolbarItems.AddRange(new DevComponents.DotNetBar.BaseItem[] {
            this.qatCustomizeItem2});
            this.ribbonControl1.Size = new System.Drawing.Size(818, 201);
            this.ribbonControl1.Style = DevComponents.DotNetBar.eDotNetBarStyle.Office2010Silver;
            this.ribbonControl1.SystemText.MaximizeRibbonText = "&Maximize the Ribbon";
            this.ribbonControl1.SystemText.MinimizeRibbonText = "Mi&nimize the Ribbon";
            this.ribbonControl1.SystemText.QatAddItemText = "&Add to Quick Access Toolbar";
            this.ribbonControl1.SystemText.QatCustomizeMenuLabel = "<b>Customize Quick Access Toolbar</b>";
            this.ribbonControl1.SystemText.QatCustomizeText = "&Customize Quick Access Toolbar...";
            this.ribbonControl1.SystemText.QatDialogAddButton = "&Add >>";
            this.ribbonControl1.SystemText.QatDialogCancelButton = "Cancel";
            this.ribbonControl1.SystemText.QatDialogCaption = "Customize Quick Access Toolbar";
            this.ribbonControl1.SystemText.QatDialogCategoriesLabel = "&Choose commands from:";
            this.ribbonControl1.SystemText.QatDialogOkButton = "OK";
            this.ribbonControl1.SystemText.QatDialogPlacementCheckbox = "&Place Quick Access Toolbar below the Ribbon";
            this.ribbonControl1.SystemText.QatDialogRemoveButton = "&Remove";
            this.ribbonControl1.SystemText.QatPlaceAboveRibbonText = "&Place Quick Access Toolbar above the Ribbon";
            this.ribbonControl1.SystemText.QatPlaceBelowRibbonText = "&Place Quick Access Toolbar below the Ribbon";
            this.ribbonControl1.SystemText.QatRemoveItemText = "&Remove from Quick Access Toolbar";
            this.ribbonControl1.TabGroupHeight = 14;
            this.ribbonControl1.TabGroups.AddRange(new DevComponents.DotNetBar.RibbonTabItemGroup[] {
            this.ribTabFeatureGroup,
            this.ribTabServerGroup,
            this.ribTabUserGroup,
            this.ribTabHostGroup});
            this.ribbonControl1.TabGroupsVisible = true;
            this.ribbonControl1.TabIndex = 0;
            this.ribbonControl1.Text = "ribbonControl1";
            this.ribbonControl1.SelectedRibbonTabChanged += new System.EventHandler(this.ribbonControl1_SelectedRibbonTabChanged);
            this.ribbonControl1.SizeChanged += new System.EventHandler(this.ribbonControl1_SizeChanged);
// ribPanelHost
            this.ribPanelHost.ColorSchemeStyle = DevComponents.DotNetBar.eDotNetBarStyle.Office2010Silver;
            this.ribPanelHost.Controls.Add(this.ribBarHost);
            this.ribPanelHost.Dock = System.Windows.Forms.DockStyle.Fill;
            this.ribPanelHost.Location = new System.Drawing.Point(0, 57);
            this.ribPanelHost.Name = "ribPanelHost";
            this.ribPanelHost.Padding = new System.Windows.Forms.Padding(3, 0, 3, 2);
            this.ribPanelHost.Size = new System.Drawing.Size(818, 144);
            this.ribPanelHost.Style.CornerType = DevComponents.DotNetBar.eCornerType.Square;
            this.ribPanelHost.StyleMouseDown.CornerType = DevComponents.DotNetBar.eCornerType.Square;
            this.ribPanelHost.StyleMouseOver.CornerType = DevComponents.DotNetBar.eCornerType.Square;
            this.ribPanelHost.TabIndex = 4;
            this.ribPanelHost.Visible = false;
// ribBarHost
            this.ribBarHost.AutoOverflowEnabled = true;
            this.ribBarHost.BackgroundMouseOverStyle.CornerType = DevComponents.DotNetBar.eCornerType.Square;
            this.ribBarHost.BackgroundStyle.CornerType = DevComponents.DotNetBar.eCornerType.Square;
            this.ribBarHost.ContainerControlProcessDialogKey = true;
            this.ribBarHost.Dock = System.Windows.Forms.DockStyle.Left;
            this.ribBarHost.DragDropSupport = true;
            this.ribBarHost.Items.AddRange(new DevComponents.DotNetBar.BaseItem[] {
            this.btnHost,
            this.btnHostGroup,
            this.itemContainer35,
            this.btnWildCardHost,
            this.btnHostReadFromOptionFile});
            this.ribBarHost.LicenseKey = "F962CEC7-CD8F-4911-A9E9-CAB39962FC1F";
            this.ribBarHost.Location = new System.Drawing.Point(3, 0);
            this.ribBarHost.Name = "ribBarHost";
            this.ribBarHost.Size = new System.Drawing.Size(392, 142);
            this.ribBarHost.Style = DevComponents.DotNetBar.eDotNetBarStyle.Office2010Silver;
            this.ribBarHost.TabIndex = 3;
            this.ribBarHost.Text = "Host";
            this.ribBarHost.TitleStyle.CornerType = DevComponents.DotNetBar.eCornerType.Square;
            this.ribBarHost.TitleStyleMouseOver.CornerType = DevComponents.DotNetBar.eCornerType.Square;
            // btnHost
            this.btnHost.ButtonStyle = DevComponents.DotNetBar.eButtonStyle.ImageAndText;
            this.btnHost.Icon = ((System.Drawing.Icon)(resources.GetObject("btnHost.Icon")));
            this.btnHost.ImagePaddingHorizontal = 35;
            this.btnHost.ImagePaddingVertical = 8;
            this.btnHost.ImagePosition = DevComponents.DotNetBar.eImagePosition.Top;
            this.btnHost.Name = "btnHost";
            this.btnHost.SplitButton = true;
            this.btnHost.SubItemsExpandWidth = 14;
            this.btnHost.Text = "Host";
            this.btnHost.Click += new System.EventHandler(this.btnHost_Click);
// btnHostGroup
            this.btnHostGroup.ButtonStyle = DevComponents.DotNetBar.eButtonStyle.ImageAndText;
            this.btnHostGroup.Icon = ((System.Drawing.Icon)(resources.GetObject("btnHostGroup.Icon")));
            this.btnHostGroup.ImagePaddingHorizontal = 35;
            this.btnHostGroup.ImagePaddingVertical = 8;
            this.btnHostGroup.ImagePosition = DevComponents.DotNetBar.eImagePosition.Top;
            this.btnHostGroup.Name = "btnHostGroup";
            this.btnHostGroup.SplitButton = true;
            this.btnHostGroup.SubItemsExpandWidth = 14;
            this.btnHostGroup.Text = "Host Group";
            this.btnHostGroup.Click += new System.EventHandler(this.btnHostGroup_Click);
// itemContainer35
            this.itemContainer35.BackgroundStyle.CornerType = DevComponents.DotNetBar.eCornerType.Square;
            this.itemContainer35.LayoutOrientation = DevComponents.DotNetBar.eOrientation.Vertical;
            this.itemContainer35.Name = "itemContainer35";
            this.itemContainer35.SubItems.AddRange(new DevComponents.DotNetBar.BaseItem[] {
            this.btnHostAndGroup,
            this.btnHostAndGroupFiltered});
            this.itemContainer35.TitleMouseOverStyle.CornerType = DevComponents.DotNetBar.eCornerType.Square;
            this.itemContainer35.TitleStyle.CornerType = DevComponents.DotNetBar.eCornerType.Square;
// btnHostAndGroup
            this.btnHostAndGroup.ButtonStyle = DevComponents.DotNetBar.eButtonStyle.ImageAndText;
            this.btnHostAndGroup.Icon = ((System.Drawing.Icon)(resources.GetObject("btnHostAndGroup.Icon")));
            this.btnHostAndGroup.ImagePaddingHorizontal = 35;
            this.btnHostAndGroup.ImagePaddingVertical = 8;
            this.btnHostAndGroup.ImagePosition = DevComponents.DotNetBar.eImagePosition.Top;
            this.btnHostAndGroup.Name = "btnHostAndGroup";
            this.btnHostAndGroup.SplitButton = true;
            this.btnHostAndGroup.SubItemsExpandWidth = 14;
            this.btnHostAndGroup.Tag = "Host and Group";
            this.btnHostAndGroup.Text = "Host and Group";
            this.btnHostAndGroup.Click += new System.EventHandler(this.btnHostAndGroup_Click);
// btnHostAndGroupFiltered
            this.btnHostAndGroupFiltered.ImagePosition = DevComponents.DotNetBar.eImagePosition.Top;
            this.btnHostAndGroupFiltered.Name = "btnHostAndGroupFiltered";
            this.btnHostAndGroupFiltered.Tag = "Host and Group";
            this.btnHostAndGroupFiltered.Text = "Not in Group";
            this.btnHostAndGroupFiltered.Click += new System.EventHandler(this.btnHostAndGroupFiltered_Click);
// btnWildCardHost
            this.btnWildCardHost.ButtonStyle = DevComponents.DotNetBar.eButtonStyle.ImageAndText;
            this.btnWildCardHost.Icon = ((System.Drawing.Icon)(resources.GetObject("btnWildCardHost.Icon")));
            this.btnWildCardHost.ImagePaddingHorizontal = 35;
            this.btnWildCardHost.ImagePaddingVertical = 8;
            this.btnWildCardHost.ImagePosition = DevComponents.DotNetBar.eImagePosition.Top;
            this.btnWildCardHost.Name = "btnWildCardHost";
            this.btnWildCardHost.SplitButton = true;
            this.btnWildCardHost.SubItemsExpandWidth = 14;
            this.btnWildCardHost.Text = "Wildcard Host";
            this.btnWildCardHost.Click += new System.EventHandler(this.btnWildCardHost_Click);
// btnHostReadFromOptionFile
            this.btnHostReadFromOptionFile.ButtonStyle = DevComponents.DotNetBar.eButtonStyle.ImageAndText;
            this.btnHostReadFromOptionFile.Icon = ((System.Drawing.Icon)(resources.GetObject("btnHostReadFromOptionFile.Icon")));
            this.btnHostReadFromOptionFile.ImagePaddingHorizontal = 35;
            this.btnHostReadFromOptionFile.ImagePaddingVertical = 8;
            this.btnHostReadFromOptionFile.ImagePosition = DevComponents.DotNetBar.eImagePosition.Top;
            this.btnHostReadFromOptionFile.Name = "btnHostReadFromOptionFile";
            this.btnHostReadFromOptionFile.SplitButton = true;
            this.btnHostReadFromOptionFile.SubItemsExpandWidth = 14;
            this.btnHostReadFromOptionFile.Text = "Read from Options File";
            this.btnHostReadFromOptionFile.Click += new System.EventHandler(this.btnHostReadFromOptionFile_Click);
// ribPanelUser
            this.ribPanelUser.ColorSchemeStyle = DevComponents.DotNetBar.eDotNetBarStyle.Office2010Silver;
            this.ribPanelUser.Controls.Add(this.ribBarUser);
            this.ribPanelUser.Dock = System.Windows.Forms.DockStyle.Fill;
            this.ribPanelUser.Location = new System.Drawing.Point(0, 57);
            this.ribPanelUser.Name = "ribPanelUser";
            this.ribPanelUser.Padding = new System.Windows.Forms.Padding(3, 0, 3, 2);
            this.ribPanelUser.Size = new System.Drawing.Size(861, 142);
            this.ribPanelUser.Style.CornerType = DevComponents.DotNetBar.eCornerType.Square;
            this.ribPanelUser.StyleMouseDown.CornerType = DevComponents.DotNetBar.eCornerType.Square;
            this.ribPanelUser.StyleMouseOver.CornerType = DevComponents.DotNetBar.eCornerType.Square;
            this.ribPanelUser.TabIndex = 3;
            this.ribPanelUser.Visible = false;
// ribBarUser
            this.ribBarUser.AutoOverflowEnabled = true;
            this.ribBarUser.BackgroundMouseOverStyle.CornerType = DevComponents.DotNetBar.eCornerType.Square;
            this.ribBarUser.BackgroundStyle.CornerType = DevComponents.DotNetBar.eCornerType.Square;
            this.ribBarUser.ContainerControlProcessDialogKey = true;
            this.ribBarUser.Dock = System.Windows.Forms.DockStyle.Left;
            this.ribBarUser.DragDropSupport = true;
            this.ribBarUser.Items.AddRange(new DevComponents.DotNetBar.BaseItem[] {
            this.btnUser,
            this.btnUserGroup,
            this.itemContainer34,
            this.btnWildCardUser,
            this.btnUserReadFromOptionFile});
            this.ribBarUser.LicenseKey = "F962CEC7-CD8F-4911-A9E9-CAB39962FC1F";
            this.ribBarUser.Location = new System.Drawing.Point(3, 0);
            this.ribBarUser.Name = "ribBarUser";
            this.ribBarUser.Size = new System.Drawing.Size(395, 140);
            this.ribBarUser.Style = DevComponents.DotNetBar.eDotNetBarStyle.Office2010Silver;
            this.ribBarUser.TabIndex = 2;
            this.ribBarUser.Text = "User";
            this.ribBarUser.TitleStyle.CornerType = DevComponents.DotNetBar.eCornerType.Square;
            this.ribBarUser.TitleStyleMouseOver.CornerType = DevComponents.DotNetBar.eCornerType.Square;
// btnUser
            this.btnUser.ButtonStyle = DevComponents.DotNetBar.eButtonStyle.ImageAndText;
            this.btnUser.Icon = ((System.Drawing.Icon)(resources.GetObject("btnUser.Icon")));
            this.btnUser.ImagePaddingHorizontal = 35;
            this.btnUser.ImagePaddingVertical = 8;
            this.btnUser.ImagePosition = DevComponents.DotNetBar.eImagePosition.Top;
            this.btnUser.Name = "btnUser";
            this.btnUser.SplitButton = true;
            this.btnUser.SubItemsExpandWidth = 14;
            this.btnUser.Text = "User";
            this.btnUser.Click += new System.EventHandler(this.btnUser_Click);
// btnUserGroup
            this.btnUserGroup.ButtonStyle = DevComponents.DotNetBar.eButtonStyle.ImageAndText;
            this.btnUserGroup.Icon = ((System.Drawing.Icon)(resources.GetObject("btnUserGroup.Icon")));
            this.btnUserGroup.ImagePaddingHorizontal = 35;
            this.btnUserGroup.ImagePaddingVertical = 8;
            this.btnUserGroup.ImagePosition = DevComponents.DotNetBar.eImagePosition.Top;
            this.btnUserGroup.Name = "btnUserGroup";
            this.btnUserGroup.SplitButton = true;
            this.btnUserGroup.SubItemsExpandWidth = 14;
            this.btnUserGroup.Text = "User Group";
            this.btnUserGroup.Click += new System.EventHandler(this.btnUserGroup_Click);
// itemContainer34
            this.itemContainer34.BackgroundStyle.CornerType = DevComponents.DotNetBar.eCornerType.Square;
            this.itemContainer34.LayoutOrientation = DevComponents.DotNetBar.eOrientation.Vertical;
            this.itemContainer34.Name = "itemContainer34";
            this.itemContainer34.SubItems.AddRange(new DevComponents.DotNetBar.BaseItem[] {
            this.btnUserAndGroup,
            this.btnUserAndGroupFiltered});
            this.itemContainer34.TitleMouseOverStyle.CornerType = DevComponents.DotNetBar.eCornerType.Square;
            this.itemContainer34.TitleStyle.CornerType = DevComponents.DotNetBar.eCornerType.Square;
// btnUserAndGroup
            this.btnUserAndGroup.ButtonStyle = DevComponents.DotNetBar.eButtonStyle.ImageAndText;
            this.btnUserAndGroup.Icon = ((System.Drawing.Icon)(resources.GetObject("btnUserAndGroup.Icon")));
            this.btnUserAndGroup.ImagePaddingHorizontal = 35;
            this.btnUserAndGroup.ImagePaddingVertical = 8;
            this.btnUserAndGroup.ImagePosition = DevComponents.DotNetBar.eImagePosition.Top;
            this.btnUserAndGroup.Name = "btnUserAndGroup";
            this.btnUserAndGroup.SplitButton = true;
            this.btnUserAndGroup.SubItemsExpandWidth = 14;
            this.btnUserAndGroup.Tag = "User and Group";
            this.btnUserAndGroup.Text = "User and Group";
            this.btnUserAndGroup.Click += new System.EventHandler(this.btnUserAndGroup_Click);
// btnUserAndGroupFiltered
            this.btnUserAndGroupFiltered.ImagePosition = DevComponents.DotNetBar.eImagePosition.Top;
            this.btnUserAndGroupFiltered.Name = "btnUserAndGroupFiltered";
            this.btnUserAndGroupFiltered.Tag = "User and Group";
            this.btnUserAndGroupFiltered.Text = "Not in Group";
            this.btnUserAndGroupFiltered.Click += new System.EventHandler(this.btnUserAndGroupFiltered_Click);
// btnWildCardUser
            this.btnWildCardUser.ButtonStyle = DevComponents.DotNetBar.eButtonStyle.ImageAndText;
            this.btnWildCardUser.Icon = ((System.Drawing.Icon)(resources.GetObject("btnWildCardUser.Icon")));
            this.btnWildCardUser.ImagePaddingHorizontal = 35;
            this.btnWildCardUser.ImagePaddingVertical = 8;
            this.btnWildCardUser.ImagePosition = DevComponents.DotNetBar.eImagePosition.Top;
            this.btnWildCardUser.Name = "btnWildCardUser";
            this.btnWildCardUser.SplitButton = true;
            this.btnWildCardUser.SubItemsExpandWidth = 14;
            this.btnWildCardUser.Text = "Wildcard User";
            this.btnWildCardUser.Click += new System.EventHandler(this.btnWildCardUser_Click);
// btnUserReadFromOptionFile
            this.btnUserReadFromOptionFile.ButtonStyle = DevComponents.DotNetBar.eButtonStyle.ImageAndText;
            this.btnUserReadFromOptionFile.Icon = ((System.Drawing.Icon)(resources.GetObject("btnUserReadFromOptionFile.Icon")));
            this.btnUserReadFromOptionFile.ImagePaddingHorizontal = 35;
            this.btnUserReadFromOptionFile.ImagePaddingVertical = 8;
            this.btnUserReadFromOptionFile.ImagePosition = DevComponents.DotNetBar.eImagePosition.Top;
            this.btnUserReadFromOptionFile.Name = "btnUserReadFromOptionFile";
            this.btnUserReadFromOptionFile.SplitButton = true;
            this.btnUserReadFromOptionFile.SubItemsExpandWidth = 14;
            this.btnUserReadFromOptionFile.Text = "Read from Options File";
            this.btnUserReadFromOptionFile.Click += new System.EventHandler(this.btnHostReadFromOptionFile_Click);
// ribPanelServer
            this.ribPanelServer.ColorSchemeStyle = DevComponents.DotNetBar.eDotNetBarStyle.Office2010Silver;
            this.ribPanelServer.Controls.Add(this.ribBarServer);
            this.ribPanelServer.Dock = System.Windows.Forms.DockStyle.Fill;
            this.ribPanelServer.Location = new System.Drawing.Point(0, 57);
            this.ribPanelServer.Name = "ribPanelServer";
            this.ribPanelServer.Padding = new System.Windows.Forms.Padding(3, 0, 3, 2);
            this.ribPanelServer.Size = new System.Drawing.Size(861, 142);
            this.ribPanelServer.Style.CornerType = DevComponents.DotNetBar.eCornerType.Square;
            this.ribPanelServer.StyleMouseDown.CornerType = DevComponents.DotNetBar.eCornerType.Square;
            this.ribPanelServer.StyleMouseOver.CornerType = DevComponents.DotNetBar.eCornerType.Square;
            this.ribPanelServer.TabIndex = 2;
            this.ribPanelServer.Visible = false;
// ribBarServer
            this.ribBarServer.AutoOverflowEnabled = true;
            this.ribBarServer.BackgroundMouseOverStyle.CornerType = DevComponents.DotNetBar.eCornerType.Square;
            this.ribBarServer.BackgroundStyle.CornerType = DevComponents.DotNetBar.eCornerType.Square;
            this.ribBarServer.ContainerControlProcessDialogKey = true;
            this.ribBarServer.Dock = System.Windows.Forms.DockStyle.Left;
            this.ribBarServer.DragDropSupport = true;
            this.ribBarServer.Items.AddRange(new DevComponents.DotNetBar.BaseItem[] {
            this.btnServer,
            this.btnServerGroup,
            this.itemContainer33,
            this.btnWildCardServer});
            this.ribBarServer.LicenseKey = "F962CEC7-CD8F-4911-A9E9-CAB39962FC1F";
            this.ribBarServer.Location = new System.Drawing.Point(3, 0);
            this.ribBarServer.Name = "ribBarServer";
            this.ribBarServer.Size = new System.Drawing.Size(315, 140);
            this.ribBarServer.Style = DevComponents.DotNetBar.eDotNetBarStyle.Office2010Silver;
            this.ribBarServer.TabIndex = 1;
            this.ribBarServer.Text = "Server";
            this.ribBarServer.TitleStyle.CornerType = DevComponents.DotNetBar.eCornerType.Square;
            this.ribBarServer.TitleStyleMouseOver.CornerType = DevComponents.DotNetBar.eCornerType.Square;
// btnServer
            this.btnServer.ButtonStyle = DevComponents.DotNetBar.eButtonStyle.ImageAndText;
            this.btnServer.Icon = ((System.Drawing.Icon)(resources.GetObject("btnServer.Icon")));
            this.btnServer.ImagePaddingHorizontal = 35;
            this.btnServer.ImagePaddingVertical = 8;
            this.btnServer.ImagePosition = DevComponents.DotNetBar.eImagePosition.Top;
            this.btnServer.Name = "btnServer";
            this.btnServer.SplitButton = true;
            this.btnServer.SubItemsExpandWidth = 14;
            this.btnServer.Text = "Server";
            this.btnServer.Click += new System.EventHandler(this.btnServer_Click);
// btnServerGroup
            this.btnServerGroup.ButtonStyle = DevComponents.DotNetBar.eButtonStyle.ImageAndText;
            this.btnServerGroup.Icon = ((System.Drawing.Icon)(resources.GetObject("btnServerGroup.Icon")));
            this.btnServerGroup.ImagePaddingHorizontal = 35;
            this.btnServerGroup.ImagePaddingVertical = 8;
            this.btnServerGroup.ImagePosition = DevComponents.DotNetBar.eImagePosition.Top;
            this.btnServerGroup.Name = "btnServerGroup";
            this.btnServerGroup.SplitButton = true;
            this.btnServerGroup.SubItemsExpandWidth = 14;
            this.btnServerGroup.Text = "Server Group";
            this.btnServerGroup.Click += new System.EventHandler(this.btnServerGroup_Click);
// itemContainer33
            this.itemContainer33.BackgroundStyle.CornerType = DevComponents.DotNetBar.eCornerType.Square;
            this.itemContainer33.LayoutOrientation = DevComponents.DotNetBar.eOrientation.Vertical;
            this.itemContainer33.Name = "itemContainer33";
            this.itemContainer33.SubItems.AddRange(new DevComponents.DotNetBar.BaseItem[] {
            this.btnServerAndGroup,
            this.btnServerAndGroupFiltered});
            this.itemContainer33.TitleMouseOverStyle.CornerType = DevComponents.DotNetBar.eCornerType.Square;
            this.itemContainer33.TitleStyle.CornerType = DevComponents.DotNetBar.eCornerType.Square;
// btnServerAndGroup
            this.btnServerAndGroup.ButtonStyle = DevComponents.DotNetBar.eButtonStyle.ImageAndText;
            this.btnServerAndGroup.Icon = ((System.Drawing.Icon)(resources.GetObject("btnServerAndGroup.Icon")));
            this.btnServerAndGroup.ImagePaddingHorizontal = 35;
            this.btnServerAndGroup.ImagePaddingVertical = 8;
            this.btnServerAndGroup.ImagePosition = DevComponents.DotNetBar.eImagePosition.Top;
            this.btnServerAndGroup.Name = "btnServerAndGroup";
            this.btnServerAndGroup.SplitButton = true;
            this.btnServerAndGroup.SubItemsExpandWidth = 14;
            this.btnServerAndGroup.Tag = "Server and Group";
            this.btnServerAndGroup.Text = "Server and Group";
            this.btnServerAndGroup.Click += new System.EventHandler(this.btnServerAndGroup_Click);
// btnServerAndGroupFiltered
            this.btnServerAndGroupFiltered.ImagePosition = DevComponents.DotNetBar.eImagePosition.Top;
            this.btnServerAndGroupFiltered.Name = "btnServerAndGroupFiltered";
            this.btnServerAndGroupFiltered.Tag = "Server and Group";
            this.btnServerAndGroupFiltered.Text = "Not in Group";
            this.btnServerAndGroupFiltered.Click += new System.EventHandler(this.btnServerAndGroupFiltered_Click);
// btnWildCardServer
            this.btnWildCardServer.ButtonStyle = DevComponents.DotNetBar.eButtonStyle.ImageAndText;
            this.btnWildCardServer.Icon = ((System.Drawing.Icon)(resources.GetObject("btnWildCardServer.Icon")));
            this.btnWildCardServer.ImagePaddingHorizontal = 35;
            this.btnWildCardServer.ImagePaddingVertical = 8;
            this.btnWildCardServer.ImagePosition = DevComponents.DotNetBar.eImagePosition.Top;
            this.btnWildCardServer.Name = "btnWildCardServer";
            this.btnWildCardServer.SplitButton = true;
            this.btnWildCardServer.SubItemsExpandWidth = 14;
            this.btnWildCardServer.Text = "Wildcard Server";
            this.btnWildCardServer.Click += new System.EventHandler(this.btnWildCardServer_Click);
// ribPanelFeature
            this.ribPanelFeature.ColorSchemeStyle = DevComponents.DotNetBar.eDotNetBarStyle.Office2010Silver;
            this.ribPanelFeature.Controls.Add(this.ribBarFeature);
            this.ribPanelFeature.Dock = System.Windows.Forms.DockStyle.Fill;
            this.ribPanelFeature.Location = new System.Drawing.Point(0, 57);
            this.ribPanelFeature.Name = "ribPanelFeature";
            this.ribPanelFeature.Padding = new System.Windows.Forms.Padding(3, 0, 3, 2);
            this.ribPanelFeature.Size = new System.Drawing.Size(818, 144);
            this.ribPanelFeature.Style.CornerType = DevComponents.DotNetBar.eCornerType.Square;
            this.ribPanelFeature.StyleMouseDown.CornerType = DevComponents.DotNetBar.eCornerType.Square;
            this.ribPanelFeature.StyleMouseOver.CornerType = DevComponents.DotNetBar.eCornerType.Square;
            this.ribPanelFeature.TabIndex = 1;
// ribBarFeature
            this.ribBarFeature.AutoOverflowEnabled = true;
            this.ribBarFeature.BackgroundMouseOverStyle.CornerType = DevComponents.DotNetBar.eCornerType.Square;
            this.ribBarFeature.BackgroundStyle.CornerType = DevComponents.DotNetBar.eCornerType.Square;
            this.ribBarFeature.ContainerControlProcessDialogKey = true;
            this.ribBarFeature.Dock = System.Windows.Forms.DockStyle.Left;
            this.ribBarFeature.DragDropSupport = true;
            this.ribBarFeature.Items.AddRange(new DevComponents.DotNetBar.BaseItem[] {
            this.btnFeature,
            this.btnFeatureGroup,
            this.itemContainer32,
            this.btnWildCardFeature});
            this.ribBarFeature.LicenseKey = "F962CEC7-CD8F-4911-A9E9-CAB39962FC1F";
            this.ribBarFeature.Location = new System.Drawing.Point(3, 0);
            this.ribBarFeature.Name = "ribBarFeature";
            this.ribBarFeature.Size = new System.Drawing.Size(328, 142);
            this.ribBarFeature.Style = DevComponents.DotNetBar.eDotNetBarStyle.Office2010Silver;
            this.ribBarFeature.TabIndex = 0;
            this.ribBarFeature.Text = "Feature";
            this.ribBarFeature.TitleStyle.CornerType = DevComponents.DotNetBar.eCornerType.Square;
            this.ribBarFeature.TitleStyleMouseOver.CornerType = DevComponents.DotNetBar.eCornerType.Square;
// btnFeature
            this.btnFeature.ButtonStyle = DevComponents.DotNetBar.eButtonStyle.ImageAndText;
            this.btnFeature.Icon = ((System.Drawing.Icon)(resources.GetObject("btnFeature.Icon")));
            this.btnFeature.ImagePaddingHorizontal = 35;
            this.btnFeature.ImagePaddingVertical = 8;
            this.btnFeature.ImagePosition = DevComponents.DotNetBar.eImagePosition.Top;
            this.btnFeature.Name = "btnFeature";
            this.btnFeature.SplitButton = true;
            this.btnFeature.SubItemsExpandWidth = 14;
            this.btnFeature.Text = "Feature";
            this.btnFeature.Click += new System.EventHandler(this.btnFeature_Click);
// btnFeatureGroup
            this.btnFeatureGroup.ButtonStyle = DevComponents.DotNetBar.eButtonStyle.ImageAndText;
            this.btnFeatureGroup.Icon = ((System.Drawing.Icon)(resources.GetObject("btnFeatureGroup.Icon")));
            this.btnFeatureGroup.ImagePaddingHorizontal = 35;
            this.btnFeatureGroup.ImagePaddingVertical = 8;
            this.btnFeatureGroup.ImagePosition = DevComponents.DotNetBar.eImagePosition.Top;
            this.btnFeatureGroup.Name = "btnFeatureGroup";
            this.btnFeatureGroup.SplitButton = true;
            this.btnFeatureGroup.SubItemsExpandWidth = 14;
            this.btnFeatureGroup.Text = "Feature Group";
            this.btnFeatureGroup.Click += new System.EventHandler(this.btnFeatureGroup_Click);
// itemContainer32
            this.itemContainer32.BackgroundStyle.CornerType = DevComponents.DotNetBar.eCornerType.Square;
            this.itemContainer32.LayoutOrientation = DevComponents.DotNetBar.eOrientation.Vertical;
            this.itemContainer32.Name = "itemContainer32";
            this.itemContainer32.SubItems.AddRange(new DevComponents.DotNetBar.BaseItem[] {
            this.btnFeatureAndGroup,
            this.btnFeatureAndGroupFiltered});
            this.itemContainer32.TitleMouseOverStyle.CornerType = DevComponents.DotNetBar.eCornerType.Square;
            this.itemContainer32.TitleStyle.CornerType = DevComponents.DotNetBar.eCornerType.Square;
// btnFeatureAndGroup
            this.btnFeatureAndGroup.ButtonStyle = DevComponents.DotNetBar.eButtonStyle.ImageAndText;
            this.btnFeatureAndGroup.Icon = ((System.Drawing.Icon)(resources.GetObject("btnFeatureAndGroup.Icon")));
            this.btnFeatureAndGroup.ImagePaddingHorizontal = 35;
            this.btnFeatureAndGroup.ImagePaddingVertical = 8;
            this.btnFeatureAndGroup.ImagePosition = DevComponents.DotNetBar.eImagePosition.Top;
            this.btnFeatureAndGroup.Name = "btnFeatureAndGroup";
            this.btnFeatureAndGroup.SplitButton = true;
            this.btnFeatureAndGroup.SubItemsExpandWidth = 14;
            this.btnFeatureAndGroup.Tag = "Feature and Group";
            this.btnFeatureAndGroup.Text = "Feature and Group";
            this.btnFeatureAndGroup.Click += new System.EventHandler(this.btnFeatureAndGroup_Click);
// btnFeatureAndGroupFiltered
            this.btnFeatureAndGroupFiltered.ImagePosition = DevComponents.DotNetBar.eImagePosition.Top;
            this.btnFeatureAndGroupFiltered.Name = "btnFeatureAndGroupFiltered";
            this.btnFeatureAndGroupFiltered.Tag = "Feature and Group";
            this.btnFeatureAndGroupFiltered.Text = "Not in Group";
            this.btnFeatureAndGroupFiltered.Click += new System.EventHandler(this.btnFeatureAndGroupFiltered_Click);
// btnWildCardFeature
            this.btnWildCardFeature.ButtonStyle = DevComponents.DotNetBar.eButtonStyle.ImageAndText;
            this.btnWildCardFeature.Icon = ((System.Drawing.Icon)(resources.GetObject("btnWildCardFeature.Icon")));
            this.btnWildCardFeature.ImagePaddingHorizontal = 35;
            this.btnWildCardFeature.ImagePaddingVertical = 8;
            this.btnWildCardFeature.ImagePosition = DevComponents.DotNetBar.eImagePosition.Top;
            this.btnWildCardFeature.Name = "btnWildCardFeature";
            this.btnWildCardFeature.SplitButton = true;
            this.btnWildCardFeature.SubItemsExpandWidth = 14;
            this.btnWildCardFeature.Text = "Wildcard Feature";
            this.btnWildCardFeature.Click += new System.EventHandler(this.btnWildCardFeature_Click);
// ribPanelHostAndGroupList
            this.ribPanelHostAndGroupList.ColorSchemeStyle = DevComponents.DotNetBar.eDotNetBarStyle.Office2010Silver;
            this.ribPanelHostAndGroupList.Controls.Add(this.ribBarHostRFOptionFile);
            this.ribPanelHostAndGroupList.Controls.Add(this.ribBarHostGroup);
            this.ribPanelHostAndGroupList.Controls.Add(this.ribBarHostName);
            this.ribPanelHostAndGroupList.Dock = System.Windows.Forms.DockStyle.Fill;
            this.ribPanelHostAndGroupList.Location = new System.Drawing.Point(0, 57);
            this.ribPanelHostAndGroupList.Name = "ribPanelHostAndGroupList";
            this.ribPanelHostAndGroupList.Padding = new System.Windows.Forms.Padding(3, 0, 3, 2);
            this.ribPanelHostAndGroupList.Size = new System.Drawing.Size(861, 142);
            this.ribPanelHostAndGroupList.Style.CornerType = DevComponents.DotNetBar.eCornerType.Square;
            this.ribPanelHostAndGroupList.StyleMouseDown.CornerType = DevComponents.DotNetBar.eCornerType.Square;
            this.ribPanelHostAndGroupList.StyleMouseOver.CornerType = DevComponents.DotNetBar.eCornerType.Square;
            this.ribPanelHostAndGroupList.TabIndex = 9;
            this.ribPanelHostAndGroupList.Visible = false;
// ribBarHostRFOptionFile
            this.ribBarHostRFOptionFile.AutoOverflowEnabled = true;
            this.ribBarHostRFOptionFile.BackgroundMouseOverStyle.CornerType = DevComponents.DotNetBar.eCornerType.Square;
            this.ribBarHostRFOptionFile.BackgroundStyle.CornerType = DevComponents.DotNetBar.eCornerType.Square;
            this.ribBarHostRFOptionFile.ContainerControlProcessDialogKey = true;
            this.ribBarHostRFOptionFile.Dock = System.Windows.Forms.DockStyle.Left;
            this.ribBarHostRFOptionFile.DragDropSupport = true;
            this.ribBarHostRFOptionFile.Items.AddRange(new DevComponents.DotNetBar.BaseItem[] {
            this.btnHostListRFOptionFile});
            this.ribBarHostRFOptionFile.LicenseKey = "F962CEC7-CD8F-4911-A9E9-CAB39962FC1F";
            this.ribBarHostRFOptionFile.Location = new System.Drawing.Point(253, 0);
            this.ribBarHostRFOptionFile.Name = "ribBarHostRFOptionFile";
            this.ribBarHostRFOptionFile.Size = new System.Drawing.Size(106, 140);
            this.ribBarHostRFOptionFile.Style = DevComponents.DotNetBar.eDotNetBarStyle.Office2010Silver;
            this.ribBarHostRFOptionFile.TabIndex = 22;
            this.ribBarHostRFOptionFile.Text = "Options File";
            this.ribBarHostRFOptionFile.TitleStyle.CornerType = DevComponents.DotNetBar.eCornerType.Square;
            this.ribBarHostRFOptionFile.TitleStyleMouseOver.CornerType = DevComponents.DotNetBar.eCornerType.Square;
// btnHostListRFOptionFile
            this.btnHostListRFOptionFile.ButtonStyle = DevComponents.DotNetBar.eButtonStyle.ImageAndText;
            this.btnHostListRFOptionFile.Icon = ((System.Drawing.Icon)(resources.GetObject("btnHostListRFOptionFile.Icon")));
            this.btnHostListRFOptionFile.ImagePaddingHorizontal = 35;
            this.btnHostListRFOptionFile.ImagePaddingVertical = 8;
            this.btnHostListRFOptionFile.ImagePosition = DevComponents.DotNetBar.eImagePosition.Top;
            this.btnHostListRFOptionFile.Name = "btnHostListRFOptionFile";
            this.btnHostListRFOptionFile.SplitButton = true;
            this.btnHostListRFOptionFile.SubItemsExpandWidth = 14;
            this.btnHostListRFOptionFile.Text = "Read from Options File";
            this.btnHostListRFOptionFile.Click += new System.EventHandler(this.btnHostReadFromOptionFile_Click);
// ribBarHostGroup
            this.ribBarHostGroup.AutoOverflowEnabled = true;
            this.ribBarHostGroup.BackgroundMouseOverStyle.CornerType = DevComponents.DotNetBar.eCornerType.Square;
            this.ribBarHostGroup.BackgroundStyle.CornerType = DevComponents.DotNetBar.eCornerType.Square;
            this.ribBarHostGroup.ContainerControlProcessDialogKey = true;
            this.ribBarHostGroup.Controls.Add(this.lblHGWidth);
            this.ribBarHostGroup.Controls.Add(this.IntInputHostGroup);
            this.ribBarHostGroup.Controls.Add(this.lBoxHostGroup);
            this.ribBarHostGroup.Dock = System.Windows.Forms.DockStyle.Left;
            this.ribBarHostGroup.DragDropSupport = true;
            this.ribBarHostGroup.Items.AddRange(new DevComponents.DotNetBar.BaseItem[] {
            this.itemContainer26});
            this.ribBarHostGroup.LicenseKey = "F962CEC7-CD8F-4911-A9E9-CAB39962FC1F";
            this.ribBarHostGroup.Location = new System.Drawing.Point(128, 0);
            this.ribBarHostGroup.Name = "ribBarHostGroup";
            this.ribBarHostGroup.ResizeItemsToFit = false;
            this.ribBarHostGroup.Size = new System.Drawing.Size(125, 140);
            this.ribBarHostGroup.Style = DevComponents.DotNetBar.eDotNetBarStyle.Office2010Silver;
            this.ribBarHostGroup.TabIndex = 21;
            this.ribBarHostGroup.Text = "Host Group";
            this.ribBarHostGroup.TitleStyle.CornerType = DevComponents.DotNetBar.eCornerType.Square;
            this.ribBarHostGroup.TitleStyleMouseOver.CornerType = DevComponents.DotNetBar.eCornerType.Square;
// lblHGWidth
            this.lblHGWidth.BackColor = System.Drawing.Color.Transparent;
            this.lblHGWidth.BackgroundStyle.CornerType = DevComponents.DotNetBar.eCornerType.Square;
            this.lblHGWidth.Location = new System.Drawing.Point(24, 4);
            this.lblHGWidth.Name = "lblHGWidth";
            this.lblHGWidth.Size = new System.Drawing.Size(31, 15);
            this.lblHGWidth.TabIndex = 11;
            this.lblHGWidth.Text = "Width";
// IntInputHostGroup
            this.IntInputHostGroup.AutoOverwrite = true;
            this.IntInputHostGroup.BackgroundStyle.Class = "DateTimeInputBackground";
            this.IntInputHostGroup.BackgroundStyle.CornerType = DevComponents.DotNetBar.eCornerType.Square;
            this.IntInputHostGroup.Increment = 5;
            this.IntInputHostGroup.Location = new System.Drawing.Point(60, 4);
            this.IntInputHostGroup.MaxValue = 501;
            this.IntInputHostGroup.MinValue = 114;
            this.IntInputHostGroup.Name = "IntInputHostGroup";
            this.IntInputHostGroup.ShowUpDown = true;
            this.IntInputHostGroup.Size = new System.Drawing.Size(59, 20);
            this.IntInputHostGroup.TabIndex = 11;
            this.IntInputHostGroup.Value = 115;
            this.IntInputHostGroup.ValueChanged += new System.EventHandler(this.IntInputHostGroup_ValueChanged);
// lBoxHostGroup
            this.lBoxHostGroup.Anchor = ((System.Windows.Forms.AnchorStyles)(((System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Bottom)
                        | System.Windows.Forms.AnchorStyles.Left)));
            this.lBoxHostGroup.FormattingEnabled = true;
            this.lBoxHostGroup.HorizontalScrollbar = true;
            this.lBoxHostGroup.Location = new System.Drawing.Point(4, 27);
            this.lBoxHostGroup.Name = "lBoxHostGroup";
            this.lBoxHostGroup.SelectionMode = System.Windows.Forms.SelectionMode.MultiExtended;
            this.lBoxHostGroup.Size = new System.Drawing.Size(115, 95);
            this.lBoxHostGroup.TabIndex = 12;
// itemContainer26
            this.itemContainer26.BackgroundStyle.CornerType = DevComponents.DotNetBar.eCornerType.Square;
            this.itemContainer26.LayoutOrientation = DevComponents.DotNetBar.eOrientation.Vertical;
            this.itemContainer26.Name = "itemContainer26";
            this.itemContainer26.SubItems.AddRange(new DevComponents.DotNetBar.BaseItem[] {
            this.itemContainer27,
            this.itemContainer28});
            this.itemContainer26.TitleMouseOverStyle.CornerType = DevComponents.DotNetBar.eCornerType.Square;
            this.itemContainer26.TitleStyle.CornerType = DevComponents.DotNetBar.eCornerType.Square;
// itemContainer27
            this.itemContainer27.BackgroundStyle.CornerType = DevComponents.DotNetBar.eCornerType.Square;
            this.itemContainer27.HorizontalItemAlignment = DevComponents.DotNetBar.eHorizontalItemsAlignment.Center;
            this.itemContainer27.Name = "itemContainer27";
            this.itemContainer27.SubItems.AddRange(new DevComponents.DotNetBar.BaseItem[] {
            this.controlContainerItem22,
            this.controlContainerItem23});
            this.itemContainer27.TitleMouseOverStyle.CornerType = DevComponents.DotNetBar.eCornerType.Square;
            this.itemContainer27.TitleStyle.CornerType = DevComponents.DotNetBar.eCornerType.Square;
// controlContainerItem22
            this.controlContainerItem22.AllowItemResize = false;
            this.controlContainerItem22.Control = this.lblHGWidth;
            this.controlContainerItem22.MenuVisibility = DevComponents.DotNetBar.eMenuVisibility.VisibleAlways;
            this.controlContainerItem22.Name = "controlContainerItem22";
// controlContainerItem23
            this.controlContainerItem23.AllowItemResize = false;
            this.controlContainerItem23.Control = this.IntInputHostGroup;
            this.controlContainerItem23.MenuVisibility = DevComponents.DotNetBar.eMenuVisibility.VisibleAlways;
            this.controlContainerItem23.Name = "controlContainerItem23";
// itemContainer28
            this.itemContainer28.BackgroundStyle.CornerType = DevComponents.DotNetBar.eCornerType.Square;
            this.itemContainer28.Name = "itemContainer28";
            this.itemContainer28.SubItems.AddRange(new DevComponents.DotNetBar.BaseItem[] {
            this.controlContainerItem24});
            this.itemContainer28.TitleMouseOverStyle.CornerType = DevComponents.DotNetBar.eCornerType.Square;
            this.itemContainer28.TitleStyle.CornerType = DevComponents.DotNetBar.eCornerType.Square;
// controlContainerItem24
            this.controlContainerItem24.AllowItemResize = false;
            this.controlContainerItem24.Control = this.lBoxHostGroup;
            this.controlContainerItem24.MenuVisibility = DevComponents.DotNetBar.eMenuVisibility.VisibleAlways;
            this.controlContainerItem24.Name = "controlContainerItem24";
// ribBarHostName
            this.ribBarHostName.AutoOverflowEnabled = true;
            this.ribBarHostName.BackgroundMouseOverStyle.CornerType = DevComponents.DotNetBar.eCornerType.Square;
            this.ribBarHostName.BackgroundStyle.CornerType = DevComponents.DotNetBar.eCornerType.Square;
            this.ribBarHostName.ContainerControlProcessDialogKey = true;
            this.ribBarHostName.Controls.Add(this.lblHostWidth);
            this.ribBarHostName.Controls.Add(this.IntInputHostName);
            this.ribBarHostName.Controls.Add(this.lBoxHostName);
            this.ribBarHostName.Dock = System.Windows.Forms.DockStyle.Left;
            this.ribBarHostName.DragDropSupport = true;
            this.ribBarHostName.Items.AddRange(new DevComponents.DotNetBar.BaseItem[] {
            this.itemContainer29});
            this.ribBarHostName.LicenseKey = "F962CEC7-CD8F-4911-A9E9-CAB39962FC1F";
            this.ribBarHostName.Location = new System.Drawing.Point(3, 0);
            this.ribBarHostName.Name = "ribBarHostName";
            this.ribBarHostName.ResizeItemsToFit = false;
            this.ribBarHostName.Size = new System.Drawing.Size(125, 140);
            this.ribBarHostName.Style = DevComponents.DotNetBar.eDotNetBarStyle.Office2010Silver;
            this.ribBarHostName.TabIndex = 20;
            this.ribBarHostName.Text = "Host";
            this.ribBarHostName.TitleStyle.CornerType = DevComponents.DotNetBar.eCornerType.Square;
            this.ribBarHostName.TitleStyleMouseOver.CornerType = DevComponents.DotNetBar.eCornerType.Square;
// lblHostWidth
            this.lblHostWidth.BackColor = System.Drawing.Color.Transparent;
            this.lblHostWidth.BackgroundStyle.CornerType = DevComponents.DotNetBar.eCornerType.Square;
            this.lblHostWidth.Location = new System.Drawing.Point(24, 4);
            this.lblHostWidth.Name = "lblHostWidth";
            this.lblHostWidth.Size = new System.Drawing.Size(31, 15);
            this.lblHostWidth.TabIndex = 11;
            this.lblHostWidth.Text = "Width";
// IntInputHostName
            this.IntInputHostName.AutoOverwrite = true;
            this.IntInputHostName.BackgroundStyle.Class = "DateTimeInputBackground";
            this.IntInputHostName.BackgroundStyle.CornerType = DevComponents.DotNetBar.eCornerType.Square;
            this.IntInputHostName.Increment = 5;
            this.IntInputHostName.Location = new System.Drawing.Point(60, 4);
            this.IntInputHostName.MaxValue = 501;
            this.IntInputHostName.MinValue = 114;
            this.IntInputHostName.Name = "IntInputHostName";
            this.IntInputHostName.ShowUpDown = true;
            this.IntInputHostName.Size = new System.Drawing.Size(59, 20);
            this.IntInputHostName.TabIndex = 11;
            this.IntInputHostName.Value = 115;
            this.IntInputHostName.ValueChanged += new System.EventHandler(this.IntInputHostName_ValueChanged);
// lBoxHostName
            this.lBoxHostName.Anchor = ((System.Windows.Forms.AnchorStyles)(((System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Bottom)
                        | System.Windows.Forms.AnchorStyles.Left)));
            this.lBoxHostName.FormattingEnabled = true;
            this.lBoxHostName.HorizontalScrollbar = true;
            this.lBoxHostName.Location = new System.Drawing.Point(4, 27);
            this.lBoxHostName.Name = "lBoxHostName";
            this.lBoxHostName.SelectionMode = System.Windows.Forms.SelectionMode.MultiExtended;
            this.lBoxHostName.Size = new System.Drawing.Size(115, 95);
            this.lBoxHostName.TabIndex = 12;
// itemContainer29
            this.itemContainer29.BackgroundStyle.CornerType = DevComponents.DotNetBar.eCornerType.Square;
            this.itemContainer29.LayoutOrientation = DevComponents.DotNetBar.eOrientation.Vertical;
            this.itemContainer29.Name = "itemContainer29";
            this.itemContainer29.SubItems.AddRange(new DevComponents.DotNetBar.BaseItem[] {
            this.itemContainer30,
            this.itemContainer31});
            this.itemContainer29.TitleMouseOverStyle.CornerType = DevComponents.DotNetBar.eCornerType.Square;
            this.itemContainer29.TitleStyle.CornerType = DevComponents.DotNetBar.eCornerType.Square;
// itemContainer30
            this.itemContainer30.BackgroundStyle.CornerType = DevComponents.DotNetBar.eCornerType.Square;
            this.itemContainer30.HorizontalItemAlignment = DevComponents.DotNetBar.eHorizontalItemsAlignment.Center;
            this.itemContainer30.Name = "itemContainer30";
            this.itemContainer30.SubItems.AddRange(new DevComponents.DotNetBar.BaseItem[] {
            this.controlContainerItem25,
            this.controlContainerItem26});
            this.itemContainer30.TitleMouseOverStyle.CornerType = DevComponents.DotNetBar.eCornerType.Square;
            this.itemContainer30.TitleStyle.CornerType = DevComponents.DotNetBar.eCornerType.Square;
// controlContainerItem25
            this.controlContainerItem25.AllowItemResize = false;
            this.controlContainerItem25.Control = this.lblHostWidth;
            this.controlContainerItem25.MenuVisibility = DevComponents.DotNetBar.eMenuVisibility.VisibleAlways;
            this.controlContainerItem25.Name = "controlContainerItem25";
// controlContainerItem26
            this.controlContainerItem26.AllowItemResize = false;
            this.controlContainerItem26.Control = this.IntInputHostName;
            this.controlContainerItem26.MenuVisibility = DevComponents.DotNetBar.eMenuVisibility.VisibleAlways;
            this.controlContainerItem26.Name = "controlContainerItem26";
// itemContainer31
            this.itemContainer31.BackgroundStyle.CornerType = DevComponents.DotNetBar.eCornerType.Square;
            this.itemContainer31.Name = "itemContainer31";
            this.itemContainer31.SubItems.AddRange(new DevComponents.DotNetBar.BaseItem[] {
            this.controlContainerItem27});
            this.itemContainer31.TitleMouseOverStyle.CornerType = DevComponents.DotNetBar.eCornerType.Square;
            this.itemContainer31.TitleStyle.CornerType = DevComponents.DotNetBar.eCornerType.Square;
// controlContainerItem27
            this.controlContainerItem27.AllowItemResize = false;
            this.controlContainerItem27.Control = this.lBoxHostName;
            this.controlContainerItem27.MenuVisibility = DevComponents.DotNetBar.eMenuVisibility.VisibleAlways;
            this.controlContainerItem27.Name = "controlContainerItem27";
// ribPanelUserAndGroupList
            this.ribPanelUserAndGroupList.ColorSchemeStyle = DevComponents.DotNetBar.eDotNetBarStyle.Office2010Silver;
            this.ribPanelUserAndGroupList.Controls.Add(this.ribBarUserRFOptionFile);
            this.ribPanelUserAndGroupList.Controls.Add(this.ribBarUserGroup);
            this.ribPanelUserAndGroupList.Controls.Add(this.ribBarUserName);
            this.ribPanelUserAndGroupList.Dock = System.Windows.Forms.DockStyle.Fill;
            this.ribPanelUserAndGroupList.Location = new System.Drawing.Point(0, 57);
            this.ribPanelUserAndGroupList.Name = "ribPanelUserAndGroupList";
            this.ribPanelUserAndGroupList.Padding = new System.Windows.Forms.Padding(3, 0, 3, 2);
            this.ribPanelUserAndGroupList.Size = new System.Drawing.Size(861, 142);
            this.ribPanelUserAndGroupList.Style.CornerType = DevComponents.DotNetBar.eCornerType.Square;
            this.ribPanelUserAndGroupList.StyleMouseDown.CornerType = DevComponents.DotNetBar.eCornerType.Square;
            this.ribPanelUserAndGroupList.StyleMouseOver.CornerType = DevComponents.DotNetBar.eCornerType.Square;
            this.ribPanelUserAndGroupList.TabIndex = 8;
            this.ribPanelUserAndGroupList.Visible = false;
// ribBarUserRFOptionFile
            this.ribBarUserRFOptionFile.AutoOverflowEnabled = true;
            this.ribBarUserRFOptionFile.BackgroundMouseOverStyle.CornerType = DevComponents.DotNetBar.eCornerType.Square;
            this.ribBarUserRFOptionFile.BackgroundStyle.CornerType = DevComponents.DotNetBar.eCornerType.Square;
            this.ribBarUserRFOptionFile.ContainerControlProcessDialogKey = true;
            this.ribBarUserRFOptionFile.Dock = System.Windows.Forms.DockStyle.Left;
            this.ribBarUserRFOptionFile.DragDropSupport = true;
            this.ribBarUserRFOptionFile.Items.AddRange(new DevComponents.DotNetBar.BaseItem[] {
            this.btnUserListRFOptionFile});
            this.ribBarUserRFOptionFile.LicenseKey = "F962CEC7-CD8F-4911-A9E9-CAB39962FC1F";
            this.ribBarUserRFOptionFile.Location = new System.Drawing.Point(253, 0);
            this.ribBarUserRFOptionFile.Name = "ribBarUserRFOptionFile";
            this.ribBarUserRFOptionFile.Size = new System.Drawing.Size(100, 140);
            this.ribBarUserRFOptionFile.Style = DevComponents.DotNetBar.eDotNetBarStyle.Office2010Silver;
            this.ribBarUserRFOptionFile.TabIndex = 20;
            this.ribBarUserRFOptionFile.Text = "Options File";
            this.ribBarUserRFOptionFile.TitleStyle.CornerType = DevComponents.DotNetBar.eCornerType.Square;
            this.ribBarUserRFOptionFile.TitleStyleMouseOver.CornerType = DevComponents.DotNetBar.eCornerType.Square;
// btnUserListRFOptionFile
            this.btnUserListRFOptionFile.ButtonStyle = DevComponents.DotNetBar.eButtonStyle.ImageAndText;
            this.btnUserListRFOptionFile.Icon = ((System.Drawing.Icon)(resources.GetObject("btnUserListRFOptionFile.Icon")));
            this.btnUserListRFOptionFile.ImagePaddingHorizontal = 35;
            this.btnUserListRFOptionFile.ImagePaddingVertical = 8;
            this.btnUserListRFOptionFile.ImagePosition = DevComponents.DotNetBar.eImagePosition.Top;
            this.btnUserListRFOptionFile.Name = "btnUserListRFOptionFile";
            this.btnUserListRFOptionFile.SplitButton = true;
            this.btnUserListRFOptionFile.SubItemsExpandWidth = 14;
            this.btnUserListRFOptionFile.Text = "Read from Options File";
            this.btnUserListRFOptionFile.Click += new System.EventHandler(this.btnHostReadFromOptionFile_Click);
// ribBarUserGroup
            this.ribBarUserGroup.AutoOverflowEnabled = true;
            this.ribBarUserGroup.BackgroundMouseOverStyle.CornerType = DevComponents.DotNetBar.eCornerType.Square;
            this.ribBarUserGroup.BackgroundStyle.CornerType = DevComponents.DotNetBar.eCornerType.Square;
            this.ribBarUserGroup.ContainerControlProcessDialogKey = true;
            this.ribBarUserGroup.Controls.Add(this.lblUGWidth);
            this.ribBarUserGroup.Controls.Add(this.IntInputUserGroup);
            this.ribBarUserGroup.Controls.Add(this.lBoxUserGroup);
            this.ribBarUserGroup.Dock = System.Windows.Forms.DockStyle.Left;
            this.ribBarUserGroup.DragDropSupport = true;
            this.ribBarUserGroup.Items.AddRange(new DevComponents.DotNetBar.BaseItem[] {
            this.itemContainer20});
            this.ribBarUserGroup.LicenseKey = "F962CEC7-CD8F-4911-A9E9-CAB39962FC1F";
            this.ribBarUserGroup.Location = new System.Drawing.Point(128, 0);
            this.ribBarUserGroup.Name = "ribBarUserGroup";
            this.ribBarUserGroup.ResizeItemsToFit = false;
            this.ribBarUserGroup.Size = new System.Drawing.Size(125, 140);
            this.ribBarUserGroup.Style = DevComponents.DotNetBar.eDotNetBarStyle.Office2010Silver;
            this.ribBarUserGroup.TabIndex = 19;
            this.ribBarUserGroup.Text = "User Group";
            this.ribBarUserGroup.TitleStyle.CornerType = DevComponents.DotNetBar.eCornerType.Square;
            this.ribBarUserGroup.TitleStyleMouseOver.CornerType = DevComponents.DotNetBar.eCornerType.Square;
// lblUGWidth
            this.lblUGWidth.BackColor = System.Drawing.Color.Transparent;
            this.lblUGWidth.BackgroundStyle.CornerType = DevComponents.DotNetBar.eCornerType.Square;
            this.lblUGWidth.Location = new System.Drawing.Point(24, 4);
            this.lblUGWidth.Name = "lblUGWidth";
            this.lblUGWidth.Size = new System.Drawing.Size(31, 15);
            this.lblUGWidth.TabIndex = 11;
            this.lblUGWidth.Text = "Width";
// IntInputUserGroup
            this.IntInputUserGroup.AutoOverwrite = true;
            this.IntInputUserGroup.BackgroundStyle.Class = "DateTimeInputBackground";
            this.IntInputUserGroup.BackgroundStyle.CornerType = DevComponents.DotNetBar.eCornerType.Square;
            this.IntInputUserGroup.Increment = 5;
            this.IntInputUserGroup.Location = new System.Drawing.Point(60, 4);
            this.IntInputUserGroup.MaxValue = 501;
            this.IntInputUserGroup.MinValue = 114;
            this.IntInputUserGroup.Name = "IntInputUserGroup";
            this.IntInputUserGroup.ShowUpDown = true;
            this.IntInputUserGroup.Size = new System.Drawing.Size(59, 20);
            this.IntInputUserGroup.TabIndex = 11;
            this.IntInputUserGroup.Value = 115;
            this.IntInputUserGroup.ValueChanged += new System.EventHandler(this.IntInputUserGroup_ValueChanged);
// lBoxUserGroup
            this.lBoxUserGroup.Anchor = ((System.Windows.Forms.AnchorStyles)(((System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Bottom)
                        | System.Windows.Forms.AnchorStyles.Left)));
            this.lBoxUserGroup.FormattingEnabled = true;
            this.lBoxUserGroup.HorizontalScrollbar = true;
            this.lBoxUserGroup.Location = new System.Drawing.Point(4, 27);
            this.lBoxUserGroup.Name = "lBoxUserGroup";
            this.lBoxUserGroup.SelectionMode = System.Windows.Forms.SelectionMode.MultiExtended;
            this.lBoxUserGroup.Size = new System.Drawing.Size(115, 95);
            this.lBoxUserGroup.TabIndex = 12;
// itemContainer20
            this.itemContainer20.BackgroundStyle.CornerType = DevComponents.DotNetBar.eCornerType.Square;
            this.itemContainer20.LayoutOrientation = DevComponents.DotNetBar.eOrientation.Vertical;
            this.itemContainer20.Name = "itemContainer20";
            this.itemContainer20.SubItems.AddRange(new DevComponents.DotNetBar.BaseItem[] {
            this.itemContainer21,
            this.itemContainer22});
            this.itemContainer20.TitleMouseOverStyle.CornerType = DevComponents.DotNetBar.eCornerType.Square;
            this.itemContainer20.TitleStyle.CornerType = DevComponents.DotNetBar.eCornerType.Square;
// itemContainer21
            this.itemContainer21.BackgroundStyle.CornerType = DevComponents.DotNetBar.eCornerType.Square;
            this.itemContainer21.HorizontalItemAlignment = DevComponents.DotNetBar.eHorizontalItemsAlignment.Center;
            this.itemContainer21.Name = "itemContainer21";
            this.itemContainer21.SubItems.AddRange(new DevComponents.DotNetBar.BaseItem[] {
            this.controlContainerItem16,
            this.controlContainerItem17});
            this.itemContainer21.TitleMouseOverStyle.CornerType = DevComponents.DotNetBar.eCornerType.Square;
            this.itemContainer21.TitleStyle.CornerType = DevComponents.DotNetBar.eCornerType.Square;
// controlContainerItem16
            this.controlContainerItem16.AllowItemResize = false;
            this.controlContainerItem16.Control = this.lblUGWidth;
            this.controlContainerItem16.MenuVisibility = DevComponents.DotNetBar.eMenuVisibility.VisibleAlways;
            this.controlContainerItem16.Name = "controlContainerItem16";
// controlContainerItem17
            this.controlContainerItem17.AllowItemResize = false;
            this.controlContainerItem17.Control = this.IntInputUserGroup;
            this.controlContainerItem17.MenuVisibility = DevComponents.DotNetBar.eMenuVisibility.VisibleAlways;
            this.controlContainerItem17.Name = "controlContainerItem17";
// itemContainer22
            this.itemContainer22.BackgroundStyle.CornerType = DevComponents.DotNetBar.eCornerType.Square;
            this.itemContainer22.Name = "itemContainer22";
            this.itemContainer22.SubItems.AddRange(new DevComponents.DotNetBar.BaseItem[] {
            this.controlContainerItem18});
            this.itemContainer22.TitleMouseOverStyle.CornerType = DevComponents.DotNetBar.eCornerType.Square;
            this.itemContainer22.TitleStyle.CornerType = DevComponents.DotNetBar.eCornerType.Square;
// controlContainerItem18
            this.controlContainerItem18.AllowItemResize = false;
            this.controlContainerItem18.Control = this.lBoxUserGroup;
            this.controlContainerItem18.MenuVisibility = DevComponents.DotNetBar.eMenuVisibility.VisibleAlways;
            this.controlContainerItem18.Name = "controlContainerItem18";
// ribBarUserName
            this.ribBarUserName.AutoOverflowEnabled = true;
            this.ribBarUserName.BackgroundMouseOverStyle.CornerType = DevComponents.DotNetBar.eCornerType.Square;
            this.ribBarUserName.BackgroundStyle.CornerType = DevComponents.DotNetBar.eCornerType.Square;
            this.ribBarUserName.ContainerControlProcessDialogKey = true;
            this.ribBarUserName.Controls.Add(this.lblUserWidth);
            this.ribBarUserName.Controls.Add(this.IntInputUserName);
            this.ribBarUserName.Controls.Add(this.lBoxUserName);
            this.ribBarUserName.Dock = System.Windows.Forms.DockStyle.Left;
            this.ribBarUserName.DragDropSupport = true;
            this.ribBarUserName.Items.AddRange(new DevComponents.DotNetBar.BaseItem[] {
            this.itemContainer23});
            this.ribBarUserName.LicenseKey = "F962CEC7-CD8F-4911-A9E9-CAB39962FC1F";
            this.ribBarUserName.Location = new System.Drawing.Point(3, 0);
            this.ribBarUserName.Name = "ribBarUserName";
            this.ribBarUserName.ResizeItemsToFit = false;
            this.ribBarUserName.Size = new System.Drawing.Size(125, 140);
            this.ribBarUserName.Style = DevComponents.DotNetBar.eDotNetBarStyle.Office2010Silver;
            this.ribBarUserName.TabIndex = 18;
            this.ribBarUserName.Text = "User";
            this.ribBarUserName.TitleStyle.CornerType = DevComponents.DotNetBar.eCornerType.Square;
            this.ribBarUserName.TitleStyleMouseOver.CornerType = DevComponents.DotNetBar.eCornerType.Square;
// lblUserWidth
            this.lblUserWidth.BackColor = System.Drawing.Color.Transparent;
            this.lblUserWidth.BackgroundStyle.CornerType = DevComponents.DotNetBar.eCornerType.Square;
            this.lblUserWidth.Location = new System.Drawing.Point(24, 4);
            this.lblUserWidth.Name = "lblUserWidth";
            this.lblUserWidth.Size = new System.Drawing.Size(31, 15);
            this.lblUserWidth.TabIndex = 11;
            this.lblUserWidth.Text = "Width";
// IntInputUserName
            this.IntInputUserName.AutoOverwrite = true;
            this.IntInputUserName.BackgroundStyle.Class = "DateTimeInputBackground";
            this.IntInputUserName.BackgroundStyle.CornerType = DevComponents.DotNetBar.eCornerType.Square;
            this.IntInputUserName.Increment = 5;
            this.IntInputUserName.Location = new System.Drawing.Point(60, 4);
            this.IntInputUserName.MaxValue = 501;
            this.IntInputUserName.MinValue = 114;
            this.IntInputUserName.Name = "IntInputUserName";
            this.IntInputUserName.ShowUpDown = true;
            this.IntInputUserName.Size = new System.Drawing.Size(59, 20);
            this.IntInputUserName.TabIndex = 11;
            this.IntInputUserName.Value = 115;
            this.IntInputUserName.ValueChanged += new System.EventHandler(this.IntInputUserName_ValueChanged);
// lBoxUserName
            this.lBoxUserName.Anchor = ((System.Windows.Forms.AnchorStyles)(((System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Bottom)
                        | System.Windows.Forms.AnchorStyles.Left)));
            this.lBoxUserName.FormattingEnabled = true;
            this.lBoxUserName.HorizontalScrollbar = true;
            this.lBoxUserName.Location = new System.Drawing.Point(4, 27);
            this.lBoxUserName.Name = "lBoxUserName";
            this.lBoxUserName.SelectionMode = System.Windows.Forms.SelectionMode.MultiExtended;
            this.lBoxUserName.Size = new System.Drawing.Size(115, 95);
            this.lBoxUserName.TabIndex = 12;
// itemContainer23
            this.itemContainer23.BackgroundStyle.CornerType = DevComponents.DotNetBar.eCornerType.Square;
            this.itemContainer23.LayoutOrientation = DevComponents.DotNetBar.eOrientation.Vertical;
            this.itemContainer23.Name = "itemContainer23";
            this.itemContainer23.SubItems.AddRange(new DevComponents.DotNetBar.BaseItem[] {
            this.itemContainer24,
            this.itemContainer25});
            this.itemContainer23.TitleMouseOverStyle.CornerType = DevComponents.DotNetBar.eCornerType.Square;
            this.itemContainer23.TitleStyle.CornerType = DevComponents.DotNetBar.eCornerType.Square;
// itemContainer24
            this.itemContainer24.BackgroundStyle.CornerType = DevComponents.DotNetBar.eCornerType.Square;
            this.itemContainer24.HorizontalItemAlignment = DevComponents.DotNetBar.eHorizontalItemsAlignment.Center;
            this.itemContainer24.Name = "itemContainer24";
            this.itemContainer24.SubItems.AddRange(new DevComponents.DotNetBar.BaseItem[] {
            this.controlContainerItem19,
            this.controlContainerItem20});
            this.itemContainer24.TitleMouseOverStyle.CornerType = DevComponents.DotNetBar.eCornerType.Square;
            this.itemContainer24.TitleStyle.CornerType = DevComponents.DotNetBar.eCornerType.Square;
// controlContainerItem19
            this.controlContainerItem19.AllowItemResize = false;
            this.controlContainerItem19.Control = this.lblUserWidth;
            this.controlContainerItem19.MenuVisibility = DevComponents.DotNetBar.eMenuVisibility.VisibleAlways;
            this.controlContainerItem19.Name = "controlContainerItem19";
// controlContainerItem20
            this.controlContainerItem20.AllowItemResize = false;
            this.controlContainerItem20.Control = this.IntInputUserName;
            this.controlContainerItem20.MenuVisibility = DevComponents.DotNetBar.eMenuVisibility.VisibleAlways;
            this.controlContainerItem20.Name = "controlContainerItem20";
// itemContainer25
            this.itemContainer25.BackgroundStyle.CornerType = DevComponents.DotNetBar.eCornerType.Square;
            this.itemContainer25.Name = "itemContainer25";
            this.itemContainer25.SubItems.AddRange(new DevComponents.DotNetBar.BaseItem[] {
            this.controlContainerItem21});
            this.itemContainer25.TitleMouseOverStyle.CornerType = DevComponents.DotNetBar.eCornerType.Square;
            this.itemContainer25.TitleStyle.CornerType = DevComponents.DotNetBar.eCornerType.Square;
// controlContainerItem21
            this.controlContainerItem21.AllowItemResize = false;
            this.controlContainerItem21.Control = this.lBoxUserName;
            this.controlContainerItem21.MenuVisibility = DevComponents.DotNetBar.eMenuVisibility.VisibleAlways;
            this.controlContainerItem21.Name = "controlContainerItem21";
// ribPanelServerAndGroupList
            this.ribPanelServerAndGroupList.ColorSchemeStyle = DevComponents.DotNetBar.eDotNetBarStyle.Office2010Silver;
            this.ribPanelServerAndGroupList.Controls.Add(this.ribBarServerGroup);
            this.ribPanelServerAndGroupList.Controls.Add(this.ribBarServerName);
            this.ribPanelServerAndGroupList.Dock = System.Windows.Forms.DockStyle.Fill;
            this.ribPanelServerAndGroupList.Location = new System.Drawing.Point(0, 57);
            this.ribPanelServerAndGroupList.Name = "ribPanelServerAndGroupList";
            this.ribPanelServerAndGroupList.Padding = new System.Windows.Forms.Padding(3, 0, 3, 2);
            this.ribPanelServerAndGroupList.Size = new System.Drawing.Size(861, 142);
            this.ribPanelServerAndGroupList.Style.CornerType = DevComponents.DotNetBar.eCornerType.Square;
            this.ribPanelServerAndGroupList.StyleMouseDown.CornerType = DevComponents.DotNetBar.eCornerType.Square;
            this.ribPanelServerAndGroupList.StyleMouseOver.CornerType = DevComponents.DotNetBar.eCornerType.Square;
            this.ribPanelServerAndGroupList.TabIndex = 7;
            this.ribPanelServerAndGroupList.Visible = false;
// ribBarServerGroup
            this.ribBarServerGroup.AutoOverflowEnabled = true;
            this.ribBarServerGroup.BackgroundMouseOverStyle.CornerType = DevComponents.DotNetBar.eCornerType.Square;
            this.ribBarServerGroup.BackgroundStyle.CornerType = DevComponents.DotNetBar.eCornerType.Square;
            this.ribBarServerGroup.ContainerControlProcessDialogKey = true;
            this.ribBarServerGroup.Controls.Add(this.lblSGWidth);
            this.ribBarServerGroup.Controls.Add(this.IntInputServerGroup);
            this.ribBarServerGroup.Controls.Add(this.lBoxServerGroup);
            this.ribBarServerGroup.Dock = System.Windows.Forms.DockStyle.Left;
            this.ribBarServerGroup.DragDropSupport = true;
            this.ribBarServerGroup.Items.AddRange(new DevComponents.DotNetBar.BaseItem[] {
            this.itemContainer14});
            this.ribBarServerGroup.LicenseKey = "F962CEC7-CD8F-4911-A9E9-CAB39962FC1F";
            this.ribBarServerGroup.Location = new System.Drawing.Point(128, 0);
            this.ribBarServerGroup.Name = "ribBarServerGroup";
            this.ribBarServerGroup.ResizeItemsToFit = false;
            this.ribBarServerGroup.Size = new System.Drawing.Size(125, 140);
            this.ribBarServerGroup.Style = DevComponents.DotNetBar.eDotNetBarStyle.Office2010Silver;
            this.ribBarServerGroup.TabIndex = 17;
            this.ribBarServerGroup.Text = "Server Group";
            this.ribBarServerGroup.TitleStyle.CornerType = DevComponents.DotNetBar.eCornerType.Square;
            this.ribBarServerGroup.TitleStyleMouseOver.CornerType = DevComponents.DotNetBar.eCornerType.Square;
// lblSGWidth
            this.lblSGWidth.BackColor = System.Drawing.Color.Transparent;
            this.lblSGWidth.BackgroundStyle.CornerType = DevComponents.DotNetBar.eCornerType.Square;
            this.lblSGWidth.Location = new System.Drawing.Point(24, 4);
            this.lblSGWidth.Name = "lblSGWidth";
            this.lblSGWidth.Size = new System.Drawing.Size(31, 15);
            this.lblSGWidth.TabIndex = 11;
            this.lblSGWidth.Text = "Width";
// IntInputServerGroup
            this.IntInputServerGroup.AutoOverwrite = true;
            this.IntInputServerGroup.BackgroundStyle.Class = "DateTimeInputBackground";
            this.IntInputServerGroup.BackgroundStyle.CornerType = DevComponents.DotNetBar.eCornerType.Square;
            this.IntInputServerGroup.Increment = 5;
            this.IntInputServerGroup.Location = new System.Drawing.Point(60, 4);
            this.IntInputServerGroup.MaxValue = 501;
            this.IntInputServerGroup.MinValue = 114;
            this.IntInputServerGroup.Name = "IntInputServerGroup";
            this.IntInputServerGroup.ShowUpDown = true;
            this.IntInputServerGroup.Size = new System.Drawing.Size(59, 20);
            this.IntInputServerGroup.TabIndex = 11;
            this.IntInputServerGroup.Value = 115;
            this.IntInputServerGroup.ValueChanged += new System.EventHandler(this.IntInputServerGroup_ValueChanged);
// lBoxServerGroup
            this.lBoxServerGroup.Anchor = ((System.Windows.Forms.AnchorStyles)(((System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Bottom)
                        | System.Windows.Forms.AnchorStyles.Left)));
            this.lBoxServerGroup.FormattingEnabled = true;
            this.lBoxServerGroup.HorizontalScrollbar = true;
            this.lBoxServerGroup.Location = new System.Drawing.Point(4, 27);
            this.lBoxServerGroup.Name = "lBoxServerGroup";
            this.lBoxServerGroup.SelectionMode = System.Windows.Forms.SelectionMode.MultiExtended;
            this.lBoxServerGroup.Size = new System.Drawing.Size(115, 95);
            this.lBoxServerGroup.TabIndex = 12;
// itemContainer14
            this.itemContainer14.BackgroundStyle.CornerType = DevComponents.DotNetBar.eCornerType.Square;
            this.itemContainer14.LayoutOrientation = DevComponents.DotNetBar.eOrientation.Vertical;
            this.itemContainer14.Name = "itemContainer14";
            this.itemContainer14.SubItems.AddRange(new DevComponents.DotNetBar.BaseItem[] {
            this.itemContainer15,
            this.itemContainer16});
            this.itemContainer14.TitleMouseOverStyle.CornerType = DevComponents.DotNetBar.eCornerType.Square;
            this.itemContainer14.TitleStyle.CornerType = DevComponents.DotNetBar.eCornerType.Square;
// itemContainer15
            this.itemContainer15.BackgroundStyle.CornerType = DevComponents.DotNetBar.eCornerType.Square;
            this.itemContainer15.HorizontalItemAlignment = DevComponents.DotNetBar.eHorizontalItemsAlignment.Center;
            this.itemContainer15.Name = "itemContainer15";
            this.itemContainer15.SubItems.AddRange(new DevComponents.DotNetBar.BaseItem[] {
            this.controlContainerItem10,
            this.controlContainerItem11});
            this.itemContainer15.TitleMouseOverStyle.CornerType = DevComponents.DotNetBar.eCornerType.Square;
            this.itemContainer15.TitleStyle.CornerType = DevComponents.DotNetBar.eCornerType.Square;
// controlContainerItem10
            this.controlContainerItem10.AllowItemResize = false;
            this.controlContainerItem10.Control = this.lblSGWidth;
            this.controlContainerItem10.MenuVisibility = DevComponents.DotNetBar.eMenuVisibility.VisibleAlways;
            this.controlContainerItem10.Name = "controlContainerItem10";
// controlContainerItem11
            this.controlContainerItem11.AllowItemResize = false;
            this.controlContainerItem11.Control = this.IntInputServerGroup;
            this.controlContainerItem11.MenuVisibility = DevComponents.DotNetBar.eMenuVisibility.VisibleAlways;
            this.controlContainerItem11.Name = "controlContainerItem11";
// itemContainer16
            this.itemContainer16.BackgroundStyle.CornerType = DevComponents.DotNetBar.eCornerType.Square;
            this.itemContainer16.Name = "itemContainer16";
            this.itemContainer16.SubItems.AddRange(new DevComponents.DotNetBar.BaseItem[] {
            this.controlContainerItem12});
            this.itemContainer16.TitleMouseOverStyle.CornerType = DevComponents.DotNetBar.eCornerType.Square;
            this.itemContainer16.TitleStyle.CornerType = DevComponents.DotNetBar.eCornerType.Square;
// controlContainerItem12
            this.controlContainerItem12.AllowItemResize = false;
            this.controlContainerItem12.Control = this.lBoxServerGroup;
            this.controlContainerItem12.MenuVisibility = DevComponents.DotNetBar.eMenuVisibility.VisibleAlways;
            this.controlContainerItem12.Name = "controlContainerItem12";
// ribBarServerName
            this.ribBarServerName.AutoOverflowEnabled = true;
            this.ribBarServerName.BackgroundMouseOverStyle.CornerType = DevComponents.DotNetBar.eCornerType.Square;
            this.ribBarServerName.BackgroundStyle.CornerType = DevComponents.DotNetBar.eCornerType.Square;
            this.ribBarServerName.ContainerControlProcessDialogKey = true;
            this.ribBarServerName.Controls.Add(this.lblServerWidth);
            this.ribBarServerName.Controls.Add(this.IntInputServerName);
            this.ribBarServerName.Controls.Add(this.lBoxServerName);
            this.ribBarServerName.Dock = System.Windows.Forms.DockStyle.Left;
            this.ribBarServerName.DragDropSupport = true;
            this.ribBarServerName.Items.AddRange(new DevComponents.DotNetBar.BaseItem[] {
            this.itemContainer17});
            this.ribBarServerName.LicenseKey = "F962CEC7-CD8F-4911-A9E9-CAB39962FC1F";
            this.ribBarServerName.Location = new System.Drawing.Point(3, 0);
            this.ribBarServerName.Name = "ribBarServerName";
            this.ribBarServerName.ResizeItemsToFit = false;
            this.ribBarServerName.Size = new System.Drawing.Size(125, 140);
            this.ribBarServerName.Style = DevComponents.DotNetBar.eDotNetBarStyle.Office2010Silver;
            this.ribBarServerName.TabIndex = 16;
            this.ribBarServerName.Text = "Server";
            this.ribBarServerName.TitleStyle.CornerType = DevComponents.DotNetBar.eCornerType.Square;
            this.ribBarServerName.TitleStyleMouseOver.CornerType = DevComponents.DotNetBar.eCornerType.Square;
// lblServerWidth
            this.lblServerWidth.BackColor = System.Drawing.Color.Transparent;
            this.lblServerWidth.BackgroundStyle.CornerType = DevComponents.DotNetBar.eCornerType.Square;
            this.lblServerWidth.Location = new System.Drawing.Point(24, 4);
            this.lblServerWidth.Name = "lblServerWidth";
            this.lblServerWidth.Size = new System.Drawing.Size(31, 15);
            this.lblServerWidth.TabIndex = 11;
            this.lblServerWidth.Text = "Width";
// IntInputServerName
            this.IntInputServerName.AutoOverwrite = true;
            this.IntInputServerName.BackgroundStyle.Class = "DateTimeInputBackground";
            this.IntInputServerName.BackgroundStyle.CornerType = DevComponents.DotNetBar.eCornerType.Square;
            this.IntInputServerName.Increment = 5;
            this.IntInputServerName.Location = new System.Drawing.Point(60, 4);
            this.IntInputServerName.MaxValue = 501;
            this.IntInputServerName.MinValue = 114;
            this.IntInputServerName.Name = "IntInputServerName";
            this.IntInputServerName.ShowUpDown = true;
            this.IntInputServerName.Size = new System.Drawing.Size(59, 20);
            this.IntInputServerName.TabIndex = 11;
            this.IntInputServerName.Value = 115;
            this.IntInputServerName.ValueChanged += new System.EventHandler(this.IntInputServerName_ValueChanged);
// lBoxServerName
            this.lBoxServerName.Anchor = ((System.Windows.Forms.AnchorStyles)(((System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Bottom)
                        | System.Windows.Forms.AnchorStyles.Left)));
            this.lBoxServerName.FormattingEnabled = true;
            this.lBoxServerName.HorizontalScrollbar = true;
            this.lBoxServerName.Location = new System.Drawing.Point(4, 27);
            this.lBoxServerName.Name = "lBoxServerName";
            this.lBoxServerName.SelectionMode = System.Windows.Forms.SelectionMode.MultiExtended;
            this.lBoxServerName.Size = new System.Drawing.Size(115, 95);
            this.lBoxServerName.TabIndex = 12;
// itemContainer17
            this.itemContainer17.BackgroundStyle.CornerType = DevComponents.DotNetBar.eCornerType.Square;
            this.itemContainer17.LayoutOrientation = DevComponents.DotNetBar.eOrientation.Vertical;
            this.itemContainer17.Name = "itemContainer17";
            this.itemContainer17.SubItems.AddRange(new DevComponents.DotNetBar.BaseItem[] {
            this.itemContainer18,
            this.itemContainer19});
            this.itemContainer17.TitleMouseOverStyle.CornerType = DevComponents.DotNetBar.eCornerType.Square;
            this.itemContainer17.TitleStyle.CornerType = DevComponents.DotNetBar.eCornerType.Square;
// itemContainer18
            this.itemContainer18.BackgroundStyle.CornerType = DevComponents.DotNetBar.eCornerType.Square;
            this.itemContainer18.HorizontalItemAlignment = DevComponents.DotNetBar.eHorizontalItemsAlignment.Center;
            this.itemContainer18.Name = "itemContainer18";
            this.itemContainer18.SubItems.AddRange(new DevComponents.DotNetBar.BaseItem[] {
            this.controlContainerItem13,
            this.controlContainerItem14});
            this.itemContainer18.TitleMouseOverStyle.CornerType = DevComponents.DotNetBar.eCornerType.Square;
            this.itemContainer18.TitleStyle.CornerType = DevComponents.DotNetBar.eCornerType.Square;
// controlContainerItem13
            this.controlContainerItem13.AllowItemResize = false;
            this.controlContainerItem13.Control = this.lblServerWidth;
            this.controlContainerItem13.MenuVisibility = DevComponents.DotNetBar.eMenuVisibility.VisibleAlways;
            this.controlContainerItem13.Name = "controlContainerItem13";
// controlContainerItem14
            this.controlContainerItem14.AllowItemResize = false;
            this.controlContainerItem14.Control = this.IntInputServerName;
            this.controlContainerItem14.MenuVisibility = DevComponents.DotNetBar.eMenuVisibility.VisibleAlways;
            this.controlContainerItem14.Name = "controlContainerItem14";
// itemContainer19
            this.itemContainer19.BackgroundStyle.CornerType = DevComponents.DotNetBar.eCornerType.Square;
            this.itemContainer19.Name = "itemContainer19";
            this.itemContainer19.SubItems.AddRange(new DevComponents.DotNetBar.BaseItem[] {
            this.controlContainerItem15});
            this.itemContainer19.TitleMouseOverStyle.CornerType = DevComponents.DotNetBar.eCornerType.Square;
            this.itemContainer19.TitleStyle.CornerType = DevComponents.DotNetBar.eCornerType.Square;
// controlContainerItem15
            this.controlContainerItem15.AllowItemResize = false;
            this.controlContainerItem15.Control = this.lBoxServerName;
            this.controlContainerItem15.MenuVisibility = DevComponents.DotNetBar.eMenuVisibility.VisibleAlways;
            this.controlContainerItem15.Name = "controlContainerItem15";
// ribPanelFeatureAndGroup
            this.ribPanelFeatureAndGroup.ColorSchemeStyle = DevComponents.DotNetBar.eDotNetBarStyle.Office2010Silver;
            this.ribPanelFeatureAndGroup.Controls.Add(this.ribBarFeatureGroup);
            this.ribPanelFeatureAndGroup.Controls.Add(this.ribBarFeatureName);
            this.ribPanelFeatureAndGroup.Dock = System.Windows.Forms.DockStyle.Fill;
            this.ribPanelFeatureAndGroup.Location = new System.Drawing.Point(0, 57);
            this.ribPanelFeatureAndGroup.Name = "ribPanelFeatureAndGroup";
            this.ribPanelFeatureAndGroup.Padding = new System.Windows.Forms.Padding(3, 0, 3, 2);
            this.ribPanelFeatureAndGroup.Size = new System.Drawing.Size(861, 142);
            this.ribPanelFeatureAndGroup.Style.CornerType = DevComponents.DotNetBar.eCornerType.Square;
            this.ribPanelFeatureAndGroup.StyleMouseDown.CornerType = DevComponents.DotNetBar.eCornerType.Square;
            this.ribPanelFeatureAndGroup.StyleMouseOver.CornerType = DevComponents.DotNetBar.eCornerType.Square;
            this.ribPanelFeatureAndGroup.TabIndex = 6;
            this.ribPanelFeatureAndGroup.Visible = false;
// ribBarFeatureGroup
            this.ribBarFeatureGroup.AutoOverflowEnabled = true;
            this.ribBarFeatureGroup.BackgroundMouseOverStyle.CornerType = DevComponents.DotNetBar.eCornerType.Square;
            this.ribBarFeatureGroup.BackgroundStyle.CornerType = DevComponents.DotNetBar.eCornerType.Square;
            this.ribBarFeatureGroup.ContainerControlProcessDialogKey = true;
            this.ribBarFeatureGroup.Controls.Add(this.lblFGWidth);
            this.ribBarFeatureGroup.Controls.Add(this.IntInputFeatureGroup);
            this.ribBarFeatureGroup.Controls.Add(this.lBoxFeatureGroup);
            this.ribBarFeatureGroup.Dock = System.Windows.Forms.DockStyle.Left;
            this.ribBarFeatureGroup.DragDropSupport = true;
            this.ribBarFeatureGroup.Items.AddRange(new DevComponents.DotNetBar.BaseItem[] {
            this.itemContainer11});
            this.ribBarFeatureGroup.LicenseKey = "F962CEC7-CD8F-4911-A9E9-CAB39962FC1F";
            this.ribBarFeatureGroup.Location = new System.Drawing.Point(128, 0);
            this.ribBarFeatureGroup.Name = "ribBarFeatureGroup";
            this.ribBarFeatureGroup.ResizeItemsToFit = false;
            this.ribBarFeatureGroup.Size = new System.Drawing.Size(125, 140);
            this.ribBarFeatureGroup.Style = DevComponents.DotNetBar.eDotNetBarStyle.Office2010Silver;
            this.ribBarFeatureGroup.TabIndex = 15;
            this.ribBarFeatureGroup.Text = "Feature Group";
            this.ribBarFeatureGroup.TitleStyle.CornerType = DevComponents.DotNetBar.eCornerType.Square;
            this.ribBarFeatureGroup.TitleStyleMouseOver.CornerType = DevComponents.DotNetBar.eCornerType.Square;
// lblFGWidth
            this.lblFGWidth.BackColor = System.Drawing.Color.Transparent;
            this.lblFGWidth.BackgroundStyle.CornerType = DevComponents.DotNetBar.eCornerType.Square;
            this.lblFGWidth.Location = new System.Drawing.Point(24, 4);
            this.lblFGWidth.Name = "lblFGWidth";
            this.lblFGWidth.Size = new System.Drawing.Size(31, 15);
            this.lblFGWidth.TabIndex = 11;
            this.lblFGWidth.Text = "Width";
// IntInputFeatureGroup
            this.IntInputFeatureGroup.AutoOverwrite = true;
            this.IntInputFeatureGroup.BackgroundStyle.Class = "DateTimeInputBackground";
            this.IntInputFeatureGroup.BackgroundStyle.CornerType = DevComponents.DotNetBar.eCornerType.Square;
            this.IntInputFeatureGroup.Increment = 5;
            this.IntInputFeatureGroup.Location = new System.Drawing.Point(60, 4);
            this.IntInputFeatureGroup.MaxValue = 501;
            this.IntInputFeatureGroup.MinValue = 114;
            this.IntInputFeatureGroup.Name = "IntInputFeatureGroup";
            this.IntInputFeatureGroup.ShowUpDown = true;
            this.IntInputFeatureGroup.Size = new System.Drawing.Size(59, 20);
            this.IntInputFeatureGroup.TabIndex = 11;
            this.IntInputFeatureGroup.Value = 115;
            this.IntInputFeatureGroup.ValueChanged += new System.EventHandler(this.IntInputFeatureGroup_ValueChanged);
// lBoxFeatureGroup
            this.lBoxFeatureGroup.FormattingEnabled = true;
            this.lBoxFeatureGroup.HorizontalScrollbar = true;
            this.lBoxFeatureGroup.Location = new System.Drawing.Point(4, 27);
            this.lBoxFeatureGroup.Name = "lBoxFeatureGroup";
            this.lBoxFeatureGroup.SelectionMode = System.Windows.Forms.SelectionMode.MultiExtended;
            this.lBoxFeatureGroup.Size = new System.Drawing.Size(115, 95);
            this.lBoxFeatureGroup.TabIndex = 12;
// itemContainer11
            this.itemContainer11.BackgroundStyle.CornerType = DevComponents.DotNetBar.eCornerType.Square;
            this.itemContainer11.LayoutOrientation = DevComponents.DotNetBar.eOrientation.Vertical;
            this.itemContainer11.Name = "itemContainer11";
            this.itemContainer11.SubItems.AddRange(new DevComponents.DotNetBar.BaseItem[] {
            this.itemContainer12,
            this.itemContainer13});
            this.itemContainer11.TitleMouseOverStyle.CornerType = DevComponents.DotNetBar.eCornerType.Square;
            this.itemContainer11.TitleStyle.CornerType = DevComponents.DotNetBar.eCornerType.Square;
// itemContainer12
            this.itemContainer12.BackgroundStyle.CornerType = DevComponents.DotNetBar.eCornerType.Square;
            this.itemContainer12.HorizontalItemAlignment = DevComponents.DotNetBar.eHorizontalItemsAlignment.Center;
            this.itemContainer12.Name = "itemContainer12";
            this.itemContainer12.SubItems.AddRange(new DevComponents.DotNetBar.BaseItem[] {
            this.controlContainerItem7,
            this.controlContainerItem8});
            this.itemContainer12.TitleMouseOverStyle.CornerType = DevComponents.DotNetBar.eCornerType.Square;
            this.itemContainer12.TitleStyle.CornerType = DevComponents.DotNetBar.eCornerType.Square;
// controlContainerItem7
            this.controlContainerItem7.AllowItemResize = false;
            this.controlContainerItem7.Control = this.lblFGWidth;
            this.controlContainerItem7.MenuVisibility = DevComponents.DotNetBar.eMenuVisibility.VisibleAlways;
            this.controlContainerItem7.Name = "controlContainerItem7";
// controlContainerItem8
            this.controlContainerItem8.AllowItemResize = false;
            this.controlContainerItem8.Control = this.IntInputFeatureGroup;
            this.controlContainerItem8.MenuVisibility = DevComponents.DotNetBar.eMenuVisibility.VisibleAlways;
            this.controlContainerItem8.Name = "controlContainerItem8";
// itemContainer13
            this.itemContainer13.BackgroundStyle.CornerType = DevComponents.DotNetBar.eCornerType.Square;
            this.itemContainer13.Name = "itemContainer13";
            this.itemContainer13.SubItems.AddRange(new DevComponents.DotNetBar.BaseItem[] {
            this.controlContainerItem9});
            this.itemContainer13.TitleMouseOverStyle.CornerType = DevComponents.DotNetBar.eCornerType.Square;
            this.itemContainer13.TitleStyle.CornerType = DevComponents.DotNetBar.eCornerType.Square;
// controlContainerItem9
            this.controlContainerItem9.AllowItemResize = false;
            this.controlContainerItem9.Control = this.lBoxFeatureGroup;
            this.controlContainerItem9.MenuVisibility = DevComponents.DotNetBar.eMenuVisibility.VisibleAlways;
            this.controlContainerItem9.Name = "controlContainerItem9";
// ribBarFeatureName
            this.ribBarFeatureName.AutoOverflowEnabled = true;
            this.ribBarFeatureName.BackgroundMouseOverStyle.CornerType = DevComponents.DotNetBar.eCornerType.Square;
            this.ribBarFeatureName.BackgroundStyle.CornerType = DevComponents.DotNetBar.eCornerType.Square;
            this.ribBarFeatureName.ContainerControlProcessDialogKey = true;
            this.ribBarFeatureName.Controls.Add(this.lblFeatureWidth);
            this.ribBarFeatureName.Controls.Add(this.IntInputFeatureName);
            this.ribBarFeatureName.Controls.Add(this.lBoxFeatureName);
            this.ribBarFeatureName.Dock = System.Windows.Forms.DockStyle.Left;
            this.ribBarFeatureName.DragDropSupport = true;
            this.ribBarFeatureName.Items.AddRange(new DevComponents.DotNetBar.BaseItem[] {
            this.itemContainer8});
            this.ribBarFeatureName.LicenseKey = "F962CEC7-CD8F-4911-A9E9-CAB39962FC1F";
            this.ribBarFeatureName.Location = new System.Drawing.Point(3, 0);
            this.ribBarFeatureName.Name = "ribBarFeatureName";
            this.ribBarFeatureName.ResizeItemsToFit = false;
            this.ribBarFeatureName.Size = new System.Drawing.Size(125, 140);
            this.ribBarFeatureName.Style = DevComponents.DotNetBar.eDotNetBarStyle.Office2010Silver;
            this.ribBarFeatureName.TabIndex = 14;
            this.ribBarFeatureName.Text = "Feature";
            this.ribBarFeatureName.TitleStyle.CornerType = DevComponents.DotNetBar.eCornerType.Square;
            this.ribBarFeatureName.TitleStyleMouseOver.CornerType = DevComponents.DotNetBar.eCornerType.Square;
// lblFeatureWidth
            this.lblFeatureWidth.BackColor = System.Drawing.Color.Transparent;
            this.lblFeatureWidth.BackgroundStyle.CornerType = DevComponents.DotNetBar.eCornerType.Square;
            this.lblFeatureWidth.Location = new System.Drawing.Point(24, 4);
            this.lblFeatureWidth.Name = "lblFeatureWidth";
            this.lblFeatureWidth.Size = new System.Drawing.Size(31, 15);
            this.lblFeatureWidth.TabIndex = 11;
            this.lblFeatureWidth.Text = "Width";
// IntInputFeatureName
            this.IntInputFeatureName.AutoOverwrite = true;
            this.IntInputFeatureName.BackgroundStyle.Class = "DateTimeInputBackground";
            this.IntInputFeatureName.BackgroundStyle.CornerType = DevComponents.DotNetBar.eCornerType.Square;
            this.IntInputFeatureName.Increment = 5;
            this.IntInputFeatureName.Location = new System.Drawing.Point(60, 4);
            this.IntInputFeatureName.MaxValue = 501;
            this.IntInputFeatureName.MinValue = 114;
            this.IntInputFeatureName.Name = "IntInputFeatureName";
            this.IntInputFeatureName.ShowUpDown = true;
            this.IntInputFeatureName.Size = new System.Drawing.Size(59, 20);
            this.IntInputFeatureName.TabIndex = 11;
            this.IntInputFeatureName.Value = 115;
            this.IntInputFeatureName.ValueChanged += new System.EventHandler(this.IntInputFeatureName_ValueChanged_1);
// lBoxFeatureName
            this.lBoxFeatureName.FormattingEnabled = true;
            this.lBoxFeatureName.HorizontalScrollbar = true;
            this.lBoxFeatureName.Location = new System.Drawing.Point(4, 27);
            this.lBoxFeatureName.Name = "lBoxFeatureName";
            this.lBoxFeatureName.SelectionMode = System.Windows.Forms.SelectionMode.MultiExtended;
            this.lBoxFeatureName.Size = new System.Drawing.Size(115, 95);
            this.lBoxFeatureName.TabIndex = 12;
// itemContainer8
            this.itemContainer8.BackgroundStyle.CornerType = DevComponents.DotNetBar.eCornerType.Square;
            this.itemContainer8.LayoutOrientation = DevComponents.DotNetBar.eOrientation.Vertical;
            this.itemContainer8.Name = "itemContainer8";
            this.itemContainer8.SubItems.AddRange(new DevComponents.DotNetBar.BaseItem[] {
            this.itemContainer9,
            this.itemContainer10});
            this.itemContainer8.TitleMouseOverStyle.CornerType = DevComponents.DotNetBar.eCornerType.Square;
            this.itemContainer8.TitleStyle.CornerType = DevComponents.DotNetBar.eCornerType.Square;
// itemContainer9
            this.itemContainer9.BackgroundStyle.CornerType = DevComponents.DotNetBar.eCornerType.Square;
            this.itemContainer9.HorizontalItemAlignment = DevComponents.DotNetBar.eHorizontalItemsAlignment.Center;
            this.itemContainer9.Name = "itemContainer9";
            this.itemContainer9.SubItems.AddRange(new DevComponents.DotNetBar.BaseItem[] {
            this.controlContainerItem4,
            this.controlContainerItem5});
            this.itemContainer9.TitleMouseOverStyle.CornerType = DevComponents.DotNetBar.eCornerType.Square;
            this.itemContainer9.TitleStyle.CornerType = DevComponents.DotNetBar.eCornerType.Square;
// controlContainerItem4
            this.controlContainerItem4.AllowItemResize = false;
            this.controlContainerItem4.Control = this.lblFeatureWidth;
            this.controlContainerItem4.MenuVisibility = DevComponents.DotNetBar.eMenuVisibility.VisibleAlways;
            this.controlContainerItem4.Name = "controlContainerItem4";
// controlContainerItem5
            this.controlContainerItem5.AllowItemResize = false;
            this.controlContainerItem5.Control = this.IntInputFeatureName;
            this.controlContainerItem5.MenuVisibility = DevComponents.DotNetBar.eMenuVisibility.VisibleAlways;
            this.controlContainerItem5.Name = "controlContainerItem5";
// itemContainer10
            this.itemContainer10.BackgroundStyle.CornerType = DevComponents.DotNetBar.eCornerType.Square;
            this.itemContainer10.Name = "itemContainer10";
            this.itemContainer10.SubItems.AddRange(new DevComponents.DotNetBar.BaseItem[] {
            this.controlContainerItem6});
            this.itemContainer10.TitleMouseOverStyle.CornerType = DevComponents.DotNetBar.eCornerType.Square;
            this.itemContainer10.TitleStyle.CornerType = DevComponents.DotNetBar.eCornerType.Square;
// controlContainerItem6
            this.controlContainerItem6.AllowItemResize = false;
            this.controlContainerItem6.Control = this.lBoxFeatureName;
            this.controlContainerItem6.MenuVisibility = DevComponents.DotNetBar.eMenuVisibility.VisibleAlways;
            this.controlContainerItem6.Name = "controlContainerItem6";
// tabFeature
            this.tabFeature.Checked = true;
            this.tabFeature.Group = this.ribTabFeatureGroup;
            this.tabFeature.Name = "tabFeature";
            this.tabFeature.Panel = this.ribPanelFeature;
            this.tabFeature.Text = "Feature";
// ribTabFeatureGroup
            this.ribTabFeatureGroup.GroupTitle = "Feature Group";
            this.ribTabFeatureGroup.Name = "ribTabFeatureGroup";
            this.ribTabFeatureGroup.Style.BackColor = System.Drawing.Color.FromArgb(((int)(((byte)(174)))), ((int)(((byte)(109)))), ((int)(((byte)(148)))));
            this.ribTabFeatureGroup.Style.BackColor2 = System.Drawing.Color.FromArgb(((int)(((byte)(144)))), ((int)(((byte)(72)))), ((int)(((byte)(123)))));
            this.ribTabFeatureGroup.Style.BackColorGradientAngle = 90;
            this.ribTabFeatureGroup.Style.BorderBottom = DevComponents.DotNetBar.eStyleBorderType.Solid;
            this.ribTabFeatureGroup.Style.BorderBottomWidth = 1;
            this.ribTabFeatureGroup.Style.BorderColor = System.Drawing.Color.FromArgb(((int)(((byte)(154)))), ((int)(((byte)(58)))), ((int)(((byte)(59)))));
            this.ribTabFeatureGroup.Style.BorderLeft = DevComponents.DotNetBar.eStyleBorderType.Solid;
            this.ribTabFeatureGroup.Style.BorderLeftWidth = 1;
            this.ribTabFeatureGroup.Style.BorderRight = DevComponents.DotNetBar.eStyleBorderType.Solid;
            this.ribTabFeatureGroup.Style.BorderRightWidth = 1;
            this.ribTabFeatureGroup.Style.BorderTop = DevComponents.DotNetBar.eStyleBorderType.Solid;
            this.ribTabFeatureGroup.Style.BorderTopWidth = 1;
            this.ribTabFeatureGroup.Style.CornerType = DevComponents.DotNetBar.eCornerType.Square;
            this.ribTabFeatureGroup.Style.TextAlignment = DevComponents.DotNetBar.eStyleTextAlignment.Center;
            this.ribTabFeatureGroup.Style.TextColor = System.Drawing.Color.White;
            this.ribTabFeatureGroup.Style.TextLineAlignment = DevComponents.DotNetBar.eStyleTextAlignment.Near;
            this.ribTabFeatureGroup.Style.TextShadowColor = System.Drawing.Color.Black;
            this.ribTabFeatureGroup.Style.TextShadowOffset = new System.Drawing.Point(1, 1);
// tabFeatureAndGroup
            this.tabFeatureAndGroup.Group = this.ribTabFeatureGroup;
            this.tabFeatureAndGroup.Name = "tabFeatureAndGroup";
            this.tabFeatureAndGroup.Panel = this.ribPanelFeatureAndGroup;
            this.tabFeatureAndGroup.Text = "Lists";
            this.tabFeatureAndGroup.Click += new System.EventHandler(this.tabFeatureAndGroup_Click);
// tabServer
            this.tabServer.Group = this.ribTabServerGroup;
            this.tabServer.Name = "tabServer";
            this.tabServer.Panel = this.ribPanelServer;
            this.tabServer.Text = "Server";
// ribTabServerGroup
            this.ribTabServerGroup.GroupTitle = "Server Group";
            this.ribTabServerGroup.Name = "ribTabServerGroup";
            this.ribTabServerGroup.Style.BackColor = System.Drawing.Color.FromArgb(((int)(((byte)(174)))), ((int)(((byte)(109)))), ((int)(((byte)(148)))));
            this.ribTabServerGroup.Style.BackColor2 = System.Drawing.Color.FromArgb(((int)(((byte)(144)))), ((int)(((byte)(72)))), ((int)(((byte)(123)))));
            this.ribTabServerGroup.Style.BackColorGradientAngle = 90;
            this.ribTabServerGroup.Style.BorderBottom = DevComponents.DotNetBar.eStyleBorderType.Solid;
            this.ribTabServerGroup.Style.BorderBottomWidth = 1;
            this.ribTabServerGroup.Style.BorderColor = System.Drawing.Color.FromArgb(((int)(((byte)(154)))), ((int)(((byte)(58)))), ((int)(((byte)(59)))));
            this.ribTabServerGroup.Style.BorderLeft = DevComponents.DotNetBar.eStyleBorderType.Solid;
            this.ribTabServerGroup.Style.BorderLeftWidth = 1;
            this.ribTabServerGroup.Style.BorderRight = DevComponents.DotNetBar.eStyleBorderType.Solid;
            this.ribTabServerGroup.Style.BorderRightWidth = 1;
            this.ribTabServerGroup.Style.BorderTop = DevComponents.DotNetBar.eStyleBorderType.Solid;
            this.ribTabServerGroup.Style.BorderTopWidth = 1;
            this.ribTabServerGroup.Style.CornerType = DevComponents.DotNetBar.eCornerType.Square;
            this.ribTabServerGroup.Style.TextAlignment = DevComponents.DotNetBar.eStyleTextAlignment.Center;
            this.ribTabServerGroup.Style.TextColor = System.Drawing.Color.White;
            this.ribTabServerGroup.Style.TextLineAlignment = DevComponents.DotNetBar.eStyleTextAlignment.Near;
            this.ribTabServerGroup.Style.TextShadowColor = System.Drawing.Color.Black;
            this.ribTabServerGroup.Style.TextShadowOffset = new System.Drawing.Point(1, 1);
// tabServerAndGroupList
            this.tabServerAndGroupList.Group = this.ribTabServerGroup;
            this.tabServerAndGroupList.Name = "tabServerAndGroupList";
            this.tabServerAndGroupList.Panel = this.ribPanelServerAndGroupList;
            this.tabServerAndGroupList.Text = "Lists";
            this.tabServerAndGroupList.Click += new System.EventHandler(this.tabServerAndGroupList_Click);
// tabUser
            this.tabUser.Group = this.ribTabUserGroup;
            this.tabUser.Name = "tabUser";
            this.tabUser.Panel = this.ribPanelUser;
            this.tabUser.Text = "User";
// ribTabUserGroup
            this.ribTabUserGroup.GroupTitle = "User Group";
            this.ribTabUserGroup.Name = "ribTabUserGroup";
            this.ribTabUserGroup.Style.BackColor = System.Drawing.Color.FromArgb(((int)(((byte)(174)))), ((int)(((byte)(109)))), ((int)(((byte)(148)))));
            this.ribTabUserGroup.Style.BackColor2 = System.Drawing.Color.FromArgb(((int)(((byte)(144)))), ((int)(((byte)(72)))), ((int)(((byte)(123)))));
            this.ribTabUserGroup.Style.BackColorGradientAngle = 90;
            this.ribTabUserGroup.Style.BorderBottom = DevComponents.DotNetBar.eStyleBorderType.Solid;
            this.ribTabUserGroup.Style.BorderBottomWidth = 1;
            this.ribTabUserGroup.Style.BorderColor = System.Drawing.Color.FromArgb(((int)(((byte)(154)))), ((int)(((byte)(58)))), ((int)(((byte)(59)))));
            this.ribTabUserGroup.Style.BorderLeft = DevComponents.DotNetBar.eStyleBorderType.Solid;
            this.ribTabUserGroup.Style.BorderLeftWidth = 1;
            this.ribTabUserGroup.Style.BorderRight = DevComponents.DotNetBar.eStyleBorderType.Solid;
            this.ribTabUserGroup.Style.BorderRightWidth = 1;
            this.ribTabUserGroup.Style.BorderTop = DevComponents.DotNetBar.eStyleBorderType.Solid;
            this.ribTabUserGroup.Style.BorderTopWidth = 1;
            this.ribTabUserGroup.Style.CornerType = DevComponents.DotNetBar.eCornerType.Square;
            this.ribTabUserGroup.Style.TextAlignment = DevComponents.DotNetBar.eStyleTextAlignment.Center;
            this.ribTabUserGroup.Style.TextColor = System.Drawing.Color.White;
            this.ribTabUserGroup.Style.TextLineAlignment = DevComponents.DotNetBar.eStyleTextAlignment.Near;
            this.ribTabUserGroup.Style.TextShadowColor = System.Drawing.Color.Black;
            this.ribTabUserGroup.Style.TextShadowOffset = new System.Drawing.Point(1, 1);
// tabUserAndGroupList
            this.tabUserAndGroupList.Group = this.ribTabUserGroup;
            this.tabUserAndGroupList.Name = "tabUserAndGroupList";
            this.tabUserAndGroupList.Panel = this.ribPanelUserAndGroupList;
            this.tabUserAndGroupList.Text = "Lists";
            this.tabUserAndGroupList.Click += new System.EventHandler(this.tabUserAndGroupList_Click);
// tabHost
            this.tabHost.Group = this.ribTabHostGroup;
            this.tabHost.Name = "tabHost";
            this.tabHost.Panel = this.ribPanelHost;
            this.tabHost.Text = "Host";
// ribTabHostGroup
            this.ribTabHostGroup.GroupTitle = "Host Group";
            this.ribTabHostGroup.Name = "ribTabHostGroup";
            this.ribTabHostGroup.Style.BackColor = System.Drawing.Color.FromArgb(((int)(((byte)(174)))), ((int)(((byte)(109)))), ((int)(((byte)(148)))));
            this.ribTabHostGroup.Style.BackColor2 = System.Drawing.Color.FromArgb(((int)(((byte)(144)))), ((int)(((byte)(72)))), ((int)(((byte)(123)))));
            this.ribTabHostGroup.Style.BackColorGradientAngle = 90;
            this.ribTabHostGroup.Style.BorderBottom = DevComponents.DotNetBar.eStyleBorderType.Solid;
            this.ribTabHostGroup.Style.BorderBottomWidth = 1;
            this.ribTabHostGroup.Style.BorderColor = System.Drawing.Color.FromArgb(((int)(((byte)(154)))), ((int)(((byte)(58)))), ((int)(((byte)(59)))));
            this.ribTabHostGroup.Style.BorderLeft = DevComponents.DotNetBar.eStyleBorderType.Solid;
            this.ribTabHostGroup.Style.BorderLeftWidth = 1;
            this.ribTabHostGroup.Style.BorderRight = DevComponents.DotNetBar.eStyleBorderType.Solid;
            this.ribTabHostGroup.Style.BorderRightWidth = 1;
            this.ribTabHostGroup.Style.BorderTop = DevComponents.DotNetBar.eStyleBorderType.Solid;
            this.ribTabHostGroup.Style.BorderTopWidth = 1;
            this.ribTabHostGroup.Style.CornerType = DevComponents.DotNetBar.eCornerType.Square;
            this.ribTabHostGroup.Style.TextAlignment = DevComponents.DotNetBar.eStyleTextAlignment.Center;
            this.ribTabHostGroup.Style.TextColor = System.Drawing.Color.White;
            this.ribTabHostGroup.Style.TextLineAlignment = DevComponents.DotNetBar.eStyleTextAlignment.Near;
            this.ribTabHostGroup.Style.TextShadowColor = System.Drawing.Color.Black;
            this.ribTabHostGroup.Style.TextShadowOffset = new System.Drawing.Point(1, 1);
// tabHostAndGroupList
            this.tabHostAndGroupList.Group = this.ribTabHostGroup;
            this.tabHostAndGroupList.Name = "tabHostAndGroupList";
            this.tabHostAndGroupList.Panel = this.ribPanelHostAndGroupList;
            this.tabHostAndGroupList.Text = "Lists";
            this.tabHostAndGroupList.Click += new System.EventHandler(this.tabHostAndGroupList_Click);
// office2007StartButton1
            this.office2007StartButton1.AutoExpandOnClick = true;
            this.office2007StartButton1.CanCustomize = false;
            this.office2007StartButton1.HotTrackingStyle = DevComponents.DotNetBar.eHotTrackingStyle.Image;
            this.office2007StartButton1.Image = ((System.Drawing.Image)(resources.GetObject("office2007StartButton1.Image")));
            this.office2007StartButton1.ImageFixedSize = new System.Drawing.Size(16, 16);
            this.office2007StartButton1.ImagePaddingHorizontal = 0;
            this.office2007StartButton1.ImagePaddingVertical = 1;
            this.office2007StartButton1.Name = "office2007StartButton1";
            this.office2007StartButton1.ShowSubItems = false;
            this.office2007StartButton1.SubItems.AddRange(new DevComponents.DotNetBar.BaseItem[] {
            this.itemContainer1});
            this.office2007StartButton1.Text = "&File";
// itemContainer1
            this.itemContainer1.BackgroundStyle.Class = "RibbonFileMenuContainer";
            this.itemContainer1.BackgroundStyle.CornerType = DevComponents.DotNetBar.eCornerType.Square;
            this.itemContainer1.LayoutOrientation = DevComponents.DotNetBar.eOrientation.Vertical;
            this.itemContainer1.Name = "itemContainer1";
            this.itemContainer1.SubItems.AddRange(new DevComponents.DotNetBar.BaseItem[] {
            this.itemContainer2,
            this.itemContainer4});
            this.itemContainer1.TitleMouseOverStyle.CornerType = DevComponents.DotNetBar.eCornerType.Square;
            this.itemContainer1.TitleStyle.CornerType = DevComponents.DotNetBar.eCornerType.Square;
// itemContainer2
            this.itemContainer2.BackgroundStyle.Class = "RibbonFileMenuTwoColumnContainer";
            this.itemContainer2.BackgroundStyle.CornerType = DevComponents.DotNetBar.eCornerType.Square;
            this.itemContainer2.ItemSpacing = 0;
            this.itemContainer2.Name = "itemContainer2";
            this.itemContainer2.SubItems.AddRange(new DevComponents.DotNetBar.BaseItem[] {
            this.itemContainer3,
            this.labelItem1});
            this.itemContainer2.TitleMouseOverStyle.CornerType = DevComponents.DotNetBar.eCornerType.Square;
            this.itemContainer2.TitleStyle.CornerType = DevComponents.DotNetBar.eCornerType.Square;
// itemContainer3
            this.itemContainer3.BackgroundStyle.Class = "RibbonFileMenuColumnOneContainer";
            this.itemContainer3.BackgroundStyle.CornerType = DevComponents.DotNetBar.eCornerType.Square;
            this.itemContainer3.LayoutOrientation = DevComponents.DotNetBar.eOrientation.Vertical;
            this.itemContainer3.MinimumSize = new System.Drawing.Size(120, 0);
            this.itemContainer3.Name = "itemContainer3";
            this.itemContainer3.TitleMouseOverStyle.CornerType = DevComponents.DotNetBar.eCornerType.Square;
            this.itemContainer3.TitleStyle.CornerType = DevComponents.DotNetBar.eCornerType.Square;
            this.itemContainer3.Visible = false;
// labelItem1
            this.labelItem1.Name = "labelItem1";
// itemContainer4
            this.itemContainer4.BackgroundStyle.Class = "RibbonFileMenuBottomContainer";
            this.itemContainer4.BackgroundStyle.CornerType = DevComponents.DotNetBar.eCornerType.Square;
            this.itemContainer4.HorizontalItemAlignment = DevComponents.DotNetBar.eHorizontalItemsAlignment.Center;
            this.itemContainer4.Name = "itemContainer4";
            this.itemContainer4.SubItems.AddRange(new DevComponents.DotNetBar.BaseItem[] {
            this.btnExit});
            this.itemContainer4.TitleMouseOverStyle.CornerType = DevComponents.DotNetBar.eCornerType.Square;
            this.itemContainer4.TitleStyle.CornerType = DevComponents.DotNetBar.eCornerType.Square;
// btnExit
            this.btnExit.ButtonStyle = DevComponents.DotNetBar.eButtonStyle.ImageAndText;
            this.btnExit.ColorTable = DevComponents.DotNetBar.eButtonColor.OrangeWithBackground;
            this.btnExit.Image = ((System.Drawing.Image)(resources.GetObject("btnExit.Image")));
            this.btnExit.Name = "btnExit";
            this.btnExit.SubItemsExpandWidth = 24;
            this.btnExit.Text = "E&xit";
            this.btnExit.Click += new System.EventHandler(this.btnExit_Click);
// qatCustomizeItem2
            this.qatCustomizeItem2.Name = "qatCustomizeItem2";
            this.qatCustomizeItem2.Visible = false;
// itemContainer5
            this.itemContainer5.BackgroundStyle.CornerType = DevComponents.DotNetBar.eCornerType.Square;
            this.itemContainer5.LayoutOrientation = DevComponents.DotNetBar.eOrientation.Vertical;
            this.itemContainer5.Name = "itemContainer5";
            this.itemContainer5.SubItems.AddRange(new DevComponents.DotNetBar.BaseItem[] {
            this.itemContainer6,
            this.itemContainer7});
            this.itemContainer5.TitleMouseOverStyle.CornerType = DevComponents.DotNetBar.eCornerType.Square;
            this.itemContainer5.TitleStyle.CornerType = DevComponents.DotNetBar.eCornerType.Square;
// itemContainer6
            this.itemContainer6.BackgroundStyle.CornerType = DevComponents.DotNetBar.eCornerType.Square;
            this.itemContainer6.HorizontalItemAlignment = DevComponents.DotNetBar.eHorizontalItemsAlignment.Center;
            this.itemContainer6.Name = "itemContainer6";
            this.itemContainer6.SubItems.AddRange(new DevComponents.DotNetBar.BaseItem[] {
            this.controlContainerItem1,
            this.controlContainerItem2});
            this.itemContainer6.TitleMouseOverStyle.CornerType = DevComponents.DotNetBar.eCornerType.Square;
            this.itemContainer6.TitleStyle.CornerType = DevComponents.DotNetBar.eCornerType.Square;
// controlContainerItem1
            this.controlContainerItem1.AllowItemResize = false;
            this.controlContainerItem1.MenuVisibility = DevComponents.DotNetBar.eMenuVisibility.VisibleAlways;
            this.controlContainerItem1.Name = "controlContainerItem1";
// controlContainerItem2
            this.controlContainerItem2.AllowItemResize = false;
            this.controlContainerItem2.MenuVisibility = DevComponents.DotNetBar.eMenuVisibility.VisibleAlways;
            this.controlContainerItem2.Name = "controlContainerItem2";
// itemContainer7
            this.itemContainer7.BackgroundStyle.CornerType = DevComponents.DotNetBar.eCornerType.Square;
            this.itemContainer7.Name = "itemContainer7";
            this.itemContainer7.SubItems.AddRange(new DevComponents.DotNetBar.BaseItem[] {
            this.controlContainerItem3});
            this.itemContainer7.TitleMouseOverStyle.CornerType = DevComponents.DotNetBar.eCornerType.Square;
            this.itemContainer7.TitleStyle.CornerType = DevComponents.DotNetBar.eCornerType.Square;
// controlContainerItem3
            this.controlContainerItem3.AllowItemResize = false;
            this.controlContainerItem3.MenuVisibility = DevComponents.DotNetBar.eMenuVisibility.VisibleAlways;
            this.controlContainerItem3.Name = "controlContainerItem3";
// itemContainer131
            this.itemContainer131.BackgroundStyle.CornerType = DevComponents.DotNetBar.eCornerType.Square;
            this.itemContainer131.LayoutOrientation = DevComponents.DotNetBar.eOrientation.Vertical;
            this.itemContainer131.Name = "itemContainer131";
            this.itemContainer131.SubItems.AddRange(new DevComponents.DotNetBar.BaseItem[] {
            this.itemContainer132,
            this.itemContainer133});
            this.itemContainer131.TitleMouseOverStyle.CornerType = DevComponents.DotNetBar.eCornerType.Square;
            this.itemContainer131.TitleStyle.CornerType = DevComponents.DotNetBar.eCornerType.Square;
// itemContainer132
            this.itemContainer132.BackgroundStyle.CornerType = DevComponents.DotNetBar.eCornerType.Square;
            this.itemContainer132.HorizontalItemAlignment = DevComponents.DotNetBar.eHorizontalItemsAlignment.Center;
            this.itemContainer132.Name = "itemContainer132";
            this.itemContainer132.SubItems.AddRange(new DevComponents.DotNetBar.BaseItem[] {
            this.controlContainerItem140,
            this.controlContainerItem141});
            this.itemContainer132.TitleMouseOverStyle.CornerType = DevComponents.DotNetBar.eCornerType.Square;
            this.itemContainer132.TitleStyle.CornerType = DevComponents.DotNetBar.eCornerType.Square;
// controlContainerItem140
            this.controlContainerItem140.AllowItemResize = false;
            this.controlContainerItem140.MenuVisibility = DevComponents.DotNetBar.eMenuVisibility.VisibleAlways;
            this.controlContainerItem140.Name = "controlContainerItem140";
// controlContainerItem141
            this.controlContainerItem141.AllowItemResize = false;
            this.controlContainerItem141.MenuVisibility = DevComponents.DotNetBar.eMenuVisibility.VisibleAlways;
            this.controlContainerItem141.Name = "controlContainerItem141";
// itemContainer133
            this.itemContainer133.BackgroundStyle.CornerType = DevComponents.DotNetBar.eCornerType.Square;
            this.itemContainer133.Name = "itemContainer133";
            this.itemContainer133.SubItems.AddRange(new DevComponents.DotNetBar.BaseItem[] {
            this.controlContainerItem142});
            this.itemContainer133.TitleMouseOverStyle.CornerType = DevComponents.DotNetBar.eCornerType.Square;
            this.itemContainer133.TitleStyle.CornerType = DevComponents.DotNetBar.eCornerType.Square;
// controlContainerItem142
            this.controlContainerItem142.AllowItemResize = false;
            this.controlContainerItem142.MenuVisibility = DevComponents.DotNetBar.eMenuVisibility.VisibleAlways;
            this.controlContainerItem142.Name = "controlContainerItem142";
// buttonItem18
            this.buttonItem18.Name = "buttonItem18";
            this.buttonItem18.SubItemsExpandWidth = 14;
            this.buttonItem18.Text = "buttonItem3";
// grpPanelAdministrator
            this.grpPanelAdministrator.BackColor = System.Drawing.Color.Transparent;
            this.grpPanelAdministrator.CanvasColor = System.Drawing.SystemColors.Control;
            this.grpPanelAdministrator.ColorSchemeStyle = DevComponents.DotNetBar.eDotNetBarStyle.Office2007;
            this.grpPanelAdministrator.Controls.Add(this.gridGroupAdmin);
            this.grpPanelAdministrator.DisabledBackColor = System.Drawing.Color.Empty;
            this.grpPanelAdministrator.Dock = System.Windows.Forms.DockStyle.Fill;
            this.grpPanelAdministrator.Location = new System.Drawing.Point(0, 6);
            this.grpPanelAdministrator.Name = "grpPanelAdministrator";
            this.grpPanelAdministrator.Size = new System.Drawing.Size(818, 448);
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
            this.grpPanelAdministrator.Style.CornerType = DevComponents.DotNetBar.eCornerType.Rounded;
            this.grpPanelAdministrator.Style.TextAlignment = DevComponents.DotNetBar.eStyleTextAlignment.Center;
            this.grpPanelAdministrator.Style.TextColorSchemePart = DevComponents.DotNetBar.eColorSchemePart.PanelText;
            this.grpPanelAdministrator.Style.TextLineAlignment = DevComponents.DotNetBar.eStyleTextAlignment.Near;
            this.grpPanelAdministrator.StyleMouseDown.CornerType = DevComponents.DotNetBar.eCornerType.Square;
            this.grpPanelAdministrator.StyleMouseOver.CornerType = DevComponents.DotNetBar.eCornerType.Square;
            this.grpPanelAdministrator.TabIndex = 0;
            this.grpPanelAdministrator.Text = "Feature";
// gridGroupAdmin
            this.gridGroupAdmin.DataRowTemplate = this.dataRowTemplate1;
            this.gridGroupAdmin.Dock = System.Windows.Forms.DockStyle.Fill;
            this.gridGroupAdmin.FixedColumnSplitter.Visible = false;
            this.gridGroupAdmin.FixedHeaderRows.Add(this.columnManagerRow1);
            this.gridGroupAdmin.Location = new System.Drawing.Point(0, 0);
            this.gridGroupAdmin.Name = "gridGroupAdmin";
            this.gridGroupAdmin.OverrideUIStyle = false;
            this.gridGroupAdmin.ScrollBars = Xceed.Grid.GridScrollBars.Both;
            this.gridGroupAdmin.SelectionMode = System.Windows.Forms.SelectionMode.MultiExtended;
            this.gridGroupAdmin.SingleClickEdit = true;
            this.gridGroupAdmin.Size = new System.Drawing.Size(812, 427);
            this.gridGroupAdmin.TabIndex = 0;
            this.gridGroupAdmin.UIVirtualizationMode = Xceed.Grid.UIVirtualizationMode.Disabled;
            this.gridGroupAdmin.InitializingNewDataRow += new Xceed.Grid.InitializingNewDataRowEventHandler(this.gridGroupAdmin_InitializingNewDataRow);
            this.gridGroupAdmin.Resize += new System.EventHandler(this.gridGroupAdmin_Resize);
// dataRowTemplate1
            this.dataRowTemplate1.CellValueChanged += new System.EventHandler(this.dataRowTemplate1_CellValueChanged);
// panelAdministrator
            this.panelAdministrator.Controls.Add(this.btnWildcard);
            this.panelAdministrator.Controls.Add(this.btnDelete);
            this.panelAdministrator.Controls.Add(this.btnSave);
            this.panelAdministrator.Dock = System.Windows.Forms.DockStyle.Bottom;
            this.panelAdministrator.Location = new System.Drawing.Point(5, 656);
            this.panelAdministrator.Name = "panelAdministrator";
            this.panelAdministrator.Size = new System.Drawing.Size(818, 33);
            this.panelAdministrator.TabIndex = 2;
// btnWildcard
            this.btnWildcard.AccessibleRole = System.Windows.Forms.AccessibleRole.PushButton;
            this.btnWildcard.Anchor = ((System.Windows.Forms.AnchorStyles)((System.Windows.Forms.AnchorStyles.Bottom | System.Windows.Forms.AnchorStyles.Left)));
            this.btnWildcard.ColorTable = DevComponents.DotNetBar.eButtonColor.OrangeWithBackground;
            this.btnWildcard.Location = new System.Drawing.Point(8, 5);
            this.btnWildcard.Name = "btnWildcard";
            this.btnWildcard.Size = new System.Drawing.Size(121, 23);
            this.btnWildcard.TabIndex = 2;
            this.btnWildcard.Text = "Update from Wildcards";
            this.btnWildcard.Click += new System.EventHandler(this.btnWildcard_Click);
// btnDelete
            this.btnDelete.AccessibleRole = System.Windows.Forms.AccessibleRole.PushButton;
            this.btnDelete.Anchor = System.Windows.Forms.AnchorStyles.Right;
            this.btnDelete.ColorTable = DevComponents.DotNetBar.eButtonColor.OrangeWithBackground;
            this.btnDelete.Location = new System.Drawing.Point(654, 5);
            this.btnDelete.Name = "btnDelete";
            this.btnDelete.Size = new System.Drawing.Size(75, 23);
            this.btnDelete.TabIndex = 1;
            this.btnDelete.Text = "Delete";
            this.btnDelete.Click += new System.EventHandler(this.btnDelete_Click);
// btnSave
            this.btnSave.AccessibleRole = System.Windows.Forms.AccessibleRole.PushButton;
            this.btnSave.Anchor = System.Windows.Forms.AnchorStyles.Right;
            this.btnSave.ColorTable = DevComponents.DotNetBar.eButtonColor.OrangeWithBackground;
            this.btnSave.Location = new System.Drawing.Point(735, 5);
            this.btnSave.Name = "btnSave";
            this.btnSave.Size = new System.Drawing.Size(75, 23);
            this.btnSave.TabIndex = 0;
            this.btnSave.Text = "Save";
            this.btnSave.Click += new System.EventHandler(this.btnSave_Click);
// GrpPanel
            this.GrpPanel.Controls.Add(this.grpPanelAdministrator);
            this.GrpPanel.Dock = System.Windows.Forms.DockStyle.Fill;
            this.GrpPanel.Location = new System.Drawing.Point(5, 202);
            this.GrpPanel.Name = "GrpPanel";
            this.GrpPanel.Padding = new System.Windows.Forms.Padding(0, 6, 0, 0);
            this.GrpPanel.Size = new System.Drawing.Size(818, 454);
            this.GrpPanel.TabIndex = 3;
// expandableSplitter1
            this.expandableSplitter1.BackColor2 = System.Drawing.Color.FromArgb(((int)(((byte)(204)))), ((int)(((byte)(204)))), ((int)(((byte)(204)))));
            this.expandableSplitter1.BackColor2SchemePart = DevComponents.DotNetBar.eColorSchemePart.PanelBorder;
            this.expandableSplitter1.BackColorSchemePart = DevComponents.DotNetBar.eColorSchemePart.PanelBackground;
            this.expandableSplitter1.Dock = System.Windows.Forms.DockStyle.Top;
            this.expandableSplitter1.ExpandFillColor = System.Drawing.Color.FromArgb(((int)(((byte)(204)))), ((int)(((byte)(204)))), ((int)(((byte)(204)))));
            this.expandableSplitter1.ExpandFillColorSchemePart = DevComponents.DotNetBar.eColorSchemePart.PanelBorder;
            this.expandableSplitter1.ExpandLineColor = System.Drawing.Color.Black;
            this.expandableSplitter1.ExpandLineColorSchemePart = DevComponents.DotNetBar.eColorSchemePart.ItemText;
            this.expandableSplitter1.GripDarkColor = System.Drawing.Color.Black;
            this.expandableSplitter1.GripDarkColorSchemePart = DevComponents.DotNetBar.eColorSchemePart.ItemText;
            this.expandableSplitter1.GripLightColor = System.Drawing.Color.FromArgb(((int)(((byte)(241)))), ((int)(((byte)(241)))), ((int)(((byte)(241)))));
            this.expandableSplitter1.GripLightColorSchemePart = DevComponents.DotNetBar.eColorSchemePart.BarBackground;
            this.expandableSplitter1.HotBackColor = System.Drawing.Color.FromArgb(((int)(((byte)(1)))), ((int)(((byte)(115)))), ((int)(((byte)(199)))));
            this.expandableSplitter1.HotBackColor2 = System.Drawing.Color.Empty;
            this.expandableSplitter1.HotBackColor2SchemePart = DevComponents.DotNetBar.eColorSchemePart.ItemPressedBackground2;
            this.expandableSplitter1.HotBackColorSchemePart = DevComponents.DotNetBar.eColorSchemePart.ItemCheckedBackground;
            this.expandableSplitter1.HotExpandFillColor = System.Drawing.Color.FromArgb(((int)(((byte)(204)))), ((int)(((byte)(204)))), ((int)(((byte)(204)))));
            this.expandableSplitter1.HotExpandFillColorSchemePart = DevComponents.DotNetBar.eColorSchemePart.PanelBorder;
            this.expandableSplitter1.HotExpandLineColor = System.Drawing.Color.Black;
            this.expandableSplitter1.HotExpandLineColorSchemePart = DevComponents.DotNetBar.eColorSchemePart.ItemText;
            this.expandableSplitter1.HotGripDarkColor = System.Drawing.Color.FromArgb(((int)(((byte)(204)))), ((int)(((byte)(204)))), ((int)(((byte)(204)))));
            this.expandableSplitter1.HotGripDarkColorSchemePart = DevComponents.DotNetBar.eColorSchemePart.PanelBorder;
            this.expandableSplitter1.HotGripLightColor = System.Drawing.Color.FromArgb(((int)(((byte)(241)))), ((int)(((byte)(241)))), ((int)(((byte)(241)))));
            this.expandableSplitter1.HotGripLightColorSchemePart = DevComponents.DotNetBar.eColorSchemePart.BarBackground;
            this.expandableSplitter1.Location = new System.Drawing.Point(5, 202);
            this.expandableSplitter1.Name = "expandableSplitter1";
            this.expandableSplitter1.Size = new System.Drawing.Size(818, 6);
            this.expandableSplitter1.Style = DevComponents.DotNetBar.eSplitterStyle.Office2010;
            this.expandableSplitter1.TabIndex = 4;
            this.expandableSplitter1.TabStop = false;
            this.expandableSplitter1.SplitterMoved += new System.Windows.Forms.SplitterEventHandler(this.expandableSplitter1_SplitterMoved);
// styleManager1
            this.styleManager1.ManagerStyle = DevComponents.DotNetBar.eStyle.OfficeMobile2014;
            this.styleManager1.MetroColorParameters = new DevComponents.DotNetBar.Metro.ColorTables.MetroColorGeneratorParameters(System.Drawing.Color.FromArgb(255, 255, 255), System.Drawing.Color.FromArgb(1, 115, 199));
            // frmGroupAdmin
            this.AutoScaleDimensions = new System.Drawing.SizeF(6F, 13F);
            this.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font;
            this.ClientSize = new System.Drawing.Size(828, 691);
            this.Controls.Add(this.expandableSplitter1);
            this.Controls.Add(this.GrpPanel);
            this.Controls.Add(this.panelAdministrator);
            this.Controls.Add(this.ribbonControl1);
            this.Icon = ((System.Drawing.Icon)(resources.GetObject("$this.Icon")));
            this.MinimumSize = new System.Drawing.Size(585, 500);
            this.Name = "frmGroupAdmin";
            this.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen;
            this.Text = "FENROTOR FlexReport Group Administrator";
            this.FormClosing += new System.Windows.Forms.FormClosingEventHandler(this.frmGroupAdmin_FormClosing);
            this.Load += new System.EventHandler(this.frmGroupAdmin_Load);
            this.Resize += new System.EventHandler(this.frmGroupAdmin_Resize);
            this.ribbonControl1.ResumeLayout(false);
            this.ribbonControl1.PerformLayout();
            this.ribPanelHost.ResumeLayout(false);
            this.ribPanelUser.ResumeLayout(false);
            this.ribPanelServer.ResumeLayout(false);
            this.ribPanelFeature.ResumeLayout(false);
            this.ribPanelHostAndGroupList.ResumeLayout(false);
            this.ribBarHostGroup.ResumeLayout(false);
            ((System.ComponentModel.ISupportInitialize)(this.IntInputHostGroup)).EndInit();
            this.ribBarHostName.ResumeLayout(false);
            ((System.ComponentModel.ISupportInitialize)(this.IntInputHostName)).EndInit();
            this.ribPanelUserAndGroupList.ResumeLayout(false);
            this.ribBarUserGroup.ResumeLayout(false);
            ((System.ComponentModel.ISupportInitialize)(this.IntInputUserGroup)).EndInit();
            this.ribBarUserName.ResumeLayout(false);
            ((System.ComponentModel.ISupportInitialize)(this.IntInputUserName)).EndInit();
            this.ribPanelServerAndGroupList.ResumeLayout(false);
            this.ribBarServerGroup.ResumeLayout(false);
            ((System.ComponentModel.ISupportInitialize)(this.IntInputServerGroup)).EndInit();
            this.ribBarServerName.ResumeLayout(false);
            ((System.ComponentModel.ISupportInitialize)(this.IntInputServerName)).EndInit();
            this.ribPanelFeatureAndGroup.ResumeLayout(false);
            this.ribBarFeatureGroup.ResumeLayout(false);
            ((System.ComponentModel.ISupportInitialize)(this.IntInputFeatureGroup)).EndInit();
            this.ribBarFeatureName.ResumeLayout(false);
            ((System.ComponentModel.ISupportInitialize)(this.IntInputFeatureName)).EndInit();
            this.grpPanelAdministrator.ResumeLayout(false);
            ((System.ComponentModel.ISupportInitialize)(this.gridGroupAdmin)).EndInit();
            ((System.ComponentModel.ISupportInitialize)(this.dataRowTemplate1)).EndInit();
            ((System.ComponentModel.ISupportInitialize)(this.columnManagerRow1)).EndInit();
            this.panelAdministrator.ResumeLayout(false);
            this.GrpPanel.ResumeLayout(false);
            this.ResumeLayout(false);

        }
    }
}
