/*
 * Shows the accounts in Program.account as a checkbox list and lets the user add, modify, delete,
 * connect and disconnect them. Checking a row asks formMain to connect that account, and
 * unchecking asks it to disconnect. lockAccountList is raised while the code itself sets check
 * states, so that those changes do not turn into connect or disconnect requests. A close by the
 * user only hides the form, and accounts are saved on every close.
 */
using System;
using System.Collections.Generic;
using System.ComponentModel;
using System.Drawing;
using System.Data;
using System.Windows.Forms;

namespace GARVAVIK
{
	public class FrmAccountManager : Form
	{
		#region UI Component
		public ListView lvAccount;
		ColumnHeader chUserID;
		ColumnHeader chRememberPassword;
		ColumnHeader chAutologin;
		ColumnHeader chProtocol;
		Button btClose;
		Button btDelete;
		Button btAdd;
		Button btModify;
		ColumnHeader chNewMailNotification;
		Label lbAccountNote;
		private IContainer components = null;
		#endregion

		/// <summary>
		/// Has to be assigned before the user checks a row, because lvAccount_ItemChecked
		/// dereferences it without a null test.
		/// </summary>
		public FrmMain formMain = null;
		/// <summary>
		/// While true, the ItemCheck and ItemChecked handlers skip their guards and their connect
		/// or disconnect calls.
		/// </summary>
		public bool lockAccountList = false;
		
		public FrmAccountManager()
		{
			InitializeComponent();
		}
		
		/// <summary>
		/// Each row gets the Name UserID + "@" + Service text, so "bob" becomes "bob@" followed by
		/// the Service text. The AccountInfo goes in Tag. The subitems follow the column order:
		/// three "X"-or-empty flags, then the protocol.
		/// </summary>
		void loadAccountList()
		{
			lockAccountList = true;
			
			ListViewItem lvi;
			foreach (AccountInfo ai in Program.account)
			{
				lvi = new ListViewItem(ai.UserID);
				lvi.Name = ai.UserID + "@" + ai.Service.ToString();
				lvi.Tag = ai;
				if (ai.RememberPassword == true) lvi.SubItems.Add("X");
				else lvi.SubItems.Add("");
				
				if (ai.AutoLogin == true) lvi.SubItems.Add("X");
				else lvi.SubItems.Add("");
				
				if (ai.NewMailNotification == true) lvi.SubItems.Add("X");
				else lvi.SubItems.Add("");
				
				lvi.SubItems.Add(ai.Service.ToString());
				lvAccount.Items.Add(lvi);
			}
			// With no accounts, a blank placeholder row with an empty Name and no Tag is added,
			// and checkboxes are turned off. The handlers recognise it by Name == "" or Tag ==
			// null.
			if (Program.account.Count == 0)
			{
				lvi = new ListViewItem("");
				lvAccount.Items.Add(lvi);
				
				btDelete.Enabled = false;
				btModify.Enabled = false;
				lvAccount.CheckBoxes = false;
			}
			else
			{
				btDelete.Enabled = true;
				btModify.Enabled = true;
				lvAccount.CheckBoxes = true;
			}
			lockAccountList = false;
		}
		
		void FrmAccountManager_Load(object sender, EventArgs e)
		{
			loadAccountList();
		}

		void btClose_Click(object sender, EventArgs e)
		{
			Close();
		}

		void btAdd_Click(object sender, EventArgs e)
		{
			FrmAddAccount frm = new FrmAddAccount();
			frm.ShowDialog(this);
		}

		void lvAccount_SelectedIndexChanged(object sender, EventArgs e)
		{
			// Modify needs exactly one real row, while Delete accepts several. The placeholder row
			// disables both.
			if (lvAccount.SelectedItems.Count == 1)
			{
				if (lvAccount.SelectedItems[0].Name == "")
				{
					btDelete.Enabled = false;
					btModify.Enabled = false;
				}
				else
				{
					btDelete.Enabled = true;
					btModify.Enabled = true;
				}
			}
			else if (lvAccount.SelectedItems.Count > 1)
			{
				btModify.Enabled = false;
				btDelete.Enabled = true;
			}
			else
			{
				btModify.Enabled = false;
				btDelete.Enabled = false;
			}
		}

		void btModify_Click(object sender, EventArgs e)
		{
			// A checked row stands for an account that is connected or connecting, so the account
			// must be unchecked before it can be edited.
			if (lvAccount.SelectedItems[0].Checked == true)
			{
				OMMessageBox msgbox = new OMMessageBox();
				msgbox.Show(this, Program.Language["HaveToDisconnectBeforeModifying"], Program.Language["ModifyAccount"], MessageBoxButtons.OK);
			}
			else
			{
				FrmAddAccount frm = new FrmAddAccount();
				frm.modifyAccount = (AccountInfo)lvAccount.SelectedItems[0].Tag;
				frm.ShowDialog(this);
			}
		}

