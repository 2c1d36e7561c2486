/*
 * Code-behind for a tabbed administration panel whose four pages list users, roles, local policies
 * and audit-log entries. On load, outside the designer, it fills the user, role and policy lists;
 * the audit grid stays empty until a search or purge runs. The add, edit and delete handlers call
 * through ComponentCreator.dl and then either reload their list or remove the affected row,
 * catching exceptions and showing their message in a box. Policy edits change the policy objects
 * kept in each list item's Tag, and only SavePolicies writes them out, with _policyUpdated marking
 * the time in between.
 */
namespace Management {
    
    using System;
    using System.Drawing;
    using System.Windows.Forms;
    using System.Collections.ObjectModel;

    using MinoLix.SecureMe.Services;
    using MinoLix.SecureMe.Exceptions;
    using MinoLix.SecureMe.Entities;
    using LocalizedResources2;
    using Utilities;

    internal partial class ManagementPanel : UserControl {
        
        /// <summary>
        /// Set by any policy double-click, even when the editor dialog makes no change, and cleared
        /// only after SavePolicies succeeds.
        /// </summary>
        private bool _policyUpdated;
        /// <summary>
        /// InitializeComponent must run first, because every handler and loader here uses the
        /// controls it creates.
        /// </summary>
        public ManagementPanel() {
            //This call is required by the Windows Form Designer.
            InitializeComponent();
        }
        
        ///<summary>Turns each tab of the console on or off</summary>
        internal void EnableTabs(bool users, bool roles, bool policies, bool auditTrail) {
            // Setting Enabled on a TabPage also disables the controls it contains, so one flag
            // covers that page's buttons and lists.
            tabPageUsers.Enabled = users;
            tabPageRoles.Enabled = roles;
            tabPagePolicies.Enabled = policies;
            tabPageAuditTrail.Enabled = auditTrail;
        }
        
        /// <summary>
        /// Lets the host ask whether policy edits are still unsaved, for example before it closes
        /// the panel.
        /// </summary>
        public bool HasUnsavedChanges {
            get {
                return this._policyUpdated;
            }
        }
        
        #region   Users

        ///<summary>Edit existing user</summary>
        private void EditSelectedUser() {
            
            // Only the first selected item is used; lvUsers has MultiSelect off, so there is at
            // most one.
            if (lvUsers.SelectedItems.Count > 0) {
            
                try {
                    // The Tag holds the user name that LoadUsers stored. The list is reloaded
                    // afterwards so any edits show up.
                    MinoLix.SecureMe.ComponentCreator.dl.ShowEditUser(lvUsers.SelectedItems[0].Tag.ToString());
                    this.LoadUsers();
                }
                catch (System.Exception ex) {
                    MessageBox.Show(ex.Message, LocalizedStrings.LocalizedText14, MessageBoxButtons.OK, MessageBoxIcon.Stop);
                }
            }
            else {
                MessageBox.Show(LocalizedStrings.LocalizedText37, LocalizedStrings.LocalizedText16, MessageBoxButtons.OK, MessageBoxIcon.Warning);
            }
        }

        ///<summary>Load users into list view</summary>
        void LoadUsers()
        {
            // Cleared before the try block, so if loading fails the list is left empty, not
            // half-filled.
            this.lvUsers.Items.Clear();

            try
            {
                IUserService service = MinoLix.SecureMe.Services.ServiceCreator.GetUserService();

                Collection<IUserListItem> users = service.GetUserListItems();

                // The foreach casts each IUserListItem to Entities2.UserListItem. An element of
                // another type throws InvalidCastException, which the catch below shows as a
                // message.
                foreach (Entities2.UserListItem user in users)
                {
                    // Image index 0 refers to the first image in smallImageList, which is the list
                    // view's SmallImageList.
                    ListViewItem item = new ListViewItem(user.GetStringForListView(), 0);
                    // The user name is kept in Tag; the edit and delete paths read it back from
                    // there.
                    item.Tag = user.UserName;
                    lvUsers.Items.Add(item);
                }
            }
            catch (Exception ex)
            {
                MessageBox.Show(ex.Message, LocalizedStrings.LocalizedText14, MessageBoxButtons.OK, MessageBoxIcon.Stop);
            }
        }

