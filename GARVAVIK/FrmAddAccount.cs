/*
 * Dialog that adds a chat account or, when modifyAccount is set before it loads, edits that
 * account. The constructor selects the first service. Load translates the captions and then either
 * copies the account into the controls or drops the Skype choice. Each service change records the
 * chosen Service and relabels the ID field, and Save stays disabled until an ID is typed. Its
 * click checks for duplicates and the MSN address pattern, writes Program.account and mirrors the
 * result into the owner's account list. Load in add mode and the add path of Save cast the owner
 * to FrmAccountManager, so the dialog must be shown with such an owner.
 */
using System;
using System.Collections.Generic;
using System.Drawing;
using System.Windows.Forms;
using System.Text.RegularExpressions;


using icb;

namespace GARVAVIK
{
	public class FrmAddAccount : Form
	{
		/// <summary>
		/// The caller sets this before showing the form to switch it into edit mode; null means add
		/// mode.
		/// </summary>
		public AccountInfo modifyAccount = null;
		private System.ComponentModel.IContainer components = null;
		private System.Windows.Forms.Label lbLoginOptions;
		private System.Windows.Forms.Label lbProtocol;
		private System.Windows.Forms.Label lbUserID;
		private System.Windows.Forms.Label lbPassword;
		private System.Windows.Forms.ImageList ilServices;
		private ImageComboBox icbServices;
		private System.Windows.Forms.CheckBox chbRememberPassword;
		private System.Windows.Forms.CheckBox chbAutoLogin;
		private System.Windows.Forms.CheckBox chbNewMailNotifications;
		private System.Windows.Forms.Button btSave;
		private System.Windows.Forms.Button btCancel;
		private System.Windows.Forms.TextBox tbUserID;
		private System.Windows.Forms.TextBox tbPassword;
		private System.Windows.Forms.Label lbUserOptions;
		/// <summary>
		/// The service picked in the combo box, kept current by icbServices_SelectedIndexChanged
		/// and used by both save paths to build the AccountInfo and to check for duplicates.
		/// </summary>
		private Service service;

		/// <summary>
		/// Selecting the first item raises SelectedIndexChanged, which sets the service and the
		/// user ID label before the form is shown.
		/// </summary>
		public FrmAddAccount()
		{
			InitializeComponent();
			((System.Windows.Forms.ListControl)(this.icbServices)).SelectedIndex = 0;
		}

		private void FrmAddAccount_Load(object sender, System.EventArgs e)
		{
			// Static captions are set first. The ID label is left to the service handler, which
			// picks a text for each service.
			this.ApplyLanguage();

			// Edit mode selects the combo item by casting the stored Service to an index, so the
			// list order must match the Service values. That selection fires SelectedIndexChanged,
			// which sets service and the ID label before the fields are filled.
			if (this.modifyAccount != null)
			{
				((System.Windows.Forms.ListControl)(this.icbServices)).SelectedIndex = (int)modifyAccount.Service;
				// Setting the text raises TextChanged, which enables Save when the stored ID is
				// non-empty.
				this.tbUserID.Text = modifyAccount.UserID;
				this.tbPassword.Text = modifyAccount.Password;
				this.chbRememberPassword.Checked = modifyAccount.RememberPassword;
				this.chbAutoLogin.Checked = modifyAccount.AutoLogin;
				this.chbNewMailNotifications.Checked = modifyAccount.NewMailNotification;
			}
			else
			{
				// Only in add mode, the Skype item at index 2 is removed when the main form has no
				// chatting Skype account or a Skype account is already stored. This allows at most
				// one Skype account.
				if (((FrmAccountManager)this.Owner).formMain.chattingSkypeAccount == null)
				{
					// The later items shift up one place, which does no harm because the service
					// is chosen from the item text, not the index.
					this.icbServices.Items.RemoveAt((int)Service.Skype);
				}
				else if (Program.account.AccountSkype.Count>0)
				{
					this.icbServices.Items.RemoveAt((int)Service.Skype);
				}
			}
		}