		void btDelete_Click(object sender, EventArgs e)
		{
			DeleteAccount();
		}
		
		/// <summary>
		/// Runs after a Yes answer. Checked rows are skipped, and the other rows lose their
		/// AccountInfo, that account's contacts and their list item. The trailing empty-list block
		/// runs whatever the answer.
		/// </summary>
		private void DeleteAccount()
		{
			OMMessageBox msgbox = new OMMessageBox();
			if (msgbox.Show(this, Program.Language["AreYouSureToDelete"], Program.Language["DeleteAccount"], MessageBoxButtons.YesNo) == DialogResult.Yes)
			{
				ListViewItem lvi;
				short notDeleted = 0, deleted = 0;
				foreach (ListViewItem item in lvAccount.SelectedItems)
				{
					lvi = item;
					if (lvi.Checked == true)
					{
						notDeleted++;
					}
					else
					{
						Program.account.Remove((AccountInfo)lvi.Tag);
						ContactInfo[] ci = Program.contact.ContactOfAccount((AccountInfo)lvi.Tag);
						foreach (ContactInfo c in ci)
						{
							Program.contact.Remove(c);
						}
						lvi.Remove();
						deleted++;
					}
				}
			}

			ListViewItem lv;
			// Once the last row is gone, a placeholder row with one subitem is added back, and
			// checkboxes are turned off.
			if (lvAccount.Items.Count == 0)
			{
				lv = new ListViewItem("");
				lv.SubItems.Add("");
				lvAccount.Items.Add(lv);

				btDelete.Enabled = false;
				lvAccount.CheckBoxes = false;
			}
			else lvAccount.CheckBoxes = true;
		}
		
		/// <summary>
		/// For a Skype account while formMain.chattingSkypeAccount is null, a check is undone. That
		/// undo raises this handler again with Checked false, which reaches the same return, so no
		/// disconnect is sent either.
		/// </summary>
		void lvAccount_ItemChecked(object sender, ItemCheckedEventArgs e)
		{
			if (e.Item.Name == "") return;
			
			if (lockAccountList == false)
			{
				if (((AccountInfo)e.Item.Tag).Service == Service.Skype)
				{
					if (formMain.chattingSkypeAccount == null)
					{
						if (e.Item.Checked == true) e.Item.Checked = false;
						return;
					}
				}
			}
			
			if (lockAccountList == false)
			{
				if (e.Item.Checked == true)
				{
					formMain.ConnectService((AccountInfo)e.Item.Tag);
				}
				else
				{
					formMain.DisconnectService((AccountInfo)e.Item.Tag);
				}
			}
		}

		/// <summary>
		/// Refuses to uncheck an account whose ConnectionState is Connecting by forcing the new
		/// value back to Checked. As a result, no disconnect is requested while a connection is
		/// being made.
		/// </summary>
		void lvAccount_ItemCheck(object sender, ItemCheckEventArgs e)
		{
			if (lockAccountList == false)
			{
				if (e.NewValue == CheckState.Unchecked && ((AccountInfo)lvAccount.Items[e.Index].Tag).ConnectionState == ConnectionState.Connecting)
				{
					lockAccountList = true;
					e.NewValue = CheckState.Checked;
					lockAccountList = false;
				}
			}
		}
		
		void FrmAccountManager_FormClosing(object sender, FormClosingEventArgs e)
		{
			// A close by the user only hides the form and cancels the close, so the same instance
			// and its list survive; accounts are saved on every close.
			if (e.CloseReason == CloseReason.UserClosing)
			{
				Visible = false;
				e.Cancel = true;
			}
			Program.saveAccounts();
		}

		/// <summary>
		/// When shown again, each check box is synced to its account: any state other than
		/// Disconnected shows as checked. The lock keeps these changes from reaching ConnectService
		/// or DisconnectService.
		/// </summary>
		void FrmAccountManager_VisibleChanged(object sender, EventArgs e)
		{
			if (Visible == true)
			{
				// update check state
				lockAccountList = true;
				
				foreach (ListViewItem item in lvAccount.Items)
				{
					if (item.Tag != null)
					{
						if (((AccountInfo)item.Tag).ConnectionState != ConnectionState.Disconnected) item.Checked = true;
						else item.Checked = false;
					}
				}
				lockAccountList = false;
			}
		}
		
