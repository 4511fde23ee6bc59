/*
 * Lets a user pick notification recipients from a checkbox tree and type a message, then hands the
 * choices back to the host as short encoded strings. LoadControl fetches the list for CurrentUser
 * from the web service, fills the tree, and then calls LoadSelectedNotifications to recheck
 * earlier choices given as "id|S" or "id|R" strings. SetNotifications turns the checked nodes back
 * into the same string form in NotificationsList, copies the message text and raises
 * NotificationsSelected. Reset clears the checks, the list and the message so the control can be
 * reused.
 */
using System;
using System.Collections.Generic;
using System.ComponentModel;
using System.Drawing;
using System.Windows.Forms;
using LandaRen.TraceVoice.Lib;
using LandaRen.TraceVoice.Lib.ServiceObjects;
using LandaRen.TraceVoice.Lib.Utilities;
using LandaRen.Core.Servers;

namespace MelmeTia.Controls
{
    [System.ComponentModel.DesignerCategory("Code")]
    public class NotificationControl : System.Windows.Forms.UserControl
    {
        private System.ComponentModel.IContainer components = null;
        private Telerik.WinControls.UI.RadScrollablePanel notificationControlScrollablePanel;
        /// <summary>
        /// Each top-level node's Tag holds its NotificationItem, which LoadSelectedNotifications
        /// and SetNotifications cast back to read the ids.
        /// </summary>
        internal System.Windows.Forms.TreeView tvNotifyList;
        private System.Windows.Forms.TextBox notificationMessageTextBox;
        private System.Windows.Forms.Label notificationMessageLabel;

        /// <summary>
        /// Raised by the cancel link handler with null event args.
        /// </summary>
        public event EventHandler IndexViewSwitch;
        /// <summary>
        /// Raised at the end of SetNotifications, after NotificationsList and NotificationMessage
        /// are updated, so handlers can read them.
        /// </summary>
        public event EventHandler NotificationsSelected;

        public User CurrentUser
        {
            get;
            set;
        }

        public Server CurrentServer
        {
            get;
            set;
        }

        /// <summary>
        /// Each entry is "id|S" for an item with a SecGroupID or "id|R" for one with only a UserID;
        /// null after Reset.
        /// </summary>
        public string[] NotificationsList
        {
            get;
            set;
        }

        public string NotificationMessage
        {
            get;
            set;
        }

        public NotificationControl()
        {
            Utility.AddToDiagnosticsLog("Inside NotificationControl Constructor");
            InitializeComponent();
        }

        private void notificationControl_Load(object sender, EventArgs e)
        {

        }

        /// <summary>
        /// Only the checks are cleared; the nodes themselves stay, one level of children included.
        /// </summary>
        public void Reset()
        {
            NotificationsList = null;
            if (this.tvNotifyList != null)
            {
                foreach (TreeNode tn in this.tvNotifyList.Nodes)
                {
                    if (tn.Checked)
                    {
                        tn.Checked = false;
                    }

                    foreach (TreeNode cn in tn.Nodes)
                    {
                        if (cn.Checked)
                        {
                            cn.Checked = false;
                        }
                    }
                }
            }
            NotificationMessage = String.Empty;
            this.notificationMessageTextBox.Text = String.Empty;
        }

        public void LoadControl(string[] notificationsList, string notificationMessage)
        {
            Utility.AddToDiagnosticsLog("Inside NotificationControl LoadControl method");
            // Without a CurrentUser nothing is fetched, and the previously loaded nodes and checks
            // remain as they were.
            if (CurrentUser != null)
            {
                this.tvNotifyList.Nodes.Clear();
                // The user id is sent encrypted, and the reply is decrypted before being
                // deserialized into a NotificationResponse.
                NotificationResponse response = (NotificationResponse)Encryption.DeserializeObject(
                    Encryption.Decrypt(Utility.GetWebServiceInstance().GetNotificationList(
                    Encryption.EncryptString(CurrentUser.UserID))));
                TreeNode newGroupNode;

                // Both fonts copy the tree's family and size so only the style differs; bold marks
                // group entries.
                Font regularFont = new Font(this.tvNotifyList.Font.FontFamily, this.tvNotifyList.Font.Size, FontStyle.Regular);
                Font boldFont = new Font(this.tvNotifyList.Font.FontFamily, this.tvNotifyList.Font.Size, FontStyle.Bold);

                this.tvNotifyList.Nodes.Clear();

                // Only entries with a non-empty SecGroupID or UserID get a node. The Tag keeps the item so
                // checked nodes can be mapped back to ids.
                for (int x = 0; x < response.NotificationsList.Count; x++)
                {
                    NotificationItem ni = (NotificationItem)response.NotificationsList[x];
                    if (!String.IsNullOrEmpty(ni.SecGroupID) || !String.IsNullOrEmpty(ni.UserID))
                    {
                        newGroupNode = this.tvNotifyList.Nodes.Add(ni.ItemName);
                        newGroupNode.Tag = ni;
                        // An item with both ids set is shown as a group, the same preference
                        // SetNotifications uses when encoding it.
                        if (!String.IsNullOrEmpty(ni.SecGroupID))
                        {
                            
                            newGroupNode.NodeFont = boldFont;
                        }
                        else
                        {
                            newGroupNode.NodeFont = regularFont;
                        }
                    }
                }

                // Rechecking has to run after the tree is filled, because it matches against the
                // new nodes' Tags.
                LoadSelectedNotifications(notificationsList, notificationMessage);
            }
            Utility.AddToDiagnosticsLog("Finished NotificationControl LoadControl method");
        }