		/// <summary>
		/// Fills each caption from Program.Language by key. The window title always uses the
		/// add-account text.
		/// </summary>
		private void ApplyLanguage()
		{
			this.lbProtocol.Text = Program.Language["Protocol"];
			this.lbLoginOptions.Text = Program.Language["LoginOptions"];
			this.lbProtocol.Text = Program.Language["Protocol"];
			this.lbPassword.Text = Program.Language["Password"];
			this.chbRememberPassword.Text = Program.Language["Rememberpassword"];
			this.chbAutoLogin.Text = Program.Language["AutoLogin"];
			this.chbNewMailNotifications.Text = Program.Language["NewMailNotification"];
			this.lbUserOptions.Text = Program.Language["UserOptions"];

			this.btSave.Text = Program.Language["Save"];
			this.btCancel.Text = Program.Language["Cancel"];

			this.Text = Program.Language["Addaccount"];
		}

		#region "Clear Component"
		/// <summary> 
		/// Clean up any resources being used.
		/// </summary>
		protected override void Dispose( bool disposing )
		{
			// Only managed disposal releases the components container, which owns the image list
			// created with it.
			if( disposing )
			{
				if(components != null)
				{
					components.Dispose();
				}
			}
			base.Dispose( disposing );
		}
		#endregion

