/*
 * Runs an eight-tab wizard that gathers a database connection, authorization and custom-field
 * definitions, hashing and encryption keys and a target language, and then writes a generated
 * proxy class file. The Next handler moves one tab forward and does the work tied to the tab it
 * has just shown: reloading saved values, testing the connection, copying the grids into lists,
 * building a live component, and finally filling a template. Each forward step copies the form
 * into one shared settings object, which can also be saved to or loaded from XML. The DataTables
 * behind the grids and the two lists hold the same items but are synced only at fixed steps.
 */
using System;
using System.Drawing;
using System.Collections;
using System.ComponentModel;
using System.Windows.Forms;
using System.IO;
using System.Data.SqlClient;
using System.Data.OleDb;
using System.Data;
using System.Threading;
using System.Globalization;

using MinoLix.SecureMe.WizardLib;
using MinoLix.SecureMe.WizardLib.DatabaseUtilities;
using Infragistics.Win.UltraWinGrid;
using FieldType = MinoLix.SecureMe.Entities.FieldType;


namespace MinoLix.SecureMe.Wizard
{
   // The component's global namespace Authorization would hide the WizardLib class imported above.
   using Authorization = MinoLix.SecureMe.WizardLib.Authorization;
	/// <summary>
	/// All wizard state lives in the fields below. Steps pass nothing to each other except through
	/// these fields and the settings object.
	/// </summary>
	public class frmWizard : System.Windows.Forms.Form
	{
      /// <summary>
      /// Shared settings object. Every forward step and the XML save fill it from the form, and
      /// LoadDefaultValues reads it back into the controls. LoadProxyClass swaps in the
      /// deserialized instance.
      /// </summary>
      private MinoLix.SecureMe.WizardLib.SecureMeSettings secureMeData = new MinoLix.SecureMe.WizardLib.SecureMeSettings();
      private enum language
      {
         english,spanish
      }

      /// <summary>
      /// ADO connection returned by the OLE DB data link dialog. It is kept after the first prompt,
      /// so a later click edits this object instead of starting over.
      /// </summary>
      private ADODB.Connection Conn;
      /// <summary>
      /// Categories already offered in the Category drop-down, with the text as both key and value.
      /// It mirrors the grid's "Categories" value list so that each text is added there only once.
      /// </summary>
      private System.Collections.SortedList comboCategory = new System.Collections.SortedList();
      /// <summary>
      /// Authorizations used for the live component and for the generated code. LoadDefaultValues
      /// seeds this list from the settings, and it is rebuilt from gridAuthorization when tab 4 is
      /// entered.
      /// </summary>
      private System.Collections.Generic.List<Authorization> authorization = new System.Collections.Generic.List<Authorization>();
      /// <summary>
      /// Custom fields, kept and rebuilt at the same points as the authorization list, from
      /// gridCustomField.
      /// </summary>
      private System.Collections.Generic.List<CustomField> customField = new System.Collections.Generic.List<CustomField>();
      /// <summary>
      /// True once the connection test has passed for the current connection string and rebuild
      /// choice. While it holds, entering tab 2 skips the test; editing the string or toggling
      /// rebuild sets it back to false.
      /// </summary>
      private bool continueWizard = false;

      /// <summary>
      /// Last path picked in the proxy save dialog. Later steps read the copy in txtSaveAs, not
      /// this field.
      /// </summary>
      private string foldername = string.Empty;
      /// <summary>
      /// The file GenerateProxyFile last wrote, the only file that cancelling deletes.
      /// </summary>
      private string generatedProxyFile;
      /// <summary>
      /// Helper that runs the table and stored-procedure scripts over an open SQL connection.
      /// </summary>
      private SqlUtilities sqlSources = new SqlUtilities();
      /// <summary>
      /// Helper that creates the tables through an OLE DB connection when the provider is Jet.
      /// </summary>
      private OleDBUtilities oleSources = new OleDBUtilities();

      /// <summary>
      /// Live component built by InitializeProxy when tab 5 is entered. The security console and
      /// test login buttons use it, and they are enabled only after it was set up without an
      /// exception.
      /// </summary>
      private ISecureMe Component;

      /// <summary>
      /// The UI culture must be set before InitializeComponent, because the resource manager there
      /// applies texts and layout for the thread's current UI culture. The same name goes into
      /// GlobalLanguage and later into the generated code. A name CultureInfo does not know throws
      /// before the form is built.
      /// </summary>
      public frmWizard(string culture)
		{
			
         CultureInfo c = new CultureInfo(culture);
         System.Threading.Thread.CurrentThread.CurrentUICulture = c;
         InitializeComponent();
         
         //Set language
         secureMeData.GlobalLanguage = culture;
      }

      #region Files
      /// <summary>
      /// Loads saved wizard values from XML. Any exception becomes a plain message, and the wait
      /// cursor is reset on both paths.
      /// </summary>
      private void btnLoadWizardFiles_Click(object sender, System.EventArgs e)
      {
         this.Cursor = Cursors.WaitCursor;
         try
         {
            LoadProxyClass();
         }
         catch (Exception err)
         {
            MessageBox.Show(err.Message);
         }
         this.Cursor = Cursors.Default;
      }

      /// <summary>
      /// Saves the current wizard values to XML, with the same cursor and message handling as
      /// loading.
      /// </summary>
      private void btnSaveWizardValues_Click(object sender, System.EventArgs e)
      {
         this.Cursor = Cursors.WaitCursor;
         try
         {
            SaveProxyClass();
         }
         catch(Exception err)
         {
            MessageBox.Show(err.Message);
         }
         this.Cursor = Cursors.Default;
      }
      #endregion
      
      #region Authorization and custom Fields
      /// <summary>
      /// Adds a blank custom-field row. Its Key comes from the column's auto-increment, seeded at
      /// 1000. A failure is ignored, and the cursor still goes back to default.
      /// </summary>
      private void btnAddCustomField_Click(object sender, System.EventArgs e)
      {
         this.Cursor = Cursors.WaitCursor;

         try
         {
            System.Data.DataRow row = tblCustomField.NewRow();
            row["caption"]="";
            row["FieldType"]="";
            tblCustomField.Rows.Add(row);
         }
         catch
         {
         }

         this.Cursor = Cursors.Default;
      }

      /// <summary>
      /// Adds a blank authorization row in the same way; the Key column fills itself from its
      /// auto-increment.
      /// </summary>
      private void btnAddAuthorization_Click(object sender, System.EventArgs e)
      {
         this.Cursor = Cursors.WaitCursor;

         try
         {
            System.Data.DataRow row = tblAuthorization.NewRow();
            row["Name"]="";
            row["Description"]="";
            row["Category"]="";
            tblAuthorization.Rows.Add(row);
         }
         catch
         {

         }

         this.Cursor = Cursors.Default;
      }

      #endregion

      #region Wizard buttons
      /// <summary>
      /// Gridlayout must run before any row is filled, because DefaultAuthorization adds to the
      /// "Categories" value list that Gridlayout creates. Back starts disabled because the wizard
      /// opens on tab 0.
      /// </summary>
      private void frmWizard_Load(object sender, System.EventArgs e)
      {
         btnBack.Enabled = false;
         Gridlayout();
      }

      private void btnBrowseSaveAs_Click(object sender, System.EventArgs e)
      {
         this.Cursor = Cursors.WaitCursor;

         try
         {
            // The suggested file name and filter follow the chosen language. The path changes only
            // when the dialog returns OK.
            if (radCSharp.Checked)
            {
               ProxyClassDialog.FileName = "SecureMeProxy.cs";
               ProxyClassDialog.Filter = "C# files|*.cs";
            }
            else
            {
               ProxyClassDialog.FileName = "SecureMeProxy.vb";
               ProxyClassDialog.Filter = "VB.Net  files|*.vb";
            }
            if (ProxyClassDialog.ShowDialog() == DialogResult.OK)
            {
               foldername = ProxyClassDialog.FileName;
               txtSaveAs.Text = foldername;
            }
         }
         catch (Exception err)
         {
            MessageBox.Show(err.Message);
         }

         this.Cursor = Cursors.Default;
      }

      /// <summary>
      /// On the proxy tab, Next depends only on a non-empty path. The box is read-only, so only the
      /// dialog, a language switch or reloaded settings change it.
      /// </summary>
      private void txtSaveAs_TextChanged(object sender, System.EventArgs e)
      {
         btnNext.Enabled = CheckProxyTextbox();
      }

      /// <summary>
      /// Next handler. It advances one tab, then acts on the index of the tab now shown, following
      /// the tab order set in InitializeComponent: 1 data source, 2 authorizations, 3 custom
      /// fields, 4 encryption, 5 account, 6 proxy options, 7 finish. Entering tab 3 does no work.
      /// On the last tab the index would not change, but Next is hidden there.
      /// </summary>
      private void button2_Click(object sender, System.EventArgs e)
      {
         if (WizardControl.SelectedTab.Index < WizardControl.Tabs.Count - 1)
         {
            WizardControl.SelectedTab = WizardControl.Tabs[WizardControl.SelectedTab.Index + 1];
            btnBack.Enabled = true;
         }

         switch (WizardControl.SelectedTab.Index)
         {
            case 1:// Seleccionar data source
               // Refills the controls from the settings. Every forward step saves first, so
               // returning to tab 1 shows what was last saved or loaded from a file.
               LoadDefaultValues();
               // Mirrors txtConnectionString_TextChanged. This is needed because setting an
               // unchanged string raises no TextChanged event.
               if (txtConnectionString.TextLength > 0)
               {
                  btnNext.Enabled = true;
                  btnTestConnection.Enabled = true;
               }
               else
               {
                  btnNext.Enabled = false;
                  btnTestConnection.Enabled = false;
               }
               SaveSecureMeData();
               break;
            case 2:// table , users and stroed Procedures
               // A failed test selects tab 1 again inside TestConnection, so the save that follows
               // stores the values from there.
               if (!continueWizard)
               {
                  TestConnection();
               }
               SaveSecureMeData();
               break;
            case 4:// Add authorization and custom fields
               // Both lists are rebuilt from the grids only here, on entering the encryption tab.
               // Grid edits made later reach the lists only on the next pass through this step.
               AddAuthorization();
               AddCustomField();
               // Next stays off until the pass phrase, vector and salt satisfy
               // CheckEncryptionText.
               btnNext.Enabled = CheckEncryptionText();
               SaveSecureMeData();
               break;
            case 5:
               // Builds the live component from the lists filled at case 4 and from the current
               // controls.
               InitializeProxy();
               SaveSecureMeData();
               break;
            case 6:
               btnNext.Enabled = CheckProxyTextbox();
               SaveSecureMeData();
               break;
            case 7:
               SaveSecureMeData();
               // The settings are saved before generation because the code writers read
               // connection, language, hash and keys from secureMeData, not from the controls. The
               // marker prefix matches the comment syntax of the template chosen.
               if (radCSharp.Checked)
               {
                  GenerateProxyFile(WizardFiles.csProxyClass, txtSaveAs.Text, "tempProxyFile.cs", "//<toDo>");
               }
               else
               {
                  GenerateProxyFile(WizardFiles.vbProxyClass , txtSaveAs.Text, "tempProxyFile.vb", "'<toDo>");
               }
               // Finish replaces Next only on the last tab; Back reverses this swap.
               btnFinish.Visible = true;
               btnFinish.Enabled = true;
               btnNext.Visible = false;
               break;
         }
      }

      /// <summary>
      /// Back handler. Going back always shows and enables Next and hides Finish, whatever check
      /// the earlier tab applied. Back itself turns off only when tab 0 is reached.
      /// </summary>
      private void button1_Click(object sender, System.EventArgs e)
      {
         if (WizardControl.SelectedTab.Index > 0)
         {
            WizardControl.SelectedTab = WizardControl.Tabs[WizardControl.SelectedTab.Index - 1];
            btnFinish.Visible = false;
            btnFinish.Enabled = false;
            btnNext.Visible = true;
            btnNext.Enabled = true;
         }
         if (WizardControl.SelectedTab.Index == 0)
         {
            btnBack.Enabled = false;
         }
      }

      private void button3_Click(object sender, System.EventArgs e)
      {
         CancelWizard();
      }
      
      /// <summary>
      /// Overwrites the generated file with the code box text, so edits made in the box on the last
      /// tab are what ends up on disk. The folder then opens in the shell, and the form closes even
      /// if writing showed an error. If the file recorded in ProxyClassFile is gone, the form stays
      /// open and shows an error.
      /// </summary>
      private void btnFinish_Click(object sender, System.EventArgs e)
      {
         if (File.Exists(secureMeData.ProxyClassFile))
         {
            try
            {
               System.IO.FileInfo inFile = new System.IO.FileInfo(secureMeData.ProxyClassFile);
               StreamWriter sw = new StreamWriter(File.Create(secureMeData.ProxyClassFile));
               sw.Write(txtProxyCode.Text);
               sw.Close();
               System.Diagnostics.Process.Start(inFile.DirectoryName);
            }
            catch (Exception err)
            {
               MessageBox.Show(err.Message);
            }

            this.Close();
         }
         else
         {
            MessageBox.Show(WizardFiles.errFile, "Error", MessageBoxButtons.OK, MessageBoxIcon.Error);
         }
      }
      #endregion

      #region     Grid

      /// <summary>
      /// Each edit that leaves edit mode in the authorization grid may add a new category to the
      /// drop-down.
      /// </summary>
      private void gridAuthorization_BeforeExitEditMode(object sender, Infragistics.Win.UltraWinGrid.BeforeExitEditModeEventArgs e)
      {
         FillCategories();
      }

      /// <summary>
      /// After the user confirms, this picks the last list entry whose Key equals cell 0 of the
      /// active row and removes it from the list. It then deletes the grid row without the grid's
      /// own prompt.
      /// </summary>
      private void btnDeleteAccess_Click(object sender, System.EventArgs e)
      {
         if (gridAuthorization.ActiveRow != null)
         {
            Authorization deleteAccess = new Authorization();
            if (MessageBox.Show(WizardFiles.msgDeleteRow, WizardFiles.titleDeleteRow, MessageBoxButtons.YesNo, MessageBoxIcon.Question) == DialogResult.Yes)
            {
               foreach (Authorization oAuthorization in authorization)
               {
                  if (oAuthorization.Key == (int)gridAuthorization.ActiveRow.Cells[0].Value)
                  {
                     deleteAccess = oAuthorization;
                  }
               }
               authorization.Remove(deleteAccess);
               gridAuthorization.ActiveRow.Delete(false);
            }
         }
      }

      /// <summary>
      /// Empties both the table and the list. DefaultAuthorization then finds both empty and adds
      /// one blank row. comboCategory and the drop-down keep their old entries.
      /// </summary>
      private void btnClearGrid_Click(object sender, System.EventArgs e)
      {
         if (MessageBox.Show(WizardFiles.msgClearGrid, WizardFiles.titleClearGrid, MessageBoxButtons.YesNo, MessageBoxIcon.Question) == DialogResult.Yes)
         {
            tblAuthorization.Clear();
            clearAuthorization();
            DefaultAuthorization();
         }
      }

      /// <summary>
      /// Same rule for custom fields. The list is searched only when it has entries, and the grid
      /// row is deleted either way.
      /// </summary>
      private void btnDeleteCustomField_Click(object sender, System.EventArgs e)
      {
         if (gridCustomField.ActiveRow != null && MessageBox.Show(WizardFiles.msgDeleteRow, WizardFiles.titleDeleteRow, MessageBoxButtons.YesNo, MessageBoxIcon.Question) == DialogResult.Yes)
         {
            CustomField deleteCustomField = new CustomField();

            if (customField.Count > 0)
            {
               foreach (CustomField mCustom in customField)
               {
                  if (mCustom.Key == (int)gridCustomField.ActiveRow.Cells[0].Value)
                  {
                     deleteCustomField = mCustom;
                  }
               }
               customField.Remove(deleteCustomField);
            }
            gridCustomField.ActiveRow.Delete(false);
         }
      }

      /// <summary>
      /// Empties the custom-field table and list, then DefaultCustomField adds one blank row.
      /// </summary>
      private void btnClearCustomField_Click(object sender, System.EventArgs e)
      {
         if (MessageBox.Show(WizardFiles.msgClearGrid, WizardFiles.titleClearGrid, MessageBoxButtons.YesNo, MessageBoxIcon.Question) == DialogResult.Yes)
         {
            tblCustomField.Clear();
            if (customField.Count > 0)
            {
               customField.Clear();
            }
            DefaultCustomField();
         }
      }

      #endregion
      #region   DataGrid