        private void LoadSelectedNotifications(string[] notificationsList, string notificationMessage)
        {
            if (notificationsList != null)
            {
                for (int x = 0; x < notificationsList.Length; x++)
                {
                    // Example: "42|S" gives id "42" and type "S" and checks every node whose
                    // SecGroupID is "42"; "7|R" checks nodes whose UserID is "7". Each entry needs
                    // a "|" so fields[1] exists, and any other type matches nothing.
                    string[] fields = notificationsList[x].Split(new string[] { "|" }, StringSplitOptions.None);
                    string id = fields[0];
                    string itemType = fields[1];

                    foreach (TreeNode tn in tvNotifyList.Nodes)
                    {
                        NotificationItem ni = (NotificationItem)(tn.Tag);
                        if (itemType == "S")
                        {
                            if (ni.SecGroupID == id)
                            {
                                tn.Checked = true;
                            }
                        }
                        else if (itemType == "R")
                        {
                            if (ni.UserID == id)
                            {
                                tn.Checked = true;
                            }
                        }
                    }
                }
                // The message is restored only when a non-null list is passed and the message is
                // not empty; otherwise the text box keeps its current text.
                if (!String.IsNullOrEmpty(notificationMessage))
                {
                    NotificationMessage = notificationMessage;
                    this.notificationMessageTextBox.Text = NotificationMessage;
                }
            }
        }

        private void cancelLink_LinkClicked(object sender, LinkLabelLinkClickedEventArgs e)
        {
            IndexViewSwitch(this, null);
        }