		#region "Windows Form Designer generated code"
		/// <summary>
		/// Required method for Designer support - do not modify
		/// the contents of this method with the code editor.
		/// </summary>
		private void InitializeComponent()
		{
			this.components = new System.ComponentModel.Container();
			System.ComponentModel.ComponentResourceManager resources = new System.ComponentModel.ComponentResourceManager(typeof(FrmAddAccount));
			this.lbLoginOptions = new System.Windows.Forms.Label();
			this.lbProtocol = new System.Windows.Forms.Label();
			this.lbUserID = new System.Windows.Forms.Label();
			this.lbPassword = new System.Windows.Forms.Label();
			this.ilServices = new System.Windows.Forms.ImageList(this.components);
			this.icbServices = new icb.ImageComboBox();
			this.chbRememberPassword = new System.Windows.Forms.CheckBox();
			this.chbAutoLogin = new System.Windows.Forms.CheckBox();
			this.chbNewMailNotifications = new System.Windows.Forms.CheckBox();
			this.btSave = new System.Windows.Forms.Button();
			this.btCancel = new System.Windows.Forms.Button();
			this.tbUserID = new System.Windows.Forms.TextBox();
			this.tbPassword = new System.Windows.Forms.TextBox();
			this.lbUserOptions = new System.Windows.Forms.Label();
			this.SuspendLayout();
			// 
			// lbLoginOptions
			// 
			this.lbLoginOptions.AutoSize = true;
			this.lbLoginOptions.Font = new System.Drawing.Font("Microsoft Sans Serif", 8.25F, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, ((System.Byte)(0)));
			this.lbLoginOptions.Location = new System.Drawing.Point(8, 8);
			this.lbLoginOptions.Name = "lbLoginOptions";
			this.lbLoginOptions.Size = new System.Drawing.Size(0, 13);
			this.lbLoginOptions.TabIndex = 0;
			// 
			// lbProtocol
			// 
			this.lbProtocol.AutoSize = true;
			this.lbProtocol.Location = new System.Drawing.Point(24, 32);
			this.lbProtocol.Name = "lbProtocol";
			this.lbProtocol.Size = new System.Drawing.Size(0, 16);
			this.lbProtocol.TabIndex = 1;
			this.lbProtocol.TextAlign = System.Drawing.ContentAlignment.MiddleLeft;
			this.lbProtocol.UseCompatibleTextRendering = true;
			// 
			// lbUserID
			// 
			this.lbUserID.AutoSize = true;
			this.lbUserID.Location = new System.Drawing.Point(24, 64);
			this.lbUserID.Name = "lbUserID";
			this.lbUserID.Size = new System.Drawing.Size(39, 17);
			this.lbUserID.TabIndex = 2;
			this.lbUserID.Text = "UserID";
			this.lbUserID.TextAlign = System.Drawing.ContentAlignment.MiddleLeft;
			this.lbUserID.UseCompatibleTextRendering = true;
			// 
			// lbPassword
			// 
			this.lbPassword.AutoSize = true;
			this.lbPassword.Location = new System.Drawing.Point(24, 96);
			this.lbPassword.Name = "lbPassword";
			this.lbPassword.Size = new System.Drawing.Size(0, 16);
			this.lbPassword.TabIndex = 3;
			this.lbPassword.TextAlign = System.Drawing.ContentAlignment.MiddleLeft;
			this.lbPassword.UseCompatibleTextRendering = true;
			// 
			// ilServices
			// 
			this.ilServices.ImageStream = ((System.Windows.Forms.ImageListStreamer)(resources.GetObject("ilServices.ImageStream")));
			this.ilServices.TransparentColor = System.Drawing.Color.Transparent;
			this.ilServices.Images.SetKeyName(0, "search.gif");
			this.ilServices.Images.SetKeyName(1, "AIM_online.gif");
			this.ilServices.Images.SetKeyName(2, "Gtalk_online.gif");
			this.ilServices.Images.SetKeyName(3, "ICQ_online.gif");
			this.ilServices.Images.SetKeyName(4, "MSN_online.gif");
			this.ilServices.Images.SetKeyName(5, "skype_online.gif");
			this.ilServices.Images.SetKeyName(6, "yahoo_online.gif");
			// 
			// icbServices
			// 
			this.icbServices.DrawMode = System.Windows.Forms.DrawMode.OwnerDrawFixed;
			((System.Windows.Forms.ComboBox)(this.icbServices)).DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList;
			this.icbServices.ImageList = this.ilServices;
			this.icbServices.Indent = 0;
			this.icbServices.ItemHeight = 15;
			ImageComboBoxItem imageComboBoxItem1 = new ImageComboBoxItem();
			imageComboBoxItem1.Font = null;
            imageComboBoxItem1.Image = "6";
			imageComboBoxItem1.ImageIndex = 6;
			imageComboBoxItem1.IndentLevel = 0;
			imageComboBoxItem1.Item = null;
			imageComboBoxItem1.Text = "Yahoo";
			ImageComboBoxItem imageComboBoxItem2 = new ImageComboBoxItem();
			imageComboBoxItem2.Font = null;
            imageComboBoxItem2.Image = "6";
			imageComboBoxItem2.ImageIndex = 6;
			imageComboBoxItem2.IndentLevel = 0;
			imageComboBoxItem2.Item = null;
			imageComboBoxItem2.Text = "Yahoo Japan";
			ImageComboBoxItem imageComboBoxItem3 = new ImageComboBoxItem();
			imageComboBoxItem3.Font = null;
            imageComboBoxItem3.Image = "5";
			imageComboBoxItem3.ImageIndex = 5;
			imageComboBoxItem3.IndentLevel = 2;
			imageComboBoxItem3.Item = null;
			imageComboBoxItem3.Text = "Skype";
			ImageComboBoxItem imageComboBoxItem4 = new ImageComboBoxItem();
			imageComboBoxItem4.Font = null;
            imageComboBoxItem4.Image = "4";
			imageComboBoxItem4.ImageIndex = 4;
			imageComboBoxItem4.IndentLevel = 1;
			imageComboBoxItem4.Item = null;
			imageComboBoxItem4.Text = "MSN";
			ImageComboBoxItem imageComboBoxItem5 = new ImageComboBoxItem();
			imageComboBoxItem5.Font = null;
            imageComboBoxItem5.Image = "3";
			imageComboBoxItem5.ImageIndex = 3;
			imageComboBoxItem5.IndentLevel = 3;
			imageComboBoxItem5.Item = null;
			imageComboBoxItem5.Text = "ICQ";
			ImageComboBoxItem imageComboBoxItem6 = new ImageComboBoxItem();
			imageComboBoxItem6.Font = null;
            imageComboBoxItem6.Image = "1";
			imageComboBoxItem6.ImageIndex = 1;
			imageComboBoxItem6.IndentLevel = 4;
			imageComboBoxItem6.Item = null;
			imageComboBoxItem6.Text = "AIM";
			ImageComboBoxItem imageComboBoxItem7 = new ImageComboBoxItem();
			imageComboBoxItem7.Font = null;
            imageComboBoxItem7.Image = "2";
			imageComboBoxItem7.ImageIndex = 2;
			imageComboBoxItem7.IndentLevel = 0;
			imageComboBoxItem7.Item = null;
			imageComboBoxItem7.Text = "GTalk";
			this.icbServices.Items.AddRange(new ImageComboBoxItem[] {
			imageComboBoxItem1,
			imageComboBoxItem2,
			imageComboBoxItem3,
			imageComboBoxItem4,
			imageComboBoxItem5,
			imageComboBoxItem6,
			imageComboBoxItem7});
			this.icbServices.Location = new System.Drawing.Point(120, 32);
			this.icbServices.Name = "icbServices";
			this.icbServices.Size = new System.Drawing.Size(136, 21);
			this.icbServices.TabIndex = 1;
			this.icbServices.SelectedIndexChanged += new System.EventHandler(this.icbServices_SelectedIndexChanged);
			// 
			// chbRememberPassword
			// 
			this.chbRememberPassword.AutoSize = true;
			this.chbRememberPassword.Location = new System.Drawing.Point(40, 136);
			this.chbRememberPassword.Name = "chbRememberPassword";
			this.chbRememberPassword.Size = new System.Drawing.Size(15, 14);
			this.chbRememberPassword.TabIndex = 4;
			this.chbRememberPassword.UseVisualStyleBackColor = true;
			// 
			// chbAutoLogin
			// 
			this.chbAutoLogin.AutoSize = true;
			this.chbAutoLogin.Location = new System.Drawing.Point(40, 160);
			this.chbAutoLogin.Name = "chbAutoLogin";
			this.chbAutoLogin.Size = new System.Drawing.Size(15, 14);
			this.chbAutoLogin.TabIndex = 5;
			this.chbAutoLogin.UseVisualStyleBackColor = true;
			// 
			// chbNewMailNotifications
			// 
			this.chbNewMailNotifications.AutoSize = true;
			this.chbNewMailNotifications.Location = new System.Drawing.Point(40, 224);
			this.chbNewMailNotifications.Name = "chbNewMailNotifications";
			this.chbNewMailNotifications.Size = new System.Drawing.Size(15, 14);
			this.chbNewMailNotifications.TabIndex = 25;
			this.chbNewMailNotifications.UseVisualStyleBackColor = true;
			// 
			// btSave
			// 
			this.btSave.Enabled = false;
			this.btSave.Location = new System.Drawing.Point(72, 264);
			this.btSave.Name = "btSave";
			this.btSave.Size = new System.Drawing.Size(64, 23);
			this.btSave.TabIndex = 6;
			this.btSave.UseVisualStyleBackColor = true;
			this.btSave.Click += new System.EventHandler(this.btSave_Click);
			// 
			// btCancel
			// 
			this.btCancel.Location = new System.Drawing.Point(144, 264);
			this.btCancel.Name = "btCancel";
			this.btCancel.Size = new System.Drawing.Size(64, 23);
			this.btCancel.TabIndex = 7;
			this.btCancel.UseVisualStyleBackColor = true;
			this.btCancel.Click += new System.EventHandler(this.btCancel_Click);
			// 
			// tbUserID
			//
			this.tbUserID.Location = new System.Drawing.Point(120, 64);
			this.tbUserID.MaxLength = 100;
			this.tbUserID.Name = "tbUserID";
			this.tbUserID.Size = new System.Drawing.Size(136, 20);
			this.tbUserID.TabIndex = 2;
			this.tbUserID.KeyDown += new System.Windows.Forms.KeyEventHandler(this.mtbUserID_KeyDown);
			this.tbUserID.KeyPress += new System.Windows.Forms.KeyPressEventHandler(this.mtbUserID_KeyPress);
			this.tbUserID.TextChanged += new System.EventHandler(this.tbUserID_TextChanged);
			//
			// tbPassword
			//
			this.tbPassword.Location = new System.Drawing.Point(120, 96);
			this.tbPassword.MaxLength = 100;
			this.tbPassword.Name = "tbPassword";
			this.tbPassword.PasswordChar = '*';
			this.tbPassword.Size = new System.Drawing.Size(136, 20);
			this.tbPassword.TabIndex = 3;
			this.tbPassword.KeyDown += new System.Windows.Forms.KeyEventHandler(this.mtbPassword_KeyDown);
			this.tbPassword.KeyPress += new System.Windows.Forms.KeyPressEventHandler(this.mtbPassword_KeyPress);
			// 
			// lbUserOptions
			// 
			this.lbUserOptions.AutoSize = true;
			this.lbUserOptions.Font = new System.Drawing.Font("Microsoft Sans Serif", 8.25F, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, ((System.Byte)(0)));
			this.lbUserOptions.Location = new System.Drawing.Point(8, 200);
			this.lbUserOptions.Name = "lbUserOptions";
			this.lbUserOptions.Size = new System.Drawing.Size(0, 13);
			this.lbUserOptions.TabIndex = 1;
			// 
			// FrmAddAccount
			//
			this.AutoScaleDimensions = new System.Drawing.SizeF(6F, 13F);
			this.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font;
			this.ClientSize = new System.Drawing.Size(272, 301);
			this.Controls.Add(this.lbUserOptions);
			this.Controls.Add(this.chbNewMailNotifications);
			this.Controls.Add(this.tbPassword);
			this.Controls.Add(this.tbUserID);
			this.Controls.Add(this.btCancel);
			this.Controls.Add(this.btSave);
			this.Controls.Add(this.chbAutoLogin);
			this.Controls.Add(this.chbRememberPassword);
			this.Controls.Add(this.icbServices);
			this.Controls.Add(this.lbPassword);
			this.Controls.Add(this.lbUserID);
			this.Controls.Add(this.lbProtocol);
			this.Controls.Add(this.lbLoginOptions);
			this.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedSingle;
			this.Icon = ((System.Drawing.Icon)(resources.GetObject("$this.Icon")));
			this.Name = "FrmAddAccount";
			this.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent;
			this.Move += new System.EventHandler(this.FrmAddAccount_Move);
			this.Load += new System.EventHandler(this.FrmAddAccount_Load);
			this.ResumeLayout(false);
			this.PerformLayout();

		}
		#endregion

