/*
 * Shows saved chat logs from disk under the working directory's Messages folder, nested as
 * service, account, contact folder and log files. On load, loadViewChat builds a tree from the
 * connected accounts that have contact folders. Selecting a contact node lists its files newest
 * first and shows the newest one. Selecting a list row shows that file through ShowLog, which uses
 * the WebBrowser or, when the browser has no document, a read-only text box. The delete flag, set
 * by whichever control was clicked last, tells tsDelete_Click whether to remove a whole contact
 * folder or one file, after which the tree is rebuilt.
 */
#region referen

using System;
using System.Windows.Forms;
using System.IO;

using System.Drawing;
using System.Net;
using System.Text.RegularExpressions;
using System.Xml.Serialization;
using System.Xml.Schema;
using System.Windows;
using System.Collections.Generic;

#endregion

namespace GARVAVIK
{
    #region class FrmViewChat
    public class FrmViewChat : Form
    {
        /// <summary>
        /// Chooses what tsDelete_Click removes: true after a click in the tree (the selected
        /// contact's folder), false after a click in the list (the selected log file).
        /// </summary>
        private bool delete = false;
        private System.Windows.Forms.ImageList ilViewChatLog;
        private System.Windows.Forms.GroupBox groupBox1;
        private System.Windows.Forms.GroupBox grFrame;
        private System.Windows.Forms.SplitContainer splitContainer1;
        private SplitContainer splitContainer2;
        private ColumnHeader chDate;
        private ColumnHeader chContact;
        /// <summary>
        /// The log file last selected in the list, set by lvContact_ItemSelectionChanged and
        /// deleted by tsDelete_Click when delete is false.
        /// </summary>
        private FileInfo fileChat = null;
        /// <summary>
        /// Folder of the contact node last selected in the tree, deleted by tsDelete_Click when
        /// delete is true.
        /// </summary>
        private DirectoryInfo directoryContact = null;
        /// <summary>
        /// During loadViewChat this holds each contact node as it is created, so it ends as the
        /// last one built. Selecting a level-3 node replaces it, a list selection highlights it,
        /// and tvAccountChat_BeforeSelect resets its colour.
        /// </summary>
        private NodeAccount nodeContact;
        private TreeView tvAccountChat;
        private ListView lvContact;
        private WebBrowser wbChat;
        private RichTextBox rtbChat;
        private ToolStrip toolStrip1;
        private ToolStripButton tsDelete;
        private ToolStripButton tsRefresh;
        private System.ComponentModel.IContainer components = null;
        /// <summary>
        /// Full content height (ScrollRectangle.Bottom) of the log shown last, used to turn a
        /// vScContent value into a browser ScrollTop.
        /// </summary>
        private int BottomScoll = 0;
        /// <summary>
        /// Scroll bar beside the browser; its value is mapped onto the document's ScrollTop in
        /// vScContent_ValueChanged.
        /// </summary>
        private VScrollBar vScContent;

        public FrmViewChat()
        {
            try
            {
                //Required for Windows Form Designer support
                this.InitializeComponent();

                #region Begin Set webBrowser
                // Loading a blank page gives the control a Document that can be tested next.
                wbChat.DocumentText = "<html><body></body></html>";
                // A WebBrowser without a document (Mono) gives way to the text box.
                if (wbChat.Document == null)
                {
                    wbChat.Visible = vScContent.Visible = false;
                    rtbChat.Visible = true;
                    return;
                }
                // ShowLog later replaces the body's inner HTML, so the font and span written here
                // last only until the first log is shown, while the body style set next stays.
                wbChat.Document.OpenNew(true);
                wbChat.Document.Write("<html><body ><font face=\"Times New Roman\" color= black size=12pt><SPAN style=font-size:\"12pt\"></span></font></body></html>");
                wbChat.Document.Body.Style = "word-wrap:break-word;";
                #endregion End Set webBrowser
            }
            catch (Exception ex)
            {
                // Errors are logged and the form still opens with whatever controls were set up.
                Program.SaveExceptionError("FrmViewChat()", this.Name, ex.ToString());
            }
        }

        #region Dispose
        /// <summary>
        /// Clean up any resources being used.
        /// </summary>
        protected override void Dispose(bool disposing)
        {
            // Managed components are released only on an explicit Dispose, not from the finalizer
            // path.
            if (disposing)
            {
                if (components != null)
                {
                    components.Dispose();
                }
            }
            base.Dispose(disposing);
        }
        #endregion

        #region Designer generated code