      /// <summary>
      /// Fills the connection string box from a dialog that matches the chosen client type. The
      /// second data link object is created but not used here.
      /// </summary>
      private void btnBuildConnectionString_Click(object sender, System.EventArgs e)
      {
         MSDASC.DataLinksClass linkDialog = new MSDASC.DataLinksClass();
         MSDASC.DataLinksClass testConnection = new MSDASC.DataLinksClass();
         Object linkObject;

         if (radOleDB.Checked)
         {
            // The window handle parents the data link dialog to this form.
            linkDialog.hWnd = this.Handle.ToInt32();
            // An existing connection is edited in place, which keeps the earlier choices. Without
            // one, a new prompt creates it.
            if (Conn != null)
            {
               linkObject = Conn;
               linkDialog.PromptEdit(ref linkObject);
            }
            else
            {
               Conn = (ADODB.Connection)linkDialog.PromptNew();
            }
            // If no connection object results, the box is emptied. That turns off Next and the
            // test button through TextChanged.
            if (Conn != null)
            {
               txtConnectionString.Text = Conn.ConnectionString;
            }
            else
            {
               txtConnectionString.Text = string.Empty;
            }
         }

         // The SQL dialog's string replaces the box, and cancelling empties it.
         if (radSQL.Checked)
         {
            frmSqlConnectionStringDialog ConnectionDialog;

            ConnectionDialog = new frmSqlConnectionStringDialog();
               if (ConnectionDialog.ShowDialog() == DialogResult.OK)
               {
                  txtConnectionString.Text = ConnectionDialog.ConnectionString;
               }
               else
               {
                  txtConnectionString.Text = string.Empty;
               }
         }
      }

      private void btnTestConnection_Click(object sender, System.EventArgs e)
      {
         TestConnection();
      }

      /// <summary>
      /// Any edit invalidates the last test, so entering tab 2 runs it again.
      /// </summary>
      private void txtConnectionString_TextChanged(object sender, System.EventArgs e)
      {
         if (txtConnectionString.TextLength > 0)
         {
            btnNext.Enabled = true;
            btnTestConnection.Enabled = true;
         }
         else
         {
            btnNext.Enabled = false;
            btnTestConnection.Enabled = false;
         }
         continueWizard = false;
      }

      #endregion
      #region Encryption
      /// <summary>
      /// Clicking selects the whole pass phrase so that typing replaces it.
      /// </summary>
      private void textBox4_Click(object sender, System.EventArgs e)
      {
         txtPassPhrase.SelectAll();
      }

      private void txtInitialVector_Click(object sender, System.EventArgs e)
      {
         txtInitialVector.SelectAll();
      }

      /// <summary>
      /// All three key inputs rerun the same check, so Next follows the current lengths.
      /// </summary>
      private void txtPassPhrase_TextChanged(object sender, System.EventArgs e)
      {
         btnNext.Enabled = CheckEncryptionText();
      }

      private void txtSaltValue_TextChanged(object sender, System.EventArgs e)
      {
         btnNext.Enabled = CheckEncryptionText();
      }

      private void txtInitialVector_TextChanged(object sender, System.EventArgs e)
      {
         btnNext.Enabled = CheckEncryptionText();
      }
      #endregion
      #region Account or Catalog
      /// <summary>
      /// Needs Component from tab 5. The button is enabled only after InitializeProxy succeeded.
      /// </summary>
      private void btnSecurityConsole_Click(object sender, System.EventArgs e)
      {
         Component.ShowSecurityConsole();
      }

      /// <summary>
      /// Opens the test login dialog on the live component built at tab 5.
      /// </summary>
      private void btnTestLogonScreen_Click(object sender, System.EventArgs e)
      {
         frmTestLogin testLogin = new frmTestLogin(Component);
         testLogin.ShowDialog();
      }
      #endregion

      #region Utilities

      /// <summary>
      /// Copies the settings into the controls and seeds the lists from the stored arrays, where a
      /// null array gives an empty list. The lists are new List objects, so list edits leave the
      /// arrays alone until SaveSecureMeData replaces them. The grids are filled only while their
      /// tables are empty, so existing rows win over the settings unless LoadProxyClass cleared
      /// them.
      /// </summary>
      private void LoadDefaultValues()
      {
         DBClientType dbsource = secureMeData.DBClient;
         // Any client other than SqlClient selects OLE DB. The same two-way mapping is applied in
         // reverse by SaveSecureMeData.
         if (dbsource == DBClientType.SqlClient)
         {
            this.radSQL.Checked = true;
         }
         else
         {
            this.radOleDB.Checked = true;
         }

         // A different string raises TextChanged, which resets continueWizard so that the new
         // string gets tested.
         txtConnectionString.Text = secureMeData.ConnectionString;

         chkRebuildTables.Checked = secureMeData.RebuildTables;

         if (secureMeData.authorizationCollection == null)
         {
            authorization = new System.Collections.Generic.List<Authorization>();
         }
         else
         {
            authorization = new System.Collections.Generic.List<Authorization>(secureMeData.authorizationCollection);
         }
         
         DefaultAuthorization();

         if (secureMeData.customFieldCollection == null)
         {
            customField = new System.Collections.Generic.List<CustomField>();
         }
         else
         {
            customField = new System.Collections.Generic.List<CustomField>(secureMeData.customFieldCollection);
         }
         DefaultCustomField();
         
         HashAlgorithmType hashType = secureMeData.HashAlgorithm;
         // Any hash other than MD5 selects SHA1.
         if (hashType == HashAlgorithmType.MD5)
         {
            this.radMD5.Checked = true;
         }
         else
         {
            this.radSHA1.Checked = true;
         }
         this.txtPassPhrase.Text = secureMeData.PassPhrase;
         this.txtLicenseKey.Text = secureMeData.LicenseKey;
         this.txtSaltValue.Text = secureMeData.SaltValue;
         this.txtInitialVector.Text = secureMeData.InitialVector;

         ProjectLanguageType useProjectLanguage = secureMeData.ProjectLanguage;
         // Any project language other than CSharp selects VB.NET. A changed selection also fires
         // the extension swap on txtSaveAs.
         if (useProjectLanguage == ProjectLanguageType.CSharp)
         {
            this.radCSharp.Checked = true;
         }
         else
         {
            this.radVB_Net.Checked = true;
         }
         this.txtSaveAs.Text = secureMeData.ProjectPath;

      }

      private bool CheckProxyTextbox()
      {
         if (txtSaveAs.TextLength > 0)
         {
            return true;
         }
         return false;
      }

      /// <summary>
      /// Asks before closing; No leaves the wizard where it was.
      /// </summary>
      private void CancelWizard()
      {
         if (MessageBox.Show(WizardFiles.msgCancelWizard, WizardFiles.titleCancelWizard, MessageBoxButtons.YesNo, MessageBoxIcon.Question) == DialogResult.Yes)
         {
            if (File.Exists(generatedProxyFile))
            {
               // Only a proxy generated on the last tab is deleted. A file that was merely chosen
               // as the target stays.
               File.Delete(generatedProxyFile);
            }
            this.Close();
         }
      }

      /// <summary>
      /// Creates both drop-down value lists and binds them to their columns. Each field type item
      /// stores the enum value as data and its name as display text. AddCustomField later reads the
      /// cell's display text, so these names must match its switch cases.
      /// </summary>
      private void Gridlayout()
		{
            //Agregamos el "value List" para las categorías.
		   gridAuthorization.DisplayLayout.ValueLists.Add("Categories");
         gridCustomField.DisplayLayout.ValueLists.Add("FieldType");

         //Asociamos la columna "Categoria" con el Value List.
         gridAuthorization.DisplayLayout.Bands[0].Columns["Category"].ValueList= gridAuthorization.DisplayLayout.ValueLists["Categories"];
         gridCustomField.DisplayLayout.Bands[0].Columns["FieldType"].ValueList = gridCustomField.DisplayLayout.ValueLists["FieldType"];
 
         //Agregamos las opciones al Value list.
         gridCustomField.DisplayLayout.ValueLists["FieldType"].ValueListItems.Add(FieldType.Bool, FieldType.Bool.ToString());
         gridCustomField.DisplayLayout.ValueLists["FieldType"].ValueListItems.Add(FieldType.Date, FieldType.Date.ToString());
         gridCustomField.DisplayLayout.ValueLists["FieldType"].ValueListItems.Add(FieldType.Money, FieldType.Money.ToString());
         gridCustomField.DisplayLayout.ValueLists["FieldType"].ValueListItems.Add(FieldType.Number, FieldType.Number.ToString());
         gridCustomField.DisplayLayout.ValueLists["FieldType"].ValueListItems.Add(FieldType.Text, FieldType.Text.ToString());
      }
      /// <summary>
      /// Refuses an item whose Key or AuthorizationName matches one already listed and returns
      /// false; otherwise it appends the item and returns true. Example: with {1000, "Read"}
      /// listed, both {1001, "Read"} and {1000, "Write"} are refused.
      /// </summary>
      public bool AddAuthorization(Authorization authorizationItem)
      {
         foreach (Authorization itemAuthorization in authorization)
         {
            if (itemAuthorization.Key == authorizationItem.Key || itemAuthorization.AuthorizationName == authorizationItem.AuthorizationName)
            {
               return false;
            }
         }
         authorization.Add(authorizationItem);
         return true;
      }
      /// <summary>
      /// Empties the authorization list; used before the list is rebuilt from the grid and when the
      /// grid is cleared.
      /// </summary>
      public void clearAuthorization()
      {
         if (authorization.Count > 0)
         {
            authorization.Clear();
         }
      }

      /// <summary>
      /// Only the Category column counts. Its current text goes once into comboCategory and once
      /// into the value list. The ContainsValue check keeps SortedList.Add from meeting a key it
      /// already holds, since key and value are the same text.
      /// </summary>
      private void FillCategories()
      {
         if (gridAuthorization.ActiveCell.Column.Key == "Category")
         {
            if (comboCategory.ContainsValue(gridAuthorization.ActiveCell.Text))
            {
               return;
            }
            comboCategory.Add(gridAuthorization.ActiveCell.Text, gridAuthorization.ActiveCell.Text);
            gridAuthorization.DisplayLayout.ValueLists["Categories"].ValueListItems.Add(gridAuthorization.ActiveCell.Text, gridAuthorization.ActiveCell.Text);
         }
      }

      /// <summary>
      /// Fills the table only while it is empty. With a non-empty list, each item becomes a row
      /// carrying its stored Key. Otherwise one blank row is added, whose key comes from the
      /// auto-increment. Each new category of a listed item is also offered in the drop-down, so
      /// stored categories can be chosen again.
      /// </summary>
      private void DefaultAuthorization()
      {
         if (tblAuthorization.Rows.Count == 0)
         {
            if (authorization.Count > 0)
            {
               System.Data.DataRow row;
               foreach (Authorization itemAuthorization in authorization)
               {
                  row = tblAuthorization.NewRow();
                  row["Key"] = itemAuthorization.Key;
                  row["Name"] = itemAuthorization.AuthorizationName;
                  row["Description"] = itemAuthorization.Description;
                  row["Category"] = itemAuthorization.Category;
                  tblAuthorization.Rows.Add(row);
                  if (!comboCategory.ContainsValue(itemAuthorization.Category))
                  {
                     comboCategory.Add(itemAuthorization.Category, itemAuthorization.Category);
                     gridAuthorization.DisplayLayout.ValueLists["Categories"].ValueListItems.Add(itemAuthorization.Category, itemAuthorization.Category);
                  }
               }
            }
            else
            {
               System.Data.DataRow row = tblAuthorization.NewRow();
               row["Name"] = string.Empty;
               row["Description"] = string.Empty;
               row["Category"] = string.Empty;
               tblAuthorization.Rows.Add(row);
            }
         }
      }
      /// <summary>
      /// Rebuilds the list from the grid rows in display order. Cells 0 to 3 are Key, Name,
      /// Description and Category, as the band lays them out. Convert.ToString turns a DBNull cell
      /// into an empty string. With no rows, the list is left as it was.
      /// </summary>
      private void AddAuthorization()
      {
         if (gridAuthorization.Rows.Count > 0)
         {
            clearAuthorization();

            System.Collections.IEnumerator gridEnumer = gridAuthorization.Rows.GetEnumerator();
            while (gridEnumer.MoveNext())
            {
               UltraGridRow gridRow = (UltraGridRow)gridEnumer.Current;
               Authorization singleAuthorization = new Authorization((int)gridRow.Cells[0].Value, Convert.ToString(gridRow.Cells[1].Value), Convert.ToString(gridRow.Cells[2].Value), Convert.ToString(gridRow.Cells[3].Value));
               // A false result is ignored. A later row with the same key or name is left out of
               // the list without notice, and so is a row without a name, which would give the
               // generated AuthorizationList a member without a name.
               if (singleAuthorization.AuthorizationName.Length > 0)
                  AddAuthorization(singleAuthorization);
            }
         }
      }
      /// <summary>
      /// Same pass over the custom-field grid. Any cell text other than the five type names,
      /// including the empty type of a new row, gives Text. Rows go through
      /// AddCustomField(CustomField), so a repeated key or caption is dropped; of two rows with
      /// empty captions, only the first stays.
      /// </summary>
      private void AddCustomField()
      {
         if (gridCustomField.Rows.Count > 0)
         {
            ClearCustomField();
            System.Collections.IEnumerator gridEnumer = gridCustomField.Rows.GetEnumerator();
            while (gridEnumer.MoveNext())
            {
               UltraGridRow gridRow = (UltraGridRow)gridEnumer.Current;

               FieldType customFieldtype = FieldType.Text;
               switch (gridRow.Cells[2].Text)
               {
                  case "Bool":
                     customFieldtype = FieldType.Bool;
                     break;
                  case "Date":
                     customFieldtype = FieldType.Date;
                     break;
                  case "Money":
                     customFieldtype = FieldType.Money;
                     break;
                  case "Number":
                     customFieldtype = FieldType.Number;
                     break;
                  case "Text":
                     customFieldtype = FieldType.Text;
                     break;
               }
               CustomField singleCustomField = new CustomField((int)gridRow.Cells[0].Value, gridRow.Cells[1].Text, customFieldtype);
               AddCustomField(singleCustomField);
            }
         }
      }
      /// <summary>
      /// Mirrors DefaultAuthorization for custom fields. The type is written as its enum name so
      /// that the drop-down shows it.
      /// </summary>
      private void DefaultCustomField()
      {
         if (tblCustomField.Rows.Count == 0)
         {
            if (customField.Count > 0)
            {
               System.Data.DataRow row;
               foreach (CustomField itemCustomField in customField)
               {
                  row = tblCustomField.NewRow();
                  row["key"] = itemCustomField.Key;
                  row["caption"] = itemCustomField.Caption;
                  row["FieldType"] = itemCustomField.CustomFieldType.ToString();
                  tblCustomField.Rows.Add(row);

               }
            }
            else
            {
               System.Data.DataRow row = tblCustomField.NewRow();
               row["caption"] = string.Empty;
               row["FieldType"] = string.Empty;
               tblCustomField.Rows.Add(row);
            }
         }
      }
      /// <summary>
      /// Refuses an item whose Key or Caption matches one already listed and returns false;
      /// otherwise it appends the item and returns true.
      /// </summary>
      public bool AddCustomField(CustomField customfieldItem)
      {
         foreach (CustomField itemCustomField in customField)
         {
            if (itemCustomField.Key == customfieldItem.Key || itemCustomField.Caption == customfieldItem.Caption)
            {
               return false;
            }
         }
         customField.Add(customfieldItem);
         return true;
      }
      /// <summary>
      /// Empties the custom-field list before it is rebuilt from the grid.
      /// </summary>
      public void ClearCustomField()
      {
         if (customField.Count > 0)
         {
            customField.Clear();
         }
      }

      /// <summary>
      /// Stores the test result in continueWizard. On failure it selects tab 1 again, which undoes
      /// the step Next just made. The wait cursor covers the test and any script it runs.
      /// </summary>
      private void TestConnection()
      {
         this.Cursor = Cursors.WaitCursor;
         if (radSQL.Checked)
         {
            continueWizard = RunSqlTestButton(txtConnectionString.Text);
         }
         else if (radOleDB.Checked)
         {
            continueWizard = RunOleDbTestButton(txtConnectionString.Text);
         }

         if (!continueWizard)
         {
            WizardControl.SelectedTab = WizardControl.Tabs[1];
         }
         this.Cursor = Cursors.Default;
      }
      /// <summary>
      /// Opens the connection, and if that throws, shows the connection error and returns false.
      /// With rebuild checked, it runs the table script and then the stored-procedure script on the
      /// open connection and returns true. With rebuild unchecked, no script runs: the user's Yes
      /// or No to the rebuild question becomes the result.
      /// </summary>
      private bool RunSqlTestButton(string ConnString)
      {
          SqlConnection testConn;

         try
         {
            
            testConn = new System.Data.SqlClient.SqlConnection(ConnString);
            testConn.Open(); 
         }
         catch 
         {
            MessageBox.Show(WizardFiles.errConnection, WizardFiles.titleConection, MessageBoxButtons.OK, MessageBoxIcon.Error);
            return false;
         }

         if (chkRebuildTables.Checked)
         {
            sqlSources.RunSqlScript(testConn, WizardFiles.ScriptCreateTables);
         }
         else
         {
            if (MessageBox.Show(WizardFiles.msgRebuildTable, WizardFiles.titleRebuildTable, MessageBoxButtons.YesNo, MessageBoxIcon.Question) == DialogResult.Yes)
            {
               return true;
            }
            else
            {
               return false;
            }
         }

         sqlSources.RunSqlScript(testConn, WizardFiles.ScriptCreateStoredProcedure); 

         return true;
      }
      /// <summary>
      /// Same flow for OLE DB. The rebuild question is the same when rebuild is unchecked. When it
      /// is checked, tables are created only for a Jet provider.
      /// </summary>
      private bool RunOleDbTestButton(string ConnString)
      {
         OleDbConnection testConn;
         try
         {
            testConn = new OleDbConnection(ConnString);
            testConn.Open();
         }
         catch 
         {
            MessageBox.Show(WizardFiles.errConnection, WizardFiles.titleConection, MessageBoxButtons.OK, MessageBoxIcon.Error);
            return false;
         }

         if (chkRebuildTables.Checked)
         {
            string[] s;
            // The provider name is rebuilt one dot-separated part at a time and compared, ignoring
            // case, after each part. Example: for a provider such as Microsoft.Jet.OLEDB, it
            // compares "microsoft", then "microsoft.jet", which matches. CreateDatabaseTables'
            // result is then returned.
            s = testConn.Provider.Split('.');
            string testprovider = "";
            foreach (string i in s)
            {
                testprovider = testprovider + i;
                if (testprovider.ToLower() == "microsoft.jet")
                {
                    Boolean x;
                    x = oleSources.CreateDatabaseTables(testConn);

                    return x;
                }
                else testprovider = testprovider + ".";
            }
            // Any other provider gets an information message and passes without any tables being
            // created.
            MessageBox.Show(WizardFiles.msgMicrosoftJet, WizardFiles.titleRebuildTable, MessageBoxButtons.OK, MessageBoxIcon.Information);
            return true;
         }
         else
         {
            if (MessageBox.Show(WizardFiles.msgRebuildTable, WizardFiles.titleRebuildTable, MessageBoxButtons.YesNo, MessageBoxIcon.Question) == DialogResult.Yes)
            {
               return true;
            }
            else
            {
               return false;
            }
         }
      }