		private void icbServices_SelectedIndexChanged(object sender, System.EventArgs e)
		{
			if (this.chbNewMailNotifications.Visible == false)
			{
				this.chbNewMailNotifications.Visible = true;
			}
			if (this.lbUserOptions.Visible == false)
			{
				this.lbUserOptions.Visible = true;
			}
			// The service is chosen by the item's display text, and any text not listed falls to
			// Skype. Skype also hides the new-mail option and its heading, which the first two
			// checks show again for other services.
			switch (this.icbServices.Text)
			{
				case "AIM":
					this.lbUserID.Text = Program.Language["Screenname"];
					this.service = Service.AIM;
					break;
				case "ICQ":
					this.lbUserID.Text = Program.Language["ICQNumber"];
					this.service = Service.ICQ;
					break;
				case "MSN":
					this.lbUserID.Text = Program.Language["Email"];
					this.service = Service.MSN;
					break;
				case "Yahoo":
					// The two Yahoo labels are fixed text and are not looked up in
					// Program.Language.
					this.lbUserID.Text ="Yahoo ID";
					this.service = Service.Yahoo;
					break;
				case "Yahoo Japan":
					this.lbUserID.Text ="Yahoo Japan ID";
					this.service = Service.YahooJapan;
					break;
				case "GTalk":
					this.lbUserID.Text = Program.Language["Gmailusername"];
					this.service = Service.GTalk;
					break;
				default:
					this.lbUserID.Text = Program.Language["Skypename"];
					this.service = Service.Skype;
					this.chbNewMailNotifications.Visible = false;
					this.lbUserOptions.Visible = false;
					break;
			}
		}