        /// <summary>
        /// Required method for Designer support - do not modify
        /// the contents of this method with the code editor.
        /// </summary>
        private void InitializeComponent()
        {
            components = new System.ComponentModel.Container();
            System.ComponentModel.ComponentResourceManager resources = new System.ComponentModel.ComponentResourceManager(typeof(FrmViewChat));
            this.ilViewChatLog = new System.Windows.Forms.ImageList(this.components);
            this.groupBox1 = new System.Windows.Forms.GroupBox();
            this.splitContainer1 = new System.Windows.Forms.SplitContainer();
            this.tvAccountChat = new System.Windows.Forms.TreeView();
            this.splitContainer2 = new System.Windows.Forms.SplitContainer();
            this.lvContact = new System.Windows.Forms.ListView();
            this.chDate = new System.Windows.Forms.ColumnHeader();
            this.chContact = new System.Windows.Forms.ColumnHeader();
            this.grFrame = new System.Windows.Forms.GroupBox();
            this.vScContent = new System.Windows.Forms.VScrollBar();
            this.wbChat = new System.Windows.Forms.WebBrowser();
            this.rtbChat = new System.Windows.Forms.RichTextBox();
            this.toolStrip1 = new System.Windows.Forms.ToolStrip();
            this.tsDelete = new System.Windows.Forms.ToolStripButton();
            this.tsRefresh = new System.Windows.Forms.ToolStripButton();
            this.groupBox1.SuspendLayout();
            this.splitContainer1.Panel1.SuspendLayout();
            this.splitContainer1.Panel2.SuspendLayout();
            this.splitContainer1.SuspendLayout();
            this.splitContainer2.Panel1.SuspendLayout();
            this.splitContainer2.Panel2.SuspendLayout();
            this.splitContainer2.SuspendLayout();
            this.grFrame.SuspendLayout();
            this.toolStrip1.SuspendLayout();
            this.SuspendLayout();
            // 
            // ilViewChatLog
            // 
            this.ilViewChatLog.ImageStream = ((System.Windows.Forms.ImageListStreamer)(resources.GetObject("ilViewChatLog.ImageStream")));
            this.ilViewChatLog.TransparentColor = System.Drawing.Color.Transparent;
            this.ilViewChatLog.Images.SetKeyName(0, "");
            this.ilViewChatLog.Images.SetKeyName(1, "ICQ.gif");
            this.ilViewChatLog.Images.SetKeyName(2, "MSN.gif");
            this.ilViewChatLog.Images.SetKeyName(3, "Skype.gif");
            this.ilViewChatLog.Images.SetKeyName(4, "Yahoo.gif");
            this.ilViewChatLog.Images.SetKeyName(5, "AIM.gif");
            this.ilViewChatLog.Images.SetKeyName(6, "GTalk.gif");
            this.ilViewChatLog.Images.SetKeyName(7, "norlefen_ico.ico");
            // 
            // groupBox1
            // 
            this.groupBox1.Anchor = ((System.Windows.Forms.AnchorStyles)((((System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Bottom)
            | System.Windows.Forms.AnchorStyles.Left)
            | System.Windows.Forms.AnchorStyles.Right)));
            this.groupBox1.Controls.Add(this.splitContainer1);
            this.groupBox1.Location = new System.Drawing.Point(0, 20);
            this.groupBox1.Name = "groupBox1";
            this.groupBox1.Size = new System.Drawing.Size(834, 458);
            this.groupBox1.TabIndex = 7;
            this.groupBox1.TabStop = false;
            // 
            // splitContainer1
            // 
            this.splitContainer1.Dock = System.Windows.Forms.DockStyle.Fill;
            this.splitContainer1.Location = new System.Drawing.Point(3, 16);
            this.splitContainer1.Name = "splitContainer1";
            // 
            // splitContainer1.Panel1
            // 
            this.splitContainer1.Panel1.Controls.Add(this.tvAccountChat);
            // 
            // splitContainer1.Panel2
            // 
            this.splitContainer1.Panel2.Controls.Add(this.splitContainer2);
            this.splitContainer1.Size = new System.Drawing.Size(828, 439);
            this.splitContainer1.SplitterDistance = 275;
            this.splitContainer1.SplitterWidth = 5;
            this.splitContainer1.TabIndex = 0;
            // 
            // tvAccountChat
            // 
            this.tvAccountChat.BackColor = System.Drawing.SystemColors.Window;
            this.tvAccountChat.Dock = System.Windows.Forms.DockStyle.Fill;
            this.tvAccountChat.ImageIndex = 0;
            this.tvAccountChat.ImageList = this.ilViewChatLog;
            this.tvAccountChat.Location = new System.Drawing.Point(0, 0);
            this.tvAccountChat.Name = "tvAccountChat";
            this.tvAccountChat.SelectedImageIndex = 0;
            this.tvAccountChat.Size = new System.Drawing.Size(275, 439);
            this.tvAccountChat.TabIndex = 10;
            this.tvAccountChat.AfterSelect += new System.Windows.Forms.TreeViewEventHandler(this.tvAccountChat_AfterSelect);
            this.tvAccountChat.BeforeSelect += new System.Windows.Forms.TreeViewCancelEventHandler(this.tvAccountChat_BeforeSelect);
            this.tvAccountChat.Click += new System.EventHandler(this.tvAccountChat_Click);
            // 
            // splitContainer2
            // 
            this.splitContainer2.Dock = System.Windows.Forms.DockStyle.Fill;
            this.splitContainer2.Location = new System.Drawing.Point(0, 0);
            this.splitContainer2.Name = "splitContainer2";
            this.splitContainer2.Orientation = System.Windows.Forms.Orientation.Horizontal;
            // 
            // splitContainer2.Panel1
            // 
            this.splitContainer2.Panel1.Controls.Add(this.lvContact);
            // 
            // splitContainer2.Panel2
            // 
            this.splitContainer2.Panel2.Controls.Add(this.grFrame);
            this.splitContainer2.Size = new System.Drawing.Size(548, 439);
            this.splitContainer2.SplitterDistance = 143;
            this.splitContainer2.TabIndex = 0;
            // 
            // lvContact
            // 
            this.lvContact.BackColor = System.Drawing.SystemColors.Window;
            this.lvContact.Columns.AddRange(new System.Windows.Forms.ColumnHeader[] {
            this.chDate,
            this.chContact});
            this.lvContact.Dock = System.Windows.Forms.DockStyle.Fill;
            this.lvContact.FullRowSelect = true;
            this.lvContact.Location = new System.Drawing.Point(0, 0);
            this.lvContact.Name = "lvContact";
            this.lvContact.Size = new System.Drawing.Size(548, 143);
            this.lvContact.TabIndex = 12;
            this.lvContact.UseCompatibleStateImageBehavior = false;
            this.lvContact.View = System.Windows.Forms.View.Details;
            this.lvContact.Click += new System.EventHandler(this.lvContact_Click);
            this.lvContact.ItemSelectionChanged += new System.Windows.Forms.ListViewItemSelectionChangedEventHandler(this.lvContact_ItemSelectionChanged);
            // 
            // chDate
            // 
            this.chDate.Text = "Date";
            this.chDate.Width = 133;
            // 
            // chContact
            // 
            this.chContact.Text = "Contact";
            this.chContact.Width = 168;
            // 
            // grFrame
            // 
            this.grFrame.Controls.Add(this.vScContent);
            this.grFrame.Controls.Add(this.wbChat);
            this.grFrame.Controls.Add(this.rtbChat);
            this.grFrame.Dock = System.Windows.Forms.DockStyle.Fill;
            this.grFrame.Font = new System.Drawing.Font("Microsoft Sans Serif", 1.5F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((byte)(0)));
            this.grFrame.Location = new System.Drawing.Point(0, 0);
            this.grFrame.Name = "grFrame";
            this.grFrame.Size = new System.Drawing.Size(548, 292);
            this.grFrame.TabIndex = 13;
            this.grFrame.TabStop = false;
            // 
            // vScContent
            // 
            this.vScContent.Dock = System.Windows.Forms.DockStyle.Right;
            this.vScContent.Location = new System.Drawing.Point(528, 6);
            this.vScContent.Name = "vScContent";
            this.vScContent.Size = new System.Drawing.Size(17, 283);
            this.vScContent.TabIndex = 6;
            this.vScContent.ValueChanged += new System.EventHandler(this.vScContent_ValueChanged);
            // 
            // wbChat
            // 
            this.wbChat.Dock = System.Windows.Forms.DockStyle.Fill;
            this.wbChat.Location = new System.Drawing.Point(3, 6);
            this.wbChat.MinimumSize = new System.Drawing.Size(23, 20);
            this.wbChat.Name = "wbChat";
            this.wbChat.Size = new System.Drawing.Size(542, 283);
            this.wbChat.TabIndex = 5;
            // 
            // rtbChat
            // 
            this.rtbChat.Dock = System.Windows.Forms.DockStyle.Fill;
            this.rtbChat.Font = new System.Drawing.Font("Microsoft Sans Serif", 9.75F);
            this.rtbChat.Name = "rtbChat";
            this.rtbChat.ReadOnly = true;
            this.rtbChat.Visible = false;
            // 
            // toolStrip1
            // 
            this.toolStrip1.BackColor = System.Drawing.Color.FromArgb(((int)(((byte)(188)))), ((int)(((byte)(196)))), ((int)(((byte)(203)))));
            this.toolStrip1.Items.AddRange(new System.Windows.Forms.ToolStripItem[] {
            this.tsDelete,
            this.tsRefresh});
            this.toolStrip1.Location = new System.Drawing.Point(0, 0);
            this.toolStrip1.Name = "toolStrip1";
            this.toolStrip1.Size = new System.Drawing.Size(834, 25);
            this.toolStrip1.TabIndex = 8;
            this.toolStrip1.Text = "toolStrip1";
            // 
            // tsDelete
            // 
            this.tsDelete.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image;
            this.tsDelete.Enabled = false;
            this.tsDelete.Image = ((System.Drawing.Image)(resources.GetObject("tsDelete.Image")));
            this.tsDelete.ImageTransparentColor = System.Drawing.Color.Magenta;
            this.tsDelete.Name = "tsDelete";
            this.tsDelete.Size = new System.Drawing.Size(23, 22);
            this.tsDelete.Text = "Delete";
            this.tsDelete.Click += new System.EventHandler(this.tsDelete_Click);
            // 
            // tsRefresh
            // 
            this.tsRefresh.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image;
            this.tsRefresh.Image = ((System.Drawing.Image)(resources.GetObject("tsRefresh.Image")));
            this.tsRefresh.ImageTransparentColor = System.Drawing.Color.Magenta;
            this.tsRefresh.Name = "tsRefresh";
            this.tsRefresh.Size = new System.Drawing.Size(23, 22);
            this.tsRefresh.Text = "Refresh";
            this.tsRefresh.Click += new System.EventHandler(this.tsRefresh_Click);
            // 
            // FrmViewChat
            // 
            this.AutoScaleDimensions = new System.Drawing.SizeF(7F, 13F);
            this.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font;
            this.ClientSize = new System.Drawing.Size(834, 492);
            this.Controls.Add(this.toolStrip1);
            this.Controls.Add(this.groupBox1);
            this.Font = new System.Drawing.Font("MS UI Gothic", 9.75F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((byte)(0)));
            this.Icon = ((System.Drawing.Icon)(resources.GetObject("$this.Icon")));
            this.Name = "FrmViewChat";
            this.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent;
            this.Text = "View Log";
            this.Move += new System.EventHandler(this.FrmViewChat_Move);
            this.Load += new System.EventHandler(this.FrmViewChat_Load);
            this.groupBox1.ResumeLayout(false);
            this.splitContainer1.Panel1.ResumeLayout(false);
            this.splitContainer1.Panel2.ResumeLayout(false);
            this.splitContainer1.ResumeLayout(false);
            this.splitContainer2.Panel1.ResumeLayout(false);
            this.splitContainer2.Panel2.ResumeLayout(false);
            this.splitContainer2.ResumeLayout(false);
            this.grFrame.ResumeLayout(false);
            this.toolStrip1.ResumeLayout(false);
            this.toolStrip1.PerformLayout();
            this.ResumeLayout(false);
            this.PerformLayout();

        }
        #endregion