        ///<summary>Create new user</summary>
        private void btnAddUser_Click(object sender, System.EventArgs e) {
            
            // The wait cursor is set on the panel only. Because the try block catches every
            // exception, the reset at the end is always reached.
            this.Cursor = Cursors.WaitCursor;
        
            try {
                MinoLix.SecureMe.ComponentCreator.dl.ShowNewUser();
                this.LoadUsers();
            }
            catch (System.Exception ex) {
                MessageBox.Show(ex.Message, LocalizedStrings.LocalizedText14, MessageBoxButtons.OK, MessageBoxIcon.Stop);
            }
        
            this.Cursor = Cursors.Default;
        }
        
        ///<summary>Edit selected user</summary>
        private void btnEditUser_Click(object sender, System.EventArgs e) {
            
            this.Cursor = Cursors.WaitCursor;
            
            try {
                // EditSelectedUser catches its own exceptions and warns on an empty selection
                // itself, so this catch only sees errors raised outside it.
                this.EditSelectedUser();
            }
            catch (System.Exception ex) {
                MessageBox.Show(ex.Message, LocalizedStrings.LocalizedText14, MessageBoxButtons.OK, MessageBoxIcon.Warning);
            }
        
            this.Cursor = Cursors.Default;
        }
        
        ///<summary>Delete user</summary>
        private void btnDeleteUser_Click(object sender, System.EventArgs e) {
            
            this.Cursor = Cursors.WaitCursor;
            
            if (lvUsers.SelectedItems.Count > 0) {
                try {
                    // Button2 makes "No" the default, so pressing Enter does not delete.
                    if (MessageBox.Show(LocalizedStrings.LocalizedText08, LocalizedStrings.LocalizedText13, MessageBoxButtons.YesNo, MessageBoxIcon.Question, MessageBoxDefaultButton.Button2) == DialogResult.Yes) {
                        MinoLix.SecureMe.ComponentCreator.dl.DataDeleteUser(lvUsers.SelectedItems[0].Tag.ToString());
                        // The row is removed locally instead of reloading the list. This line is
                        // reached only if the data delete did not throw.
                        lvUsers.Items.Remove(lvUsers.SelectedItems[0]);
                    }
                }
                catch (System.Exception ex) {
                    MessageBox.Show(ex.Message, LocalizedStrings.LocalizedText14, MessageBoxButtons.OK, MessageBoxIcon.Stop);
                }
            }
            else {
                MessageBox.Show(LocalizedStrings.LocalizedText37, LocalizedStrings.LocalizedText16, MessageBoxButtons.OK, MessageBoxIcon.Warning);
            }
        
            this.Cursor = Cursors.Default;
        }

        ///<summary>Edit selected user</summary>
        private void lvUsers_DoubleClick(object sender, System.EventArgs e) {

            // Unlike the Edit button, a double-click with nothing selected does nothing and shows
            // no warning.
            if (lvUsers.SelectedItems.Count > 0) {
                this.EditSelectedUser();
            }
        }

        #endregion
        #region   Roles

        ///<summary>Create new Role</summary>
		private void btnAddRole_Click(object sender, System.EventArgs e) {
            this.Cursor = Cursors.WaitCursor;
            
            try {
                MinoLix.SecureMe.ComponentCreator.dl.ShowNewRole();
                this.LoadRoles();
            }
            catch (System.Exception ex) {
                MessageBox.Show(ex.Message, LocalizedStrings.LocalizedText14, MessageBoxButtons.OK, MessageBoxIcon.Stop);
            }
        
            this.Cursor = Cursors.Default;
        }
        
