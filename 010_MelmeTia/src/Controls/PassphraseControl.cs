/*
 * Lets a user change their pass phrase: three masked fields are checked locally and, if they pass,
 * the current and new phrases are sent with UserID to the web service. The host must set UserID
 * before the button is used. When the service returns true a confirmation box is shown and
 * PassphraseUpdated is raised. A local validation failure is shown in the red message label, and
 * the call is not made.
 */
using System;
using System.ComponentModel;
using System.Windows.Forms;
using LandaRen.TraceVoice.Lib.Utilities;

namespace MelmeTia.Controls
{
    [System.ComponentModel.DesignerCategory("Code")]
    public class PassphraseControl : System.Windows.Forms.UserControl
    {
        private System.ComponentModel.IContainer components = null;
        private System.Windows.Forms.Label label1;
        private Telerik.WinControls.UI.RadTextBox currentPassphraseTextBox;
        private Telerik.WinControls.UI.RadLabel instructionsLabel;
        private Telerik.WinControls.UI.RadTextBox newPassphraseTextBox;
        private Telerik.WinControls.UI.RadTextBox confirmNewPassphraseTextBox;
        private Telerik.WinControls.UI.RadButton updatePassphraseButton;
        private System.Windows.Forms.Label messageLabel;
        private System.Windows.Forms.Label confirmPassphraseLabel;
        private System.Windows.Forms.Label newPassphraseLabel;
        private System.Windows.Forms.Label currentPassphraseLabel;
        
        public event EventHandler PassphraseUpdated;
        /// <summary>
        /// Sent encrypted as the account whose pass phrase is changed.
        /// </summary>
        public string UserID { get; set; }

        public PassphraseControl()
        {
            Utility.AddToDiagnosticsLog("Inside PassphraseControl Constructor");
            InitializeComponent();
            // Set after InitializeComponent so this color replaces the white assigned there.
            this.BackColor = Utility.TraceYellow4;
        }

        private void updatePassphraseButton_Click(object sender, EventArgs e)
        {
            Utility.AddToDiagnosticsLog("Inside updatePassphraseButton_Click");
            // Checks run in this order and stop at the first failure, so only one message shows at
            // a time.
            if (String.IsNullOrEmpty(this.currentPassphraseTextBox.Text) ||
                String.IsNullOrEmpty(this.newPassphraseTextBox.Text) ||
                String.IsNullOrEmpty(this.confirmNewPassphraseTextBox.Text))
            {
                this.messageLabel.Text = "All fields above are required";
                return;
            }

            // Case is ignored here: "MyPhrase" and "myphrase" count as the same phrase.
            if (currentPassphraseTextBox.Text.ToLower() == newPassphraseTextBox.Text.ToLower())
            {
                this.messageLabel.Text = "New pass phrase cannot be the same as current one";
                return;
            }

            // Unlike the check above, this comparison is exact, case included.
            if (this.newPassphraseTextBox.Text != this.confirmNewPassphraseTextBox.Text)
            {
                this.messageLabel.Text = "New pass phrases do not match";
                return;
            }

            // Both bounds are inclusive: 15 or 50 characters pass, 14 or 51 fail.
            if (this.newPassphraseTextBox.Text.Length < 15 || this.newPassphraseTextBox.Text.Length > 50)
            {
                this.messageLabel.Text = "Pass phrase must be between 15 and 50 characters";
                return;
            }

            // Each value is encrypted separately before the call; a false result leaves the
            // message label unchanged and raises no event.
            if (Utility.GetWebServiceInstance().ChangePassphrase(Encryption.EncryptString(this.UserID),
                Encryption.EncryptString(this.currentPassphraseTextBox.Text), 
                Encryption.EncryptString(this.newPassphraseTextBox.Text)))
            {
                MessageBox.Show("Your Pass Phrase has been updated!");
                // Raised only after the user closes the message box, since MessageBox.Show blocks
                // until then.
                this.PassphraseUpdated(this, null);
                Utility.AddToDiagnosticsLog("Inside updatePassphraseButton_Click passphrase updated successfully");
            }
            
            Utility.AddToDiagnosticsLog("Finished updatePassphraseButton_Click");
        }