        #region class NodeAccount
        /// <summary>
        /// Tree node for one contact folder that carries the folder's full path;
        /// tvAccountChat_AfterSelect casts level-3 nodes to this type.
        /// </summary>
        private class NodeAccount : TreeNode
        {
            #region PatchFile
            /// <summary>
            /// Full path of the contact folder, read when the node is selected to list its log
            /// files.
            /// </summary>
            public string FilePath;
            #endregion

            #region NodeAccount
            /// <summary>
            /// Takes the folder path, for example Messages\Skype\someone\friend, and shows friend
            /// as the node text.
            /// </summary>
            public NodeAccount(string fp)
            {
                try
                {
                    this.FilePath = fp;
                    // The node text is the last path segment, the contact folder's name.
                    this.Text = Path.GetFileName(fp);
                }
                catch (Exception ex)
                {
                    // A failure is logged and leaves the node with whatever was set before it.
                    Program.SaveExceptionError("NodeAccount", "FrmViewChat", ex.ToString());
                }
            }
            #endregion NodeAccount
        }
        #endregion NodeAccount

        #region load ViewChat
        /// <summary>
        /// Builds the tree as root, service, account and contact levels (0 to 3) from the folders
        /// of connected accounts. It also prunes empty service and account folders on the way.
        /// Callers clear tvAccountChat first, since this only adds a new root.
        /// </summary>
        private void loadViewChat()
        {
            // Nothing is selected in a freshly built tree, so delete stays off until a contact or
            // log is picked.
            tsDelete.Enabled = false;

            //------------------ A, assign uri -> var_uri-------------------------------------//
            string var_path_messages = Environment.CurrentDirectory + @"\Messages";
            //--------------- B, assign icon to imagelist node--------------------------------//
            TreeNode tnMessages = new TreeNode(Program.Language["Message"]);
            // Keys must match the names given to ilViewChatLog's images in InitializeComponent.
            tnMessages.ImageKey = @"norlefen_ico.ico";
            tnMessages.SelectedImageKey = @"norlefen_ico.ico";
            tnMessages.Expand();
            // One node per service, created lazily so that several accounts of the same service
            // share a parent.
            TreeNode tnYahoo = null;
            TreeNode tnYahoo_Japan = null;
            TreeNode tnMSN = null;
            TreeNode tnSkype = null;
            TreeNode tnICQ = null;
            TreeNode tnAIM = null;
            TreeNode tnGTalk = null;
            //--------------- C,  check account----------------------------------------------//
            try
            {
                // Only accounts whose state is Connected contribute; logs of other accounts are
                // not listed.
                foreach (AccountInfo account1 in Program.account)
                {
                    //--------------- D,  if account's status connected-------------------------------//
                    if (account1.ConnectionState == ConnectionState.Connected)
                    {
                        // The enum name doubles as the service folder name and as the service
                        // node's text.
                        string server_name = account1.Service.ToString();
                        string account_name = account1.UserID;
                        if (account1.Service == Service.MSN)
                        {
                            // For MSN the folder uses only the part of the user ID before the
                            // first @.
                            account_name = account_name.Substring(0, account_name.IndexOf("@"));
                        }
                        tvAccountChat.ImageList = ilViewChatLog;
                        // Account and contact nodes get no image key, so they show image 0 of the
                        // list, the tree's default.
                        TreeNode treeNodeServerName = new TreeNode(account_name);
                        treeNodeServerName.Expand();
                        if (Directory.Exists(var_path_messages + @"\" + server_name))
                        {
                            // A service folder with no account folders is removed instead of being
                            // shown.
                            if (Directory.GetDirectories(var_path_messages + @"\" + server_name).Length == 0)
                            {
                                Directory.Delete(var_path_messages + @"\" + server_name);
                            }
                            else
                            {
                                // Contact folders live under Messages\<service>\<account>.
                                DirectoryInfo directoryInfo = new DirectoryInfo(var_path_messages + @"\" + server_name + @"\" + account_name);
                                try
                                {
                                    //---------------E,  get node account-------------------------------------------------//
                                    DirectoryInfo[] dirInfo = directoryInfo.GetDirectories();
                                    // Only accounts with at least one contact folder get attached
                                    // to a service node.
                                    if (dirInfo.Length > 0)
                                    {
                                        foreach (DirectoryInfo info in dirInfo)
                                        {
                                            nodeContact = new NodeAccount(info.FullName);
                                            treeNodeServerName.Nodes.Add(nodeContact);
                                        }
                                        //------------F, separate icon of account online---------------------------------//
                                        switch (account1.Service)
                                        {
                                            case Service.AIM:
                                                {
                                                    if (tnAIM == null)
                                                    {
                                                        tnAIM = new TreeNode(server_name);
                                                        tnAIM.Expand();
                                                        tnAIM.ImageKey = @"AIM.gif";
                                                        tnAIM.SelectedImageKey = @"AIM.gif";
                                                    }

                                                    tnAIM.Nodes.Add(treeNodeServerName);
                                                }
                                                break;
                                            case Service.GTalk:
                                                {
                                                    if (tnGTalk == null)
                                                    {
                                                        tnGTalk = new TreeNode(server_name);
                                                        tnGTalk.Expand();
                                                        tnGTalk.ImageKey = @"GTalk.gif";
                                                        tnGTalk.SelectedImageKey = @"GTalk.gif";
                                                    }

                                                    tnGTalk.Nodes.Add(treeNodeServerName);
                                                }
                                                break;
                                            case Service.ICQ:
                                                {
                                                    if (tnICQ == null)
                                                    {
                                                        tnICQ = new TreeNode(server_name);
                                                        tnICQ.Expand();
                                                        tnICQ.ImageKey = @"ICQ.gif";
                                                        tnICQ.SelectedImageKey = @"ICQ.gif";
                                                    }

                                                    tnICQ.Nodes.Add(treeNodeServerName);
                                                }
                                                break;
                                            case Service.MSN:
                                                {
                                                    if (tnMSN == null)
                                                    {
                                                        tnMSN = new TreeNode(server_name);
                                                        tnMSN.Expand();
                                                        tnMSN.ImageKey = @"MSN.gif";
                                                        tnMSN.SelectedImageKey = @"MSN.gif";
                                                    }

                                                    tnMSN.Nodes.Add(treeNodeServerName);
                                                }
                                                break;
                                            case Service.Skype:
                                                {
                                                    if (tnSkype == null)
                                                    {
                                                        tnSkype = new TreeNode(server_name);
                                                        tnSkype.Expand();
                                                        tnSkype.ImageKey = @"Skype.gif";
                                                        tnSkype.SelectedImageKey = @"Skype.gif";
                                                    }

                                                    tnSkype.Nodes.Add(treeNodeServerName);
                                                }
                                                break;
                                            case Service.Yahoo:
                                                {
                                                    if (tnYahoo == null)
                                                    {
                                                        tnYahoo = new TreeNode(server_name);
                                                        tnYahoo.Expand();
                                                        tnYahoo.ImageKey = @"Yahoo.gif";
                                                        tnYahoo.SelectedImageKey = @"Yahoo.gif";
                                                    }

                                                    tnYahoo.Nodes.Add(treeNodeServerName);
                                                }
                                                break;
                                            // Yahoo Japan reuses the Yahoo icon but keeps a
                                            // separate node, labelled with its own enum name.
                                            case Service.YahooJapan:
                                                {
                                                    if (tnYahoo_Japan == null)
                                                    {
                                                        tnYahoo_Japan = new TreeNode(server_name);
                                                        tnYahoo_Japan.Expand();
                                                        tnYahoo_Japan.ImageKey = @"Yahoo.gif";
                                                        tnYahoo_Japan.SelectedImageKey = @"Yahoo.gif";
                                                    }

                                                    tnYahoo_Japan.Nodes.Add(treeNodeServerName);
                                                }
                                                break;
                                            default:
                                                break;
                                        }//end switch select account icon
                                    }//end if dirInfo.Length > 0
                                    else
                                    {
                                        // An account folder with no contact folders is deleted
                                        // with all its contents.
                                        Directory.Delete(directoryInfo.FullName, true);
                                    }
                                }
                                catch (DirectoryNotFoundException ex)
                                {
                                    // Raised when the account folder itself is missing; that
                                    // account is skipped and the loop continues.
                                    Program.SaveExceptionError("loadViewChat()", this.Name, ex.ToString());
                                }
                            }
                        }// End check directory exist
                    }
                }//End Foreach account

                // Service nodes are added in this fixed order, whatever the order of
                // Program.account.
                if (tnMSN != null)
                {
                    tnMessages.Nodes.Add(tnMSN);
                    tnMSN = null;
                }
                if (tnSkype != null)
                {
                    tnMessages.Nodes.Add(tnSkype);
                    tnSkype = null;
                }
                if (tnYahoo != null)
                {
                    tnMessages.Nodes.Add(tnYahoo);
                    tnYahoo = null;
                }
                if (tnYahoo_Japan != null)
                {
                    tnMessages.Nodes.Add(tnYahoo_Japan);
                    tnYahoo_Japan = null;
                }
                if (tnICQ != null)
                {
                    tnMessages.Nodes.Add(tnICQ);
                    tnICQ = null;
                }
                if (tnAIM != null)
                {
                    tnMessages.Nodes.Add(tnAIM);
                    tnAIM = null;
                }
                if (tnGTalk != null)
                {
                    tnMessages.Nodes.Add(tnGTalk);
                    tnGTalk = null;
                }
            }
            catch (Exception ex)
            {
                Program.SaveExceptionError("loadViewChat()", this.Name, ex.ToString());
            }
            // Outside the try, so the root node appears even if building its children failed
            // part-way.
            tvAccountChat.Nodes.Add(tnMessages);
        }
        #endregion load ViewChat

        #region private void FrmViewChat_Load(object sender, EventArgs e)
        /// <summary>
        /// Runs once on load: builds the tree, then puts the translated texts on the form.
        /// </summary>
        private void FrmViewChat_Load(object sender, EventArgs e)
        {
            try
            {
                loadViewChat();
                ApplyLanguage();
            }
            catch (Exception ex)
            {
                Program.SaveExceptionError("FrmViewChat_Load", this.Name, ex.ToString());
            }
        }
        #endregion

        #region private void tvAccountChat_AfterSelect(object sender, TreeViewEventArgs e)
        /// <summary>
        /// Only a contact node (level 3) lists logs; root, service and account nodes disable delete
        /// and empty the viewer. The list fills newest first, and the newest log is selected and
        /// shown scrolled to its end.
        /// </summary>
        private void tvAccountChat_AfterSelect(object sender, TreeViewEventArgs e)
        {
            try
            {
                if (e.Node.Level == 3)
                {
                    // A selected contact can be deleted as a whole, since the tree click sets
                    // delete to true.
                    tsDelete.Enabled = true;

                    // Level-3 nodes are always NodeAccount instances built in loadViewChat.
                    nodeContact = (NodeAccount)e.Node;
                    DirectoryInfo dirAccount = new DirectoryInfo(nodeContact.FilePath);
                    directoryContact = dirAccount;

                    try
                    {
                        if (dirAccount.Exists)
                        {
                            FileInfo[] file = dirAccount.GetFiles();
                            if (file.Length > 0)
                            {
                                #region Sort FileName
                                // Sorts by last write time, newest first: each position j is
                                // swapped with any later file that is newer. Times 1, 3, 2 become
                                // 3, 1, 2 after j = 0 and 3, 2, 1 after j = 1.
                                int i = 0;
                                for (int j = 0; j < file.Length; j++)
                                {
                                    i = j + 1;
                                    for (; i < file.Length; i++)
                                        if (file[j].LastWriteTime < file[i].LastWriteTime)
                                        {
                                            FileInfo temp = file[j];
                                            file[j] = file[i];
                                            file[i] = temp;
                                        }
                                }
                                #endregion

                                foreach (FileInfo filechat in file)
                                {
                                    // Day and month are zero-padded to two digits, so day 5 of
                                    // month 3 gives 03/05 followed by the year.
                                    string _day = filechat.LastWriteTime.Day.ToString();
                                    if (_day.Length == 1)
                                    {
                                        _day = '0' + _day;
                                    }
                                    string _month = filechat.LastWriteTime.Month.ToString();
                                    if (_month.Length == 1)
                                    {
                                        _month = '0' + _month;
                                    }
                                    string _date = _month + @"/" + _day + @"/" + filechat.LastWriteTime.Year.ToString();

                                    ListViewItem item = new ListViewItem(_date);
                                    string _filepath = filechat.DirectoryName;
                                    // The Contact column shows the name of the file's folder, the
                                    // same text as the tree node.
                                    string _filename = Path.GetFileName(_filepath);
                                    // The FileInfo rides on the item so
                                    // lvContact_ItemSelectionChanged can read and delete the exact
                                    // file.
                                    item.Tag = filechat;
                                    item.SubItems.Add(_filename);
                                    lvContact.Items.Add(item);
                                }
                                // After the sort the first row is the newest log, so it is the one
                                // selected and displayed.
                                FileInfo _showFile = (FileInfo)lvContact.Items[0].Tag;
                                lvContact.Items[0].Selected = true;

                                ShowLog(ReadFile(_showFile.FullName));
                            }
                        }
                        // In text-box mode there is no document to scroll, and ShowLog has already
                        // moved to the end.
                        if (wbChat.Document == null)
                            return;
                        // Scrolls the browser to the bottom of the log, less the frame's height.
                        wbChat.Document.Body.ScrollTop = wbChat.Document.Body.ScrollRectangle.Bottom - grFrame.Height;
                        BottomScoll = wbChat.Document.Body.ScrollRectangle.Bottom;
                        // The thumb size is set in proportion to the visible part. With the
                        // default Maximum of 100, a 2000-pixel log seen through 500 pixels gives
                        // LargeChange 25. If nothing scrolled, the log fits, and LargeChange is
                        // set above Maximum.
                        if (wbChat.Document.Body.ScrollTop > 0)
                            vScContent.LargeChange = vScContent.Maximum * wbChat.Document.Body.ScrollRectangle.Height / BottomScoll;
                        else
                            vScContent.LargeChange = vScContent.Maximum + 2;
                        // Moves the bar to its end to match the scrolled browser; the change runs
                        // vScContent_ValueChanged.
                        vScContent.Value = vScContent.Maximum;
                        
                    }
                    catch (Exception ex)
                    {
                        // Errors while listing or showing logs are shown to the user rather than
                        // written to the error log.
                        MessageBox.Show(ex.Message);
                    }
                    
                }
                else
                {
                    tsDelete.Enabled = false;

                    // Empties the viewer so no log from an earlier contact stays on screen.
                    ShowLog("");
                }
            }
            catch (Exception ex)
            {
                Program.SaveExceptionError("tvAccountChat_Afterselect", this.Name, ex.ToString());
            }

        }
        #endregion

        #region private void tvAccountChat_BeforeSelect(object sender, TreeViewCancelEventArgs e)
        /// <summary>
        /// Runs before each new tree selection: empties the log list and removes the highlight set
        /// by a list selection. The list is cleared first, so it is emptied even if nodeContact is
        /// still null and the next line fails into the error log.
        /// </summary>
        private void tvAccountChat_BeforeSelect(object sender, TreeViewCancelEventArgs e)
        {
            try
            {
                lvContact.Items.Clear();
                nodeContact.BackColor = Color.White;
            }
            catch (Exception ex)
            {
            	Program.SaveExceptionError("tvAccountChat_BeforeSelect", this.Name, ex.ToString());
            }
        }
        #endregion

        #region private string ReadFile(string pathFile)
        /// <summary>
        /// Returns the file's lines joined with no separator, so line breaks in the file are lost
        /// and layout relies on markup such as br tags. On an error it logs and returns what was
        /// read so far, possibly an empty string.
        /// </summary>
        private string ReadFile(string pathFile)
        {
            string messChat = "";
            try
            {
                string resource;
                using (System.IO.StreamReader stream = System.IO.File.OpenText(pathFile))
                {
                    while ((resource = stream.ReadLine()) != null)
                    {
                        messChat += resource;
                    }
                    stream.Close();
                    stream.Dispose();
                }
                return messChat;
            }
            catch (Exception ex)
            {
                Program.SaveExceptionError("ReadFile", this.Name, ex.ToString());
                return messChat;
            }
        }


        #endregion

        /// <summary>
        /// Puts a log in the browser, whose body is made anew if it has lost it. Without a
        /// document (Mono's WebBrowser) the text box shows the log as text and false is returned.
        /// </summary>
        private bool ShowLog(string html)
        {
            // Text fallback: br tags of any case, with or without a slash, become newlines, other
            // tags are stripped and entities decoded. For example a<BR/>b &amp; <b>c</b> becomes
            // a, a newline, then b & c. The caret then moves to the end.
            if (wbChat.Document == null)
            {
                rtbChat.Text = WebUtility.HtmlDecode(Regex.Replace(Regex.Replace(html, @"<br\s*/?>", "\n", RegexOptions.IgnoreCase), "<[^>]*>", string.Empty));
                rtbChat.SelectionStart = rtbChat.TextLength;
                rtbChat.ScrollToCaret();
                return false;
            }
            // Recreates the body if the document has lost it, because the next line writes into
            // the body.
            if (wbChat.Document.Body == null)
            {
                wbChat.Document.OpenNew(true);
                wbChat.DocumentText = "<html><body></body></html>";
                wbChat.Document.Body.Style = "word-wrap:break-word;";
            }
            // True tells callers the browser holds the log and can be scrolled.
            wbChat.Document.Body.InnerHtml = html;
            return true;
        }

        #region private void lvContact_ItemSelectionChanged(object sender, ListViewItemSelectionChangedEventArgs e)
        /// <summary>
        /// Fires for both deselection and selection; each reaches the loading code. The selected
        /// row is shaded, and the contact node is highlighted. The row's file is remembered for
        /// deletion and shown scrolled to its end.
        /// </summary>
        private void lvContact_ItemSelectionChanged(object sender, ListViewItemSelectionChangedEventArgs e)
        {
            try
            {
                // The Tag was set to the row's FileInfo when tvAccountChat_AfterSelect filled the
                // list.
                FileInfo filechat = (FileInfo)e.Item.Tag;
                if (e.ItemIndex == -1)
                {
                    tsDelete.Enabled = false;
                    filechat = null;
                }
                else
                {
                    if (!e.IsSelected)
                    {
                        e.Item.BackColor = Color.White;
                    }
                    else
                    {
                        e.Item.BackColor = SystemColors.ControlLight;
                    }

                    // Marks the contact whose log is on screen; tvAccountChat_BeforeSelect sets it
                    // back to white.
                    nodeContact.BackColor = SystemColors.ControlLight;

                    tsDelete.Enabled = true;
                    // Remembered so tsDelete_Click can remove this single file when the list was
                    // clicked last.
                    fileChat = filechat;

                    #region Set document in webBrowser

                    // In text-box mode ShowLog returns false and the browser-only scrolling below
                    // is skipped.
                    if (!ShowLog(ReadFile(filechat.FullName)))
                        return;

                    // Same scroll-to-end and thumb sizing as in tvAccountChat_AfterSelect, applied
                    // to the newly shown log.
                    wbChat.Document.Body.ScrollTop = wbChat.Document.Body.ScrollRectangle.Bottom - grFrame.Height;

                    BottomScoll = wbChat.Document.Body.ScrollRectangle.Bottom;
                    if (wbChat.Document.Body.ScrollTop > 0)
                        vScContent.LargeChange = vScContent.Maximum * wbChat.Document.Body.ScrollRectangle.Height / BottomScoll;
                    else
                        vScContent.LargeChange = vScContent.Maximum + 2;
                    vScContent.Value = vScContent.Maximum;
                    
                    #endregion
                    }
            }
            catch (Exception ex)
            {
                Program.SaveExceptionError("lvContact_ItemSelectionChanged", this.Name, ex.ToString());
            }
        }
        #endregion

        #region private void tsDelete_Click(object sender, EventArgs e)
        /// <summary>
        /// At most one branch runs, since they test opposite values of delete. A tree click removes
        /// the contact folder, and a list click removes the selected file. Either way the views are
        /// cleared and loadViewChat rebuilds the tree, so nodes never point at deleted folders.
        /// </summary>
        private void tsDelete_Click(object sender, EventArgs e)
        {
            try
            {
                if (directoryContact != null && delete)
                {
                    try
                    {
                        // Removes the contact folder together with all its log files.
                        Directory.Delete(directoryContact.FullName, true);

                        tvAccountChat.Nodes.Clear();

                        lvContact.Items.Clear();
                        
                        ShowLog("");
                        // If that was the account's last contact, the account folder goes too. An
                        // emptied service folder is removed by loadViewChat when it rebuilds for a
                        // connected account of that service.
                        if (directoryContact.Parent.GetDirectories().Length == 0)
                        {
                            nodeContact = null;
                            fileChat = null;
                            Directory.Delete(directoryContact.Parent.FullName, true);
                        }
                        loadViewChat();
                    }
                    catch (Exception ex)
                    {
                        Program.SaveExceptionError("tsDelete_Click", this.Name, ex.ToString());
                    }
                }
                if (fileChat != null && !delete)
                {
                    try
                    {
                        tvAccountChat.Nodes.Clear();

                        lvContact.Items.Clear();

                        ShowLog("");

                        // Only the single selected log file is deleted here.
                        File.Delete(fileChat.FullName);
                        DirectoryInfo dir = fileChat.Directory;
                        // If that was the contact's last log, its now empty folder is removed as
                        // well.
                        if (dir.GetFiles().Length == 0)
                        {
                            nodeContact = null;
                            fileChat = null;
                            Directory.Delete(dir.FullName);
                        }
                        loadViewChat();
                    }
                    catch (Exception ex)
                    {
                        Program.SaveExceptionError("tsDelete_Click", this.Name, ex.ToString());
                    }
                }
            }
            catch (Exception ex)
            {
                Program.SaveExceptionError("tsDelete_Click", this.Name, ex.ToString());
            }
        }
        #endregion

        /// <summary>
        /// A click in the list makes the next delete act on a single log file.
        /// </summary>
        private void lvContact_Click(object sender, EventArgs e)
        {
            delete = false;
        }

        /// <summary>
        /// A click in the tree makes the next delete act on the selected contact's whole folder.
        /// </summary>
        private void tvAccountChat_Click(object sender, EventArgs e)
        {
            delete = true;
        }

        /// <summary>
        /// Rebuilds the tree from disk so newly written or removed logs appear, and empties the
        /// list and viewer first.
        /// </summary>
        private void tsRefresh_Click(object sender, EventArgs e)
        {
            try
            {
                tvAccountChat.Nodes.Clear();

                lvContact.Items.Clear();

                ShowLog("");
                loadViewChat();
            }
            catch (Exception ex)
            {
                Program.SaveExceptionError("tsRefresh_Click", this.Name, ex.ToString());
            }
        }		

        #region public void ApplyLanguage()
        /// <summary>
        /// Reads the texts by key from Program.Language; columns 0 and 1 are the Date and Contact
        /// columns added in InitializeComponent.
        /// </summary>
        public void ApplyLanguage()
        {
            try
            {
                this.Text = Program.Language["ViewLog2"];
                this.tsDelete.Text = Program.Language["Delete"];
                this.tsRefresh.Text = Program.Language["Refresh"];

                this.lvContact.Columns[0].Text = Program.Language["Date"];
                this.lvContact.Columns[1].Text = Program.Language["Contact"];
            }
            catch (Exception ex)
            {
                Program.SaveExceptionError("ApplyLanguage", this.Name, ex.ToString());
            }
        }
        #endregion ApplyLanguage

        /// <summary>
        /// Maps the bar onto the document linearly: a value of Maximum minus LargeChange reaches
        /// BottomScoll minus the visible height. With Maximum 100, LargeChange 25, BottomScoll 2000
        /// and 500 visible, a value of 75 gives ScrollTop 75 × 1500 / 75 = 1500. In text-box mode
        /// Document is null and the exception is logged.
        /// </summary>
        private void vScContent_ValueChanged(object sender, EventArgs e)
        {
            try
            {
                wbChat.Document.Body.ScrollTop = vScContent.Value * (BottomScoll - wbChat.Document.Body.ScrollRectangle.Height) / (vScContent.Maximum - vScContent.LargeChange);
            }
            catch (Exception ex)
            {
                Program.SaveExceptionError("vScContent_ValueChanged", this.Name, ex.ToString());
            }
        }

        #region FrmViewChat_Move
        /// <summary>
        /// Moving this window refreshes its owner. When the owner's ToString, which for a form
        /// includes the type name and caption, contains FrmConversation, it also refreshes that
        /// conversation form's formMain.
        /// </summary>
        private void FrmViewChat_Move(object sender, EventArgs e)
        {
            try
            {
                if (Owner != null)
                {
                    Owner.Refresh();
                    if (Owner.ToString().Contains("FrmConversation"))
                        ((FrmConversation)Owner).formMain.Refresh();
                }
            }
            catch (Exception ex)
            {
                Program.SaveExceptionError("vScContent_ValueChanged", this.Name, ex.ToString());
            }
        }
        #endregion
    }
    #endregion
}