        ///<summary>Delete Role</summary>
		private void btnDeleteRole_Click(object sender, System.EventArgs e) {
            
            this.Cursor = Cursors.WaitCursor;

            // Roles are identified by the item's Text, its first column, not by the Id kept in
            // Tag.
            if (lvRoles.SelectedItems.Count > 0) {
                
                try {
                	if (MessageBox.Show(LocalizedStrings.LocalizedText07, LocalizedStrings.LocalizedText13, MessageBoxButtons.YesNo, MessageBoxIcon.Question, MessageBoxDefaultButton.Button2) == DialogResult.Yes) {
                        MinoLix.SecureMe.ComponentCreator.dl.DataDeleteRole(lvRoles.SelectedItems[0].Text);
                        lvRoles.Items.Remove(lvRoles.SelectedItems[0]);
                    }
                }
                catch (System.Exception ex) {
                    MessageBox.Show(ex.Message, LocalizedStrings.LocalizedText14, MessageBoxButtons.OK, MessageBoxIcon.Stop);
                }
            }
            else {
                MessageBox.Show(LocalizedStrings.LocalizedText37, LocalizedStrings.LocalizedText16, MessageBoxButtons.OK, MessageBoxIcon.Warning);
            }

            this.Cursor = Cursors.Default;
        }
        
        ///<summary>Edit Role</summary>
        private void btnEditRole_Click(object sender, System.EventArgs e) {
            this.Cursor = Cursors.WaitCursor;
            
            // With no selection this handler does nothing, so the warning branch in
            // EditSelectedRole is never reached from here.
            if (lvRoles.SelectedItems.Count > 0) {
                this.EditSelectedRole();
            }

            this.Cursor = Cursors.Default;
        }
        
        ///<summary>Edit selected Role</summary>
        private void lvRoles_DoubleClick(object sender, System.EventArgs e) {
            
            if (lvRoles.SelectedItems.Count > 0) {
                this.EditSelectedRole();
            }
        }

        ///<summary>Edit existing role</summary>
        private void EditSelectedRole() {

            if (lvRoles.SelectedItems.Count > 0) {

                try {
                    // The role is passed by its list text, as in the delete path, and the list is
                    // reloaded after the edit call returns.
                    MinoLix.SecureMe.ComponentCreator.dl.ShowEditRole(lvRoles.SelectedItems[0].Text);
                    this.LoadRoles();
                }
                catch (System.Exception ex) {
                    MessageBox.Show(ex.Message, LocalizedStrings.LocalizedText14, MessageBoxButtons.OK, MessageBoxIcon.Stop);
                }
            }
            else {
                MessageBox.Show(LocalizedStrings.LocalizedText37, LocalizedStrings.LocalizedText16, MessageBoxButtons.OK, MessageBoxIcon.Warning);
            }
        }

        ///<summary>Load roles into list view</summary>
		private void LoadRoles() 
        {
            lvRoles.Items.Clear();

            try
            {
                IRoleService service = ServiceCreator.GetRoleService();
                
                IRoleCollection roles = service.GetRoles();

                foreach (IRole role in roles)
                {
                    // Roles are added with no image in the constructor; the index is set a few
                    // lines below instead.
                    ListViewItem item = new ListViewItem(role.GetStringForListView());

                    // Tag receives the role Id, but the edit and delete handlers in this file read
                    // the item's Text rather than this Tag.
                    item.Tag = role.Id;
                    // Image index 1 refers to the second image in smallImageList.
                    item.ImageIndex = 1;

                    lvRoles.Items.Add(item);
                }
            }
            catch (Exception ex)
            {
                MessageBox.Show(ex.Message, LocalizedStrings.LocalizedText14, MessageBoxButtons.OK, MessageBoxIcon.Stop);
            }
        }

        #endregion

        #region     Policy

        ///<summary>Edit selected policy</summary>
        private void lvPolicies_DoubleClick(object sender, System.EventArgs e) {

            if (lvPolicies.SelectedItems.Count > 0) {
                // Tag holds the live IPolicy from the collection that LoadLocalPolicies filled, so
                // the editor changes the same object that SavePolicies later writes.
                IPolicy _policy = (IPolicy)lvPolicies.SelectedItems[0].Tag;

                PolicyEditor.PolicyEditorForm _editPolicy = new PolicyEditor.PolicyEditorForm(ref _policy);

                _editPolicy.ShowDialog();

                // Refreshes the second column the same way LoadLocalPolicies filled it, from the
                // policy's ToString.
                lvPolicies.SelectedItems[0].SubItems[1].Text = _policy.ToString();

                _editPolicy.Dispose();
                // The flag is set whether the dialog was confirmed or cancelled; the dialog result
                // is not checked.
                this._policyUpdated = true;
            }
        }