		/// <summary>
		/// The column indexes 0 to 4 follow the AddRange order set in InitializeComponent.
		/// </summary>
		public void ApplyLanguage()
		{
			Text = Program.Language["AccountManager"];
			
			lvAccount.Columns[0].Text = Program.Language["UserID"];
			lvAccount.Columns[1].Text = Program.Language["RememberPassword"];
			lvAccount.Columns[2].Text = Program.Language["AutoLogin"];
			lvAccount.Columns[3].Text = Program.Language["NewMailNotification"];
			lvAccount.Columns[4].Text = Program.Language["Protocol"];
			
			lbAccountNote.Text = Program.Language["CheckAccountToConnect"];
			
			btAdd.Text = Program.Language["Add"];
			btModify.Text = Program.Language["Modify"];
			btDelete.Text = Program.Language["Delete"];
			btClose.Text = Program.Language["Close"];
		}

		/// <summary>
		/// Any exception, including one from a formMain that was never set, is logged instead of
		/// thrown.
		/// </summary>
		void FrmAccountManager_Move(object sender, EventArgs e)
		{
			try
			{
				formMain.Refresh();
			}
			catch (Exception ex)
			{
				Program.SaveExceptionError("FrmAccountManager_Move", "FrmAccountManager", ex.ToString());
			}
		}

		/// <summary>
		/// The Delete key goes through the same confirmation and removal as the Delete button.
		/// </summary>
		void lvAccount_KeyDown(object sender, KeyEventArgs e)
		{
			if (e.KeyData == Keys.Delete) DeleteAccount();
		}

		#region DesignerInit
		protected override void Dispose(bool disposing)
		{
			if (disposing && (components != null))
			{
				components.Dispose();
			}
			base.Dispose(disposing);
		}

