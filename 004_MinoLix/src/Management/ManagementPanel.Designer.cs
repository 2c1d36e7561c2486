namespace Management {

	using System;
	using System.Drawing;
	using System.Windows.Forms;
    using Utilities;

    internal partial class ManagementPanel : UserControl {
        
        //UserControl overrides dispose to clean up the component list.
        protected override void Dispose(bool disposing) {
            if (disposing && components != null) {
                components.Dispose();
            }
            base.Dispose(disposing);
        }
        
        //Required by the Windows Form Designer
        private System.ComponentModel.IContainer components;

        //NOTE: The following procedure is required by the Windows Form Designer
        //It can be modified using the Windows Form Designer.  
        //Do not modify it using the code editor.
        private void InitializeComponent() {
            this.components = new System.ComponentModel.Container();
            System.ComponentModel.ComponentResourceManager resources = new System.ComponentModel.ComponentResourceManager(typeof(ManagementPanel));
            System.Windows.Forms.DataGridViewCellStyle dataGridViewCellStyle1 = new System.Windows.Forms.DataGridViewCellStyle();
            System.Windows.Forms.DataGridViewCellStyle dataGridViewCellStyle2 = new System.Windows.Forms.DataGridViewCellStyle();
            System.Windows.Forms.DataGridViewCellStyle dataGridViewCellStyle3 = new System.Windows.Forms.DataGridViewCellStyle();
            System.Windows.Forms.DataGridViewCellStyle dataGridViewCellStyle4 = new System.Windows.Forms.DataGridViewCellStyle();

            this.tabControl = new TabControl();
            this.tabPageUsers = new TabPage();
            this.btnEditUser = new Button();
            this.largeImageList = new ImageList(this.components);
            this.btnDeleteUser = new Button();
            this.btnAddUser = new Button();
            this.lvUsers = new ListView();
            this.colUserName = new ColumnHeader();
            this.colFullName = new ColumnHeader();
            this.colUserDescription = new ColumnHeader();
            this.smallImageList = new ImageList(this.components);
            this.tabPageRoles = new TabPage();
            this.btnEditRole = new Button();
            this.btnDeleteRole = new Button();
            this.btnAddRole = new Button();
            this.lvRoles = new ListView();
            this.colRoleName = new ColumnHeader();
            this.colRoleDescription = new ColumnHeader();
            this.tabPagePolicies = new TabPage();
            this.btnApplyChanges = new Button();
            this.lvPolicies = new ListView();
            this.colPolicy = new ColumnHeader();
            this.colSecuritySetting = new ColumnHeader();
            this.tabPageAuditTrail = new TabPage();
            this.dgrdLog = new DataGridView();
            this.gboxSearch = new GroupBox();
            this.btnPurge = new Button();
            this.btnSearch = new Button();
            this.rdbByDescription = new RadioButton();
            this.rdbByDate = new RadioButton();
            this.rdbByUser = new RadioButton();
            this.textSearchPanel = new Panel();
            this.txtSearch = new TextBox();
            this.dateSearchPanel = new Panel();
            this.lblTo = new Label();
            this.lblFrom = new Label();
            this.dtpTo = new DateTimePicker();
            this.dtpFrom = new DateTimePicker();
            this.logEntryBindingSource = new BindingSource(this.components);
            this.typeColumn = new DataGridViewTextBoxColumn();
            this.eventDateColumn = new DataGridViewTextBoxColumn();
            this.timeColumn = new DataGridViewTextBoxColumn();
            this.computerNameColumn = new DataGridViewTextBoxColumn();
            this.idColumn = new DataGridViewTextBoxColumn();
            this.sourceColumn = new DataGridViewTextBoxColumn();
            this.categoryColumn = new DataGridViewTextBoxColumn();
            this.userColumn = new DataGridViewTextBoxColumn();
            this.descriptionColumn = new DataGridViewTextBoxColumn();
            this.dataColumn = new DataGridViewTextBoxColumn();

            this.tabControl.SuspendLayout();
            this.tabPageUsers.SuspendLayout();
            this.tabPageRoles.SuspendLayout();
            this.tabPagePolicies.SuspendLayout();
            this.tabPageAuditTrail.SuspendLayout();
            ((System.ComponentModel.ISupportInitialize)(this.dgrdLog)).BeginInit();
            this.gboxSearch.SuspendLayout();
            this.textSearchPanel.SuspendLayout();
            this.dateSearchPanel.SuspendLayout();
            ((System.ComponentModel.ISupportInitialize)(this.logEntryBindingSource)).BeginInit();
            this.SuspendLayout();
            // 
            // tabControl
            // 
            this.tabControl.Controls.Add(this.tabPageUsers);
            this.tabControl.Controls.Add(this.tabPageRoles);
            this.tabControl.Controls.Add(this.tabPagePolicies);
            this.tabControl.Controls.Add(this.tabPageAuditTrail);
            this.tabControl.Dock = DockStyle.Fill;
            this.tabControl.ImageList = this.largeImageList;
            this.tabControl.Location = new Point(0, 0);
            this.tabControl.Name = TextHelpers.DecodeBase64Unicode("dABhAGIAQwBvAG4AdAByAG8AbAAxAA==");
            this.tabControl.SelectedIndex = 0;
            this.tabControl.Size = new Size(771, 386);
            this.tabControl.TabIndex = 12;
            // 
            // tabPageUsers
            // 
            this.tabPageUsers.Controls.Add(this.btnEditUser);
            this.tabPageUsers.Controls.Add(this.btnDeleteUser);
            this.tabPageUsers.Controls.Add(this.btnAddUser);
            this.tabPageUsers.Controls.Add(this.lvUsers);
            this.tabPageUsers.ImageIndex = 12;
            this.tabPageUsers.Location = new Point(4, 31);
            this.tabPageUsers.Name = TextHelpers.DecodeBase64Unicode("dABhAGIAUABhAGcAZQAxAA==");
            this.tabPageUsers.Padding = new Padding(3);
            this.tabPageUsers.Size = new Size(763, 351);
            this.tabPageUsers.TabIndex = 0;
            this.tabPageUsers.Text = TextHelpers.DecodeBase64Unicode("VQBzAGUAcgBzAA==");
            this.tabPageUsers.UseVisualStyleBackColor = true;
            // 
            // btnEditUser
            // 
            this.btnEditUser.Anchor = AnchorStyles.Top | AnchorStyles.Right;
            this.btnEditUser.ImageAlign = ContentAlignment.TopCenter;
            this.btnEditUser.ImageIndex = 19;
            this.btnEditUser.ImageList = this.largeImageList;
            this.btnEditUser.ImeMode = ImeMode.NoControl;
            this.btnEditUser.Location = new Point(681, 137);
            this.btnEditUser.Name = TextHelpers.DecodeBase64Unicode("YgB0AG4ARQBkAGkAdABVAHMAZQByAA==");
            this.btnEditUser.Size = new Size(75, 48);
            this.btnEditUser.TabIndex = 4;
            this.btnEditUser.Text = TextHelpers.DecodeBase64Unicode("JgBFAGQAaQB0AA==");
            this.btnEditUser.TextAlign = ContentAlignment.BottomCenter;
            this.btnEditUser.UseVisualStyleBackColor = true;
            this.btnEditUser.Click += new EventHandler(this.btnEditUser_Click);
            // 
            // largeImageList
            // 
            this.largeImageList.ImageStream = ((ImageListStreamer)(resources.GetObject(TextHelpers.DecodeBase64Unicode("bABhAHIAZwBlAEkAbQBhAGcAZQBMAGkAcwB0AC4ASQBtAGEAZwBlAFMAdAByAGUAYQBtAA=="))));
            this.largeImageList.TransparentColor = Color.Transparent;
            while (this.largeImageList.Images.Count < 23) this.largeImageList.Images.Add(new Bitmap(16, 16)); // blank when the stream resource is missing
            this.largeImageList.Images.SetKeyName(0, TextHelpers.DecodeBase64Unicode("UwB5AG0AYgBvAGwAIABBAGQAZAAuAGkAYwBvAA=="));
            this.largeImageList.Images.SetKeyName(1, TextHelpers.DecodeBase64Unicode("UwB5AG0AYgBvAGwAIABEAGUAbABlAHQAZQAuAGkAYwBvAA=="));
            this.largeImageList.Images.SetKeyName(2, TextHelpers.DecodeBase64Unicode("UwB5AG0AYgBvAGwAIABFAGQAaQB0AC4AaQBjAG8A"));
            this.largeImageList.Images.SetKeyName(3, TextHelpers.DecodeBase64Unicode("TgBhAHYAaQBnAGEAdABpAG8AbgAgAEEAcgByAG8AdwAgAEYAbwByAHcAYQByAGQALgBpAGMAbwA="));
            this.largeImageList.Images.SetKeyName(4, TextHelpers.DecodeBase64Unicode("TgBhAHYAaQBnAGEAdABpAG8AbgAgAEEAcgByAG8AdwAgAEIAYQBjAGsALgBpAGMAbwA="));
            this.largeImageList.Images.SetKeyName(5, TextHelpers.DecodeBase64Unicode("VQBzAGUAcgAgAEIAdQBzAGkAbgBlAHMAcwAgAE0AYQBsAGUAIAAyAC4AaQBjAG8A"));
            this.largeImageList.Images.SetKeyName(6, TextHelpers.DecodeBase64Unicode("RwByAG8AdQBwACAARABpAHYAZQByAHMAaQB0AHkAIAA0AC4AaQBjAG8A"));
            this.largeImageList.Images.SetKeyName(7, TextHelpers.DecodeBase64Unicode("UwB5AG0AYgBvAGwAIABDAG8AbgBmAGkAZwB1AHIAYQB0AGkAbwBuAC4AaQBjAG8A"));
            this.largeImageList.Images.SetKeyName(8, TextHelpers.DecodeBase64Unicode("QwBhAGwAZQBuAGQAYQByACAAUwBlAGEAcgBjAGgALgBpAGMAbwA="));
            this.largeImageList.Images.SetKeyName(9, TextHelpers.DecodeBase64Unicode("VQBzAGUAcgAgAEIAdQBzAGkAbgBlAHMAcwAgAE0AYQBsAGUAIAAyACAAQQBkAGQALgBpAGMAbwA="));
            this.largeImageList.Images.SetKeyName(10, TextHelpers.DecodeBase64Unicode("RwByAG8AdQBwACAARABpAHYAZQByAHMAaQB0AHkAIAAxAC4AaQBjAG8A"));
            this.largeImageList.Images.SetKeyName(11, TextHelpers.DecodeBase64Unicode("RwByAG8AdQBwACAARABpAHYAZQByAHMAaQB0AHkAIAA2ACAAQQBkAGQALgBpAGMAbwA="));
            this.largeImageList.Images.SetKeyName(12, TextHelpers.DecodeBase64Unicode("VQBzAGUAcgAgAEgAbwBtAGUAIABNAGEAbABlAC4AcABuAGcA"));
            this.largeImageList.Images.SetKeyName(13, TextHelpers.DecodeBase64Unicode("VQBzAGUAcgAgAEcAcgBvAHUAcAAgAEIAdQBzAGkAbgBlAHMAcwAuAHAAbgBnAA=="));
            this.largeImageList.Images.SetKeyName(14, TextHelpers.DecodeBase64Unicode("QwBvAG4AZgBpAGcAdQByAGEAdABpAG8AbgAuAHAAbgBnAA=="));
            this.largeImageList.Images.SetKeyName(15, TextHelpers.DecodeBase64Unicode("QwBhAGwAZQBuAGQAYQByACAAMgAgAFMAZQBhAHIAYwBoAC4AcABuAGcA"));
            this.largeImageList.Images.SetKeyName(16, TextHelpers.DecodeBase64Unicode("VQBzAGUAcgAgAEcAcgBvAHUAcAAgAEgAbwBtAGUAIABBAGQAZAAuAHAAbgBnAA=="));
            this.largeImageList.Images.SetKeyName(17, TextHelpers.DecodeBase64Unicode("VQBzAGUAcgAgAEgAbwBtAGUAIABNAGEAbABlACAAQQBkAGQALgBwAG4AZwA="));
            this.largeImageList.Images.SetKeyName(18, TextHelpers.DecodeBase64Unicode("VQBzAGUAcgAgAEgAbwBtAGUAIABNAGEAbABlACAARABlAGwAZQB0AGUALgBwAG4AZwA="));
            this.largeImageList.Images.SetKeyName(19, TextHelpers.DecodeBase64Unicode("VQBzAGUAcgAgAEgAbwBtAGUAIABNAGEAbABlACAARQBkAGkAdAAuAHAAbgBnAA=="));
            this.largeImageList.Images.SetKeyName(20, TextHelpers.DecodeBase64Unicode("VQBzAGUAcgAgAEcAcgBvAHUAcAAgAEIAdQBzAGkAbgBlAHMAcwAgAEUAZABpAHQALgBwAG4AZwA="));
            this.largeImageList.Images.SetKeyName(21, TextHelpers.DecodeBase64Unicode("VQBzAGUAcgAgAEcAcgBvAHUAcAAgAEIAdQBzAGkAbgBlAHMAcwAgAEEAZABkAC4AcABuAGcA"));
            this.largeImageList.Images.SetKeyName(22, TextHelpers.DecodeBase64Unicode("VQBzAGUAcgAgAEcAcgBvAHUAcAAgAEIAdQBzAGkAbgBlAHMAcwAgAEQAZQBsAGUAdABlAC4AcABuAGcA"));
            // 
            // btnDeleteUser
            // 
            this.btnDeleteUser.Anchor = AnchorStyles.Top | AnchorStyles.Right;
            this.btnDeleteUser.ImageAlign = ContentAlignment.TopCenter;
            this.btnDeleteUser.ImageIndex = 18;
            this.btnDeleteUser.ImageList = this.largeImageList;
            this.btnDeleteUser.ImeMode = ImeMode.NoControl;
            this.btnDeleteUser.Location = new Point(681, 73);
            this.btnDeleteUser.Name = TextHelpers.DecodeBase64Unicode("YgB0AG4ARABlAGwAZQB0AGUAVQBzAGUAcgA=");
            this.btnDeleteUser.Size = new Size(75, 48);
            this.btnDeleteUser.TabIndex = 4;
            this.btnDeleteUser.Text = TextHelpers.DecodeBase64Unicode("JgBEAGUAbABlAHQAZQA=");
            this.btnDeleteUser.TextAlign = ContentAlignment.BottomCenter;
            this.btnDeleteUser.UseVisualStyleBackColor = true;
            this.btnDeleteUser.Click += new EventHandler(this.btnDeleteUser_Click);
            // 
            // btnAddUser
            // 
            this.btnAddUser.Anchor = AnchorStyles.Top | AnchorStyles.Right;
            this.btnAddUser.ImageAlign = ContentAlignment.TopCenter;
            this.btnAddUser.ImageIndex = 17;
            this.btnAddUser.ImageList = this.largeImageList;
            this.btnAddUser.ImeMode = ImeMode.NoControl;
            this.btnAddUser.Location = new Point(681, 9);
            this.btnAddUser.Name = TextHelpers.DecodeBase64Unicode("YgB0AG4AQQBkAGQAVQBzAGUAcgA=");
            this.btnAddUser.Size = new Size(75, 48);
            this.btnAddUser.TabIndex = 4;
            this.btnAddUser.Text = TextHelpers.DecodeBase64Unicode("JgBBAGQAZAA=");
            this.btnAddUser.TextAlign = ContentAlignment.BottomCenter;
            this.btnAddUser.UseVisualStyleBackColor = true;
            this.btnAddUser.Click += new EventHandler(this.btnAddUser_Click);
            // 
            // lvUsers
            // 
            this.lvUsers.Anchor = AnchorStyles.Top | AnchorStyles.Bottom | AnchorStyles.Left | AnchorStyles.Right;
            this.lvUsers.Columns.AddRange(new ColumnHeader[] { this.colUserName, this.colFullName, this.colUserDescription });
            this.lvUsers.FullRowSelect = true;
            this.lvUsers.GridLines = true;
            this.lvUsers.HideSelection = false;
            this.lvUsers.Location = new Point(8, 10);
            this.lvUsers.MultiSelect = false;
            this.lvUsers.Name = TextHelpers.DecodeBase64Unicode("bAB2AFUAcwBlAHIAcwA=");
            this.lvUsers.Size = new Size(667, 323);
            this.lvUsers.SmallImageList = this.smallImageList;
            this.lvUsers.TabIndex = 2;
            this.lvUsers.UseCompatibleStateImageBehavior = false;
            this.lvUsers.View = View.Details;
            this.lvUsers.DoubleClick += new EventHandler(this.lvUsers_DoubleClick);
            // 
            // colUserName
            // 
            this.colUserName.Text = TextHelpers.DecodeBase64Unicode("VQBzAGUAcgAgAE4AYQBtAGUA");
            this.colUserName.Width = 120;
            // 
            // colFullName
            // 
            this.colFullName.Text = TextHelpers.DecodeBase64Unicode("RgB1AGwAbAAgAE4AYQBtAGUA");
            this.colFullName.Width = 148;
            // 
            // colUserDescription
            // 
            this.colUserDescription.Text = TextHelpers.DecodeBase64Unicode("RABlAHMAYwByAGkAcAB0AGkAbwBuAA==");
            this.colUserDescription.Width = 209;
            // 
            // smallImageList
            // 
            this.smallImageList.ImageStream = ((ImageListStreamer)(resources.GetObject(TextHelpers.DecodeBase64Unicode("aQBtAGEAZwBlAHMATABpAHMAdAAuAEkAbQBhAGcAZQBTAHQAcgBlAGEAbQA="))));
            this.smallImageList.TransparentColor = Color.Transparent;
            while (this.smallImageList.Images.Count < 3) this.smallImageList.Images.Add(new Bitmap(16, 16));
            this.smallImageList.Images.SetKeyName(0, TextHelpers.DecodeBase64Unicode("VQBzAGUAcgAgAEIAdQBzAGkAbgBlAHMAcwAgAE0AYQBsAGUALgBwAG4AZwA="));
            this.smallImageList.Images.SetKeyName(1, TextHelpers.DecodeBase64Unicode("VQBzAGUAcgAgAEcAcgBvAHUAcAAgAEIAdQBzAGkAbgBlAHMAcwAuAHAAbgBnAA=="));
            this.smallImageList.Images.SetKeyName(2, TextHelpers.DecodeBase64Unicode("SABhAG4AZAAgAEgAbwBsAGQAaQBuAGcAIABQAGEAcABlAHIALgBpAGMAbwA="));
            // 
            // tabPageRoles
            // 
            this.tabPageRoles.Controls.Add(this.btnEditRole);
            this.tabPageRoles.Controls.Add(this.btnDeleteRole);
            this.tabPageRoles.Controls.Add(this.btnAddRole);
            this.tabPageRoles.Controls.Add(this.lvRoles);
            this.tabPageRoles.ImageIndex = 13;
            this.tabPageRoles.Location = new Point(4, 31);
            this.tabPageRoles.Name = TextHelpers.DecodeBase64Unicode("dABhAGIAUABhAGcAZQAyAA==");
            this.tabPageRoles.Padding = new Padding(3);
            this.tabPageRoles.Size = new Size(763, 351);
            this.tabPageRoles.TabIndex = 1;
            this.tabPageRoles.Text = TextHelpers.DecodeBase64Unicode("UgBvAGwAZQBzAA==");
            this.tabPageRoles.UseVisualStyleBackColor = true;
            // 
            // btnEditRole
            // 
            this.btnEditRole.Anchor = AnchorStyles.Top | AnchorStyles.Right;
            this.btnEditRole.ImageAlign = ContentAlignment.TopCenter;
            this.btnEditRole.ImageIndex = 20;
            this.btnEditRole.ImageList = this.largeImageList;
            this.btnEditRole.ImeMode = ImeMode.NoControl;
            this.btnEditRole.Location = new Point(681, 137);
            this.btnEditRole.Name = TextHelpers.DecodeBase64Unicode("YgB0AG4ARQBkAGkAdABSAG8AbABlAA==");
            this.btnEditRole.Size = new Size(75, 48);
            this.btnEditRole.TabIndex = 6;
            this.btnEditRole.Text = TextHelpers.DecodeBase64Unicode("JgBFAGQAaQB0AA==");
            this.btnEditRole.TextAlign = ContentAlignment.BottomCenter;
            this.btnEditRole.UseVisualStyleBackColor = true;
            this.btnEditRole.Click += new EventHandler(this.btnEditRole_Click);
            // 
            // btnDeleteRole
            // 
            this.btnDeleteRole.Anchor = AnchorStyles.Top | AnchorStyles.Right;
            this.btnDeleteRole.ImageAlign = ContentAlignment.TopCenter;
            this.btnDeleteRole.ImageIndex = 22;
            this.btnDeleteRole.ImageList = this.largeImageList;
            this.btnDeleteRole.ImeMode = ImeMode.NoControl;
            this.btnDeleteRole.Location = new Point(681, 73);
            this.btnDeleteRole.Name = TextHelpers.DecodeBase64Unicode("YgB0AG4ARABlAGwAZQB0AGUAUgBvAGwAZQA=");
            this.btnDeleteRole.Size = new Size(75, 48);
            this.btnDeleteRole.TabIndex = 8;
            this.btnDeleteRole.Text = TextHelpers.DecodeBase64Unicode("JgBEAGUAbABlAHQAZQA=");
            this.btnDeleteRole.TextAlign = ContentAlignment.BottomCenter;
            this.btnDeleteRole.UseVisualStyleBackColor = true;
            this.btnDeleteRole.Click += new EventHandler(this.btnDeleteRole_Click);
            // 
            // btnAddRole
            // 
            this.btnAddRole.Anchor = AnchorStyles.Top | AnchorStyles.Right;
            this.btnAddRole.ImageAlign = ContentAlignment.TopCenter;
            this.btnAddRole.ImageIndex = 21;
            this.btnAddRole.ImageList = this.largeImageList;
            this.btnAddRole.ImeMode = ImeMode.NoControl;
            this.btnAddRole.Location = new Point(681, 9);
            this.btnAddRole.Name = TextHelpers.DecodeBase64Unicode("YgB0AG4AQQBkAGQAUgBvAGwAZQA=");
            this.btnAddRole.Size = new Size(75, 48);
            this.btnAddRole.TabIndex = 7;
            this.btnAddRole.Text = TextHelpers.DecodeBase64Unicode("JgBBAGQAZAA=");
            this.btnAddRole.TextAlign = ContentAlignment.BottomCenter;
            this.btnAddRole.UseVisualStyleBackColor = true;
            this.btnAddRole.Click += new EventHandler(this.btnAddRole_Click);
            // 
            // lvRoles
            // 
            this.lvRoles.Anchor = AnchorStyles.Top | AnchorStyles.Bottom | AnchorStyles.Left | AnchorStyles.Right;
            this.lvRoles.Columns.AddRange(new ColumnHeader[] { this.colRoleName, this.colRoleDescription });
            this.lvRoles.FullRowSelect = true;
            this.lvRoles.GridLines = true;
            this.lvRoles.Location = new Point(8, 10);
            this.lvRoles.MultiSelect = false;
            this.lvRoles.Name = TextHelpers.DecodeBase64Unicode("bAB2AFIAbwBsAGUAcwA=");
            this.lvRoles.Size = new Size(668, 323);
            this.lvRoles.SmallImageList = this.smallImageList;
            this.lvRoles.TabIndex = 5;
            this.lvRoles.UseCompatibleStateImageBehavior = false;
            this.lvRoles.View = View.Details;
            this.lvRoles.DoubleClick += new EventHandler(this.lvRoles_DoubleClick);
            // 
            // colRoleName
            // 
            this.colRoleName.Text = TextHelpers.DecodeBase64Unicode("UgBvAGwAZQAgAE4AYQBtAGUA");
            this.colRoleName.Width = 156;
            // 
            // colRoleDescription
            // 
            this.colRoleDescription.Text = TextHelpers.DecodeBase64Unicode("RABlAHMAYwByAGkAcAB0AGkAbwBuAA==");
            this.colRoleDescription.Width = 392;
            // 
            // tabPagePolicies
            // 
            this.tabPagePolicies.Controls.Add(this.btnApplyChanges);
            this.tabPagePolicies.Controls.Add(this.lvPolicies);
            this.tabPagePolicies.ImageIndex = 14;
            this.tabPagePolicies.Location = new Point(4, 31);
            this.tabPagePolicies.Name = TextHelpers.DecodeBase64Unicode("dABhAGIAUABhAGcAZQAzAA==");
            this.tabPagePolicies.Size = new Size(763, 351);
            this.tabPagePolicies.TabIndex = 2;
            this.tabPagePolicies.Text = TextHelpers.DecodeBase64Unicode("UABvAGwAaQBjAGkAZQBzAA==");
            this.tabPagePolicies.UseVisualStyleBackColor = true;
            // 
            // btnApplyChanges
            // 
            this.btnApplyChanges.Anchor = AnchorStyles.Bottom | AnchorStyles.Right;
            this.btnApplyChanges.Image = (Image)(MinoLix.SecureMe.Properties.Resources.hx);
            this.btnApplyChanges.ImageAlign = ContentAlignment.MiddleLeft;
            this.btnApplyChanges.ImeMode = ImeMode.NoControl;
            this.btnApplyChanges.Location = new Point(601, 299);
            this.btnApplyChanges.Name = TextHelpers.DecodeBase64Unicode("YgB0AG4AQQBwAHAAbAB5AEMAaABhAG4AZwBlAHMA");
            this.btnApplyChanges.Size = new Size(151, 32);
            this.btnApplyChanges.TabIndex = 7;
            this.btnApplyChanges.Text = TextHelpers.DecodeBase64Unicode("JgBTAGEAdgBlACAAUABvAGwAaQBjAHkAIABDAGgAYQBuAGcAZQBzAA==");
            this.btnApplyChanges.TextAlign = ContentAlignment.MiddleRight;
            this.btnApplyChanges.UseVisualStyleBackColor = true;
            this.btnApplyChanges.Click += new EventHandler(this.btnApplyChanges_Click);
            // 
            // lvPolicies
            // 
            this.lvPolicies.Anchor = AnchorStyles.Top | AnchorStyles.Bottom | AnchorStyles.Left | AnchorStyles.Right;
            this.lvPolicies.Columns.AddRange(new ColumnHeader[] { this.colPolicy, this.colSecuritySetting });
            this.lvPolicies.FullRowSelect = true;
            this.lvPolicies.GridLines = true;
            this.lvPolicies.Location = new Point(0, 0);
            this.lvPolicies.MultiSelect = false;
            this.lvPolicies.Name = TextHelpers.DecodeBase64Unicode("bAB2AFAAbwBsAGkAYwBpAGUAcwA=");
            this.lvPolicies.Size = new Size(756, 291);
            this.lvPolicies.SmallImageList = this.smallImageList;
            this.lvPolicies.TabIndex = 6;
            this.lvPolicies.UseCompatibleStateImageBehavior = false;
            this.lvPolicies.View = View.Details;
            this.lvPolicies.DoubleClick += new EventHandler(this.lvPolicies_DoubleClick);
            // 
            // colPolicy
            // 
            this.colPolicy.Text = TextHelpers.DecodeBase64Unicode("UABvAGwAaQBjAHkA");
            this.colPolicy.Width = 440;
            // 
            // colSecuritySetting
            // 
            this.colSecuritySetting.Text = TextHelpers.DecodeBase64Unicode("UwBlAGMAdQByAGkAdAB5ACAAUwBlAHQAdABpAG4AZwA=");
            this.colSecuritySetting.Width = 179;
            // 
            // tabPageAuditTrail
            // 
            this.tabPageAuditTrail.Controls.Add(this.dgrdLog);
            this.tabPageAuditTrail.Controls.Add(this.gboxSearch);
            this.tabPageAuditTrail.ImageIndex = 15;
            this.tabPageAuditTrail.Location = new Point(4, 31);
            this.tabPageAuditTrail.Name = TextHelpers.DecodeBase64Unicode("dABhAGIAUABhAGcAZQA0AA==");
            this.tabPageAuditTrail.Size = new Size(763, 351);
            this.tabPageAuditTrail.TabIndex = 3;
            this.tabPageAuditTrail.Text = TextHelpers.DecodeBase64Unicode("QQB1AGQAaQB0ACAAVAByAGEAaQBsAA==");
            this.tabPageAuditTrail.UseVisualStyleBackColor = true;
            // 
            // dgrdLog
            // 
            this.dgrdLog.AllowUserToAddRows = false;
            this.dgrdLog.AllowUserToDeleteRows = false;
            this.dgrdLog.AllowUserToOrderColumns = true;
            dataGridViewCellStyle1.BackColor = Color.FromArgb(192, 192, 255);
            this.dgrdLog.AlternatingRowsDefaultCellStyle = dataGridViewCellStyle1;
            this.dgrdLog.Anchor = AnchorStyles.Top | AnchorStyles.Bottom | AnchorStyles.Left | AnchorStyles.Right;
            this.dgrdLog.AutoGenerateColumns = false;
            this.dgrdLog.AutoSizeRowsMode = DataGridViewAutoSizeRowsMode.DisplayedCells;
            dataGridViewCellStyle2.Alignment = DataGridViewContentAlignment.MiddleLeft;
            dataGridViewCellStyle2.BackColor = SystemColors.Control;
            dataGridViewCellStyle2.Font = new Font(TextHelpers.DecodeBase64Unicode("TQBpAGMAcgBvAHMAbwBmAHQAIABTAGEAbgBzACAAUwBlAHIAaQBmAA=="), 8.25F, FontStyle.Regular, GraphicsUnit.Point, ((byte)(0)));
            dataGridViewCellStyle2.ForeColor = SystemColors.WindowText;
            dataGridViewCellStyle2.SelectionBackColor = SystemColors.Highlight;
            dataGridViewCellStyle2.SelectionForeColor = SystemColors.HighlightText;
            dataGridViewCellStyle2.WrapMode = DataGridViewTriState.True;
            this.dgrdLog.ColumnHeadersDefaultCellStyle = dataGridViewCellStyle2;
            this.dgrdLog.ColumnHeadersHeightSizeMode = DataGridViewColumnHeadersHeightSizeMode.AutoSize;
            this.dgrdLog.Columns.AddRange(new DataGridViewColumn[] { this.typeColumn, this.eventDateColumn, this.timeColumn, this.computerNameColumn, this.idColumn, this.sourceColumn, this.categoryColumn, this.userColumn, this.descriptionColumn, this.dataColumn });
            this.dgrdLog.DataSource = this.logEntryBindingSource;
            dataGridViewCellStyle3.Alignment = DataGridViewContentAlignment.MiddleLeft;
            dataGridViewCellStyle3.BackColor = SystemColors.Window;
            dataGridViewCellStyle3.Font = new Font(TextHelpers.DecodeBase64Unicode("TQBpAGMAcgBvAHMAbwBmAHQAIABTAGEAbgBzACAAUwBlAHIAaQBmAA=="), 8.25F, FontStyle.Regular, GraphicsUnit.Point, ((byte)(0)));
            dataGridViewCellStyle3.ForeColor = SystemColors.ControlText;
            dataGridViewCellStyle3.SelectionBackColor = SystemColors.Highlight;
            dataGridViewCellStyle3.SelectionForeColor = SystemColors.HighlightText;
            dataGridViewCellStyle3.WrapMode = DataGridViewTriState.False;
            this.dgrdLog.DefaultCellStyle = dataGridViewCellStyle3;
            this.dgrdLog.EditMode = DataGridViewEditMode.EditProgrammatically;
            this.dgrdLog.Location = new Point(8, 72);
            this.dgrdLog.MultiSelect = false;
            this.dgrdLog.Name = TextHelpers.DecodeBase64Unicode("ZwByAGQATABvAGcA");
            dataGridViewCellStyle4.Alignment = DataGridViewContentAlignment.MiddleLeft;
            dataGridViewCellStyle4.BackColor = SystemColors.Control;
            dataGridViewCellStyle4.Font = new Font(TextHelpers.DecodeBase64Unicode("TQBpAGMAcgBvAHMAbwBmAHQAIABTAGEAbgBzACAAUwBlAHIAaQBmAA=="), 8.25F, FontStyle.Regular, GraphicsUnit.Point, ((byte)(0)));
            dataGridViewCellStyle4.ForeColor = SystemColors.WindowText;
            dataGridViewCellStyle4.SelectionBackColor = SystemColors.Highlight;
            dataGridViewCellStyle4.SelectionForeColor = SystemColors.HighlightText;
            dataGridViewCellStyle4.WrapMode = DataGridViewTriState.True;
            this.dgrdLog.RowHeadersDefaultCellStyle = dataGridViewCellStyle4;
            this.dgrdLog.SelectionMode = DataGridViewSelectionMode.FullRowSelect;
            this.dgrdLog.Size = new Size(748, 259);
            this.dgrdLog.TabIndex = 1;
            this.dgrdLog.CellFormatting += new DataGridViewCellFormattingEventHandler(this.dgrdLog_CellFormatting);
            // 
            // gboxSearch
            // 
            this.gboxSearch.Anchor = AnchorStyles.Top | AnchorStyles.Left | AnchorStyles.Right;
            this.gboxSearch.Controls.Add(this.btnPurge);
            this.gboxSearch.Controls.Add(this.btnSearch);
            this.gboxSearch.Controls.Add(this.rdbByDescription);
            this.gboxSearch.Controls.Add(this.rdbByDate);
            this.gboxSearch.Controls.Add(this.rdbByUser);
            this.gboxSearch.Controls.Add(this.textSearchPanel);
            this.gboxSearch.Controls.Add(this.dateSearchPanel);
            this.gboxSearch.Location = new Point(8, 8);
            this.gboxSearch.Name = TextHelpers.DecodeBase64Unicode("ZwByAG8AdQBwAEIAbwB4ADEA");
            this.gboxSearch.Size = new Size(748, 56);
            this.gboxSearch.TabIndex = 0;
            this.gboxSearch.TabStop = false;
            this.gboxSearch.Text = TextHelpers.DecodeBase64Unicode("UwBlAGEAcgBjAGgA");
            // 
            // btnPurge
            // 
            this.btnPurge.ImeMode = ImeMode.NoControl;
            this.btnPurge.Location = new Point(664, 22);
            this.btnPurge.Name = TextHelpers.DecodeBase64Unicode("YgB0AG4AUAB1AHIAZwBlAA==");
            this.btnPurge.Size = new Size(72, 23);
            this.btnPurge.TabIndex = 2;
            this.btnPurge.Text = TextHelpers.DecodeBase64Unicode("JgBDAGwAZQBhAHIAIABBAGwAbAA=");
            this.btnPurge.UseVisualStyleBackColor = true;
            this.btnPurge.Click += new EventHandler(this.btnPurge_Click);
            // 
            // btnSearch
            // 
            this.btnSearch.ImeMode = ImeMode.NoControl;
            this.btnSearch.Location = new Point(584, 22);
            this.btnSearch.Name = TextHelpers.DecodeBase64Unicode("YgB0AG4AUwBlAGEAcgBjAGgA");
            this.btnSearch.Size = new Size(72, 23);
            this.btnSearch.TabIndex = 2;
            this.btnSearch.Text = TextHelpers.DecodeBase64Unicode("JgBTAGUAYQByAGMAaAA=");
            this.btnSearch.UseVisualStyleBackColor = true;
            this.btnSearch.Click += new EventHandler(this.btnSearch_Click);
            // 
            // rdbByDescription
            // 
            this.rdbByDescription.AutoSize = true;
            this.rdbByDescription.Checked = true;
            this.rdbByDescription.ImeMode = ImeMode.NoControl;
            this.rdbByDescription.Location = new Point(168, 24);
            this.rdbByDescription.Name = TextHelpers.DecodeBase64Unicode("cgBiAEIAeQBEAGUAcwBjAA==");
            this.rdbByDescription.Size = new Size(93, 17);
            this.rdbByDescription.TabIndex = 0;
            this.rdbByDescription.TabStop = true;
            this.rdbByDescription.Text = TextHelpers.DecodeBase64Unicode("QgB5ACAARABlAHMAYwByAGkAcAB0AGkAbwBuAA==");
            this.rdbByDescription.UseVisualStyleBackColor = true;
            this.rdbByDescription.CheckedChanged += new EventHandler(this.rdbByDescription_CheckedChanged);
            // 
            // rdbByDate
            // 
            this.rdbByDate.AutoSize = true;
            this.rdbByDate.ImeMode = ImeMode.NoControl;
            this.rdbByDate.Location = new Point(88, 24);
            this.rdbByDate.Name = TextHelpers.DecodeBase64Unicode("cgBiAEIAeQBEAGEAdABlAA==");
            this.rdbByDate.Size = new Size(63, 17);
            this.rdbByDate.TabIndex = 0;
            this.rdbByDate.TabStop = true;
            this.rdbByDate.Text = TextHelpers.DecodeBase64Unicode("QgB5ACAARABhAHQAZQA=");
            this.rdbByDate.UseVisualStyleBackColor = true;
            this.rdbByDate.CheckedChanged += new EventHandler(this.rdbByDate_CheckedChanged);
            // 
            // rdbByUser
            // 
            this.rdbByUser.AutoSize = true;
            this.rdbByUser.ImeMode = ImeMode.NoControl;
            this.rdbByUser.Location = new Point(16, 24);
            this.rdbByUser.Name = TextHelpers.DecodeBase64Unicode("cgBiAEIAeQBVAHMAZQByAA==");
            this.rdbByUser.Size = new Size(62, 17);
            this.rdbByUser.TabIndex = 0;
            this.rdbByUser.Text = TextHelpers.DecodeBase64Unicode("QgB5ACAAVQBzAGUAcgA=");
            this.rdbByUser.UseVisualStyleBackColor = true;
            this.rdbByUser.CheckedChanged += new EventHandler(this.rdbByUser_CheckedChanged);
            // 
            // textSearchPanel
            // 
            this.textSearchPanel.Controls.Add(this.txtSearch);
            this.textSearchPanel.Location = new Point(288, 16);
            this.textSearchPanel.Name = TextHelpers.DecodeBase64Unicode("VABlAHgAdABTAGUAYQByAGMAaABQAGEAbgBlAGwA");
            this.textSearchPanel.Size = new Size(288, 32);
            this.textSearchPanel.TabIndex = 1;
            // 
            // txtSearch
            // 
            this.txtSearch.Location = new Point(8, 8);
            this.txtSearch.Name = TextHelpers.DecodeBase64Unicode("dAB4AHQAUwBlAGEAcgBjAGgA");
            this.txtSearch.Size = new Size(272, 20);
            this.txtSearch.TabIndex = 0;
            // 
            // dateSearchPanel
            // 
            this.dateSearchPanel.Controls.Add(this.lblTo);
            this.dateSearchPanel.Controls.Add(this.lblFrom);
            this.dateSearchPanel.Controls.Add(this.dtpTo);
            this.dateSearchPanel.Controls.Add(this.dtpFrom);
            this.dateSearchPanel.Location = new Point(288, 16);
            this.dateSearchPanel.Name = TextHelpers.DecodeBase64Unicode("RABhAHQAZQBTAGUAYQByAGMAaABQAGEAbgBlAGwA");
            this.dateSearchPanel.Size = new Size(288, 32);
            this.dateSearchPanel.TabIndex = 1;
            // 
            // lblTo
            // 
            this.lblTo.AutoSize = true;
            this.lblTo.ImeMode = ImeMode.NoControl;
            this.lblTo.Location = new Point(141, 9);
            this.lblTo.Name = TextHelpers.DecodeBase64Unicode("bABhAGIAZQBsADIA");
            this.lblTo.Size = new Size(16, 13);
            this.lblTo.TabIndex = 1;
            this.lblTo.Text = TextHelpers.DecodeBase64Unicode("dABvAA==");
            // 
            // lblFrom
            // 
            this.lblFrom.AutoSize = true;
            this.lblFrom.ImeMode = ImeMode.NoControl;
            this.lblFrom.Location = new Point(8, 9);
            this.lblFrom.Name = TextHelpers.DecodeBase64Unicode("bABhAGIAZQBsADEA");
            this.lblFrom.Size = new Size(27, 13);
            this.lblFrom.TabIndex = 1;
            this.lblFrom.Text = TextHelpers.DecodeBase64Unicode("ZgByAG8AbQA=");
            // 
            // dtpTo
            // 
            this.dtpTo.Format = DateTimePickerFormat.Short;
            this.dtpTo.Location = new Point(168, 6);
            this.dtpTo.Name = TextHelpers.DecodeBase64Unicode("ZAB0AFQAbwA=");
            this.dtpTo.Size = new Size(96, 20);
            this.dtpTo.TabIndex = 0;
            // 
            // dtpFrom
            // 
            this.dtpFrom.Format = DateTimePickerFormat.Short;
            this.dtpFrom.Location = new Point(40, 6);
            this.dtpFrom.Name = TextHelpers.DecodeBase64Unicode("ZAB0AEYAcgBvAG0A");
            this.dtpFrom.Size = new Size(96, 20);
            this.dtpFrom.TabIndex = 0;
            // 
            // logEntryBindingSource
            // 
            this.logEntryBindingSource.DataSource = typeof(Logging.LogEntryCollection);
            // 
            // typeColumn
            // 
            this.typeColumn.DataPropertyName = TextHelpers.DecodeBase64Unicode("VAB5AHAAZQA=");
            this.typeColumn.HeaderText = TextHelpers.DecodeBase64Unicode("VAB5AHAAZQA=");
            this.typeColumn.Name = TextHelpers.DecodeBase64Unicode("dAB5AHAAZQBEAGEAdABhAEcAcgBpAGQAVgBpAGUAdwBUAGUAeAB0AEIAbwB4AEMAbwBsAHUAbQBuAA==");
            // 
            // eventDateColumn
            // 
            this.eventDateColumn.DataPropertyName = TextHelpers.DecodeBase64Unicode("RQB2AGUAbgB0AEQAYQB0AGUA");
            this.eventDateColumn.HeaderText = TextHelpers.DecodeBase64Unicode("RQB2AGUAbgB0AEQAYQB0AGUA");
            this.eventDateColumn.Name = TextHelpers.DecodeBase64Unicode("ZQB2AGUAbgB0AEQAYQB0AGUARABhAHQAYQBHAHIAaQBkAFYAaQBlAHcAVABlAHgAdABCAG8AeABDAG8AbAB1AG0AbgA=");
            this.eventDateColumn.Width = 80;
            // 
            // timeColumn
            // 
            this.timeColumn.DataPropertyName = TextHelpers.DecodeBase64Unicode("VABpAG0AZQA=");
            this.timeColumn.HeaderText = TextHelpers.DecodeBase64Unicode("VABpAG0AZQA=");
            this.timeColumn.Name = TextHelpers.DecodeBase64Unicode("dABpAG0AZQBEAGEAdABhAEcAcgBpAGQAVgBpAGUAdwBUAGUAeAB0AEIAbwB4AEMAbwBsAHUAbQBuAA==");
            this.timeColumn.Width = 80;
            // 
            // computerNameColumn
            // 
            this.computerNameColumn.DataPropertyName = TextHelpers.DecodeBase64Unicode("QwBvAG0AcAB1AHQAZQByAE4AYQBtAGUA");
            this.computerNameColumn.HeaderText = TextHelpers.DecodeBase64Unicode("QwBvAG0AcAB1AHQAZQByAE4AYQBtAGUA");
            this.computerNameColumn.Name = TextHelpers.DecodeBase64Unicode("YwBvAG0AcAB1AHQAZQByAE4AYQBtAGUARABhAHQAYQBHAHIAaQBkAFYAaQBlAHcAVABlAHgAdABCAG8AeABDAG8AbAB1AG0AbgA=");
            // 
            // idColumn
            // 
            this.idColumn.DataPropertyName = TextHelpers.DecodeBase64Unicode("SQBkAA==");
            this.idColumn.HeaderText = TextHelpers.DecodeBase64Unicode("SQBkAA==");
            this.idColumn.Name = TextHelpers.DecodeBase64Unicode("aQBkAEQAYQB0AGEARwByAGkAZABWAGkAZQB3AFQAZQB4AHQAQgBvAHgAQwBvAGwAdQBtAG4A");
            this.idColumn.Visible = false;
            // 
            // sourceColumn
            // 
            this.sourceColumn.DataPropertyName = TextHelpers.DecodeBase64Unicode("UwBvAHUAcgBjAGUA");
            this.sourceColumn.HeaderText = TextHelpers.DecodeBase64Unicode("UwBvAHUAcgBjAGUA");
            this.sourceColumn.Name = TextHelpers.DecodeBase64Unicode("cwBvAHUAcgBjAGUARABhAHQAYQBHAHIAaQBkAFYAaQBlAHcAVABlAHgAdABCAG8AeABDAG8AbAB1AG0AbgA=");
            // 
            // categoryColumn
            // 
            this.categoryColumn.DataPropertyName = TextHelpers.DecodeBase64Unicode("QwBhAHQAZQBnAG8AcgB5AA==");
            this.categoryColumn.HeaderText = TextHelpers.DecodeBase64Unicode("QwBhAHQAZQBnAG8AcgB5AA==");
            this.categoryColumn.Name = TextHelpers.DecodeBase64Unicode("YwBhAHQAZQBnAG8AcgB5AEQAYQB0AGEARwByAGkAZABWAGkAZQB3AFQAZQB4AHQAQgBvAHgAQwBvAGwAdQBtAG4A");
            this.categoryColumn.Visible = false;
            // 
            // userColumn
            // 
            this.userColumn.DataPropertyName = TextHelpers.DecodeBase64Unicode("VQBzAGUAcgA=");
            this.userColumn.HeaderText = TextHelpers.DecodeBase64Unicode("VQBzAGUAcgA=");
            this.userColumn.Name = TextHelpers.DecodeBase64Unicode("dQBzAGUAcgBEAGEAdABhAEcAcgBpAGQAVgBpAGUAdwBUAGUAeAB0AEIAbwB4AEMAbwBsAHUAbQBuAA==");
            // 
            // descriptionColumn
            // 
            this.descriptionColumn.DataPropertyName = TextHelpers.DecodeBase64Unicode("RABlAHMAYwByAGkAcAB0AGkAbwBuAA==");
            this.descriptionColumn.HeaderText = TextHelpers.DecodeBase64Unicode("RABlAHMAYwByAGkAcAB0AGkAbwBuAA==");
            this.descriptionColumn.Name = TextHelpers.DecodeBase64Unicode("ZABlAHMAYwByAGkAcAB0AGkAbwBuAEQAYQB0AGEARwByAGkAZABWAGkAZQB3AFQAZQB4AHQAQgBvAHgAQwBvAGwAdQBtAG4A");
            // 
            // dataColumn
            // 
            this.dataColumn.DataPropertyName = TextHelpers.DecodeBase64Unicode("RABhAHQAYQA=");
            this.dataColumn.HeaderText = TextHelpers.DecodeBase64Unicode("RABhAHQAYQA=");
            this.dataColumn.Name = TextHelpers.DecodeBase64Unicode("ZABhAHQAYQBEAGEAdABhAEcAcgBpAGQAVgBpAGUAdwBUAGUAeAB0AEIAbwB4AEMAbwBsAHUAbQBuAA==");
            this.dataColumn.Visible = false;
            // 
            // ManagementPanel
            // 
            this.AutoScaleDimensions = new SizeF(6f, 13f);
            this.AutoScaleMode = AutoScaleMode.Inherit;
            this.Controls.Add(this.tabControl);
            this.MinimumSize = new Size(771, 386);
            this.Name = TextHelpers.DecodeBase64Unicode("UwBlAGMAdQByAGkAdAB5AEMAbwBuAHMAbwBsAGUAQwBvAG4AdAByAG8AbAA=");
            this.Size = new Size(771, 386);
            this.Load += new EventHandler(this.ManagementPanel_Load);

            this.tabControl.ResumeLayout(false);
            this.tabPageUsers.ResumeLayout(false);
            this.tabPageRoles.ResumeLayout(false);
            this.tabPagePolicies.ResumeLayout(false);
            this.tabPageAuditTrail.ResumeLayout(false);
            ((System.ComponentModel.ISupportInitialize)(this.dgrdLog)).EndInit();
            this.gboxSearch.ResumeLayout(false);
            this.gboxSearch.PerformLayout();
            this.textSearchPanel.ResumeLayout(false);
            this.textSearchPanel.PerformLayout();
            this.dateSearchPanel.ResumeLayout(false);
            this.dateSearchPanel.PerformLayout();
            ((System.ComponentModel.ISupportInitialize)(this.logEntryBindingSource)).EndInit();
            this.ResumeLayout(false);
        }
        
        private TabControl tabControl;
        private TabPage tabPageUsers;
        private Button btnEditUser;
        private ImageList largeImageList;
        private Button btnDeleteUser;
        private Button btnAddUser;
        private ListView lvUsers;
        private ColumnHeader colUserName;
        private ColumnHeader colFullName;
        private ColumnHeader colUserDescription;
        private ImageList smallImageList;
        private TabPage tabPageRoles;
        private Button btnEditRole;
        private Button btnDeleteRole;
        private Button btnAddRole;
        private ListView lvRoles;
        private ColumnHeader colRoleName;
        private ColumnHeader colRoleDescription;
        private TabPage tabPagePolicies;
        private Button btnApplyChanges;
        private ListView lvPolicies;
        private ColumnHeader colPolicy;
        private ColumnHeader colSecuritySetting;
        private TabPage tabPageAuditTrail;
        private DataGridView dgrdLog;
        private GroupBox gboxSearch;
        private Button btnPurge;
        private Button btnSearch;
        private RadioButton rdbByDescription;
        private RadioButton rdbByDate;
        private RadioButton rdbByUser;
        private Panel textSearchPanel;
        private TextBox txtSearch;
        private Panel dateSearchPanel;
        private Label lblTo;
        private Label lblFrom;
        private DateTimePicker dtpTo;
        private DateTimePicker dtpFrom;
        private BindingSource logEntryBindingSource;
        private DataGridViewTextBoxColumn typeColumn;
        private DataGridViewTextBoxColumn eventDateColumn;
        private DataGridViewTextBoxColumn timeColumn;
        private DataGridViewTextBoxColumn computerNameColumn;
        private DataGridViewTextBoxColumn idColumn;
        private DataGridViewTextBoxColumn sourceColumn;
        private DataGridViewTextBoxColumn categoryColumn;
        private DataGridViewTextBoxColumn userColumn;
        private DataGridViewTextBoxColumn descriptionColumn;
        private DataGridViewTextBoxColumn dataColumn;
    }
}
