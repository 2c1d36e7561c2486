/*
 * Builds a fixed-border, non-resizable dialog at 95% opacity, holding a label, a picture and two
 * buttons that close it with OK or Retry. Position, size and text for each control come from the
 * form's embedded resources.
 */
using System;
using System.Drawing;
using System.Resources;
using System.Windows.Forms;

namespace Dialogs
{
	internal class AboutDialog : global::System.Windows.Forms.Form
	{
		public AboutDialog()
		{
			InitializeComponent();
		}

		protected override void Dispose(bool disposing)
		{
			if (disposing && components != null)
			{
				components.Dispose();
			}
			base.Dispose(disposing);
		}

		private void InitializeComponent()
		{
			global::System.ComponentModel.ComponentResourceManager componentResourceManager = new global::System.ComponentModel.ComponentResourceManager(typeof(AboutDialog));
			messageLabel = new global::System.Windows.Forms.Label();
			okButton = new global::System.Windows.Forms.Button();
			retryButton = new global::System.Windows.Forms.Button();
			pictureBox = new global::System.Windows.Forms.PictureBox();
			((global::System.ComponentModel.ISupportInitialize)pictureBox).BeginInit();
			SuspendLayout();
			componentResourceManager.ApplyResources(messageLabel, Utilities.TextHelpers.DecodeBase64Unicode("bABhAGIAZQBsADEA"));
			messageLabel.Name = Utilities.TextHelpers.DecodeBase64Unicode("bABhAGIAZQBsADEA");
			okButton.DialogResult = global::System.Windows.Forms.DialogResult.OK;
			componentResourceManager.ApplyResources(okButton, Utilities.TextHelpers.DecodeBase64Unicode("YgB0AG4ATwBLAA=="));
			okButton.Name = Utilities.TextHelpers.DecodeBase64Unicode("YgB0AG4ATwBLAA==");
			okButton.UseVisualStyleBackColor = true;
			okButton.Click += new global::System.EventHandler(okButton_Click);
			retryButton.DialogResult = global::System.Windows.Forms.DialogResult.Retry;
			retryButton.Image = global::MinoLix.SecureMe.Properties.Resources.JFPazM8fc1;
			componentResourceManager.ApplyResources(retryButton, Utilities.TextHelpers.DecodeBase64Unicode("YgB0AG4AQQBsAHQAZQByAG4AYQB0AGUAQwByAGUAZABlAG4AdABpAGEAbABzAA=="));
			retryButton.Name = Utilities.TextHelpers.DecodeBase64Unicode("YgB0AG4AQQBsAHQAZQByAG4AYQB0AGUAQwByAGUAZABlAG4AdABpAGEAbABzAA==");
			retryButton.UseVisualStyleBackColor = true;
			pictureBox.Image = global::MinoLix.SecureMe.Properties.Resources.hy;
			componentResourceManager.ApplyResources(pictureBox, Utilities.TextHelpers.DecodeBase64Unicode("cABpAGMAdAB1AHIAZQBCAG8AeAAxAA=="));
			pictureBox.Name = Utilities.TextHelpers.DecodeBase64Unicode("cABpAGMAdAB1AHIAZQBCAG8AeAAxAA==");
			pictureBox.TabStop = false;
			AcceptButton = okButton;
			componentResourceManager.ApplyResources(this, Utilities.TextHelpers.DecodeBase64Unicode("JAB0AGgAaQBzAA=="));
			AutoScaleMode = global::System.Windows.Forms.AutoScaleMode.Font;
			Controls.Add(retryButton);
			Controls.Add(okButton);
			Controls.Add(pictureBox);
			Controls.Add(messageLabel);
			FormBorderStyle = global::System.Windows.Forms.FormBorderStyle.FixedDialog;
			MaximizeBox = false;
			MinimizeBox = false;
			Name = Utilities.TextHelpers.DecodeBase64Unicode("TgBvAHQAQQB1AHQAaABvAHIAaQB6AGUAZABGAG8AcgBtAA==");
			Opacity = 0.95;
			ShowInTaskbar = false;
			((global::System.ComponentModel.ISupportInitialize)pictureBox).EndInit();
			ResumeLayout(false);
			PerformLayout();
		}

		private void okButton_Click(object sender, global::System.EventArgs e)
		{
		}

		private global::System.ComponentModel.IContainer components;

		private global::System.Windows.Forms.Label messageLabel;

		private global::System.Windows.Forms.PictureBox pictureBox;

		private global::System.Windows.Forms.Button okButton;

		private global::System.Windows.Forms.Button retryButton;
	}
}