		private void btCancel_Click(object sender, System.EventArgs e)
		{
			this.Close();
		}

		private void btSave_Click(object sender, System.EventArgs e)
		{
			Regex rMicrosoftAccount = new Regex(@"^[\w.-]+((@hotmail.com)|(@hotmail.co.)[a-z][a-z])$"); 
			OMMessageBox MsgError;
			AccountInfo newAcc;
			// A null modifyAccount selects the add path; otherwise the edit path replaces that
			// account.
			if (this.modifyAccount == null)
			{
					// In add mode the duplicate check comes before the MSN address check, so an
					// existing account is reported even if its ID would fail the pattern.
					if (Program.account.Contains(this.service, this.tbUserID.Text))
					{
						MsgError = new OMMessageBox();
						MsgError.Show(Program.Language["ThisAccountAlreadyExisted"], Program.Language["AddAccount"], MessageBoxButtons.OK);
					}
					else
					{
						// The ID is lowercased only for the match, so mixed-case addresses pass.
						if ((this.service == Service.MSN) && (!rMicrosoftAccount.IsMatch(this.tbUserID.Text.ToLower())))
						{
							MsgError = new OMMessageBox();
							MsgError.Show(Program.Language["MSNEmaiIsWrong"], Program.Language["AddAccount"], MessageBoxButtons.OK);
							this.tbUserID.Focus();
						}
						else
						{
							// The AccountInfo keeps the ID exactly as typed, while the list row
							// below shows it lowercased.
							newAcc = new AccountInfo(service, this.tbUserID.Text, this.tbPassword.Text, this.chbRememberPassword.Checked, this.chbAutoLogin.Checked, this.chbNewMailNotifications.Checked);
							Program.account.Add(newAcc);

							// A first row with an empty Name is a placeholder. It is removed, and
							// checkboxes are turned on once a real account exists.
							if (((FrmAccountManager)this.Owner).lvAccount.Items[0].Name == "")
							{
								((FrmAccountManager)this.Owner).lvAccount.Items[0].Remove();
								((FrmAccountManager)this.Owner).lvAccount.CheckBoxes = true;
							}

							ListViewItem item = new ListViewItem(this.tbUserID.Text.ToLower());
							// The row key is the lowercased ID plus the service name, for example
							// "bob" on MSN gives "bob@MSN".
							item.Name = this.tbUserID.Text.ToLower()+"@"+this.service.ToString();
							// Tag holds the AccountInfo itself, and the edit path replaces it with
							// the new object.
							item.Tag = newAcc;
							// The sub-items fill columns 1 to 4 as remember password, auto login,
							// new mail, service. The edit path writes SubItems[1] to [4] in the
							// same order.
							if (this.chbRememberPassword.Checked)
								item.SubItems.Add("X");
							else
								item.SubItems.Add("");
							if (this.chbAutoLogin.Checked)
								item.SubItems.Add("X");
							else
								item.SubItems.Add("");
							if (this.chbNewMailNotifications.Checked)
								item.SubItems.Add("X");
							else
								item.SubItems.Add("");
							// The service column shows the combo text, such as "Yahoo Japan",
							// which the edit path overwrites at SubItems[4].
							item.SubItems.Add(this.icbServices.Text);

							((FrmAccountManager)this.Owner).lockAccountList = true;
							((FrmAccountManager)this.Owner).lvAccount.Items.Add(item);
							((FrmAccountManager)this.Owner).lockAccountList = false;

							// The dialog closes only after a successful add; on either error it
							// stays open with the entered values.
							this.Close();
						}
					}
			}
			else
			{
				// The edit path checks the address before duplicates, the reverse of the add path,
				// and shows its messages with this dialog as their owner.
				if ((this.service == Service.MSN) && (!rMicrosoftAccount.IsMatch(this.tbUserID.Text.ToLower())))
				{
					MsgError = new OMMessageBox();
					MsgError.Show(this, Program.Language["MSNEmaiIsWrong"], Program.Language["ModifyAccount"], MessageBoxButtons.OK);
					this.tbUserID.Focus();
				}
				else
				{
					// The duplicate check runs only when the lowercased ID or the service has
					// changed. This keeps an account saved unchanged from matching its own entry.
					if ((modifyAccount.UserID != this.tbUserID.Text.ToLower()) || (modifyAccount.Service != this.service))
					{
						if (Program.account.Contains(this.service, this.tbUserID.Text) == true)
						{
							MsgError = new OMMessageBox();
							MsgError.Show(this, Program.Language["ThisAccountAlreadyExisted"], Program.Language["ModifyAccount"], MessageBoxButtons.OK);
							// Returning leaves the dialog open with nothing saved, so the user can
							// change the ID or service.
							return;
						}
					}

					AccountInfo mAccount = new AccountInfo(service, tbUserID.Text, tbPassword.Text, chbRememberPassword.Checked, chbAutoLogin.Checked, chbNewMailNotifications.Checked);
					// The new entry is stored under the old ID and service, so it replaces the
					// account being edited rather than adding one.
					Program.account[modifyAccount.UserID, modifyAccount.Service] = mAccount;

					// The selected row in the owner's list is updated only while the owner is
					// visible. Otherwise only Program.account changes.
					if (this.Owner.Visible == true)
					{
						((FrmAccountManager)this.Owner).lvAccount.SelectedItems[0].Text = tbUserID.Text.ToLower();
						((FrmAccountManager)this.Owner).lvAccount.SelectedItems[0].Tag = mAccount;
						// Columns 1 to 3 get "X" for a checked option and an empty string
						// otherwise, matching the rows built on add.
						if (chbRememberPassword.Checked)
							((FrmAccountManager)this.Owner).lvAccount.SelectedItems[0].SubItems[1].Text = "X";
						else
							((FrmAccountManager)this.Owner).lvAccount.SelectedItems[0].SubItems[1].Text = "";
						if (chbAutoLogin.Checked)
							((FrmAccountManager)this.Owner).lvAccount.SelectedItems[0].SubItems[2].Text = "X";
						else
							((FrmAccountManager)this.Owner).lvAccount.SelectedItems[0].SubItems[2].Text = "";
						if (chbNewMailNotifications.Checked)
							((FrmAccountManager)this.Owner).lvAccount.SelectedItems[0].SubItems[3].Text = "X";
						else
							((FrmAccountManager)this.Owner).lvAccount.SelectedItems[0].SubItems[3].Text = "";
						((FrmAccountManager)this.Owner).lvAccount.SelectedItems[0].SubItems[4].Text = icbServices.Text;
					}

					// In edit mode the dialog closes once the replacement is stored, whether or
					// not the owner's row was updated.
					this.Close();
				}
			}
		}