		/// <summary>
		/// The column order set here fixes the subitem positions used by loadAccountList and the
		/// indexes used by ApplyLanguage.
		/// </summary>
		void InitializeComponent()
		{
			System.ComponentModel.ComponentResourceManager resources = new System.ComponentModel.ComponentResourceManager(typeof(FrmAccountManager));
			this.lvAccount = new System.Windows.Forms.ListView();
			this.chUserID = new System.Windows.Forms.ColumnHeader();
			this.chRememberPassword = new System.Windows.Forms.ColumnHeader();
			this.chAutologin = new System.Windows.Forms.ColumnHeader();
			this.chNewMailNotification = new System.Windows.Forms.ColumnHeader();
			this.chProtocol = new System.Windows.Forms.ColumnHeader();
			this.lbAccountNote = new System.Windows.Forms.Label();
			this.btClose = new System.Windows.Forms.Button();
			this.btDelete = new System.Windows.Forms.Button();
			this.btAdd = new System.Windows.Forms.Button();
			this.btModify = new System.Windows.Forms.Button();
			this.SuspendLayout();
			//
			// lvAccount
			//
			this.lvAccount.CheckBoxes = true;
			this.lvAccount.Columns.AddRange(new System.Windows.Forms.ColumnHeader[] {
						this.chUserID,
						this.chRememberPassword,
						this.chAutologin,
						this.chNewMailNotification,
						this.chProtocol});
			this.lvAccount.FullRowSelect = true;
			this.lvAccount.GridLines = true;
			this.lvAccount.Location = new System.Drawing.Point(9, 8);
			this.lvAccount.Name = "lvAccount";
			this.lvAccount.Size = new System.Drawing.Size(678, 224);
			this.lvAccount.TabIndex = 0;
			this.lvAccount.UseCompatibleStateImageBehavior = false;
			this.lvAccount.View = System.Windows.Forms.View.Details;
			this.lvAccount.ItemChecked += new System.Windows.Forms.ItemCheckedEventHandler(this.lvAccount_ItemChecked);
			this.lvAccount.SelectedIndexChanged += new System.EventHandler(this.lvAccount_SelectedIndexChanged);
			this.lvAccount.ItemCheck += new System.Windows.Forms.ItemCheckEventHandler(this.lvAccount_ItemCheck);
			this.lvAccount.KeyDown += new KeyEventHandler(lvAccount_KeyDown);
			//
			// chUserID
			//
			this.chUserID.Text = "User ID";
			this.chUserID.Width = 175;
			//
			// chRememberPassword
			//
			this.chRememberPassword.Text = "Remember Password";
			this.chRememberPassword.TextAlign = HorizontalAlignment.Center;
			this.chRememberPassword.Width = 148;
			//
			// chAutologin
			//
			this.chAutologin.Text = "Auto-Login";
			this.chAutologin.TextAlign = HorizontalAlignment.Center;
			this.chAutologin.Width = 104;
			//
			// chNewMailNotification
			//
			this.chNewMailNotification.Text = "New Mail Notification";
			this.chNewMailNotification.TextAlign = HorizontalAlignment.Center;
			this.chNewMailNotification.Width = 128;
			//
			// chProtocol
			//
			this.chProtocol.Text = "Protocol";
			this.chProtocol.TextAlign = HorizontalAlignment.Center;
			this.chProtocol.Width = 118;
			//
			// lbAccountNote
			//
			this.lbAccountNote.Font = new System.Drawing.Font("MS UI Gothic", 10F, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, ((byte)(0)));
			this.lbAccountNote.ForeColor = Color.Blue;
			this.lbAccountNote.Location = new System.Drawing.Point(9, 240);
			this.lbAccountNote.Name = "lbAccountNote";
			this.lbAccountNote.Size = new System.Drawing.Size(238, 32);
			this.lbAccountNote.TabIndex = 5;
			this.lbAccountNote.Text = "(*) Please check accounts that you want to connect.";
			this.lbAccountNote.UseCompatibleTextRendering = true;
			//
			// btClose
			//
			this.btClose.Location = new System.Drawing.Point(579, 248);
			this.btClose.Name = "btClose";
			this.btClose.Size = new System.Drawing.Size(87, 23);
			this.btClose.TabIndex = 6;
			this.btClose.Text = "&Close";
			this.btClose.UseVisualStyleBackColor = true;
			this.btClose.Click += new System.EventHandler(this.btClose_Click);
			//
			// btDelete
			//
            btDelete.Enabled = false;
            this.btDelete.Location = new System.Drawing.Point(485, 248);
			this.btDelete.Name = "btDelete";
			this.btDelete.Size = new System.Drawing.Size(87, 23);
			this.btDelete.TabIndex = 7;
			this.btDelete.Text = "&Delete";
			this.btDelete.UseVisualStyleBackColor = true;
			this.btDelete.Click += new System.EventHandler(this.btDelete_Click);
			//
			// btAdd
			//
			this.btAdd.Image = global::GARVAVIK.Properties.Resources.add;
			this.btAdd.ImageAlign = System.Drawing.ContentAlignment.BottomLeft;
			this.btAdd.Location = new System.Drawing.Point(299, 248);
			this.btAdd.Name = "btAdd";
			this.btAdd.Size = new System.Drawing.Size(87, 23);
			this.btAdd.TabIndex = 9;
			this.btAdd.Text = "&Add";
			this.btAdd.Click += new System.EventHandler(this.btAdd_Click);
			//
			// btModify
			//
            btModify.Enabled = false;
            this.btModify.Location = new System.Drawing.Point(392, 248);
			this.btModify.Name = "btModify";
			this.btModify.Size = new System.Drawing.Size(87, 23);
			this.btModify.TabIndex = 8;
			this.btModify.Text = "&Modify";
			this.btModify.UseVisualStyleBackColor = true;
			this.btModify.Click += new System.EventHandler(this.btModify_Click);
			//
			// FrmAccountManager
			//
			this.AutoScaleDimensions = new System.Drawing.SizeF(7F, 13F);
			this.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font;
			this.ClientSize = new System.Drawing.Size(692, 295);
			this.Controls.Add(this.btAdd);
			this.Controls.Add(this.btModify);
			this.Controls.Add(this.btDelete);
			this.Controls.Add(this.btClose);
			this.Controls.Add(this.lbAccountNote);
			this.Controls.Add(this.lvAccount);
			this.Font = new System.Drawing.Font("MS UI Gothic", 9.75F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((byte)(0)));
			this.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedSingle;
			this.Icon = ((System.Drawing.Icon)(resources.GetObject("$this.Icon")));
			this.MaximizeBox = false;
			this.MinimizeBox = false;
			this.Name = "FrmAccountManager";
			this.SizeGripStyle = System.Windows.Forms.SizeGripStyle.Hide;
			this.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen;
			this.Text = "Account manager";
			this.VisibleChanged += new System.EventHandler(this.FrmAccountManager_VisibleChanged);
			this.Move += new System.EventHandler(this.FrmAccountManager_Move);
			this.FormClosing += new FormClosingEventHandler(FrmAccountManager_FormClosing);
			this.Load += new System.EventHandler(this.FrmAccountManager_Load);
			this.ResumeLayout(false);
		}
		#endregion
	}
}