        ///<summary>Apply and save local policy</summary>
        public void SavePolicies() {
            
            // Only DataConnectionException and QueryExecutionException are caught here. Any other
            // exception goes back to the caller, including btnApplyChanges_Click, which has no
            // catch.
            try {
                MinoLix.SecureMe.ComponentCreator.dl.Policies.SavePolicies();
            }
            catch (DataConnectionException) {
                // Both failure messages start with the same leading text and differ only in the
                // text appended after it. The early return keeps the flag set, so the changes
                // still count as unsaved.
                MessageBox.Show(LocalizedStrings.LocalizedText52 + TextHelpers.DecodeBase64Unicode("IAA=") + LocalizedStrings.LocalizedText09, LocalizedStrings.LocalizedText14, MessageBoxButtons.OK, MessageBoxIcon.Stop);
                return;
            }
            catch (QueryExecutionException) {
                MessageBox.Show(LocalizedStrings.LocalizedText52 + TextHelpers.DecodeBase64Unicode("IAA=") + LocalizedStrings.LocalizedText53, LocalizedStrings.LocalizedText14, MessageBoxButtons.OK, MessageBoxIcon.Stop);
                return;
            }
            
            MessageBox.Show(LocalizedStrings.LocalizedText50, LocalizedStrings.LocalizedText51, MessageBoxButtons.OK, MessageBoxIcon.Information);

            // The flag is cleared only after a successful save.
            this._policyUpdated = false;
        }

        ///<summary>Apply and save local policy</summary>
		private void btnApplyChanges_Click(object sender, System.EventArgs e) {
            this.SavePolicies();
        }

        ///<summary>Load local policies</summary>
        private void LoadLocalPolicies()
        {
            // The policies come from ComponentCreator.dl and not from ServiceCreator. LoadPolicies
            // fills the collection before it is enumerated.
            IPolicyCollection policies = MinoLix.SecureMe.ComponentCreator.dl.Policies;

            policies.LoadPolicies();

            foreach (IPolicy _policy in policies)
            {

                // Image index 2 refers to the third image in smallImageList. Add returns the new
                // item so its tooltip, subitem and Tag can be set.
                ListViewItem _policyItem = lvPolicies.Items.Add(_policy.Description, 2);

                _policyItem.ToolTipText = _policy.LongDescription;
                _policyItem.SubItems.Add(_policy.ToString());

                // Keeping the policy object itself, not a key, lets lvPolicies_DoubleClick edit it
                // directly.
                _policyItem.Tag = _policy;
            }
        }

        #endregion

        #region     Audit Trail

        ///<summary>Perform a search in the collection</summary>
		private void btnSearch_Click(object sender, System.EventArgs e) {
            this.LoadLog();
        }
        
        ///<summary>Deletes all entries in the log</summary>
		private void btnPurge_Click(object sender, System.EventArgs e) {
            
            try {
                // Button2 makes "No" the default for this irreversible clear.
                if (MessageBox.Show(LocalizedStrings.LocalizedText06, LocalizedStrings.LocalizedText18, MessageBoxButtons.YesNo, MessageBoxIcon.Question, MessageBoxDefaultButton.Button2) == DialogResult.Yes) {
                    ILogService logService = ServiceCreator.GetLogService();
                    
                    logService.ClearLog();
                    // The grid is reloaded with the current search criteria after the log is
                    // cleared.
                    this.LoadLog();
                }
            }
            catch (System.Exception ex) {
                MessageBox.Show(ex.Message, LocalizedStrings.LocalizedText14, MessageBoxButtons.OK, MessageBoxIcon.Hand);
            }
        }
        