      /// <summary>
      /// Next is allowed only with a pass phrase of at least 10 characters, an initial vector of at
      /// least 16 and a non-empty salt. Example: a 12-character phrase, a 15-character vector and
      /// salt "x" fail on the vector.
      /// </summary>
      private bool CheckEncryptionText()
      {
         if (txtPassPhrase.TextLength < 10)
         {
            return false;
         }
         else if (txtInitialVector.TextLength < 16)
         {
            return false;
         }
         else if (txtSaltValue.TextLength == 0)
         {
            return false;
         }
         else
         {
            return true;
         }
      }

      /// <summary>
      /// Builds a fresh live component from the current controls and the lists. It then registers
      /// every authorization and custom field and loads policies, so the console and test login
      /// work against the wizard's settings.
      /// </summary>
      private void InitializeProxy()
      {
         try
         {
            Component = ComponentCreator.NewComponent() ;
            if (radOleDB.Checked)
            {
               Component.DatabaseClient = DBClientType.OleDB;
            }
            else
            {
               Component.DatabaseClient = DBClientType.SqlClient;
            }
            Component.ConnectionString = txtConnectionString.Text;
            // The live component always uses the key "DEFAULT", the same value the generated code
            // writes.
            Component.ApplicationKey = "DEFAULT";

            // Uses the thread's UI culture name, which the constructor set from the wizard's
            // culture argument.
            Component.Language = Thread.CurrentThread.CurrentUICulture.ToString();

            if (radMD5.Checked)
            {
               Component.HashAlgorithm = HashAlgorithmType.MD5;
            }
            else
            {
               Component.HashAlgorithm = HashAlgorithmType.SHA1;
            }
            Component.InitializeEncryption(txtPassPhrase.Text, txtSaltValue.Text, txtInitialVector.Text,false);
            for (int i = 0; i <= authorization.Count - 1; i++)
            {
               Component.AddAuthorization(authorization[i].Key, authorization[i].AuthorizationName, authorization[i].Description, authorization[i].Category);
            }
            for (int i = 0; i <= customField.Count - 1; i++)
            {
               // Custom field keys are passed as text, as in the generated code.
               Component.AddUserCustomField(customField[i].Key.ToString(), customField[i].Caption, customField[i].CustomFieldType);
            }
            // Policies load last, after every authorization and field is registered.
            Component.Policies.LoadPolicies();
            btnSecurityConsole.Enabled = true;
            btnTestLogonScreen.Enabled = true;
         }
         catch(Exception err)
         {
            // Any exception leaves both buttons off, so neither the console nor the test login can
            // be opened on a component whose setup threw.
            MessageBox.Show(WizardFiles.errProxy, WizardFiles.titleErrorProxy + " " + err.Message, MessageBoxButtons.OK, MessageBoxIcon.Exclamation);
            btnSecurityConsole.Enabled = false;
            btnTestLogonScreen.Enabled = false;
         }
      }

      private string GenerateProxyFile(string proxyData, string proxyPath, string tempFile, string searchToDo)
      {
         string tempfile = Path.GetTempPath() + tempFile ;
         
         // The target is created and recorded before anything else, so cancelling afterwards
         // deletes it even when a later step threw.
         FileStream f = new FileStream(proxyPath, FileMode.Create);
         generatedProxyFile = proxyPath;
         FileStream ftemp = new FileStream(tempfile, FileMode.Create);
         StreamWriter swtemp = new StreamWriter(ftemp);
         
         swtemp.WriteLine(proxyData);
         swtemp.Close();

         // The temp file is reopened for reading only after its writer was closed, so every
         // template line has been written out.
         ftemp = new FileStream(tempfile, FileMode.Open);
         StreamReader sr = new StreamReader(ftemp);
         StreamWriter sw = new StreamWriter(f);
         string str = sr.ReadLine();
         while (str != null)
         {
            if (str.Trim() == searchToDo + "1")
            {
               WriteAuthorizationListEnum(sw);
            }
            else if (str.Trim() == searchToDo + "2")
            {
               if (radCSharp.Checked)
               {
                  WriteCSharpInitializeCode(sw);
               }
               else
               {
                  WriteVBInitializeCode(sw);
               }
            }
            else
            {
               sw.WriteLine(str);
            }
            str = sr.ReadLine();
         }
         // Both streams close before the temp file is deleted and before the output is reopened
         // for reading.
         sr.Close();
         sw.Close();
         File.Delete(tempfile);
         f = new FileStream(proxyPath, FileMode.Open);
         sr = new StreamReader(f);
         txtProxyCode.Text = sr.ReadToEnd();
         sr.Close();
         secureMeData.ProxyClassFile = proxyPath;
         return "";
      }
      
      /// <summary>
      /// Builds one "Name = Key," line per authorization, with spaces in the name turned into
      /// underscores. Example: "Read Data" with key 1000 and "Edit" with 1001 give "Read_Data =
      /// 1000," and "Edit = 1001," on separate indented lines.
      /// </summary>
      private void WriteAuthorizationListEnum(StreamWriter sw)
      {
         string resultWriter = string.Empty;

         for (int i = 0; i <= authorization.Count - 1; i++)
         {
            string enumTitle = authorization[i].AuthorizationName;
            
            enumTitle = enumTitle.Replace(" ", "_");
            resultWriter += "\n";
            resultWriter += "            ";
            resultWriter +=  enumTitle + " = " + authorization[i].Key + ",";
         }
         // C# drops only the final comma. VB needs no separators, so every comma becomes a space.
         // With an empty list the else branch runs on an empty string, and a blank line is
         // written.
         if (radCSharp.Checked && resultWriter.Length > 0)
         {
            resultWriter = resultWriter.Substring(0, resultWriter.Length - 1);
         }
         else
         {
            resultWriter = resultWriter.Replace(",", " ");
         }

         sw.WriteLine(resultWriter);
      }
      /// <summary>
      /// Emits setup statements for a variable named component, in the same order InitializeProxy
      /// uses on the live component, but taken from the saved settings rather than the controls.
      /// The license line appears only when a key was entered.
      /// </summary>
      private void WriteCSharpInitializeCode (StreamWriter sw)
      {

         if (!string.IsNullOrEmpty(secureMeData.LicenseKey))
         {
            sw.Write("            ");
            sw.WriteLine("// Set the licence key");
            sw.Write("            ");
            sw.WriteLine("component.SetLicenseKey(\"{0}\");", secureMeData.LicenseKey);
         }
         sw.Write("            ");
         sw.WriteLine("// Select the database client");
         sw.Write("            ");
         sw.WriteLine("component.DatabaseClient = DBClientType." + secureMeData.DBClient.ToString()+";");
         sw.Write("            ");
         sw.WriteLine("// Prepare connectionString");
         sw.Write("            ");
         // The connection string is written as a verbatim literal, so backslashes in server names
         // or file paths stay single.
         sw.WriteLine("component.ConnectionString=@\""+secureMeData.ConnectionString+"\";");
         sw.Write("            ");
         sw.WriteLine("// Application unique Key");
         sw.Write("            ");
         sw.WriteLine("component.ApplicationKey= \"DEFAULT\";");
         sw.Write("            ");
         sw.WriteLine("//Language");
         sw.Write("            ");
         sw.WriteLine("component.Language=\""+ secureMeData.GlobalLanguage.ToString() + "\";");
         sw.Write("            ");
         sw.WriteLine("//Encryption");
         sw.Write("            ");
         sw.WriteLine("component.HashAlgorithm= HashAlgorithmType." + secureMeData.HashAlgorithm.ToString() + ";");
         sw.Write("            ");
         sw.Write("            ");
         // Verbatim strings with doubled quotes, so a backslash or quote in a key stays as typed.
         sw.WriteLine("component.InitializeEncryption( @\"" + secureMeData.PassPhrase.Replace("\"", "\"\"") + "\", @\"" + secureMeData.SaltValue.Replace("\"", "\"\"") + "\", @\"" + secureMeData.InitialVector.Replace("\"", "\"\"") + "\", false) ;");
         sw.Write("            ");
         sw.WriteLine("// Add authorizations");
         string EnumValue = string.Empty;
         // Each name becomes AuthorizationList.Name with spaces turned into underscores. This is
         // the same rule WriteAuthorizationListEnum applies, and the two must change together for
         // the generated code to name existing members. Example: "Read Data" gives
         // (int)AuthorizationList.Read_Data.
         for (int i = 0; i <= authorization.Count - 1; i++)
         {
            sw.Write("            ");
            EnumValue = authorization[i].AuthorizationName;
            EnumValue = EnumValue.Replace(" ", "_");
            EnumValue = "AuthorizationList." + EnumValue;
            sw.WriteLine("component.AddAuthorization((int)" + EnumValue + ",\"" + authorization[i].AuthorizationName + "\",\"" + authorization[i].Description + "\",\"" + authorization[i].Category + "\");");
         }

         sw.Write("            ");
         sw.WriteLine("// Add custom fields");
         // Custom field keys are quoted as text, and the type is written as its enum name.
         for (int i = 0; i <= customField.Count - 1; i++)
         {
            sw.Write("            ");
            sw.WriteLine("component.AddUserCustomField( \"" + customField[i].Key + "\",\"" + customField[i].Caption + "\", FieldType." + customField[i].CustomFieldType.ToString() + ");");
         }
         sw.Write("            ");
         sw.WriteLine("component.Policies.LoadPolicies();");
      }
      /// <summary>
      /// The same sequence in VB syntax for a variable named components, with ' comments, without
      /// semicolons, and with enum members passed without a cast. VB string literals need no
      /// verbatim form; quotes inside the keys are doubled.
      /// </summary>
      private void WriteVBInitializeCode (StreamWriter sw)
      {
         if (!string.IsNullOrEmpty(secureMeData.LicenseKey))
         {
            sw.Write("            ");
            sw.WriteLine("' Set the licence key");
            sw.Write("            ");
            sw.WriteLine("components.SetLicenseKey(\"{0}\")", secureMeData.LicenseKey);
         }
         sw.Write("            ");
         sw.WriteLine("' Select the database client");
         sw.Write("            ");
         sw.WriteLine("components.DatabaseClient = DBClientType." + secureMeData.DBClient.ToString());
         sw.Write("            ");
         sw.WriteLine("' Prepare connectionString");
         sw.Write("            ");
         sw.WriteLine("components.ConnectionString=\"" + secureMeData.ConnectionString + "\"");
         sw.Write("            ");
         sw.WriteLine("' Application unique Key");
         sw.Write("            ");
         sw.WriteLine("components.ApplicationKey= \"DEFAULT\"");
         sw.Write("            ");
         sw.WriteLine("'Language");
         sw.Write("            ");
         sw.WriteLine("components.Language=\"" + secureMeData.GlobalLanguage.ToString() + "\"");
         sw.Write("            ");
         sw.WriteLine("'Encryption");
         sw.Write("            ");
         sw.WriteLine("components.HashAlgorithm= HashAlgorithmType." + secureMeData.HashAlgorithm.ToString());
         sw.Write("            ");
         sw.WriteLine("components.InitializeEncryption( \"" + secureMeData.PassPhrase.Replace("\"", "\"\"") + "\", \"" + secureMeData.SaltValue.Replace("\"", "\"\"") + "\", \"" + secureMeData.InitialVector.Replace("\"", "\"\"") + "\", false) ");
         sw.Write("            ");
         sw.WriteLine("' Add authorizations");
         string EnumValue = string.Empty;
         for (int i = 0; i <= authorization.Count - 1; i++)
         {
            sw.Write("            ");
            EnumValue = authorization[i].AuthorizationName;
            EnumValue = EnumValue.Replace(" ", "_");
            EnumValue = "AuthorizationList." + EnumValue;
            sw.WriteLine("components.AddAuthorization(" + EnumValue + ",\"" + authorization[i].AuthorizationName + "\",\"" + authorization[i].Description + "\",\"" + authorization[i].Category + "\")");
         }
         sw.Write("            ");
         sw.WriteLine("' Add custom fields");
         for (int i = 0; i <= customField.Count - 1; i++)
         {
            sw.Write("            ");
            sw.WriteLine("components.AddUserCustomField( \"" + customField[i].Key + "\",\"" + customField[i].Caption + "\", FieldType." + customField[i].CustomFieldType.ToString() + ")");
         }
         sw.Write("            ");
         sw.WriteLine("components.Policies.LoadPolicies()");
      }

      /// <summary>
      /// Copies the lists as arrays and the control values into the settings. It runs on each
      /// forward step and before an XML save. GlobalLanguage is left alone and keeps the
      /// constructor value or the loaded one. ProxyClassFile is set only by GenerateProxyFile and
      /// ChangeProxyExtension.
      /// </summary>
      private void SaveSecureMeData()
      {
          secureMeData.customFieldCollection = customField.ToArray();
          secureMeData.authorizationCollection = authorization.ToArray();
         
         secureMeData.ConnectionString = txtConnectionString.Text;
         if (radOleDB.Checked)
         {
            secureMeData.DBClient = DBClientType.OleDB;
         }
         else
         {
            secureMeData.DBClient = DBClientType.SqlClient;
         }
         

         if (radMD5.Checked)
         {
            secureMeData.HashAlgorithm = HashAlgorithmType.MD5;
         }
         else
         {
            secureMeData.HashAlgorithm = HashAlgorithmType.SHA1;
         }

         secureMeData.InitialVector = txtInitialVector.Text;
         secureMeData.PassPhrase = txtPassPhrase.Text;
         secureMeData.SaltValue = txtSaltValue.Text;
         secureMeData.RebuildTables = chkRebuildTables.Checked;
         secureMeData.LicenseKey = txtLicenseKey.Text;
         if (radCSharp.Checked)
         {
            secureMeData.ProjectLanguage = ProjectLanguageType.CSharp;
         }
         else
         {
            secureMeData.ProjectLanguage = ProjectLanguageType.VisualBasic;
         }
         secureMeData.ProjectPath = txtSaveAs.Text;

      }

      /// <summary>
      /// data refers to the same settings object, which SaveSecureMeData fills just before
      /// serializing. A false result from the serializer shows no message; an exception shows the
      /// save error with its text.
      /// </summary>
      private void SaveProxyClass()
      {
         if (SaveWizardValueDialog.ShowDialog() == DialogResult.OK)
         {

            try
            {
               string FilePath = SaveWizardValueDialog.FileName;
               Object data = secureMeData;
               SaveSecureMeData();

               if (XmlClassSerializer.XmlSaveClass(FilePath, ref data))
               {
                  MessageBox.Show(WizardFiles.msgSavedWizard, WizardFiles.titleWizardValues, MessageBoxButtons.OK, MessageBoxIcon.Information);
               }
            }
            catch(Exception err)
            {
               MessageBox.Show(WizardFiles.errSavedWizard + " " + err.Message, WizardFiles.titleWizardValues, MessageBoxButtons.OK, MessageBoxIcon.Error);
            }


         }
      }