		/// <summary>
		/// This flag is shared by both text boxes. KeyDown sets it for the Space key, and the
		/// following KeyPress swallows the character, so neither the ID nor the password can
		/// contain a typed space.
		/// </summary>
		private bool invalidChar = false;
		/// <summary>
		/// KeyDown resets the flag on every key, so only a Space blocks the character that follows
		/// it.
		/// </summary>
		private void mtbUserID_KeyDown(object sender, System.Windows.Forms.KeyEventArgs e)
		{
			invalidChar = false;
			if (e.KeyCode == Keys.Space)
				invalidChar = true;
		}

		private void mtbUserID_KeyPress(object sender, System.Windows.Forms.KeyPressEventArgs e)
		{
			if (invalidChar)
				e.Handled = true;
		}

		/// <summary>
		/// The password box uses the same pair of handlers and shares the flag with the ID box.
		/// </summary>
		private void mtbPassword_KeyDown(object sender, System.Windows.Forms.KeyEventArgs e)
		{
			invalidChar = false;
			if (e.KeyCode == Keys.Space)
				invalidChar = true;
		}

		private void mtbPassword_KeyPress(object sender, System.Windows.Forms.KeyPressEventArgs e)
		{
			if (invalidChar)
				e.Handled = true;
		}

		/// <summary>
		/// Save is enabled only while the user ID is non-empty.
		/// </summary>
		private void tbUserID_TextChanged(object sender, System.EventArgs e)
		{
			if (tbUserID.Text.Length > 0)
				btSave.Enabled = true;
			else
				btSave.Enabled = false;
		}

		/// <summary>
		/// Moving the dialog repaints the owner, and also the conversation window when the owner is
		/// FrmMain. Any error is logged instead of being thrown.
		/// </summary>
		private void FrmAddAccount_Move(object sender, System.EventArgs e)
		{
			try
			{
				if (this.Owner != null)
				{
					this.Owner.Refresh();
					// Form.ToString starts with the form's type name, so this test picks out an
					// FrmMain owner before the cast.
					if (this.Owner.ToString().Contains("FrmMain"))
						((FrmMain)this.Owner).formConversation.Refresh();
				}
			}
			catch (Exception ex)
			{
				// The handler and class names are passed as labels together with the full
				// exception text.
				Program.SaveExceptionError("FrmAddAccount_Move", "FrmAddAccount", ex.ToString());
			}
		}
	}
}