        ///<summary>Lists the log entries matching the search criteria</summary>
        private void LoadLog()
        {
            try
            {
                ILogService logService = ServiceCreator.GetLogService();

                // Text searches run only when txtSearch is non-empty. If the chosen mode is by
                // user or by description and the box is empty, no branch matches and the grid
                // keeps its previous data source.
                if (rdbByUser.Checked && txtSearch.Text.Length != 0)
                {

                    // Assigning a new collection to the grid replaces logEntryBindingSource, which
                    // the designer set as the grid's source. The grid keeps its designer columns
                    // because AutoGenerateColumns is off.
                    ILogEntryCollection logs = logService.GetLogByUser(txtSearch.Text);

                    dgrdLog.DataSource = logs;

                }
                else if (rdbByDate.Checked)
                {
                    // The time of day is dropped from both pickers so the range starts at midnight
                    // of the from-day.
                    System.DateTime sdtFrom = new System.DateTime(dtpFrom.Value.Year, dtpFrom.Value.Month, dtpFrom.Value.Day);
                    System.DateTime sdtTo = new System.DateTime(dtpTo.Value.Year, dtpTo.Value.Month, dtpTo.Value.Day);

                    // The to-date is moved to 23:59:59 of its day. If both pickers show the same
                    // day, the range runs from 00:00:00 to 23:59:59 of that day.
                    sdtTo = sdtTo.AddHours(23);
                    sdtTo = sdtTo.AddMinutes(59);
                    sdtTo = sdtTo.AddSeconds(59);

                    ILogEntryCollection logs = logService.GetLogByDate(sdtFrom, sdtTo);

                    dgrdLog.DataSource = logs;
                }
                else if (rdbByDescription.Checked && txtSearch.Text.Length != 0)
                {
                    ILogEntryCollection logs = logService.GetLogByDescription(txtSearch.Text);

                    dgrdLog.DataSource = logs;
                }

            }
            catch (Exception ex)
            {
                MessageBox.Show(ex.Message, LocalizedStrings.LocalizedText14, MessageBoxButtons.OK, MessageBoxIcon.Hand);
            }
        }        

        #endregion

        /// <summary>
        /// textSearchPanel and dateSearchPanel have the same location and size, so bringing one to
        /// the front is what shows it.
        /// </summary>
        private void rdbByDescription_CheckedChanged(System.Object sender, System.EventArgs e) {
            if (rdbByDescription.Checked) {
                textSearchPanel.BringToFront();
            }
        }
        
        private void rdbByUser_CheckedChanged(System.Object sender, System.EventArgs e) {
            if (rdbByUser.Checked) {
                textSearchPanel.BringToFront();
            }
        }
        
        /// <summary>
        /// Date mode shows the two date pickers in place of the text box, and LoadLog then ignores
        /// txtSearch.
        /// </summary>
        private void rdbByDate_CheckedChanged(System.Object sender, System.EventArgs e) {
            if (rdbByDate.Checked) {
                dateSearchPanel.BringToFront();
            }
        }

        #region     Loading

        ///<summary>Load users, roles and policies</summary>
		private void ManagementPanel_Load(object sender, System.EventArgs e) {
            // DesignMode is true when the panel is hosted in the designer. The guard keeps the
            // service and data calls from running there.
            if (!this.DesignMode) {
                // The audit log is not loaded here; it stays empty until the user runs a search.
                this.LoadUsers();
                this.LoadRoles();
                this.LoadLocalPolicies();
            }
        }
        
        #endregion

        #region     Log

        private void dgrdLog_CellFormatting(object sender, System.Windows.Forms.DataGridViewCellFormattingEventArgs e) {
            // Column index 2 is timeColumn, the third column added to dgrdLog in
            // InitializeComponent.
            if (e.ColumnIndex == 2) {
                e.CellStyle.Format = TextHelpers.DecodeBase64Unicode("dAA=");
            }

            // Column index 0 is typeColumn. Its value is cast to LogType, and Warning and Error
            // rows get a coloured cell background while other types keep the default.
            if ((e.ColumnIndex == 0) && ((LogType)e.Value) == LogType.Warning) {
                e.CellStyle.BackColor = System.Drawing.Color.LightYellow;
            }
            else if ((e.ColumnIndex == 0) && ((LogType)e.Value) == LogType.Error) {
                e.CellStyle.BackColor = System.Drawing.Color.Red;
            }
        }
         #endregion
    }
}