      /// <summary>
      /// On success the deserialized object replaces the settings, and both tables are emptied. The
      /// next LoadDefaultValues, run on entering tab 1, then rebuilds the controls, grids and lists
      /// from the loaded data. Nothing on screen changes here.
      /// </summary>
      private void LoadProxyClass()
      {
         if (LoadWizardValuesDialog.ShowDialog() == DialogResult.OK)
         {
            string FilePath = LoadWizardValuesDialog.FileName;
            try
            {
               Object data = secureMeData;
               if (XmlClassSerializer.XmlLoadClass(FilePath, ref data))
               {
                  secureMeData = (MinoLix.SecureMe.WizardLib.SecureMeSettings)data;
                  MessageBox.Show(WizardFiles.msgLoadWizard, WizardFiles.titleWizardValues, MessageBoxButtons.OK, MessageBoxIcon.Information);
                  if (tblAuthorization.Rows.Count > 0)
                  {
                     tblAuthorization.Clear();
                  }
                  if (tblCustomField.Rows.Count > 0)
                  {
                     tblCustomField.Clear();
                  }
               }
               else
               {
                  MessageBox.Show(WizardFiles.msgLoadWizzard2, WizardFiles.titleWizardValues, MessageBoxButtons.OK, MessageBoxIcon.Information);
               }
            }
            catch (Exception err)
            {
               MessageBox.Show(WizardFiles.errLoadWizzard+" "+err.Message, WizardFiles.titleWizardValues, MessageBoxButtons.OK, MessageBoxIcon.Error);
            }

         }
      }


       #region events

      /// <summary>
      /// Toggling rebuild changes what the connection step does, so the test runs again on the next
      /// entry to tab 2.
      /// </summary>
      private void chkRebuildTables_CheckedChanged(object sender, System.EventArgs e)
      {
         secureMeData.RebuildTables = chkRebuildTables.Checked;
         continueWizard = false;
      }

      /// <summary>
      /// Both radio handlers fire on one switch, one per button. The second call finds nothing left
      /// to replace.
      /// </summary>
      private void radCSharp_CheckedChanged(object sender, System.EventArgs e)
      {
         ChangeProxyExtension();
      }

      private void radVB_Net_CheckedChanged(object sender, System.EventArgs e)
      {
         ChangeProxyExtension();
      }

      /// <summary>
      /// Swaps the extension text in the path to match the language. Example: "SecureMeProxy.vb"
      /// becomes "SecureMeProxy.cs" when C# is chosen. The result is also recorded as
      /// ProxyClassFile.
      /// </summary>
      private void ChangeProxyExtension()
      {
         if (txtSaveAs.Text != null)
         {
            if (radCSharp.Checked)
            {
               txtSaveAs.Text = txtSaveAs.Text.Replace(".vb",".cs");
            }
            else
            {
               txtSaveAs.Text=txtSaveAs.Text.Replace(".cs",".vb");
            }
            secureMeData.ProxyClassFile = txtSaveAs.Text;
         }
      }
      #endregion

      private void btnImplementationGuide_Click(object sender, System.EventArgs e)
      {
      }

      private void txtProject_TextChanged(object sender, System.EventArgs e)
      {
      
      }

      private void groupBox4_Enter(object sender, System.EventArgs e)
      {
      
      }

      private void WizardControl_SelectedTabChanged(object sender, Infragistics.Win.UltraWinTabControl.SelectedTabChangedEventArgs e)
      {
      
      }

      /// <summary>
      /// Hands a fixed address to the shell, which opens it with the default handler.
      /// </summary>
      private void btnBuy_Click(object sender, System.EventArgs e)
      {
         System.Diagnostics.Process.Start("http://www.vendor.example");
      }

      /// <summary>
      /// Clipboard.SetText throws on an empty string, so an empty code box ends in the error
      /// message with the full exception text.
      /// </summary>
      private void btnCopy_Click(object sender, System.EventArgs e)
      {
         try
         {
            Clipboard.SetText(txtProxyCode.Text);
         }
         catch (Exception err)
         {
            MessageBox.Show(err.ToString(), "Error", MessageBoxButtons.OK, MessageBoxIcon.Error);
         }
 
      }
      #endregion

      #region Windows Form Designer generated code

      /// <summary>
      /// Container disposed together with the form in Dispose.
      /// </summary>
      private System.ComponentModel.IContainer components = null;
      private Infragistics.Win.UltraWinTabControl.UltraTabControl WizardControl;
      private Infragistics.Win.UltraWinTabControl.UltraTabSharedControlsPage ultraTabSharedControlsPage1;
      private Infragistics.Win.UltraWinTabControl.UltraTabPageControl WelcomeScreen;
      private Infragistics.Win.UltraWinTabControl.UltraTabPageControl DataSourceSetip;
      private System.Windows.Forms.Button btnCancel;
      private System.Windows.Forms.Button btnNext;
      private System.Windows.Forms.Button btnBack;
      private System.Windows.Forms.Button btnLoadWizardFiles;
      private System.Windows.Forms.GroupBox groupBox1;
      private System.Windows.Forms.Label label7;
      private System.Windows.Forms.RadioButton radSQL;
      private System.Windows.Forms.RadioButton radOleDB;
      private System.Windows.Forms.Label label8;
      private System.Windows.Forms.CheckBox chkRebuildTables;
      private System.Windows.Forms.Button btnTestConnection;
      private System.Windows.Forms.Button btnBuildConnectionString;
      private System.Windows.Forms.TextBox txtConnectionString;
      private Infragistics.Win.UltraWinTabControl.UltraTabPageControl AuthorizationsSetup;
      private Infragistics.Win.UltraWinTabControl.UltraTabPageControl EncryptionSetup;
      private Infragistics.Win.UltraWinTabControl.UltraTabPageControl AccountSetup;
      private Infragistics.Win.UltraWinTabControl.UltraTabPageControl GenerateProxyClass;
      private Infragistics.Win.UltraWinTabControl.UltraTabPageControl FinishSetup;
      private System.Windows.Forms.Button btnDeleteAccess;
      private System.Windows.Forms.RadioButton radMD5;
      private System.Windows.Forms.Label label20;
      private System.Windows.Forms.Label label21;
      private System.Windows.Forms.RadioButton radSHA1;
      private System.Windows.Forms.GroupBox groupBox2;
      private System.Windows.Forms.Label label24;
      private System.Windows.Forms.Label label23;
      private System.Windows.Forms.Label label22;
      private System.Windows.Forms.TextBox txtPassPhrase;
      private System.Windows.Forms.TextBox txtInitialVector;
      private System.Windows.Forms.TextBox txtSaltValue;
      private System.Windows.Forms.Label label25;
      private System.Windows.Forms.Label label27;
      private System.Windows.Forms.Label label26;
      private System.Windows.Forms.Button btnTestLogonScreen;
      private System.Windows.Forms.Button btnSecurityConsole;
      private System.Windows.Forms.Label label1;
      private System.Windows.Forms.GroupBox groupBox4;
      private System.Windows.Forms.GroupBox groupBox5;
      private System.Windows.Forms.GroupBox groupBox3;
      private System.Windows.Forms.RadioButton radVB_Net;
      private System.Windows.Forms.RadioButton radCSharp;
      private System.Windows.Forms.Button btnBrowseProject;
      private System.Windows.Forms.TextBox txtProject;
      private System.Windows.Forms.Label label28;
      private System.Windows.Forms.Button btnBrowseSaveAs;
      private System.Windows.Forms.TextBox txtSaveAs;
      private System.Windows.Forms.Label label29;
      private System.Windows.Forms.RichTextBox txtProxyCode;
      private System.Windows.Forms.Button btnSaveWizardValues;
      private System.Windows.Forms.Label label30;
      private System.Windows.Forms.Button btnFinish;
      private System.Windows.Forms.Label label35;
      private System.Windows.Forms.Label label34;
      private System.Windows.Forms.Label label33;
      private System.Windows.Forms.Label label19;
      private System.Windows.Forms.Button btnClearGrid;
      private Infragistics.Win.UltraWinGrid.UltraGrid gridAuthorization;
      /// <summary>
      /// Authorization rows behind gridAuthorization. Key is the primary key, auto-incremented from
      /// 1000 for rows added without one.
      /// </summary>
      private System.Data.DataTable tblAuthorization;
      private System.Data.DataColumn k_nKey;
      private System.Data.DataColumn sName;
      private System.Data.DataColumn sDescription;
      private System.Data.DataColumn sCategory;
      /// <summary>
      /// One data set holds both tables, and each grid binds to it through its DataMember name.
      /// </summary>
      public System.Data.DataSet dsAuthorization;
      private Infragistics.Win.UltraWinTabControl.UltraTabPageControl CustomFieldSetup;
      private System.Windows.Forms.Label label38;
      private System.Windows.Forms.Button btnClearCustomField;
      private System.Windows.Forms.Button btnDeleteCustomField;
      private Infragistics.Win.UltraWinGrid.UltraGrid gridCustomField;
      /// <summary>
      /// Custom-field rows behind gridCustomField, keyed the same way as the authorization table.
      /// </summary>
      private System.Data.DataTable tblCustomField;
      private System.Data.DataColumn k_nCustomKey;
      private System.Data.DataColumn sCaption;
      private System.Data.DataColumn sFieldtype;
      private System.Windows.Forms.Panel panel1;
      private System.Windows.Forms.Panel panel3;
      private System.Windows.Forms.Panel panel2;
      private System.Windows.Forms.Label label3;
      private System.Windows.Forms.TableLayoutPanel tableLayoutPanel1;
      private System.Windows.Forms.Panel panel4;
      private System.Windows.Forms.TableLayoutPanel tableLayoutPanel2;
      private System.Windows.Forms.Panel panel5;
      private System.Windows.Forms.TableLayoutPanel tableLayoutPanel3;
      private System.Windows.Forms.Panel panel6;
      private System.Windows.Forms.TableLayoutPanel tableLayoutPanel4;
      private System.Windows.Forms.Panel panel7;
      private System.Windows.Forms.TableLayoutPanel tableLayoutPanel5;
      private System.Windows.Forms.Panel panel8;
      private System.Windows.Forms.TableLayoutPanel tableLayoutPanel6;
      private System.Windows.Forms.Panel panel9;
      private System.Windows.Forms.TableLayoutPanel tableLayoutPanel7;
      private System.Windows.Forms.Panel panel10;
      private System.Windows.Forms.TableLayoutPanel tableLayoutPanel8;
      private System.Windows.Forms.Panel panel11;
      private System.Windows.Forms.Label label2;
      private System.Windows.Forms.Label label39;
      private System.Windows.Forms.Label label9;
      private System.Windows.Forms.Label label10;
      private System.Windows.Forms.Label label6;
      private System.Windows.Forms.Label label36;
      private System.Windows.Forms.Label label37;
      private System.Windows.Forms.Label label11;
      private System.Windows.Forms.Label label12;
      private System.Windows.Forms.Label label13;
      private System.Windows.Forms.Label label14;
      private System.Windows.Forms.Label label15;
      private System.Windows.Forms.Label label16;
      private System.Windows.Forms.Label label17;
      private System.Windows.Forms.Label label18;
      private System.Windows.Forms.OpenFileDialog LoadWizardValuesDialog;
      private System.Windows.Forms.SaveFileDialog SaveWizardValueDialog;
      private System.Windows.Forms.Button btnAddAuthorization;
      private System.Windows.Forms.Button btnAddCustomField;
      private System.Windows.Forms.SaveFileDialog ProxyClassDialog;
      private System.Windows.Forms.PictureBox pictureBox1;
      private System.Windows.Forms.PictureBox pictureBox2;
      private System.Windows.Forms.PictureBox pictureBox3;
      private System.Windows.Forms.PictureBox pictureBox4;
      private System.Windows.Forms.PictureBox pictureBox5;
      private System.Windows.Forms.PictureBox pictureBox6;
      private System.Windows.Forms.PictureBox pictureBox7;
      private System.Windows.Forms.PictureBox pictureBox8;
      private System.Windows.Forms.Label label4;
      private System.Windows.Forms.PictureBox pictureBox9;
      private System.Windows.Forms.PictureBox pictureBox10;
      private System.Windows.Forms.GroupBox groupBox6;
      private System.Windows.Forms.PictureBox pictureBox11;
      private System.Windows.Forms.Button btnBuy;
      private System.Windows.Forms.TextBox txtLicenseKey;
      private System.Windows.Forms.Label label5;
      private System.Windows.Forms.Button btnCopy;

      /// <summary>
      /// Disposes the designer container when called from Dispose() and then lets the base form
      /// release its controls.
      /// </summary>
      protected override void Dispose(bool disposing)
      {
         if (disposing && components != null)
         {
            components.Dispose();
         }
         base.Dispose(disposing);
      }