        public void SetNotifications()
        {           
            Utility.AddToDiagnosticsLog("Inside notifyLink_LinkClicked method");
            List<NotificationItem> notifyListItems = new List<NotificationItem>();

            // Checked items are gathered in tree order, top-level nodes first and then their
            // direct children.
            for (int tnIdx = 0; tnIdx < tvNotifyList.Nodes.Count; tnIdx++)
            {
                TreeNode tn = tvNotifyList.Nodes[tnIdx];
                if (tn.Checked)
                {
                    NotificationItem ni = (NotificationItem)tn.Tag;
                    notifyListItems.Add(ni);
                }

                for (int cnIdx = 0; cnIdx < tn.Nodes.Count; cnIdx++)
                {
                    TreeNode cn = tn.Nodes[cnIdx];
                    if (cn.Checked)
                    {
                        NotificationItem ni = (NotificationItem)cn.Tag;
                        notifyListItems.Add(ni);
                    }
                }
            }
            // When nothing is checked, NotificationsList and NotificationMessage keep their
            // earlier values, yet NotificationsSelected is still raised below.
            if (notifyListItems.Count > 0)
            {
                int x = 0;
                string[] notifyStrings = new string[notifyListItems.Count];
                foreach (NotificationItem ni in notifyListItems)
                {
                    string itemStr = String.Empty;
                    // Example: an item with SecGroupID "42" becomes "42|S"; one with an empty
                    // SecGroupID and UserID "7" becomes "7|R", the format
                    // LoadSelectedNotifications parses.
                    if (!String.IsNullOrEmpty(ni.SecGroupID))
                    {
                        itemStr = ni.SecGroupID + "|S";
                    }
                    else
                    {
                        itemStr = ni.UserID + "|R";
                    }
                    notifyStrings[x] = itemStr;
                    x++;
                }
                NotificationsList = notifyStrings;
                NotificationMessage = this.notificationMessageTextBox.Text;
            }
            this.NotificationsSelected(this, null);
            Utility.AddToDiagnosticsLog("Finished notifyLink_LinkClicked method");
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
            this.notificationControlScrollablePanel = new Telerik.WinControls.UI.RadScrollablePanel();
            this.notificationMessageTextBox = new System.Windows.Forms.TextBox();
            this.notificationMessageLabel = new System.Windows.Forms.Label();
            this.tvNotifyList = new System.Windows.Forms.TreeView();
            ((System.ComponentModel.ISupportInitialize)(this.notificationControlScrollablePanel)).BeginInit();
            this.notificationControlScrollablePanel.PanelContainer.SuspendLayout();
            this.notificationControlScrollablePanel.SuspendLayout();
            this.SuspendLayout();
            // 
            // notificationControlScrollablePanel
            // 
            this.notificationControlScrollablePanel.AutoScrollMargin = new System.Drawing.Size(0, 0);
            this.notificationControlScrollablePanel.AutoScrollMinSize = new System.Drawing.Size(0, 0);
            this.notificationControlScrollablePanel.Location = new System.Drawing.Point(2, 3);
            this.notificationControlScrollablePanel.Name = "notificationControlScrollablePanel";
            this.notificationControlScrollablePanel.Padding = new System.Windows.Forms.Padding(1);
            // 
            // notificationControlScrollablePanel.PanelContainer
            // 
            this.notificationControlScrollablePanel.PanelContainer.Controls.Add(this.notificationMessageTextBox);
            this.notificationControlScrollablePanel.PanelContainer.Controls.Add(this.notificationMessageLabel);
            this.notificationControlScrollablePanel.PanelContainer.Controls.Add(this.tvNotifyList);
            this.notificationControlScrollablePanel.PanelContainer.Dock = System.Windows.Forms.DockStyle.Fill;
            this.notificationControlScrollablePanel.PanelContainer.Location = new System.Drawing.Point(1, 1);
            this.notificationControlScrollablePanel.PanelContainer.Name = "PanelContainer";
            this.notificationControlScrollablePanel.PanelContainer.Size = new System.Drawing.Size(249, 306);
            this.notificationControlScrollablePanel.PanelContainer.TabIndex = 0;
            this.notificationControlScrollablePanel.RootElement.Padding = new System.Windows.Forms.Padding(1);
            this.notificationControlScrollablePanel.Size = new System.Drawing.Size(251, 308);
            this.notificationControlScrollablePanel.TabIndex = 0;
            this.notificationControlScrollablePanel.Text = "radScrollablePanel1";
            // 
            // notificationMessageTextBox
            // 
            this.notificationMessageTextBox.Location = new System.Drawing.Point(3, 248);
            this.notificationMessageTextBox.Multiline = true;
            this.notificationMessageTextBox.Name = "notificationMessageTextBox";
            this.notificationMessageTextBox.Size = new System.Drawing.Size(242, 55);
            this.notificationMessageTextBox.TabIndex = 34;
            // 
            // notificationMessageLabel
            // 
            this.notificationMessageLabel.AutoSize = true;
            this.notificationMessageLabel.Location = new System.Drawing.Point(3, 228);
            this.notificationMessageLabel.Name = "notificationMessageLabel";
            this.notificationMessageLabel.Size = new System.Drawing.Size(50, 13);
            this.notificationMessageLabel.TabIndex = 33;
            this.notificationMessageLabel.Text = "Message";
            // 
            // tvNotifyList
            // 
            this.tvNotifyList.CheckBoxes = true;
            this.tvNotifyList.Font = new System.Drawing.Font("Microsoft Sans Serif", 8.25F, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, ((byte)(0)));
            this.tvNotifyList.Location = new System.Drawing.Point(3, 3);
            this.tvNotifyList.Name = "tvNotifyList";
            this.tvNotifyList.Size = new System.Drawing.Size(243, 222);
            this.tvNotifyList.TabIndex = 31;
            // 
            // NotificationControl
            // 
            this.AutoScaleDimensions = new System.Drawing.SizeF(6F, 13F);
            this.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font;
            this.Controls.Add(this.notificationControlScrollablePanel);
            this.Name = "NotificationControl";
            this.Size = new System.Drawing.Size(257, 311);
            this.Load += new System.EventHandler(this.notificationControl_Load);
            this.notificationControlScrollablePanel.PanelContainer.ResumeLayout(false);
            this.notificationControlScrollablePanel.PanelContainer.PerformLayout();
            ((System.ComponentModel.ISupportInitialize)(this.notificationControlScrollablePanel)).EndInit();
            this.notificationControlScrollablePanel.ResumeLayout(false);
            this.notificationControlScrollablePanel.PerformLayout();
            this.ResumeLayout(false);
        }
    }
}