        private void currentPassphraseTextBox_TextChanging(object sender, Telerik.WinControls.TextChangingEventArgs e)
        {
            // Masking is turned on when the text starts to change rather than at setup; the two
            // handlers below do the same for their boxes.
            this.currentPassphraseTextBox.PasswordChar = '*';
        }

        private void newPassphraseTextBox_TextChanging(object sender, Telerik.WinControls.TextChangingEventArgs e)
        {
            this.newPassphraseTextBox.PasswordChar = '*';
        }

        private void confirmNewPassphraseTextBox_TextChanging(object sender, Telerik.WinControls.TextChangingEventArgs e)
        {
            this.confirmNewPassphraseTextBox.PasswordChar = '*';
        }

        protected override void Dispose(bool disposing)
        {
            if (disposing && (components != null))
            {
                components.Dispose();
            }
            base.Dispose(disposing);
        }

        private void InitializeComponent()
        {
            this.label1 = new System.Windows.Forms.Label();
            this.currentPassphraseTextBox = new Telerik.WinControls.UI.RadTextBox();
            this.instructionsLabel = new Telerik.WinControls.UI.RadLabel();
            this.newPassphraseTextBox = new Telerik.WinControls.UI.RadTextBox();
            this.confirmNewPassphraseTextBox = new Telerik.WinControls.UI.RadTextBox();
            this.updatePassphraseButton = new Telerik.WinControls.UI.RadButton();
            this.messageLabel = new System.Windows.Forms.Label();
            this.confirmPassphraseLabel = new System.Windows.Forms.Label();
            this.newPassphraseLabel = new System.Windows.Forms.Label();
            this.currentPassphraseLabel = new System.Windows.Forms.Label();
            ((System.ComponentModel.ISupportInitialize)(this.currentPassphraseTextBox)).BeginInit();
            ((System.ComponentModel.ISupportInitialize)(this.instructionsLabel)).BeginInit();
            ((System.ComponentModel.ISupportInitialize)(this.newPassphraseTextBox)).BeginInit();
            ((System.ComponentModel.ISupportInitialize)(this.confirmNewPassphraseTextBox)).BeginInit();
            ((System.ComponentModel.ISupportInitialize)(this.updatePassphraseButton)).BeginInit();
            this.SuspendLayout();
            // 
            // label1
            // 
            this.label1.AutoSize = true;
            this.label1.Font = new System.Drawing.Font("Microsoft Sans Serif", 9F, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, ((byte)(0)));
            this.label1.Location = new System.Drawing.Point(4, 4);
            this.label1.Margin = new System.Windows.Forms.Padding(1, 1, 1, 0);
            this.label1.Name = "label1";
            this.label1.Size = new System.Drawing.Size(140, 15);
            this.label1.TabIndex = 0;
            this.label1.Text = "Change Pass Phrase";
            // 
            // currentPassphraseTextBox
            // 
            this.currentPassphraseTextBox.Location = new System.Drawing.Point(78, 68);
            this.currentPassphraseTextBox.Margin = new System.Windows.Forms.Padding(1);
            this.currentPassphraseTextBox.Name = "currentPassphraseTextBox";
            this.currentPassphraseTextBox.NullText = "Your Current Pass Phrase";
            this.currentPassphraseTextBox.Size = new System.Drawing.Size(154, 20);
            this.currentPassphraseTextBox.TabIndex = 5;
            this.currentPassphraseTextBox.TabStop = false;
            this.currentPassphraseTextBox.ThemeName = "Breeze";
            this.currentPassphraseTextBox.TextChanging += new Telerik.WinControls.TextChangingEventHandler(this.currentPassphraseTextBox_TextChanging);
            // 
            // instructionsLabel
            // 
            this.instructionsLabel.AutoSize = false;
            this.instructionsLabel.BackColor = System.Drawing.Color.White;
            this.instructionsLabel.Location = new System.Drawing.Point(7, 20);
            this.instructionsLabel.Margin = new System.Windows.Forms.Padding(1);
            this.instructionsLabel.Name = "instructionsLabel";
            this.instructionsLabel.Size = new System.Drawing.Size(288, 44);
            this.instructionsLabel.TabIndex = 32;
            this.instructionsLabel.Text = "The system has requested that you change your pass phrase. It must be between 15 and 50 characters in length.";
            // 
            // newPassphraseTextBox
            // 
            this.newPassphraseTextBox.Location = new System.Drawing.Point(78, 90);
            this.newPassphraseTextBox.Margin = new System.Windows.Forms.Padding(1);
            this.newPassphraseTextBox.Name = "newPassphraseTextBox";
            this.newPassphraseTextBox.NullText = "Your New Pass Phrase";
            this.newPassphraseTextBox.Size = new System.Drawing.Size(154, 20);
            this.newPassphraseTextBox.TabIndex = 33;
            this.newPassphraseTextBox.TabStop = false;
            this.newPassphraseTextBox.ThemeName = "Breeze";
            this.newPassphraseTextBox.TextChanging += new Telerik.WinControls.TextChangingEventHandler(this.newPassphraseTextBox_TextChanging);
            // 
            // confirmNewPassphraseTextBox
            // 
            this.confirmNewPassphraseTextBox.Location = new System.Drawing.Point(78, 112);
            this.confirmNewPassphraseTextBox.Margin = new System.Windows.Forms.Padding(1);
            this.confirmNewPassphraseTextBox.Name = "confirmNewPassphraseTextBox";
            this.confirmNewPassphraseTextBox.NullText = "Confirm Your New Pass Phrase";
            this.confirmNewPassphraseTextBox.Size = new System.Drawing.Size(154, 20);
            this.confirmNewPassphraseTextBox.TabIndex = 34;
            this.confirmNewPassphraseTextBox.TabStop = false;
            this.confirmNewPassphraseTextBox.ThemeName = "Breeze";
            this.confirmNewPassphraseTextBox.TextChanging += new Telerik.WinControls.TextChangingEventHandler(this.confirmNewPassphraseTextBox_TextChanging);
            // 
            // updatePassphraseButton
            // 
            this.updatePassphraseButton.Font = new System.Drawing.Font("Microsoft Sans Serif", 8.25F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((byte)(0)));
            this.updatePassphraseButton.Location = new System.Drawing.Point(236, 108);
            this.updatePassphraseButton.Name = "updatePassphraseButton";
            this.updatePassphraseButton.Size = new System.Drawing.Size(48, 24);
            this.updatePassphraseButton.TabIndex = 35;
            this.updatePassphraseButton.Text = "Update";
            this.updatePassphraseButton.Click += new System.EventHandler(this.updatePassphraseButton_Click);
            ((Telerik.WinControls.UI.RadButtonElement)(this.updatePassphraseButton.GetChildAt(0))).Text = "Update";
            ((Telerik.WinControls.UI.RadButtonElement)(this.updatePassphraseButton.GetChildAt(0))).ForeColor = System.Drawing.Color.White;
            ((Telerik.WinControls.UI.RadButtonElement)(this.updatePassphraseButton.GetChildAt(0))).BackColor = System.Drawing.Color.FromArgb(94, 147, 201);
            ((Telerik.WinControls.UI.RadButtonElement)(this.updatePassphraseButton.GetChildAt(0))).Font = new System.Drawing.Font("Microsoft Sans Serif", 8.25F, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, ((byte)(0)));
            ((Telerik.WinControls.Primitives.FillPrimitive)(this.updatePassphraseButton.GetChildAt(0).GetChildAt(0))).GradientStyle = Telerik.WinControls.GradientStyles.Solid;
            ((Telerik.WinControls.Primitives.FillPrimitive)(this.updatePassphraseButton.GetChildAt(0).GetChildAt(0))).BackColor = System.Drawing.Color.FromArgb(94, 147, 201);
            ((Telerik.WinControls.Primitives.FillPrimitive)(this.updatePassphraseButton.GetChildAt(0).GetChildAt(0))).Font = new System.Drawing.Font("Microsoft Sans Serif", 8.25F, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, ((byte)(0)));
            // 
            // messageLabel
            // 
            this.messageLabel.AutoSize = true;
            this.messageLabel.ForeColor = System.Drawing.Color.Red;
            this.messageLabel.Location = new System.Drawing.Point(7, 134);
            this.messageLabel.Name = "messageLabel";
            this.messageLabel.Size = new System.Drawing.Size(0, 13);
            this.messageLabel.TabIndex = 36;
            // 
            // confirmPassphraseLabel
            // 
            this.confirmPassphraseLabel.AutoSize = true;
            this.confirmPassphraseLabel.Location = new System.Drawing.Point(7, 112);
            this.confirmPassphraseLabel.Name = "confirmPassphraseLabel";
            this.confirmPassphraseLabel.Size = new System.Drawing.Size(67, 13);
            this.confirmPassphraseLabel.TabIndex = 37;
            this.confirmPassphraseLabel.Text = "Confirm New";
            // 
            // newPassphraseLabel
            // 
            this.newPassphraseLabel.AutoSize = true;
            this.newPassphraseLabel.Location = new System.Drawing.Point(42, 90);
            this.newPassphraseLabel.Name = "newPassphraseLabel";
            this.newPassphraseLabel.Size = new System.Drawing.Size(32, 13);
            this.newPassphraseLabel.TabIndex = 38;
            this.newPassphraseLabel.Text = "New ";
            // 
            // currentPassphraseLabel
            // 
            this.currentPassphraseLabel.AutoSize = true;
            this.currentPassphraseLabel.Location = new System.Drawing.Point(33, 68);
            this.currentPassphraseLabel.Name = "currentPassphraseLabel";
            this.currentPassphraseLabel.Size = new System.Drawing.Size(41, 13);
            this.currentPassphraseLabel.TabIndex = 39;
            this.currentPassphraseLabel.Text = "Current";
            // 
            // PassphraseControl
            // 
            this.AutoScaleDimensions = new System.Drawing.SizeF(6F, 13F);
            this.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font;
            this.BackColor = System.Drawing.Color.White;
            this.Controls.Add(this.currentPassphraseLabel);
            this.Controls.Add(this.newPassphraseLabel);
            this.Controls.Add(this.confirmPassphraseLabel);
            this.Controls.Add(this.messageLabel);
            this.Controls.Add(this.updatePassphraseButton);
            this.Controls.Add(this.confirmNewPassphraseTextBox);
            this.Controls.Add(this.newPassphraseTextBox);
            this.Controls.Add(this.instructionsLabel);
            this.Controls.Add(this.currentPassphraseTextBox);
            this.Controls.Add(this.label1);
            this.Name = "PassphraseControl";
            this.Size = new System.Drawing.Size(298, 150);
            ((System.ComponentModel.ISupportInitialize)(this.currentPassphraseTextBox)).EndInit();
            ((System.ComponentModel.ISupportInitialize)(this.instructionsLabel)).EndInit();
            ((System.ComponentModel.ISupportInitialize)(this.newPassphraseTextBox)).EndInit();
            ((System.ComponentModel.ISupportInitialize)(this.confirmNewPassphraseTextBox)).EndInit();
            ((System.ComponentModel.ISupportInitialize)(this.updatePassphraseButton)).EndInit();
            this.ResumeLayout(false);
            this.PerformLayout();
        }
    }
}