      /// <summary>
      /// Creates and lays out every control and binds the grids to the data set. The Tabs.AddRange
      /// order sets the indices 0 to 7 that the Next handler's switch depends on; the order of the
      /// pages in Controls plays no part in this. It wires Next, Back and Cancel to button2_Click,
      /// button1_Click and button3_Click. The value lists for the drop-downs are attached later, by
      /// Gridlayout.
      /// </summary>
      private void InitializeComponent()
      {
         System.ComponentModel.ComponentResourceManager resources = new System.ComponentModel.ComponentResourceManager(typeof(frmWizard));
         Infragistics.Win.UltraWinGrid.UltraGridBand ultraGridBand1 = new Infragistics.Win.UltraWinGrid.UltraGridBand("Authorization", -1);
         Infragistics.Win.UltraWinGrid.UltraGridColumn ultraGridColumn1 = new Infragistics.Win.UltraWinGrid.UltraGridColumn("Key");
         Infragistics.Win.UltraWinGrid.UltraGridColumn ultraGridColumn2 = new Infragistics.Win.UltraWinGrid.UltraGridColumn("Name");
         Infragistics.Win.UltraWinGrid.UltraGridColumn ultraGridColumn3 = new Infragistics.Win.UltraWinGrid.UltraGridColumn("Description");
         Infragistics.Win.UltraWinGrid.UltraGridColumn ultraGridColumn4 = new Infragistics.Win.UltraWinGrid.UltraGridColumn("Category");
         Infragistics.Win.UltraWinGrid.UltraGridLayout ultraGridLayout1 = new Infragistics.Win.UltraWinGrid.UltraGridLayout();
         Infragistics.Win.UltraWinGrid.UltraGridBand ultraGridBand2 = new Infragistics.Win.UltraWinGrid.UltraGridBand("CustomField", -1);
         Infragistics.Win.UltraWinGrid.UltraGridColumn ultraGridColumn5 = new Infragistics.Win.UltraWinGrid.UltraGridColumn("Key");
         Infragistics.Win.UltraWinGrid.UltraGridColumn ultraGridColumn6 = new Infragistics.Win.UltraWinGrid.UltraGridColumn("Caption");
         Infragistics.Win.UltraWinGrid.UltraGridColumn ultraGridColumn7 = new Infragistics.Win.UltraWinGrid.UltraGridColumn("FieldType");
         Infragistics.Win.UltraWinGrid.UltraGridLayout ultraGridLayout2 = new Infragistics.Win.UltraWinGrid.UltraGridLayout();
         Infragistics.Win.UltraWinTabControl.UltraTab ultraTab1 = new Infragistics.Win.UltraWinTabControl.UltraTab();
         Infragistics.Win.UltraWinTabControl.UltraTab ultraTab2 = new Infragistics.Win.UltraWinTabControl.UltraTab();
         Infragistics.Win.UltraWinTabControl.UltraTab ultraTab3 = new Infragistics.Win.UltraWinTabControl.UltraTab();
         Infragistics.Win.UltraWinTabControl.UltraTab ultraTab4 = new Infragistics.Win.UltraWinTabControl.UltraTab();
         Infragistics.Win.UltraWinTabControl.UltraTab ultraTab5 = new Infragistics.Win.UltraWinTabControl.UltraTab();
         Infragistics.Win.UltraWinTabControl.UltraTab ultraTab6 = new Infragistics.Win.UltraWinTabControl.UltraTab();
         Infragistics.Win.UltraWinTabControl.UltraTab ultraTab7 = new Infragistics.Win.UltraWinTabControl.UltraTab();
         Infragistics.Win.UltraWinTabControl.UltraTab ultraTab8 = new Infragistics.Win.UltraWinTabControl.UltraTab();
         this.WelcomeScreen = new Infragistics.Win.UltraWinTabControl.UltraTabPageControl();
         this.panel1 = new System.Windows.Forms.Panel();
         this.panel3 = new System.Windows.Forms.Panel();
         this.label3 = new System.Windows.Forms.Label();
         this.label1 = new System.Windows.Forms.Label();
         this.panel2 = new System.Windows.Forms.Panel();
         this.pictureBox1 = new System.Windows.Forms.PictureBox();
         this.btnLoadWizardFiles = new System.Windows.Forms.Button();
         this.DataSourceSetip = new Infragistics.Win.UltraWinTabControl.UltraTabPageControl();
         this.tableLayoutPanel2 = new System.Windows.Forms.TableLayoutPanel();
         this.panel5 = new System.Windows.Forms.Panel();
         this.pictureBox2 = new System.Windows.Forms.PictureBox();
         this.label2 = new System.Windows.Forms.Label();
         this.label39 = new System.Windows.Forms.Label();
         this.radSQL = new System.Windows.Forms.RadioButton();
         this.groupBox1 = new System.Windows.Forms.GroupBox();
         this.label8 = new System.Windows.Forms.Label();
         this.chkRebuildTables = new System.Windows.Forms.CheckBox();
         this.btnTestConnection = new System.Windows.Forms.Button();
         this.btnBuildConnectionString = new System.Windows.Forms.Button();
         this.txtConnectionString = new System.Windows.Forms.TextBox();
         this.label7 = new System.Windows.Forms.Label();
         this.radOleDB = new System.Windows.Forms.RadioButton();
         this.label6 = new System.Windows.Forms.Label();
         this.AuthorizationsSetup = new Infragistics.Win.UltraWinTabControl.UltraTabPageControl();
         this.btnAddAuthorization = new System.Windows.Forms.Button();
         this.btnDeleteAccess = new System.Windows.Forms.Button();
         this.btnClearGrid = new System.Windows.Forms.Button();
         this.gridAuthorization = new Infragistics.Win.UltraWinGrid.UltraGrid();
         this.dsAuthorization = new System.Data.DataSet();
         this.tblAuthorization = new System.Data.DataTable();
         this.k_nKey = new System.Data.DataColumn();
         this.sName = new System.Data.DataColumn();
         this.sDescription = new System.Data.DataColumn();
         this.sCategory = new System.Data.DataColumn();
         this.tblCustomField = new System.Data.DataTable();
         this.k_nCustomKey = new System.Data.DataColumn();
         this.sCaption = new System.Data.DataColumn();
         this.sFieldtype = new System.Data.DataColumn();
         this.tableLayoutPanel3 = new System.Windows.Forms.TableLayoutPanel();
         this.panel6 = new System.Windows.Forms.Panel();
         this.pictureBox3 = new System.Windows.Forms.PictureBox();
         this.label9 = new System.Windows.Forms.Label();
         this.label10 = new System.Windows.Forms.Label();
         this.label19 = new System.Windows.Forms.Label();
         this.CustomFieldSetup = new Infragistics.Win.UltraWinTabControl.UltraTabPageControl();
         this.btnAddCustomField = new System.Windows.Forms.Button();
         this.gridCustomField = new Infragistics.Win.UltraWinGrid.UltraGrid();
         this.tableLayoutPanel4 = new System.Windows.Forms.TableLayoutPanel();
         this.panel7 = new System.Windows.Forms.Panel();
         this.pictureBox4 = new System.Windows.Forms.PictureBox();
         this.label36 = new System.Windows.Forms.Label();
         this.label37 = new System.Windows.Forms.Label();
         this.label38 = new System.Windows.Forms.Label();
         this.btnDeleteCustomField = new System.Windows.Forms.Button();
         this.btnClearCustomField = new System.Windows.Forms.Button();
         this.EncryptionSetup = new Infragistics.Win.UltraWinTabControl.UltraTabPageControl();
         this.label21 = new System.Windows.Forms.Label();
         this.tableLayoutPanel5 = new System.Windows.Forms.TableLayoutPanel();
         this.panel8 = new System.Windows.Forms.Panel();
         this.pictureBox5 = new System.Windows.Forms.PictureBox();
         this.label11 = new System.Windows.Forms.Label();
         this.label12 = new System.Windows.Forms.Label();
         this.radSHA1 = new System.Windows.Forms.RadioButton();
         this.radMD5 = new System.Windows.Forms.RadioButton();
         this.groupBox2 = new System.Windows.Forms.GroupBox();
         this.pictureBox7 = new System.Windows.Forms.PictureBox();
         this.label35 = new System.Windows.Forms.Label();
         this.label34 = new System.Windows.Forms.Label();
         this.label33 = new System.Windows.Forms.Label();
         this.label25 = new System.Windows.Forms.Label();
         this.label24 = new System.Windows.Forms.Label();
         this.label23 = new System.Windows.Forms.Label();
         this.label22 = new System.Windows.Forms.Label();
         this.txtPassPhrase = new System.Windows.Forms.TextBox();
         this.txtInitialVector = new System.Windows.Forms.TextBox();
         this.txtSaltValue = new System.Windows.Forms.TextBox();
         this.label20 = new System.Windows.Forms.Label();
         this.AccountSetup = new Infragistics.Win.UltraWinTabControl.UltraTabPageControl();
         this.label27 = new System.Windows.Forms.Label();
         this.tableLayoutPanel6 = new System.Windows.Forms.TableLayoutPanel();
         this.panel9 = new System.Windows.Forms.Panel();
         this.pictureBox6 = new System.Windows.Forms.PictureBox();
         this.label13 = new System.Windows.Forms.Label();
         this.label14 = new System.Windows.Forms.Label();
         this.label26 = new System.Windows.Forms.Label();
         this.btnTestLogonScreen = new System.Windows.Forms.Button();
         this.btnSecurityConsole = new System.Windows.Forms.Button();
         this.GenerateProxyClass = new Infragistics.Win.UltraWinTabControl.UltraTabPageControl();
         this.groupBox6 = new System.Windows.Forms.GroupBox();
         this.btnBuy = new System.Windows.Forms.Button();
         this.txtLicenseKey = new System.Windows.Forms.TextBox();
         this.label5 = new System.Windows.Forms.Label();
         this.pictureBox11 = new System.Windows.Forms.PictureBox();
         this.groupBox3 = new System.Windows.Forms.GroupBox();
         this.radVB_Net = new System.Windows.Forms.RadioButton();
         this.radCSharp = new System.Windows.Forms.RadioButton();
         this.groupBox4 = new System.Windows.Forms.GroupBox();
         this.btnBrowseProject = new System.Windows.Forms.Button();
         this.txtProject = new System.Windows.Forms.TextBox();
         this.label28 = new System.Windows.Forms.Label();
         this.tableLayoutPanel7 = new System.Windows.Forms.TableLayoutPanel();
         this.panel10 = new System.Windows.Forms.Panel();
         this.pictureBox8 = new System.Windows.Forms.PictureBox();
         this.label15 = new System.Windows.Forms.Label();
         this.label16 = new System.Windows.Forms.Label();
         this.groupBox5 = new System.Windows.Forms.GroupBox();
         this.btnBrowseSaveAs = new System.Windows.Forms.Button();
         this.txtSaveAs = new System.Windows.Forms.TextBox();
         this.label29 = new System.Windows.Forms.Label();
         this.FinishSetup = new Infragistics.Win.UltraWinTabControl.UltraTabPageControl();
         this.pictureBox9 = new System.Windows.Forms.PictureBox();
         this.btnCopy = new System.Windows.Forms.Button();
         this.label30 = new System.Windows.Forms.Label();
         this.label4 = new System.Windows.Forms.Label();
         this.txtProxyCode = new System.Windows.Forms.RichTextBox();
         this.tableLayoutPanel8 = new System.Windows.Forms.TableLayoutPanel();
         this.panel11 = new System.Windows.Forms.Panel();
         this.pictureBox10 = new System.Windows.Forms.PictureBox();
         this.label17 = new System.Windows.Forms.Label();
         this.label18 = new System.Windows.Forms.Label();
         this.btnSaveWizardValues = new System.Windows.Forms.Button();
         this.WizardControl = new Infragistics.Win.UltraWinTabControl.UltraTabControl();
         this.ultraTabSharedControlsPage1 = new Infragistics.Win.UltraWinTabControl.UltraTabSharedControlsPage();
         this.btnFinish = new System.Windows.Forms.Button();
         this.btnCancel = new System.Windows.Forms.Button();
         this.btnNext = new System.Windows.Forms.Button();
         this.btnBack = new System.Windows.Forms.Button();
         this.tableLayoutPanel1 = new System.Windows.Forms.TableLayoutPanel();
         this.panel4 = new System.Windows.Forms.Panel();
         this.LoadWizardValuesDialog = new System.Windows.Forms.OpenFileDialog();
         this.SaveWizardValueDialog = new System.Windows.Forms.SaveFileDialog();
         this.ProxyClassDialog = new System.Windows.Forms.SaveFileDialog();
         this.WelcomeScreen.SuspendLayout();
         this.panel1.SuspendLayout();
         this.panel3.SuspendLayout();
         this.panel2.SuspendLayout();
         ((System.ComponentModel.ISupportInitialize)(this.pictureBox1)).BeginInit();
         this.DataSourceSetip.SuspendLayout();
         this.tableLayoutPanel2.SuspendLayout();
         this.panel5.SuspendLayout();
         ((System.ComponentModel.ISupportInitialize)(this.pictureBox2)).BeginInit();
         this.groupBox1.SuspendLayout();
         this.AuthorizationsSetup.SuspendLayout();
         ((System.ComponentModel.ISupportInitialize)(this.gridAuthorization)).BeginInit();
         ((System.ComponentModel.ISupportInitialize)(this.dsAuthorization)).BeginInit();
         ((System.ComponentModel.ISupportInitialize)(this.tblAuthorization)).BeginInit();
         ((System.ComponentModel.ISupportInitialize)(this.tblCustomField)).BeginInit();
         this.tableLayoutPanel3.SuspendLayout();
         this.panel6.SuspendLayout();
         ((System.ComponentModel.ISupportInitialize)(this.pictureBox3)).BeginInit();
         this.CustomFieldSetup.SuspendLayout();
         ((System.ComponentModel.ISupportInitialize)(this.gridCustomField)).BeginInit();
         this.tableLayoutPanel4.SuspendLayout();
         this.panel7.SuspendLayout();
         ((System.ComponentModel.ISupportInitialize)(this.pictureBox4)).BeginInit();
         this.EncryptionSetup.SuspendLayout();
         this.tableLayoutPanel5.SuspendLayout();
         this.panel8.SuspendLayout();
         ((System.ComponentModel.ISupportInitialize)(this.pictureBox5)).BeginInit();
         this.groupBox2.SuspendLayout();
         ((System.ComponentModel.ISupportInitialize)(this.pictureBox7)).BeginInit();
         this.AccountSetup.SuspendLayout();
         this.tableLayoutPanel6.SuspendLayout();
         this.panel9.SuspendLayout();
         ((System.ComponentModel.ISupportInitialize)(this.pictureBox6)).BeginInit();
         this.GenerateProxyClass.SuspendLayout();
         this.groupBox6.SuspendLayout();
         ((System.ComponentModel.ISupportInitialize)(this.pictureBox11)).BeginInit();
         this.groupBox3.SuspendLayout();
         this.groupBox4.SuspendLayout();
         this.tableLayoutPanel7.SuspendLayout();
         this.panel10.SuspendLayout();
         ((System.ComponentModel.ISupportInitialize)(this.pictureBox8)).BeginInit();
         this.groupBox5.SuspendLayout();
         this.FinishSetup.SuspendLayout();
         ((System.ComponentModel.ISupportInitialize)(this.pictureBox9)).BeginInit();
         this.tableLayoutPanel8.SuspendLayout();
         this.panel11.SuspendLayout();
         ((System.ComponentModel.ISupportInitialize)(this.pictureBox10)).BeginInit();
         ((System.ComponentModel.ISupportInitialize)(this.WizardControl)).BeginInit();
         this.WizardControl.SuspendLayout();
         this.tableLayoutPanel1.SuspendLayout();
         this.panel4.SuspendLayout();
         this.SuspendLayout();
         // 
         // WelcomeScreen
         // 
         resources.ApplyResources(this.WelcomeScreen, "WelcomeScreen");
         this.WelcomeScreen.Controls.Add(this.panel1);
         this.WelcomeScreen.Font = null;
         this.WelcomeScreen.Name = "WelcomeScreen";
         // 
         // panel1
         // 
         resources.ApplyResources(this.panel1, "panel1");
         this.panel1.BackgroundImage = null;
         this.panel1.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D;
         this.panel1.Controls.Add(this.panel3);
         this.panel1.Controls.Add(this.panel2);
         this.panel1.Font = null;
         this.panel1.Name = "panel1";
         // 
         // panel3
         // 
         resources.ApplyResources(this.panel3, "panel3");
         this.panel3.BackColor = System.Drawing.SystemColors.ControlLightLight;
         this.panel3.BackgroundImage = null;
         this.panel3.Controls.Add(this.label3);
         this.panel3.Controls.Add(this.label1);
         this.panel3.Font = null;
         this.panel3.Name = "panel3";
         // 
         // label3
         // 
         resources.ApplyResources(this.label3, "label3");
         this.label3.Name = "label3";
         // 
         // label1
         // 
         resources.ApplyResources(this.label1, "label1");
         this.label1.Name = "label1";
         // 
         // panel2
         // 
         resources.ApplyResources(this.panel2, "panel2");
         this.panel2.BackColor = System.Drawing.Color.LightSlateGray;
         this.panel2.BackgroundImage = null;
         this.panel2.Controls.Add(this.pictureBox1);
         this.panel2.Controls.Add(this.btnLoadWizardFiles);
         this.panel2.Font = null;
         this.panel2.Name = "panel2";
         // 
         // pictureBox1
         // 
         resources.ApplyResources(this.pictureBox1, "pictureBox1");
         this.pictureBox1.BackgroundImage = null;
         this.pictureBox1.Font = null;
         this.pictureBox1.Image = global::MinoLix.SecureMe.Wizard.Properties.Resources.SymbolSecurity;
         this.pictureBox1.ImageLocation = null;
         this.pictureBox1.Name = "pictureBox1";
         this.pictureBox1.TabStop = false;
         // 
         // btnLoadWizardFiles
         // 
         resources.ApplyResources(this.btnLoadWizardFiles, "btnLoadWizardFiles");
         this.btnLoadWizardFiles.BackgroundImage = null;
         this.btnLoadWizardFiles.Font = null;
         this.btnLoadWizardFiles.Image = global::MinoLix.SecureMe.Wizard.Properties.Resources.FolderOpenFile;
         this.btnLoadWizardFiles.Name = "btnLoadWizardFiles";
         this.btnLoadWizardFiles.UseVisualStyleBackColor = true;
         this.btnLoadWizardFiles.Click += new System.EventHandler(this.btnLoadWizardFiles_Click);
         // 
         // DataSourceSetip
         // 
         resources.ApplyResources(this.DataSourceSetip, "DataSourceSetip");
         this.DataSourceSetip.Controls.Add(this.tableLayoutPanel2);
         this.DataSourceSetip.Controls.Add(this.radSQL);
         this.DataSourceSetip.Controls.Add(this.groupBox1);
         this.DataSourceSetip.Controls.Add(this.radOleDB);
         this.DataSourceSetip.Controls.Add(this.label6);
         this.DataSourceSetip.Font = null;
         this.DataSourceSetip.Name = "DataSourceSetip";
         // 
         // tableLayoutPanel2
         // 
         resources.ApplyResources(this.tableLayoutPanel2, "tableLayoutPanel2");
         this.tableLayoutPanel2.BackColor = System.Drawing.Color.White;
         this.tableLayoutPanel2.BackgroundImage = null;
         this.tableLayoutPanel2.Controls.Add(this.panel5, 0, 0);
         this.tableLayoutPanel2.Font = null;
         this.tableLayoutPanel2.Name = "tableLayoutPanel2";
         // 
         // panel5
         // 
         resources.ApplyResources(this.panel5, "panel5");
         this.panel5.BackColor = System.Drawing.Color.White;
         this.panel5.BackgroundImage = null;
         this.panel5.Controls.Add(this.pictureBox2);
         this.panel5.Controls.Add(this.label2);
         this.panel5.Controls.Add(this.label39);
         this.panel5.Font = null;
         this.panel5.Name = "panel5";
         // 
         // pictureBox2
         // 
         resources.ApplyResources(this.pictureBox2, "pictureBox2");
         this.pictureBox2.BackgroundImage = null;
         this.pictureBox2.Font = null;
         this.pictureBox2.Image = global::MinoLix.SecureMe.Wizard.Properties.Resources.DATABASE;
         this.pictureBox2.ImageLocation = null;
         this.pictureBox2.Name = "pictureBox2";
         this.pictureBox2.TabStop = false;
         // 
         // label2
         // 
         resources.ApplyResources(this.label2, "label2");
         this.label2.Name = "label2";
         // 
         // label39
         // 
         resources.ApplyResources(this.label39, "label39");
         this.label39.Font = null;
         this.label39.Name = "label39";
         // 
         // radSQL
         // 
         resources.ApplyResources(this.radSQL, "radSQL");
         this.radSQL.BackgroundImage = null;
         this.radSQL.Checked = true;
         this.radSQL.Font = null;
         this.radSQL.Name = "radSQL";
         this.radSQL.TabStop = true;
         this.radSQL.UseVisualStyleBackColor = true;
         // 
         // groupBox1
         // 
         resources.ApplyResources(this.groupBox1, "groupBox1");
         this.groupBox1.BackgroundImage = null;
         this.groupBox1.Controls.Add(this.label8);
         this.groupBox1.Controls.Add(this.chkRebuildTables);
         this.groupBox1.Controls.Add(this.btnTestConnection);
         this.groupBox1.Controls.Add(this.btnBuildConnectionString);
         this.groupBox1.Controls.Add(this.txtConnectionString);
         this.groupBox1.Controls.Add(this.label7);
         this.groupBox1.Font = null;
         this.groupBox1.Name = "groupBox1";
         this.groupBox1.TabStop = false;
         // 
         // label8
         // 
         resources.ApplyResources(this.label8, "label8");
         this.label8.Font = null;
         this.label8.Name = "label8";
         // 
         // chkRebuildTables
         // 
         resources.ApplyResources(this.chkRebuildTables, "chkRebuildTables");
         this.chkRebuildTables.BackgroundImage = null;
         this.chkRebuildTables.Checked = true;
         this.chkRebuildTables.CheckState = System.Windows.Forms.CheckState.Checked;
         this.chkRebuildTables.Font = null;
         this.chkRebuildTables.Name = "chkRebuildTables";
         this.chkRebuildTables.UseVisualStyleBackColor = true;
         this.chkRebuildTables.CheckedChanged += new System.EventHandler(this.chkRebuildTables_CheckedChanged);
         // 
         // btnTestConnection
         // 
         resources.ApplyResources(this.btnTestConnection, "btnTestConnection");
         this.btnTestConnection.BackgroundImage = null;
         this.btnTestConnection.Font = null;
         this.btnTestConnection.Name = "btnTestConnection";
         this.btnTestConnection.UseVisualStyleBackColor = true;
         this.btnTestConnection.Click += new System.EventHandler(this.btnTestConnection_Click);
         // 
         // btnBuildConnectionString
         // 
         resources.ApplyResources(this.btnBuildConnectionString, "btnBuildConnectionString");
         this.btnBuildConnectionString.BackgroundImage = null;
         this.btnBuildConnectionString.Font = null;
         this.btnBuildConnectionString.Name = "btnBuildConnectionString";
         this.btnBuildConnectionString.UseVisualStyleBackColor = true;
         this.btnBuildConnectionString.Click += new System.EventHandler(this.btnBuildConnectionString_Click);
         // 
         // txtConnectionString
         // 
         resources.ApplyResources(this.txtConnectionString, "txtConnectionString");
         this.txtConnectionString.BackgroundImage = null;
         this.txtConnectionString.Font = null;
         this.txtConnectionString.Name = "txtConnectionString";
         this.txtConnectionString.TextChanged += new System.EventHandler(this.txtConnectionString_TextChanged);
         // 
         // label7
         // 
         resources.ApplyResources(this.label7, "label7");
         this.label7.Font = null;
         this.label7.Name = "label7";
         // 
         // radOleDB
         // 
         resources.ApplyResources(this.radOleDB, "radOleDB");
         this.radOleDB.BackgroundImage = null;
         this.radOleDB.Font = null;
         this.radOleDB.Name = "radOleDB";
         this.radOleDB.UseVisualStyleBackColor = true;
         // 
         // label6
         // 
         resources.ApplyResources(this.label6, "label6");
         this.label6.Font = null;
         this.label6.Name = "label6";
         // 
         // AuthorizationsSetup
         // 
         resources.ApplyResources(this.AuthorizationsSetup, "AuthorizationsSetup");
         this.AuthorizationsSetup.Controls.Add(this.btnAddAuthorization);
         this.AuthorizationsSetup.Controls.Add(this.btnDeleteAccess);
         this.AuthorizationsSetup.Controls.Add(this.btnClearGrid);
         this.AuthorizationsSetup.Controls.Add(this.gridAuthorization);
         this.AuthorizationsSetup.Controls.Add(this.tableLayoutPanel3);
         this.AuthorizationsSetup.Controls.Add(this.label19);
         this.AuthorizationsSetup.Font = null;
         this.AuthorizationsSetup.Name = "AuthorizationsSetup";
         // 
         // btnAddAuthorization
         // 
         resources.ApplyResources(this.btnAddAuthorization, "btnAddAuthorization");
         this.btnAddAuthorization.BackgroundImage = null;
         this.btnAddAuthorization.Font = null;
         this.btnAddAuthorization.Image = global::MinoLix.SecureMe.Wizard.Properties.Resources.Add_24;
         this.btnAddAuthorization.Name = "btnAddAuthorization";
         this.btnAddAuthorization.UseVisualStyleBackColor = true;
         this.btnAddAuthorization.Click += new System.EventHandler(this.btnAddAuthorization_Click);
         // 
         // btnDeleteAccess
         // 
         resources.ApplyResources(this.btnDeleteAccess, "btnDeleteAccess");
         this.btnDeleteAccess.BackgroundImage = null;
         this.btnDeleteAccess.Font = null;
         this.btnDeleteAccess.Image = global::MinoLix.SecureMe.Wizard.Properties.Resources.Delete_24;
         this.btnDeleteAccess.Name = "btnDeleteAccess";
         this.btnDeleteAccess.UseVisualStyleBackColor = true;
         this.btnDeleteAccess.Click += new System.EventHandler(this.btnDeleteAccess_Click);
         // 
         // btnClearGrid
         // 
         resources.ApplyResources(this.btnClearGrid, "btnClearGrid");
         this.btnClearGrid.BackgroundImage = null;
         this.btnClearGrid.Font = null;
         this.btnClearGrid.Image = global::MinoLix.SecureMe.Wizard.Properties.Resources.CleanUp_24;
         this.btnClearGrid.Name = "btnClearGrid";
         this.btnClearGrid.UseVisualStyleBackColor = true;
         this.btnClearGrid.Click += new System.EventHandler(this.btnClearGrid_Click);
         // 
         // gridAuthorization
         // 
         resources.ApplyResources(this.gridAuthorization, "gridAuthorization");
         this.gridAuthorization.BackgroundImage = null;
         this.gridAuthorization.DataMember = "Authorization";
         this.gridAuthorization.DataSource = this.dsAuthorization;
         this.gridAuthorization.DisplayLayout.AddNewBox.Prompt = resources.GetString("gridAuthorization.DisplayLayout.AddNewBox.Prompt");
         this.gridAuthorization.DisplayLayout.AddNewBox.Style = Infragistics.Win.UltraWinGrid.AddNewBoxStyle.Compact;
         ultraGridColumn1.CellActivation = Infragistics.Win.UltraWinGrid.Activation.Disabled;
         ultraGridColumn1.Width = 68;
         ultraGridColumn2.Width = 124;
         ultraGridColumn3.Width = 181;
         ultraGridColumn4.ButtonDisplayStyle = Infragistics.Win.UltraWinGrid.ButtonDisplayStyle.Always;
         ultraGridColumn4.Style = Infragistics.Win.UltraWinGrid.ColumnStyle.DropDown;
         ultraGridBand1.Columns.Add(ultraGridColumn1);
         ultraGridBand1.Columns.Add(ultraGridColumn2);
         ultraGridBand1.Columns.Add(ultraGridColumn3);
         ultraGridBand1.Columns.Add(ultraGridColumn4);
         this.gridAuthorization.DisplayLayout.BandsSerializer.Add(ultraGridBand1);
         this.gridAuthorization.DisplayLayout.GroupByBox.Prompt = resources.GetString("gridAuthorization.DisplayLayout.GroupByBox.Prompt");
         this.gridAuthorization.Font = null;
         this.gridAuthorization.Layouts.Add(ultraGridLayout1);
         this.gridAuthorization.Name = "gridAuthorization";
         this.gridAuthorization.BeforeExitEditMode += new Infragistics.Win.UltraWinGrid.BeforeExitEditModeEventHandler(this.gridAuthorization_BeforeExitEditMode);
         // 
         // dsAuthorization
         // 
         this.dsAuthorization.DataSetName = "dsAuthorization";
         this.dsAuthorization.Tables.AddRange(new System.Data.DataTable[] {
            this.tblAuthorization,
            this.tblCustomField});
         // 
         // tblAuthorization
         // 
         this.tblAuthorization.Columns.AddRange(new System.Data.DataColumn[] {
            this.k_nKey,
            this.sName,
            this.sDescription,
            this.sCategory});
         this.tblAuthorization.Constraints.AddRange(new System.Data.Constraint[] {
            new System.Data.UniqueConstraint("Constraint1", new string[] {
                  "Key"}, true)});
         this.tblAuthorization.PrimaryKey = new System.Data.DataColumn[] {
            this.k_nKey};
         this.tblAuthorization.TableName = "Authorization";
         // 
         // k_nKey
         // 
         this.k_nKey.AllowDBNull = false;
         this.k_nKey.AutoIncrement = true;
         this.k_nKey.AutoIncrementSeed = ((long)(1000));
         this.k_nKey.Caption = "Clave";
         this.k_nKey.ColumnName = "Key";
         this.k_nKey.DataType = typeof(int);
         // 
         // sName
         // 
         this.sName.Caption = "Nombre";
         this.sName.ColumnName = "Name";
         // 
         // sDescription
         // 
         this.sDescription.Caption = "Descripción";
         this.sDescription.ColumnName = "Description";
         // 
         // sCategory
         // 
         this.sCategory.Caption = "Categoria";
         this.sCategory.ColumnName = "Category";
         // 
         // tblCustomField
         // 
         this.tblCustomField.Columns.AddRange(new System.Data.DataColumn[] {
            this.k_nCustomKey,
            this.sCaption,
            this.sFieldtype});
         this.tblCustomField.Constraints.AddRange(new System.Data.Constraint[] {
            new System.Data.UniqueConstraint("Constraint1", new string[] {
                  "Key"}, true)});
         this.tblCustomField.PrimaryKey = new System.Data.DataColumn[] {
            this.k_nCustomKey};
         this.tblCustomField.TableName = "CustomField";
         // 
         // k_nCustomKey
         // 
         this.k_nCustomKey.AllowDBNull = false;
         this.k_nCustomKey.AutoIncrement = true;
         this.k_nCustomKey.AutoIncrementSeed = ((long)(1000));
         this.k_nCustomKey.ColumnName = "Key";
         this.k_nCustomKey.DataType = typeof(int);
         // 
         // sCaption
         // 
         this.sCaption.ColumnName = "Caption";
         // 
         // sFieldtype
         // 
         this.sFieldtype.Caption = "Field Type";
         this.sFieldtype.ColumnName = "FieldType";
         // 
         // tableLayoutPanel3
         // 
         resources.ApplyResources(this.tableLayoutPanel3, "tableLayoutPanel3");
         this.tableLayoutPanel3.BackColor = System.Drawing.Color.White;
         this.tableLayoutPanel3.BackgroundImage = null;
         this.tableLayoutPanel3.Controls.Add(this.panel6, 0, 0);
         this.tableLayoutPanel3.Font = null;
         this.tableLayoutPanel3.Name = "tableLayoutPanel3";
         // 
         // panel6
         // 
         resources.ApplyResources(this.panel6, "panel6");
         this.panel6.BackColor = System.Drawing.Color.White;
         this.panel6.BackgroundImage = null;
         this.panel6.Controls.Add(this.pictureBox3);
         this.panel6.Controls.Add(this.label9);
         this.panel6.Controls.Add(this.label10);
         this.panel6.Font = null;
         this.panel6.Name = "panel6";
         // 
         // pictureBox3
         // 
         resources.ApplyResources(this.pictureBox3, "pictureBox3");
         this.pictureBox3.BackgroundImage = null;
         this.pictureBox3.Font = null;
         this.pictureBox3.Image = global::MinoLix.SecureMe.Wizard.Properties.Resources.DocumentsCheckOut;
         this.pictureBox3.ImageLocation = null;
         this.pictureBox3.Name = "pictureBox3";
         this.pictureBox3.TabStop = false;
         // 
         // label9
         // 
         resources.ApplyResources(this.label9, "label9");
         this.label9.Name = "label9";
         // 
         // label10
         // 
         resources.ApplyResources(this.label10, "label10");
         this.label10.Font = null;
         this.label10.Name = "label10";
         // 
         // label19
         // 
         resources.ApplyResources(this.label19, "label19");
         this.label19.Font = null;
         this.label19.Name = "label19";
         // 
         // CustomFieldSetup
         // 
         resources.ApplyResources(this.CustomFieldSetup, "CustomFieldSetup");
         this.CustomFieldSetup.Controls.Add(this.btnAddCustomField);
         this.CustomFieldSetup.Controls.Add(this.gridCustomField);
         this.CustomFieldSetup.Controls.Add(this.tableLayoutPanel4);
         this.CustomFieldSetup.Controls.Add(this.label38);
         this.CustomFieldSetup.Controls.Add(this.btnDeleteCustomField);
         this.CustomFieldSetup.Controls.Add(this.btnClearCustomField);
         this.CustomFieldSetup.Font = null;
         this.CustomFieldSetup.Name = "CustomFieldSetup";
         // 
         // btnAddCustomField
         // 
         resources.ApplyResources(this.btnAddCustomField, "btnAddCustomField");
         this.btnAddCustomField.BackgroundImage = null;
         this.btnAddCustomField.Font = null;
         this.btnAddCustomField.Image = global::MinoLix.SecureMe.Wizard.Properties.Resources.Add_24;
         this.btnAddCustomField.Name = "btnAddCustomField";
         this.btnAddCustomField.UseVisualStyleBackColor = true;
         this.btnAddCustomField.Click += new System.EventHandler(this.btnAddCustomField_Click);
         // 
         // gridCustomField
         // 
         resources.ApplyResources(this.gridCustomField, "gridCustomField");
         this.gridCustomField.BackgroundImage = null;
         this.gridCustomField.DataMember = "CustomField";
         this.gridCustomField.DataSource = this.dsAuthorization;
         this.gridCustomField.DisplayLayout.AddNewBox.Prompt = resources.GetString("gridCustomField.DisplayLayout.AddNewBox.Prompt");
         this.gridCustomField.DisplayLayout.AddNewBox.Style = Infragistics.Win.UltraWinGrid.AddNewBoxStyle.Compact;
         ultraGridColumn5.Width = 120;
         ultraGridColumn6.Width = 186;
         ultraGridColumn7.Style = Infragistics.Win.UltraWinGrid.ColumnStyle.DropDownList;
         ultraGridBand2.Columns.Add(ultraGridColumn5);
         ultraGridBand2.Columns.Add(ultraGridColumn6);
         ultraGridBand2.Columns.Add(ultraGridColumn7);
         ultraGridBand2.Override.AllowAddNew = Infragistics.Win.UltraWinGrid.AllowAddNew.Yes;
         ultraGridBand2.Override.DefaultRowHeight = 1;
         ultraGridBand2.Override.RowSizingAutoMaxLines = 1;
         this.gridCustomField.DisplayLayout.BandsSerializer.Add(ultraGridBand2);
         this.gridCustomField.DisplayLayout.GroupByBox.Prompt = resources.GetString("gridCustomField.DisplayLayout.GroupByBox.Prompt");
         this.gridCustomField.Font = null;
         this.gridCustomField.Layouts.Add(ultraGridLayout2);
         this.gridCustomField.Name = "gridCustomField";
         // 
         // tableLayoutPanel4
         // 
         resources.ApplyResources(this.tableLayoutPanel4, "tableLayoutPanel4");
         this.tableLayoutPanel4.BackColor = System.Drawing.Color.White;
         this.tableLayoutPanel4.BackgroundImage = null;
         this.tableLayoutPanel4.Controls.Add(this.panel7, 0, 0);
         this.tableLayoutPanel4.Font = null;
         this.tableLayoutPanel4.Name = "tableLayoutPanel4";
         // 
         // panel7
         // 
         resources.ApplyResources(this.panel7, "panel7");
         this.panel7.BackColor = System.Drawing.Color.White;
         this.panel7.BackgroundImage = null;
         this.panel7.Controls.Add(this.pictureBox4);
         this.panel7.Controls.Add(this.label36);
         this.panel7.Controls.Add(this.label37);
         this.panel7.Font = null;
         this.panel7.Name = "panel7";
         // 
         // pictureBox4
         // 
         resources.ApplyResources(this.pictureBox4, "pictureBox4");
         this.pictureBox4.BackgroundImage = null;
         this.pictureBox4.Font = null;
         this.pictureBox4.Image = global::MinoLix.SecureMe.Wizard.Properties.Resources.WindowDialog;
         this.pictureBox4.ImageLocation = null;
         this.pictureBox4.Name = "pictureBox4";
         this.pictureBox4.TabStop = false;
         // 
         // label36
         // 
         resources.ApplyResources(this.label36, "label36");
         this.label36.Name = "label36";
         // 
         // label37
         // 
         resources.ApplyResources(this.label37, "label37");
         this.label37.Font = null;
         this.label37.Name = "label37";
         // 
         // label38
         // 
         resources.ApplyResources(this.label38, "label38");
         this.label38.Font = null;
         this.label38.Name = "label38";
         // 
         // btnDeleteCustomField
         // 
         resources.ApplyResources(this.btnDeleteCustomField, "btnDeleteCustomField");
         this.btnDeleteCustomField.BackgroundImage = null;
         this.btnDeleteCustomField.Font = null;
         this.btnDeleteCustomField.Image = global::MinoLix.SecureMe.Wizard.Properties.Resources.Delete_24;
         this.btnDeleteCustomField.Name = "btnDeleteCustomField";
         this.btnDeleteCustomField.UseVisualStyleBackColor = true;
         this.btnDeleteCustomField.Click += new System.EventHandler(this.btnDeleteCustomField_Click);
         // 
         // btnClearCustomField
         // 
         resources.ApplyResources(this.btnClearCustomField, "btnClearCustomField");
         this.btnClearCustomField.BackgroundImage = null;
         this.btnClearCustomField.Font = null;
         this.btnClearCustomField.Image = global::MinoLix.SecureMe.Wizard.Properties.Resources.CleanUp_24;
         this.btnClearCustomField.Name = "btnClearCustomField";
         this.btnClearCustomField.UseVisualStyleBackColor = true;
         this.btnClearCustomField.Click += new System.EventHandler(this.btnClearCustomField_Click);
         // 
         // EncryptionSetup
         // 
         resources.ApplyResources(this.EncryptionSetup, "EncryptionSetup");
         this.EncryptionSetup.Controls.Add(this.label21);
         this.EncryptionSetup.Controls.Add(this.tableLayoutPanel5);
         this.EncryptionSetup.Controls.Add(this.radSHA1);
         this.EncryptionSetup.Controls.Add(this.radMD5);
         this.EncryptionSetup.Controls.Add(this.groupBox2);
         this.EncryptionSetup.Controls.Add(this.label20);
         this.EncryptionSetup.Font = null;
         this.EncryptionSetup.Name = "EncryptionSetup";
         // 
         // label21
         // 
         resources.ApplyResources(this.label21, "label21");
         this.label21.Font = null;
         this.label21.Name = "label21";
         // 
         // tableLayoutPanel5
         // 
         resources.ApplyResources(this.tableLayoutPanel5, "tableLayoutPanel5");
         this.tableLayoutPanel5.BackColor = System.Drawing.Color.White;
         this.tableLayoutPanel5.BackgroundImage = null;
         this.tableLayoutPanel5.Controls.Add(this.panel8, 0, 0);
         this.tableLayoutPanel5.Font = null;
         this.tableLayoutPanel5.Name = "tableLayoutPanel5";
         // 
         // panel8
         // 
         resources.ApplyResources(this.panel8, "panel8");
         this.panel8.BackColor = System.Drawing.Color.White;
         this.panel8.BackgroundImage = null;
         this.panel8.Controls.Add(this.pictureBox5);
         this.panel8.Controls.Add(this.label11);
         this.panel8.Controls.Add(this.label12);
         this.panel8.Font = null;
         this.panel8.Name = "panel8";
         // 
         // pictureBox5
         // 
         resources.ApplyResources(this.pictureBox5, "pictureBox5");
         this.pictureBox5.BackgroundImage = null;
         this.pictureBox5.Font = null;
         this.pictureBox5.Image = global::MinoLix.SecureMe.Wizard.Properties.Resources.KEY;
         this.pictureBox5.ImageLocation = null;
         this.pictureBox5.Name = "pictureBox5";
         this.pictureBox5.TabStop = false;
         // 
         // label11
         // 
         resources.ApplyResources(this.label11, "label11");
         this.label11.Name = "label11";
         // 
         // label12
         // 
         resources.ApplyResources(this.label12, "label12");
         this.label12.Font = null;
         this.label12.Name = "label12";
         this.label12.Tag = "  ";
         // 
         // radSHA1
         // 
         resources.ApplyResources(this.radSHA1, "radSHA1");
         this.radSHA1.BackgroundImage = null;
         this.radSHA1.Font = null;
         this.radSHA1.Name = "radSHA1";
         this.radSHA1.UseVisualStyleBackColor = true;
         // 
         // radMD5
         // 
         resources.ApplyResources(this.radMD5, "radMD5");
         this.radMD5.BackgroundImage = null;
         this.radMD5.Checked = true;
         this.radMD5.Font = null;
         this.radMD5.Name = "radMD5";
         this.radMD5.TabStop = true;
         this.radMD5.UseVisualStyleBackColor = true;
         // 
         // groupBox2
         // 
         resources.ApplyResources(this.groupBox2, "groupBox2");
         this.groupBox2.BackgroundImage = null;
         this.groupBox2.Controls.Add(this.pictureBox7);
         this.groupBox2.Controls.Add(this.label35);
         this.groupBox2.Controls.Add(this.label34);
         this.groupBox2.Controls.Add(this.label33);
         this.groupBox2.Controls.Add(this.label25);
         this.groupBox2.Controls.Add(this.label24);
         this.groupBox2.Controls.Add(this.label23);
         this.groupBox2.Controls.Add(this.label22);
         this.groupBox2.Controls.Add(this.txtPassPhrase);
         this.groupBox2.Controls.Add(this.txtInitialVector);
         this.groupBox2.Controls.Add(this.txtSaltValue);
         this.groupBox2.Font = null;
         this.groupBox2.Name = "groupBox2";
         this.groupBox2.TabStop = false;
         // 
         // pictureBox7
         // 
         resources.ApplyResources(this.pictureBox7, "pictureBox7");
         this.pictureBox7.BackgroundImage = null;
         this.pictureBox7.Font = null;
         this.pictureBox7.Image = global::MinoLix.SecureMe.Wizard.Properties.Resources.Information;
         this.pictureBox7.ImageLocation = null;
         this.pictureBox7.Name = "pictureBox7";
         this.pictureBox7.TabStop = false;
         // 
         // label35
         // 
         resources.ApplyResources(this.label35, "label35");
         this.label35.Name = "label35";
         // 
         // label34
         // 
         resources.ApplyResources(this.label34, "label34");
         this.label34.Name = "label34";
         // 
         // label33
         // 
         resources.ApplyResources(this.label33, "label33");
         this.label33.Name = "label33";
         // 
         // label25
         // 
         resources.ApplyResources(this.label25, "label25");
         this.label25.Font = null;
         this.label25.Name = "label25";
         // 
         // label24
         // 
         resources.ApplyResources(this.label24, "label24");
         this.label24.Font = null;
         this.label24.Name = "label24";
         // 
         // label23
         // 
         resources.ApplyResources(this.label23, "label23");
         this.label23.Font = null;
         this.label23.Name = "label23";
         // 
         // label22
         // 
         resources.ApplyResources(this.label22, "label22");
         this.label22.Font = null;
         this.label22.Name = "label22";
         // 
         // txtPassPhrase
         // 
         resources.ApplyResources(this.txtPassPhrase, "txtPassPhrase");
         this.txtPassPhrase.BackgroundImage = null;
         this.txtPassPhrase.Name = "txtPassPhrase";
         this.txtPassPhrase.TextChanged += new System.EventHandler(this.txtPassPhrase_TextChanged);
         this.txtPassPhrase.Click += new System.EventHandler(this.textBox4_Click);
         // 
         // txtInitialVector
         // 
         resources.ApplyResources(this.txtInitialVector, "txtInitialVector");
         this.txtInitialVector.BackgroundImage = null;
         this.txtInitialVector.Name = "txtInitialVector";
         this.txtInitialVector.TextChanged += new System.EventHandler(this.txtInitialVector_TextChanged);
         this.txtInitialVector.Click += new System.EventHandler(this.txtInitialVector_Click);
         // 
         // txtSaltValue
         // 
         resources.ApplyResources(this.txtSaltValue, "txtSaltValue");
         this.txtSaltValue.BackgroundImage = null;
         this.txtSaltValue.Name = "txtSaltValue";
         this.txtSaltValue.TextChanged += new System.EventHandler(this.txtSaltValue_TextChanged);
         // 
         // label20
         // 
         resources.ApplyResources(this.label20, "label20");
         this.label20.Font = null;
         this.label20.Name = "label20";
         // 
         // AccountSetup
         // 
         resources.ApplyResources(this.AccountSetup, "AccountSetup");
         this.AccountSetup.Controls.Add(this.label27);
         this.AccountSetup.Controls.Add(this.tableLayoutPanel6);
         this.AccountSetup.Controls.Add(this.label26);
         this.AccountSetup.Controls.Add(this.btnTestLogonScreen);
         this.AccountSetup.Controls.Add(this.btnSecurityConsole);
         this.AccountSetup.Font = null;
         this.AccountSetup.Name = "AccountSetup";
         // 
         // label27
         // 
         resources.ApplyResources(this.label27, "label27");
         this.label27.Font = null;
         this.label27.Name = "label27";
         // 
         // tableLayoutPanel6
         // 
         resources.ApplyResources(this.tableLayoutPanel6, "tableLayoutPanel6");
         this.tableLayoutPanel6.BackColor = System.Drawing.Color.White;
         this.tableLayoutPanel6.BackgroundImage = null;
         this.tableLayoutPanel6.Controls.Add(this.panel9, 0, 0);
         this.tableLayoutPanel6.Font = null;
         this.tableLayoutPanel6.Name = "tableLayoutPanel6";
         // 
         // panel9
         // 
         resources.ApplyResources(this.panel9, "panel9");
         this.panel9.BackColor = System.Drawing.Color.White;
         this.panel9.BackgroundImage = null;
         this.panel9.Controls.Add(this.pictureBox6);
         this.panel9.Controls.Add(this.label13);
         this.panel9.Controls.Add(this.label14);
         this.panel9.Font = null;
         this.panel9.Name = "panel9";
         // 
         // pictureBox6
         // 
         resources.ApplyResources(this.pictureBox6, "pictureBox6");
         this.pictureBox6.BackgroundImage = null;
         this.pictureBox6.Font = null;
         this.pictureBox6.Image = global::MinoLix.SecureMe.Wizard.Properties.Resources.UserHomeGroup;
         this.pictureBox6.ImageLocation = null;
         this.pictureBox6.Name = "pictureBox6";
         this.pictureBox6.TabStop = false;
         // 
         // label13
         // 
         resources.ApplyResources(this.label13, "label13");
         this.label13.Name = "label13";
         // 
         // label14
         // 
         resources.ApplyResources(this.label14, "label14");
         this.label14.Font = null;
         this.label14.Name = "label14";
         // 
         // label26
         // 
         resources.ApplyResources(this.label26, "label26");
         this.label26.Font = null;
         this.label26.Name = "label26";
         // 
         // btnTestLogonScreen
         // 
         resources.ApplyResources(this.btnTestLogonScreen, "btnTestLogonScreen");
         this.btnTestLogonScreen.BackgroundImage = null;
         this.btnTestLogonScreen.Font = null;
         this.btnTestLogonScreen.Name = "btnTestLogonScreen";
         this.btnTestLogonScreen.UseVisualStyleBackColor = true;
         this.btnTestLogonScreen.Click += new System.EventHandler(this.btnTestLogonScreen_Click);
         // 
         // btnSecurityConsole
         // 
         resources.ApplyResources(this.btnSecurityConsole, "btnSecurityConsole");
         this.btnSecurityConsole.BackgroundImage = null;
         this.btnSecurityConsole.Font = null;
         this.btnSecurityConsole.Name = "btnSecurityConsole";
         this.btnSecurityConsole.UseVisualStyleBackColor = true;
         this.btnSecurityConsole.Click += new System.EventHandler(this.btnSecurityConsole_Click);
         // 
         // GenerateProxyClass
         // 
         resources.ApplyResources(this.GenerateProxyClass, "GenerateProxyClass");
         this.GenerateProxyClass.Controls.Add(this.groupBox6);
         this.GenerateProxyClass.Controls.Add(this.groupBox3);
         this.GenerateProxyClass.Controls.Add(this.groupBox4);
         this.GenerateProxyClass.Controls.Add(this.tableLayoutPanel7);
         this.GenerateProxyClass.Controls.Add(this.groupBox5);
         this.GenerateProxyClass.Font = null;
         this.GenerateProxyClass.Name = "GenerateProxyClass";
         // 
         // groupBox6
         // 
         resources.ApplyResources(this.groupBox6, "groupBox6");
         this.groupBox6.BackgroundImage = null;
         this.groupBox6.Controls.Add(this.btnBuy);
         this.groupBox6.Controls.Add(this.txtLicenseKey);
         this.groupBox6.Controls.Add(this.label5);
         this.groupBox6.Controls.Add(this.pictureBox11);
         this.groupBox6.Font = null;
         this.groupBox6.Name = "groupBox6";
         this.groupBox6.TabStop = false;
         // 
         // btnBuy
         // 
         resources.ApplyResources(this.btnBuy, "btnBuy");
         this.btnBuy.BackgroundImage = null;
         this.btnBuy.Font = null;
         this.btnBuy.Name = "btnBuy";
         this.btnBuy.UseVisualStyleBackColor = true;
         this.btnBuy.Click += new System.EventHandler(this.btnBuy_Click);
         // 
         // txtLicenseKey
         // 
         resources.ApplyResources(this.txtLicenseKey, "txtLicenseKey");
         this.txtLicenseKey.BackColor = System.Drawing.Color.White;
         this.txtLicenseKey.BackgroundImage = null;
         this.txtLicenseKey.Font = null;
         this.txtLicenseKey.Name = "txtLicenseKey";
         // 
         // label5
         // 
         resources.ApplyResources(this.label5, "label5");
         this.label5.Font = null;
         this.label5.Name = "label5";
         // 
         // pictureBox11
         // 
         resources.ApplyResources(this.pictureBox11, "pictureBox11");
         this.pictureBox11.BackgroundImage = null;
         this.pictureBox11.Font = null;
         this.pictureBox11.Image = global::MinoLix.SecureMe.Wizard.Properties.Resources.Symbol_Check_2;
         this.pictureBox11.ImageLocation = null;
         this.pictureBox11.Name = "pictureBox11";
         this.pictureBox11.TabStop = false;
         // 
         // groupBox3
         // 
         resources.ApplyResources(this.groupBox3, "groupBox3");
         this.groupBox3.BackgroundImage = null;
         this.groupBox3.Controls.Add(this.radVB_Net);
         this.groupBox3.Controls.Add(this.radCSharp);
         this.groupBox3.Font = null;
         this.groupBox3.Name = "groupBox3";
         this.groupBox3.TabStop = false;
         // 
         // radVB_Net
         // 
         resources.ApplyResources(this.radVB_Net, "radVB_Net");
         this.radVB_Net.BackgroundImage = null;
         this.radVB_Net.Font = null;
         this.radVB_Net.Name = "radVB_Net";
         this.radVB_Net.UseVisualStyleBackColor = true;
         this.radVB_Net.CheckedChanged += new System.EventHandler(this.radVB_Net_CheckedChanged);
         // 
         // radCSharp
         // 
         resources.ApplyResources(this.radCSharp, "radCSharp");
         this.radCSharp.BackgroundImage = null;
         this.radCSharp.Checked = true;
         this.radCSharp.Font = null;
         this.radCSharp.Name = "radCSharp";
         this.radCSharp.TabStop = true;
         this.radCSharp.UseVisualStyleBackColor = true;
         this.radCSharp.CheckedChanged += new System.EventHandler(this.radCSharp_CheckedChanged);
         // 
         // groupBox4
         // 
         resources.ApplyResources(this.groupBox4, "groupBox4");
         this.groupBox4.BackgroundImage = null;
         this.groupBox4.Controls.Add(this.btnBrowseProject);
         this.groupBox4.Controls.Add(this.txtProject);
         this.groupBox4.Controls.Add(this.label28);
         this.groupBox4.Font = null;
         this.groupBox4.Name = "groupBox4";
         this.groupBox4.TabStop = false;
         this.groupBox4.Enter += new System.EventHandler(this.groupBox4_Enter);
         // 
         // btnBrowseProject
         // 
         resources.ApplyResources(this.btnBrowseProject, "btnBrowseProject");
         this.btnBrowseProject.BackgroundImage = null;
         this.btnBrowseProject.Font = null;
         this.btnBrowseProject.Name = "btnBrowseProject";
         this.btnBrowseProject.UseVisualStyleBackColor = true;
         // 
         // txtProject
         // 
         resources.ApplyResources(this.txtProject, "txtProject");
         this.txtProject.BackgroundImage = null;
         this.txtProject.Font = null;
         this.txtProject.Name = "txtProject";
         this.txtProject.TextChanged += new System.EventHandler(this.txtProject_TextChanged);
         // 
         // label28
         // 
         resources.ApplyResources(this.label28, "label28");
         this.label28.Font = null;
         this.label28.Name = "label28";
         // 
         // tableLayoutPanel7
         // 
         resources.ApplyResources(this.tableLayoutPanel7, "tableLayoutPanel7");
         this.tableLayoutPanel7.BackColor = System.Drawing.Color.White;
         this.tableLayoutPanel7.BackgroundImage = null;
         this.tableLayoutPanel7.Controls.Add(this.panel10, 0, 0);
         this.tableLayoutPanel7.Font = null;
         this.tableLayoutPanel7.Name = "tableLayoutPanel7";
         // 
         // panel10
         // 
         resources.ApplyResources(this.panel10, "panel10");
         this.panel10.BackColor = System.Drawing.Color.White;
         this.panel10.BackgroundImage = null;
         this.panel10.Controls.Add(this.pictureBox8);
         this.panel10.Controls.Add(this.label15);
         this.panel10.Controls.Add(this.label16);
         this.panel10.Font = null;
         this.panel10.Name = "panel10";
         // 
         // pictureBox8
         // 
         resources.ApplyResources(this.pictureBox8, "pictureBox8");
         this.pictureBox8.BackgroundImage = null;
         this.pictureBox8.Font = null;
         this.pictureBox8.Image = global::MinoLix.SecureMe.Wizard.Properties.Resources.CODEFILE;
         this.pictureBox8.ImageLocation = null;
         this.pictureBox8.Name = "pictureBox8";
         this.pictureBox8.TabStop = false;
         // 
         // label15
         // 
         resources.ApplyResources(this.label15, "label15");
         this.label15.Name = "label15";
         // 
         // label16
         // 
         resources.ApplyResources(this.label16, "label16");
         this.label16.Font = null;
         this.label16.Name = "label16";
         // 
         // groupBox5
         // 
         resources.ApplyResources(this.groupBox5, "groupBox5");
         this.groupBox5.BackgroundImage = null;
         this.groupBox5.Controls.Add(this.btnBrowseSaveAs);
         this.groupBox5.Controls.Add(this.txtSaveAs);
         this.groupBox5.Controls.Add(this.label29);
         this.groupBox5.Font = null;
         this.groupBox5.Name = "groupBox5";
         this.groupBox5.TabStop = false;
         // 
         // btnBrowseSaveAs
         // 
         resources.ApplyResources(this.btnBrowseSaveAs, "btnBrowseSaveAs");
         this.btnBrowseSaveAs.BackgroundImage = null;
         this.btnBrowseSaveAs.Font = null;
         this.btnBrowseSaveAs.Name = "btnBrowseSaveAs";
         this.btnBrowseSaveAs.UseVisualStyleBackColor = true;
         this.btnBrowseSaveAs.Click += new System.EventHandler(this.btnBrowseSaveAs_Click);
         // 
         // txtSaveAs
         // 
         resources.ApplyResources(this.txtSaveAs, "txtSaveAs");
         this.txtSaveAs.BackColor = System.Drawing.Color.White;
         this.txtSaveAs.BackgroundImage = null;
         this.txtSaveAs.Font = null;
         this.txtSaveAs.Name = "txtSaveAs";
         this.txtSaveAs.ReadOnly = true;
         this.txtSaveAs.TextChanged += new System.EventHandler(this.txtSaveAs_TextChanged);
         // 
         // label29
         // 
         resources.ApplyResources(this.label29, "label29");
         this.label29.Font = null;
         this.label29.Name = "label29";
         // 
         // FinishSetup
         // 
         resources.ApplyResources(this.FinishSetup, "FinishSetup");
         this.FinishSetup.Controls.Add(this.pictureBox9);
         this.FinishSetup.Controls.Add(this.btnCopy);
         this.FinishSetup.Controls.Add(this.label30);
         this.FinishSetup.Controls.Add(this.label4);
         this.FinishSetup.Controls.Add(this.txtProxyCode);
         this.FinishSetup.Controls.Add(this.tableLayoutPanel8);
         this.FinishSetup.Font = null;
         this.FinishSetup.Name = "FinishSetup";
         // 
         // pictureBox9
         // 
         resources.ApplyResources(this.pictureBox9, "pictureBox9");
         this.pictureBox9.BackgroundImage = null;
         this.pictureBox9.Font = null;
         this.pictureBox9.Image = global::MinoLix.SecureMe.Wizard.Properties.Resources.Information;
         this.pictureBox9.ImageLocation = null;
         this.pictureBox9.Name = "pictureBox9";
         this.pictureBox9.TabStop = false;
         // 
         // btnCopy
         // 
         resources.ApplyResources(this.btnCopy, "btnCopy");
         this.btnCopy.BackgroundImage = null;
         this.btnCopy.Font = null;
         this.btnCopy.Image = global::MinoLix.SecureMe.Wizard.Properties.Resources.Copy;
         this.btnCopy.Name = "btnCopy";
         this.btnCopy.UseVisualStyleBackColor = true;
         this.btnCopy.Click += new System.EventHandler(this.btnCopy_Click);
         // 
         // label30
         // 
         resources.ApplyResources(this.label30, "label30");
         this.label30.Font = null;
         this.label30.Name = "label30";
         // 
         // label4
         // 
         resources.ApplyResources(this.label4, "label4");
         this.label4.Font = null;
         this.label4.Name = "label4";
         // 
         // txtProxyCode
         // 
         resources.ApplyResources(this.txtProxyCode, "txtProxyCode");
         this.txtProxyCode.BackgroundImage = null;
         this.txtProxyCode.Font = null;
         this.txtProxyCode.Name = "txtProxyCode";
         // 
         // tableLayoutPanel8
         // 
         resources.ApplyResources(this.tableLayoutPanel8, "tableLayoutPanel8");
         this.tableLayoutPanel8.BackColor = System.Drawing.Color.White;
         this.tableLayoutPanel8.BackgroundImage = null;
         this.tableLayoutPanel8.Controls.Add(this.panel11, 0, 0);
         this.tableLayoutPanel8.Font = null;
         this.tableLayoutPanel8.Name = "tableLayoutPanel8";
         // 
         // panel11
         // 
         resources.ApplyResources(this.panel11, "panel11");
         this.panel11.BackColor = System.Drawing.Color.White;
         this.panel11.BackgroundImage = null;
         this.panel11.Controls.Add(this.pictureBox10);
         this.panel11.Controls.Add(this.label17);
         this.panel11.Controls.Add(this.label18);
         this.panel11.Font = null;
         this.panel11.Name = "panel11";
         // 
         // pictureBox10
         // 
         resources.ApplyResources(this.pictureBox10, "pictureBox10");
         this.pictureBox10.BackgroundImage = null;
         this.pictureBox10.Font = null;
         this.pictureBox10.Image = global::MinoLix.SecureMe.Wizard.Properties.Resources.Approved;
         this.pictureBox10.ImageLocation = null;
         this.pictureBox10.Name = "pictureBox10";
         this.pictureBox10.TabStop = false;
         // 
         // label17
         // 
         resources.ApplyResources(this.label17, "label17");
         this.label17.Name = "label17";
         // 
         // label18
         // 
         resources.ApplyResources(this.label18, "label18");
         this.label18.Font = null;
         this.label18.Name = "label18";
         // 
         // btnSaveWizardValues
         // 
         resources.ApplyResources(this.btnSaveWizardValues, "btnSaveWizardValues");
         this.btnSaveWizardValues.BackgroundImage = null;
         this.btnSaveWizardValues.Font = null;
         this.btnSaveWizardValues.Image = global::MinoLix.SecureMe.Wizard.Properties.Resources.Save2;
         this.btnSaveWizardValues.Name = "btnSaveWizardValues";
         this.btnSaveWizardValues.UseVisualStyleBackColor = true;
         this.btnSaveWizardValues.Click += new System.EventHandler(this.btnSaveWizardValues_Click);
         // 
         // WizardControl
         // 
         resources.ApplyResources(this.WizardControl, "WizardControl");
         this.WizardControl.BackgroundImage = null;
         this.WizardControl.Controls.Add(this.ultraTabSharedControlsPage1);
         this.WizardControl.Controls.Add(this.WelcomeScreen);
         this.WizardControl.Controls.Add(this.DataSourceSetip);
         this.WizardControl.Controls.Add(this.AuthorizationsSetup);
         this.WizardControl.Controls.Add(this.EncryptionSetup);
         this.WizardControl.Controls.Add(this.AccountSetup);
         this.WizardControl.Controls.Add(this.GenerateProxyClass);
         this.WizardControl.Controls.Add(this.FinishSetup);
         this.WizardControl.Controls.Add(this.CustomFieldSetup);
         this.WizardControl.Font = null;
         this.WizardControl.Name = "WizardControl";
         this.WizardControl.SharedControlsPage = this.ultraTabSharedControlsPage1;
         this.WizardControl.Style = Infragistics.Win.UltraWinTabControl.UltraTabControlStyle.Wizard;
         ultraTab1.Key = "Welcome";
         ultraTab1.TabPage = this.WelcomeScreen;
         ultraTab2.Key = "DataSourceSetup";
         ultraTab2.TabPage = this.DataSourceSetip;
         ultraTab3.Key = "AuthorizationSetup";
         ultraTab3.TabPage = this.AuthorizationsSetup;
         ultraTab4.Key = "CustomFieldSetup";
         ultraTab4.TabPage = this.CustomFieldSetup;
         ultraTab5.Key = "EncriptationSetup";
         ultraTab5.TabPage = this.EncryptionSetup;
         ultraTab6.Key = "AccountSetup";
         ultraTab6.TabPage = this.AccountSetup;
         ultraTab7.Key = "GenerateProxySetup";
         ultraTab7.TabPage = this.GenerateProxyClass;
         ultraTab8.Key = "Finish";
         ultraTab8.TabPage = this.FinishSetup;
         this.WizardControl.Tabs.AddRange(new Infragistics.Win.UltraWinTabControl.UltraTab[] {
            ultraTab1,
            ultraTab2,
            ultraTab3,
            ultraTab4,
            ultraTab5,
            ultraTab6,
            ultraTab7,
            ultraTab8});
         this.WizardControl.SelectedTabChanged += new Infragistics.Win.UltraWinTabControl.SelectedTabChangedEventHandler(this.WizardControl_SelectedTabChanged);
         // 
         // ultraTabSharedControlsPage1
         // 
         resources.ApplyResources(this.ultraTabSharedControlsPage1, "ultraTabSharedControlsPage1");
         this.ultraTabSharedControlsPage1.Font = null;
         this.ultraTabSharedControlsPage1.Name = "ultraTabSharedControlsPage1";
         // 
         // btnFinish
         // 
         resources.ApplyResources(this.btnFinish, "btnFinish");
         this.btnFinish.BackgroundImage = null;
         this.btnFinish.Font = null;
         this.btnFinish.Image = global::MinoLix.SecureMe.Wizard.Properties.Resources.ThumbsUp;
         this.btnFinish.Name = "btnFinish";
         this.btnFinish.UseVisualStyleBackColor = true;
         this.btnFinish.Click += new System.EventHandler(this.btnFinish_Click);
         // 
         // btnCancel
         // 
         resources.ApplyResources(this.btnCancel, "btnCancel");
         this.btnCancel.BackgroundImage = null;
         this.btnCancel.Font = null;
         this.btnCancel.Image = global::MinoLix.SecureMe.Wizard.Properties.Resources.ThumbsDown;
         this.btnCancel.Name = "btnCancel";
         this.btnCancel.UseVisualStyleBackColor = true;
         this.btnCancel.Click += new System.EventHandler(this.button3_Click);
         // 
         // btnNext
         // 
         resources.ApplyResources(this.btnNext, "btnNext");
         this.btnNext.BackgroundImage = null;
         this.btnNext.Font = null;
         this.btnNext.Image = global::MinoLix.SecureMe.Wizard.Properties.Resources.ArrowRight;
         this.btnNext.Name = "btnNext";
         this.btnNext.UseVisualStyleBackColor = true;
         this.btnNext.Click += new System.EventHandler(this.button2_Click);
         // 
         // btnBack
         // 
         resources.ApplyResources(this.btnBack, "btnBack");
         this.btnBack.BackgroundImage = null;
         this.btnBack.Font = null;
         this.btnBack.Image = global::MinoLix.SecureMe.Wizard.Properties.Resources.ArrowLeft;
         this.btnBack.Name = "btnBack";
         this.btnBack.UseVisualStyleBackColor = true;
         this.btnBack.Click += new System.EventHandler(this.button1_Click);
         // 
         // tableLayoutPanel1
         // 
         resources.ApplyResources(this.tableLayoutPanel1, "tableLayoutPanel1");
         this.tableLayoutPanel1.BackgroundImage = null;
         this.tableLayoutPanel1.Controls.Add(this.panel4, 0, 0);
         this.tableLayoutPanel1.Font = null;
         this.tableLayoutPanel1.Name = "tableLayoutPanel1";
         // 
         // panel4
         // 
         resources.ApplyResources(this.panel4, "panel4");
         this.panel4.BackgroundImage = null;
         this.panel4.Controls.Add(this.btnBack);
         this.panel4.Controls.Add(this.btnCancel);
         this.panel4.Controls.Add(this.btnNext);
         this.panel4.Controls.Add(this.btnSaveWizardValues);
         this.panel4.Controls.Add(this.btnFinish);
         this.panel4.Font = null;
         this.panel4.Name = "panel4";
         // 
         // LoadWizardValuesDialog
         // 
         this.LoadWizardValuesDialog.FileName = "SecureMe_WizardValues.xml";
         resources.ApplyResources(this.LoadWizardValuesDialog, "LoadWizardValuesDialog");
         // 
         // SaveWizardValueDialog
         // 
         this.SaveWizardValueDialog.DefaultExt = "xml";
         this.SaveWizardValueDialog.FileName = "SecureMe_WizardValues.xml";
         resources.ApplyResources(this.SaveWizardValueDialog, "SaveWizardValueDialog");
         // 
         // ProxyClassDialog
         // 
         resources.ApplyResources(this.ProxyClassDialog, "ProxyClassDialog");
         // 
         // frmWizard
         // 
         resources.ApplyResources(this, "$this");
         this.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font;
         this.BackgroundImage = null;
         this.ControlBox = false;
         this.Controls.Add(this.tableLayoutPanel1);
         this.Controls.Add(this.WizardControl);
         this.Font = null;
         this.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog;
         this.Icon = null;
         this.Name = "frmWizard";
         this.Load += new System.EventHandler(this.frmWizard_Load);
         this.WelcomeScreen.ResumeLayout(false);
         this.panel1.ResumeLayout(false);
         this.panel3.ResumeLayout(false);
         this.panel2.ResumeLayout(false);
         ((System.ComponentModel.ISupportInitialize)(this.pictureBox1)).EndInit();
         this.DataSourceSetip.ResumeLayout(false);
         this.DataSourceSetip.PerformLayout();
         this.tableLayoutPanel2.ResumeLayout(false);
         this.panel5.ResumeLayout(false);
         this.panel5.PerformLayout();
         ((System.ComponentModel.ISupportInitialize)(this.pictureBox2)).EndInit();
         this.groupBox1.ResumeLayout(false);
         this.groupBox1.PerformLayout();
         this.AuthorizationsSetup.ResumeLayout(false);
         this.AuthorizationsSetup.PerformLayout();
         ((System.ComponentModel.ISupportInitialize)(this.gridAuthorization)).EndInit();
         ((System.ComponentModel.ISupportInitialize)(this.dsAuthorization)).EndInit();
         ((System.ComponentModel.ISupportInitialize)(this.tblAuthorization)).EndInit();
         ((System.ComponentModel.ISupportInitialize)(this.tblCustomField)).EndInit();
         this.tableLayoutPanel3.ResumeLayout(false);
         this.panel6.ResumeLayout(false);
         this.panel6.PerformLayout();
         ((System.ComponentModel.ISupportInitialize)(this.pictureBox3)).EndInit();
         this.CustomFieldSetup.ResumeLayout(false);
         this.CustomFieldSetup.PerformLayout();
         ((System.ComponentModel.ISupportInitialize)(this.gridCustomField)).EndInit();
         this.tableLayoutPanel4.ResumeLayout(false);
         this.panel7.ResumeLayout(false);
         this.panel7.PerformLayout();
         ((System.ComponentModel.ISupportInitialize)(this.pictureBox4)).EndInit();
         this.EncryptionSetup.ResumeLayout(false);
         this.EncryptionSetup.PerformLayout();
         this.tableLayoutPanel5.ResumeLayout(false);
         this.panel8.ResumeLayout(false);
         this.panel8.PerformLayout();
         ((System.ComponentModel.ISupportInitialize)(this.pictureBox5)).EndInit();
         this.groupBox2.ResumeLayout(false);
         this.groupBox2.PerformLayout();
         ((System.ComponentModel.ISupportInitialize)(this.pictureBox7)).EndInit();
         this.AccountSetup.ResumeLayout(false);
         this.tableLayoutPanel6.ResumeLayout(false);
         this.panel9.ResumeLayout(false);
         this.panel9.PerformLayout();
         ((System.ComponentModel.ISupportInitialize)(this.pictureBox6)).EndInit();
         this.GenerateProxyClass.ResumeLayout(false);
         this.groupBox6.ResumeLayout(false);
         this.groupBox6.PerformLayout();
         ((System.ComponentModel.ISupportInitialize)(this.pictureBox11)).EndInit();
         this.groupBox3.ResumeLayout(false);
         this.groupBox3.PerformLayout();
         this.groupBox4.ResumeLayout(false);
         this.groupBox4.PerformLayout();
         this.tableLayoutPanel7.ResumeLayout(false);
         this.panel10.ResumeLayout(false);
         this.panel10.PerformLayout();
         ((System.ComponentModel.ISupportInitialize)(this.pictureBox8)).EndInit();
         this.groupBox5.ResumeLayout(false);
         this.groupBox5.PerformLayout();
         this.FinishSetup.ResumeLayout(false);
         this.FinishSetup.PerformLayout();
         ((System.ComponentModel.ISupportInitialize)(this.pictureBox9)).EndInit();
         this.tableLayoutPanel8.ResumeLayout(false);
         this.panel11.ResumeLayout(false);
         this.panel11.PerformLayout();
         ((System.ComponentModel.ISupportInitialize)(this.pictureBox10)).EndInit();
         ((System.ComponentModel.ISupportInitialize)(this.WizardControl)).EndInit();
         this.WizardControl.ResumeLayout(false);
         this.tableLayoutPanel1.ResumeLayout(false);
         this.panel4.ResumeLayout(false);
         this.ResumeLayout(false);

      }
      #endregion
   }
}
