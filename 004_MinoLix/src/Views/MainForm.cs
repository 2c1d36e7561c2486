/*
 * Hosts a ManagementPanel that fills the form above a single button. The optional constructor
 * builds the designer layout first, then picks which of four tabs the panel enables. The button
 * carries DialogResult OK. On click, if the panel reports unsaved changes, it asks whether to save
 * and saves policies on Yes.
 */
using System;
using System.ComponentModel;
using System.Drawing;
using System.Windows.Forms;
using Management;

namespace Views
{
	/// <summary>
	/// Description of MainForm.
	/// </summary>
	
	internal class MainForm : Form
	{
		private System.ComponentModel.IContainer components;
		private Management.ManagementPanel securityConsoleControl;
		private System.Windows.Forms.Button button1;
		
		public MainForm()
		{
			this.InitializeComponent();
		}
		
		/// <summary>
		/// Chaining to the parameterless constructor ensures the panel exists before EnableTabs
		/// runs.
		/// </summary>
		public MainForm(bool users, bool roles, bool policies, bool auditTrail) : this()
		{
			securityConsoleControl.EnableTabs(users, roles, policies, auditTrail);
		}
		
		void Button1Click(object sender, EventArgs e)
		{
			if(securityConsoleControl.HasUnsavedChanges)
			{
				DialogResult result = MessageBox.Show(LocalizedResources2.LocalizedStrings.LocalizedText56,LocalizedResources2.LocalizedStrings.LocalizedText51,MessageBoxButtons.YesNo,MessageBoxIcon.Question);
				// On No, nothing is saved, and a modally shown form still closes through the
				// button's DialogResult.
				if(result == DialogResult.Yes)
				{
					securityConsoleControl.SavePolicies();
				}
			}
		}
		
		protected override void Dispose(bool disposing)
		{
			// Child components are released only on explicit disposal, not from a finalizer.
			if (disposing) {
				if (components != null) {
					components.Dispose();
				}
			}
			base.Dispose(disposing);
		}
		
		/// <summary>
		/// This method is required for Windows Forms designer support.
		/// Do not change the method contents inside the source code editor. The Forms designer might
		/// not be able to load this method if it was changed manually.
		/// </summary>
		private void InitializeComponent()
		{
			System.ComponentModel.ComponentResourceManager resources = new System.ComponentModel.ComponentResourceManager(typeof(MainForm));
			this.securityConsoleControl = new Management.ManagementPanel();
			this.button1 = new System.Windows.Forms.Button();
			this.SuspendLayout();
			// 
			// securityConsoleControl
			// 
			this.securityConsoleControl.Anchor = ((System.Windows.Forms.AnchorStyles)((((System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Bottom) 
								| System.Windows.Forms.AnchorStyles.Left) 
								| System.Windows.Forms.AnchorStyles.Right)));
			this.securityConsoleControl.Location = new System.Drawing.Point(6, 7);
			this.securityConsoleControl.MinimumSize = new System.Drawing.Size(771, 386);
			this.securityConsoleControl.Name = Utilities.TextHelpers.DecodeBase64Unicode("cwBlAGMAdQByAGkAdAB5AEMAbwBuAHMAbwBsAGUAQwBvAG4AdAByAG8AbAAxAA==");
			this.securityConsoleControl.Size = new System.Drawing.Size(771, 386);
			this.securityConsoleControl.TabIndex = 0;
			// 
			// button1
			// 
			this.button1.Anchor = ((System.Windows.Forms.AnchorStyles)((System.Windows.Forms.AnchorStyles.Bottom | System.Windows.Forms.AnchorStyles.Right)));
			this.button1.DialogResult = System.Windows.Forms.DialogResult.OK;
			this.button1.ImeMode = System.Windows.Forms.ImeMode.NoControl;
			this.button1.Location = new System.Drawing.Point(645, 399);
			this.button1.Name = Utilities.TextHelpers.DecodeBase64Unicode("YgB0AG4AQwBsAG8AcwBlAA==");
			this.button1.Size = new System.Drawing.Size(132, 32);
			this.button1.TabIndex = 10;
			this.button1.Text = Utilities.TextHelpers.DecodeBase64Unicode("QwBsAG8AcwBlAA==");
			this.button1.UseVisualStyleBackColor = true;
			this.button1.Click += new System.EventHandler(this.Button1Click);
			// 
			// MainForm
			// 
			this.AutoScaleDimensions = new System.Drawing.SizeF(6F, 13F);
			this.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font;
			this.ClientSize = new System.Drawing.Size(779, 443);
			this.Controls.Add(this.button1);
			this.Controls.Add(this.securityConsoleControl);
			this.Icon = ((System.Drawing.Icon)(resources.GetObject(Utilities.TextHelpers.DecodeBase64Unicode("JAB0AGgAaQBzAC4ASQBjAG8AbgA="))));
			this.Name = Utilities.TextHelpers.DecodeBase64Unicode("UwBlAGMAdQByAGkAdAB5AEMAbwBuAHMAbwBsAGUARgBvAHIAbQA=");
			this.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen;
			this.Text = Utilities.TextHelpers.DecodeBase64Unicode("UwBlAGMAdQByAGkAdAB5ACAAQwBvAG4AcwBvAGwAZQA=");
			this.ResumeLayout(false);

		}
	}
}
