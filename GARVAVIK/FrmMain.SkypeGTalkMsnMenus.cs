/*
 * Builds the drop-down menus for the Skype, GTalk and MSN accounts, handles their clicks, and
 * handles two of the contact-list sort options. Each menu builder reads each account's connection
 * state and current presence to choose the icon, which status entry is checked and which entries
 * are enabled. The menus are rebuilt each time they are opened, so no check mark is kept between
 * openings. Each click handler finds its account in one of two ways: through chattingSkypeAccount,
 * or by walking OwnerItem links back to the top item, whose Text is the account's UserID. Every
 * method catches its own exceptions and logs them with Program.SaveExceptionError, and the menu
 * builders return null when that happens.
 */
using System;
using System.Windows.Forms;
using System.Drawing;
using System.Runtime.Serialization.Formatters.Soap;
using GARVAVIK;

namespace GARVAVIK
{
	/// <summary>
    /// Description of FrmMain.
	/// </summary>
	public partial class FrmMain : System.Windows.Forms.Form
	{
		#region m_by_status
		/// <summary>
		/// The sort options behave like radio buttons. Checking this one unchecks the other three
		/// and then re-sorts. Unchecking a sibling raises that sibling's CheckedChanged, but the
		/// handler only acts when Checked is true, so the handlers do not call each other in a
		/// loop.
		/// </summary>
		private void miByName_CheckedChanged(object sender, System.EventArgs e)
		{
			try
			{
				// Lets pending window messages run before the contact list is re-sorted.
				Application.DoEvents();
				if (miByName.Checked == true)
				{
					miByService.Checked = false;
					miByStatus.Checked = false;
					miByGroup.Checked = false;
					// The list is sorted first, and ShowOfflineContact then runs on the sorted
					// list.
					SortContactList();
					ShowOfflineContact();
				}
			}
			catch (Exception ex)
			{
				Program.SaveExceptionError("miByName_CheckedChanged", "FrmMain", ex.ToString());
			}									  
		}

		/// <summary>
		/// Does the same as miByName_CheckedChanged, but for sorting by status. Unchecking the item
		/// does nothing, so the list is not re-sorted.
		/// </summary>
		private void miByStatus_CheckedChanged(object sender, System.EventArgs e)
		{
			try
			{
				Application.DoEvents();
				if (miByStatus.Checked == true)
				{
					miByGroup.Checked = false;
					miByName.Checked = false;
					miByService.Checked = false;
					SortContactList();
					ShowOfflineContact();
				}
			}
			catch (Exception ex)
			{
				Program.SaveExceptionError("miByStatus_CheckedChanged", "FrmMain", ex.ToString());
			}		
		}
		#endregion m_by_status

		#region Fuc_Skype
		/// <summary>
		/// Builds a single Skype menu for AccountSkype[0], with that account's UserID as the
		/// caption. Each status entry stores its status code as a string in Tag, and these codes
		/// are the same numbers the click handlers pass to setStatus. When the session is logged
		/// in, the entry whose Tag equals skypeStatus gets a check mark. On any exception the
		/// method logs it and returns null.
		/// </summary>
		private ToolStripItem skypeMenuItem()
		{
			try
			{
				ToolStripMenuItem skype = new ToolStripMenuItem(Program.account.AccountSkype[0].UserID);
				ToolStripMenuItem skypeLogin = new ToolStripMenuItem();
				ToolStripMenuItem skypeLogout = new ToolStripMenuItem();
				ToolStripSeparator sep1 = new ToolStripSeparator();
				ToolStripMenuItem status = new ToolStripMenuItem();
				ToolStripMenuItem online = new ToolStripMenuItem();
				ToolStripMenuItem away = new ToolStripMenuItem();
				ToolStripMenuItem notAvaiable = new ToolStripMenuItem();
				ToolStripMenuItem doNotDisturb = new ToolStripMenuItem();
				ToolStripMenuItem invisible = new ToolStripMenuItem();
				ToolStripMenuItem skypeMe = new ToolStripMenuItem();
				ToolStripSeparator sep2 = new ToolStripSeparator();
				ToolStripMenuItem account = new ToolStripMenuItem();


				// Drop-down order is: sign in, sign out, separator, status submenu, separator,
				// account.
				skype.DropDownItems.AddRange(new ToolStripItem[] { skypeLogin, skypeLogout, sep1, status, sep2, account });

				skypeLogin.Text = Program.Language["SignIn"];
				skypeLogin.Click += new EventHandler(skypeLogin_Click);
				skypeLogout.Text = Program.Language["SignOut"];
				skypeLogout.Click += new EventHandler(skypeLogout_Click);

				// The list order is not the numeric order of the codes. For example, skypeMe is
				// second but its Tag is "6". Only the Tag links an entry to a status, not its
				// position.
				status.DropDownItems.AddRange(new ToolStripItem[] { online, skypeMe, away, notAvaiable, doNotDisturb, invisible });
				status.Text = Program.Language["status"];
				// CheckOnClick toggles the check mark when the entry is clicked. The menu is
				// rebuilt on the next open, so what shows then is the check set by the Tag
				// comparison below.
				online.CheckOnClick = true;
				online.Tag = "1";
				online.Text = Program.Language["Online"];
				online.Click += new EventHandler(skypeOnline_Click);

				skypeMe.CheckOnClick = true;
				skypeMe.Tag = "6";
				skypeMe.Text = Program.Language["SkypeMe"];
				skypeMe.Click += new EventHandler(skypeMe_Click);

				away.CheckOnClick = true;
				away.Tag = "2";
				away.Text = Program.Language["Away"];
				away.Click += new EventHandler(skypeAway_Click);

				notAvaiable.CheckOnClick = true;
				notAvaiable.Tag = "3";
				notAvaiable.Text = Program.Language["NotAvailable"];
				notAvaiable.Click += new EventHandler(skypeNotAvailable_Click);
				
				doNotDisturb.CheckOnClick = true;
				doNotDisturb.Tag = "4";						  
				doNotDisturb.Text = Program.Language["DoNotDisturb"];
				doNotDisturb.Click += new EventHandler(skypeDoNotDisturb_Click);

				invisible.CheckOnClick = true;
				invisible.Tag = "5";
				invisible.Text = Program.Language["Invisible"];
				invisible.Click += new EventHandler(skypeInvisible_Click);

				account.Text = Program.Language["Account"];
				account.Click += new EventHandler(skypeAccount_Click);

				// If there is no session, no entry is disabled and no icon is set. pbSkype_Click
				// does not open the menu in that case anyway.
				if (chattingSkypeAccount != null)
				{
					// When logged out, only Sign in stays usable: Sign out and the whole status
					// submenu are disabled, and the icon shows offline.
					if (chattingSkypeAccount.isLogin == false)
					{
						skypeLogout.Enabled = false;
						status.Enabled = false;
						skype.Image = global::GARVAVIK.Properties.Resources.Skype_Offline;
					}
					else
					{
						skypeLogin.Enabled = false;
						if (chattingSkypeAccount.isLogin == true)
						{
							// The foreach casts every status entry to ToolStripMenuItem. A
							// separator added to this submenu would throw InvalidCastException,
							// which is caught, and the method would then return null.
							foreach (ToolStripMenuItem i in status.DropDownItems)
							{
								// Tag strings are parsed to numbers. For example, with skypeStatus
								// equal to 2, "2" parses to 2 and the away entry is checked, while
								// every other entry stays unchecked.
								if (Convert.ToInt16(i.Tag) == chattingSkypeAccount.skypeStatus)
								{
									i.Checked = true;
								}
							}
							// The icon follows the status string returned by getUserStatus, not
							// the numeric code. A status containing "Invisible" shows the offline
							// icon even though the session is logged in.
							if (chattingSkypeAccount.getUserStatus().Contains("Invisible"))
							{
								skype.Image = global::GARVAVIK.Properties.Resources.Skype_Offline;
							}
							else
							{
								skype.Image = global::GARVAVIK.Properties.Resources.Skype_Online;
							}
						}
					}
				}
				return skype;
			}
			catch (Exception ex)
			{
				Program.SaveExceptionError("skypeMenuItem", "FrmMain", ex.ToString());
				return null;
			}
		}
		
		/// <summary>
		/// Creates a new context menu on each click and shows it just below the picture box, at (0,
		/// pbSkype.Height). It returns early when there is no session or no Skype account, because
		/// skypeMenuItem reads AccountSkype[0].
		/// </summary>
		private void pbSkype_Click(Object sender, EventArgs e)
		{
			try
			{
				if (chattingSkypeAccount == null)
					return;
				if (Program.account.AccountSkype.Count < 1)
					return;
				// Creating the menu with the form's components container ties the menu to that
				// container, which disposes it along with the form.
				ContextMenuStrip contextMenu1 = new ContextMenuStrip(components);
				contextMenu1.Font = new Font("MS UI Gothic", 10f);
				contextMenu1.Items.Add(skypeMenuItem());
				contextMenu1.Show(pbSkype, new Point(0, pbSkype.Height));
			}
			catch (Exception ex)
			{
				Program.SaveExceptionError("pbSkype_Click", "FrmMain", ex.ToString());
			}

		}

		/// <summary>
		/// Sends status code 0 to the current Skype session.
		/// </summary>
		private void skypeOffline_Click(Object sender, EventArgs e)
		{
			try
			{
				chattingSkypeAccount.setStatus(0);
			}
			catch (Exception ex)
			{
				Program.SaveExceptionError("skypeOffline_Click", "FrmMain", ex.ToString());
			}
		}

		/// <summary>
		/// Sets code 1. Passing false to SetNodeFontAccInvisible for the first Skype account clears
		/// its invisible display. The Away, Not Available and Do Not Disturb handlers follow the
		/// same pattern with codes 2, 3 and 4.
		/// </summary>
		private void skypeOnline_Click(Object sender, EventArgs e)
		{
			try
			{
				chattingSkypeAccount.setStatus(1);
				SetNodeFontAccInvisible(Program.account.AccountSkype[0], false);
			}
			catch (Exception ex)
			{
				Program.SaveExceptionError("skypeOnline_Click", "FrmMain", ex.ToString());
			}
		}

		/// <summary>
		/// Only sets code 6. No node font call is made here.
		/// </summary>
		private void skypeMe_Click(Object sender, EventArgs e)
		{
			try
			{
				chattingSkypeAccount.setStatus(6);
			}
			catch (Exception ex)
			{
				Program.SaveExceptionError("skypeMe_Click", "FrmMain", ex.ToString());
			}
		}

		private void skypeAway_Click(Object sender, EventArgs e)
		{
			try
			{
				chattingSkypeAccount.setStatus(2);
				SetNodeFontAccInvisible(Program.account.AccountSkype[0], false);
			}
			catch (Exception ex)
			{
				Program.SaveExceptionError("skypeAway_Click", "FrmMain", ex.ToString());
			}
		}

		private void skypeNotAvailable_Click(Object sender, EventArgs e)
		{
			try
			{
				chattingSkypeAccount.setStatus(3);
				SetNodeFontAccInvisible(Program.account.AccountSkype[0], false);
			}
			catch (Exception ex)
			{
				Program.SaveExceptionError("skypeNotAvailable_Click", "FrmMain", ex.ToString());
			}
		}

		private void skypeDoNotDisturb_Click(Object sender, EventArgs e)
		{
			try
			{
				chattingSkypeAccount.setStatus(4);
				SetNodeFontAccInvisible(Program.account.AccountSkype[0], false);
			}
			catch (Exception ex)
			{
				Program.SaveExceptionError("skypeDoNotDisturb_Click", "FrmMain", ex.ToString());
			}
		}

		/// <summary>
		/// Invisible is the one Skype status that passes true to SetNodeFontAccInvisible.
		/// </summary>
		private void skypeInvisible_Click(Object sender, EventArgs e)
		{
			try
			{
				chattingSkypeAccount.setStatus(5);
				SetNodeFontAccInvisible(Program.account.AccountSkype[0], true);
			}
			catch (Exception ex)
			{
				Program.SaveExceptionError("skypeInvisible_Click", "FrmMain", ex.ToString());
			}
		}

		/// <summary>
		/// The clicked entry's OwnerItem is the top Skype item, and its Text is the UserID. That
		/// UserID and Service.Skype select the account to connect. For example, a top item "user1"
		/// resolves to Program.account["user1", Service.Skype].
		/// </summary>
		private void skypeLogin_Click(Object sender, EventArgs e)
		{
			try
			{
				ConnectService(Program.account[((ToolStripMenuItem)sender).OwnerItem.Text, Service.Skype]);
			}
			catch (Exception ex)
			{
				Program.SaveExceptionError("skypeLogin_Click", "FrmMain", ex.ToString());
			}
		}

		private void skypeLogout_Click(Object sender, EventArgs e)
		{
			try
			{
				// Disconnects the account selected by the top item's UserID, in the same way as
				// the sign-in handler.
				DisconnectService(Program.account[((ToolStripMenuItem)sender).OwnerItem.Text, Service.Skype]);
				// pbSkype.Tag holds a number. If it is above 2, it is reset to 2 and the offline
				// image is shown; values of 2 or lower are left unchanged. A null Tag converts to
				// 0, so nothing happens.
				if (Convert.ToInt16(pbSkype.Tag) > 2)
				{
					pbSkype.Tag = 2;
					pbSkype.Image = global::GARVAVIK.Properties.Resources.Skype_Offline;
				}
			}
			catch (Exception ex)
			{
				Program.SaveExceptionError("skypeLogout_Click", "FrmMain", ex.ToString());
			}
		}

		/// <summary>
		/// The first Skype account can be edited only while it is logged out. In that case
		/// FrmAddAccount opens modally, owned by formAccountManager, with that account preloaded.
		/// Otherwise a message tells the user to disconnect first.
		/// </summary>
		private void skypeAccount_Click(Object sender, EventArgs e)
		{
			try
			{
				if (chattingSkypeAccount.isLogin == false)
				{
					FrmAddAccount frm = new FrmAddAccount();
					frm.modifyAccount = Program.account.AccountSkype[0];
					frm.ShowDialog(formAccountManager);
				}
				else
				{
					OMMessageBox frm = new OMMessageBox();
					frm.Show(Program.Language["SorryYouMustDisconnect"]);
				}
			}
			catch (Exception ex)
			{
				Program.SaveExceptionError("skypeAccount_Click", "FrmMain", ex.ToString());
			}
		}
		#endregion Fuc_Skype

		#region Fuc_GTalk
		/// <summary>
		/// Returns one top-level item for each GTalk account, in the same order as AccountGTalk.
		/// With no accounts it returns an empty array, and on an exception it returns null. Both
		/// Text and Name are set to the UserID, because the click handlers read Text back to find
		/// the account.
		/// </summary>
		private ToolStripItem[] getMenuGTalk()
		{
			try
			{
				ToolStripItem[] itms = new ToolStripItem[Program.account.AccountGTalk.Count];
				for (int i = 0; i < Program.account.AccountGTalk.Count; i++)
				{
					ToolStripMenuItem gTalk = new ToolStripMenuItem(Program.account.AccountGTalk[i].UserID);
					gTalk.Name = Program.account.AccountGTalk[i].UserID;
					ToolStripMenuItem signIn = new ToolStripMenuItem(Program.Language["SignIn"]);
					signIn.Click += new EventHandler(miGTalkStatusSignIn_Click);
					ToolStripMenuItem signOut = new ToolStripMenuItem(Program.Language["SignOut"]);
					signOut.Click += new EventHandler(miGTalkStatusSignOut_Click);
					ToolStripMenuItem status = new ToolStripMenuItem(Program.Language["status"]);
					ToolStripMenuItem available = new ToolStripMenuItem(Program.Language["Available"]);
					available.Click += new EventHandler(miGTalkStatusAvailable_Click);
					ToolStripMenuItem availableMessage = new ToolStripMenuItem(Program.Language["Availablewithcustommessage"]);
					availableMessage.Click += new EventHandler(miGTalkStatusAvailableWithMessage_Click);
					ToolStripMenuItem busy = new ToolStripMenuItem(Program.Language["Busy"]);
					busy.Click += new EventHandler(miGTalkStatusBusy_Click);
					ToolStripMenuItem busyMessage = new ToolStripMenuItem(Program.Language["Busywithcustommessage"]);
					busyMessage.Click += new EventHandler(miGTalkStatusBusyWithMessage_Click);
					status.DropDownItems.AddRange(new ToolStripItem[] { available, availableMessage, busy, busyMessage });
					ToolStripMenuItem gMail = new ToolStripMenuItem(Program.Language["checkgmail"]);
					gMail.Click += new EventHandler(miGTalkStatusCheckGMail_Click);
					ToolStripMenuItem account = new ToolStripMenuItem(Program.Language["Account"]);
					account.Click += new EventHandler(miGTalkStatusAccount_Click);
					// Only connected accounts are looked up in chattingGTalkAccount by UserID to
					// read their live Show and Status. Every other state gets the offline icon.
					if (Program.account.AccountGTalk[i].ConnectionState == ConnectionState.Connected)
					{
						// A Show value of -1 is treated as available and dnd as busy. An empty
						// Status string checks the plain entry; any text checks the "with custom
						// message" entry. Any other Show value leaves the icon unset and no entry
						// checked.
						if ((int)((ServiceGTalk)chattingGTalkAccount[Program.account.AccountGTalk[i].UserID]).GtalkConnection.Show == -1)
						{
							gTalk.Image = global::GARVAVIK.Properties.Resources.Gtalk_online;
							if (((ServiceGTalk)chattingGTalkAccount[Program.account.AccountGTalk[i].UserID]).GtalkConnection.Status.Equals(""))
								available.Checked = true;
							else
								availableMessage.Checked = true;
						}
						else if (((ServiceGTalk)chattingGTalkAccount[Program.account.AccountGTalk[i].UserID]).GtalkConnection.Show == XMPP.protocol.client.ShowType.dnd)
						{
							gTalk.Image = global::GARVAVIK.Properties.Resources.Gtalk_online;
							if (((ServiceGTalk)chattingGTalkAccount[Program.account.AccountGTalk[i].UserID]).GtalkConnection.Status.Equals(""))
								busy.Checked = true;
							else
								busyMessage.Checked = true;
						}
					}
					else
					{
						gTalk.Image = global::GARVAVIK.Properties.Resources.Gtalk_offline;
					}
					// Sign in is usable only while the account is Disconnected, and Sign out and
					// the status submenu only while it is Connected. Any other state disables all
					// three.
					if (Program.account.AccountGTalk[i].ConnectionState != ConnectionState.Disconnected)
						signIn.Enabled = false;
					if (Program.account.AccountGTalk[i].ConnectionState != ConnectionState.Connected)
					{
						status.Enabled = false;
						signOut.Enabled = false;
					}
					// Each account's submenu is: sign in, sign out, separator, status, separator,
					// check mail, separator, account. The separators are new instances for each
					// account, because a ToolStripItem can belong to only one owner.
					gTalk.DropDownItems.AddRange(new ToolStripItem[] {signIn, signOut, new ToolStripSeparator(),
									status, new ToolStripSeparator(), gMail, new ToolStripSeparator(), account});
					itms[i] = gTalk;
				}
				return itms;
			}
			catch (Exception ex)
			{
				Program.SaveExceptionError("getMenuGTalk", "FrmMain", ex.ToString());
				return null;
			}
		}
		
		/// <summary>
		/// Asks for a message in a modal dialog, then sets dnd with the trimmed text. Cancelling
		/// changes nothing. The sender sits two levels deep (entry, then status submenu, then
		/// account item), so OwnerItem.OwnerItem.Text is the UserID key into chattingGTalkAccount.
		/// </summary>
		private void miGTalkStatusBusyWithMessage_Click(object sender, System.EventArgs e)
		{
			try
			{
				FrmAvailableMessage frm = new FrmAvailableMessage();
				if (frm.ShowDialog(this) == DialogResult.OK)
				{
					((ServiceGTalk)chattingGTalkAccount[((ToolStripMenuItem)sender).OwnerItem.OwnerItem.Text]).SetStatus(XMPP.protocol.client.ShowType.dnd, frm.txtAvaMess.Text.Trim());
				}
			}
			catch (Exception ex)
			{
				Program.SaveExceptionError("miGTalkStatusBusyWithMessage_Click", "FrmMain", ex.ToString());
			}
		}

		/// <summary>
		/// Works like the busy-with-message handler, but uses ShowType.NONE. Setting NONE with an
		/// empty message instead makes the next menu build check the plain Available entry.
		/// </summary>
		private void miGTalkStatusAvailableWithMessage_Click(object sender, System.EventArgs e)
		{
			try
			{
				FrmAvailableMessage frm = new FrmAvailableMessage();
				if (frm.ShowDialog(this) == DialogResult.OK)
				{
					((ServiceGTalk)chattingGTalkAccount[((ToolStripMenuItem)sender).OwnerItem.OwnerItem.Text]).SetStatus(XMPP.protocol.client.ShowType.NONE, frm.txtAvaMess.Text.Trim());
				}
			}
			catch (Exception ex)
			{
				Program.SaveExceptionError("miGTalkStatusAvailableWithMessage_Click", "FrmMain", ex.ToString());
			}
		}

		/// <summary>
		/// Sign in sits directly under the account item, so a single OwnerItem step reaches the
		/// UserID.
		/// </summary>
		private void miGTalkStatusSignIn_Click(object sender, System.EventArgs e)
		{
			try
			{
				ConnectService(Program.account[((ToolStripMenuItem)sender).OwnerItem.Text, Service.GTalk]);
			}
			catch (Exception ex)
			{
				Program.SaveExceptionError("miGTalkStatusSignIn_Click", "FrmMain", ex.ToString());
			}
		}

		private void miGTalkStatusSignOut_Click(object sender, System.EventArgs e)
		{
			try
			{
				DisconnectService(Program.account[((ToolStripMenuItem)sender).OwnerItem.Text, Service.GTalk]);
			}
			catch (Exception ex)
			{
				Program.SaveExceptionError("miGTalkStatusSignOut_Click", "FrmMain", ex.ToString());
			}
		}				

		/// <summary>
		/// Passes the fixed mail address to CheckMail. The same address is used for every GTalk
		/// account.
		/// </summary>
		private void miGTalkStatusCheckGMail_Click(object sender, System.EventArgs e)
		{
			try
			{
				CheckMail("http://www.gmail.com");
			}
			catch (Exception ex)
			{
				Program.SaveExceptionError("miGTalkStatusCheckGMail_Click", "FrmMain", ex.ToString());
			}
		}

		/// <summary>
		/// Editing is allowed only while the account is Disconnected. Any other state, including
		/// intermediate ones, shows the disconnect-first warning.
		/// </summary>
		private void miGTalkStatusAccount_Click(object sender, System.EventArgs e)
		{
			try
			{
				if (Program.account.AccountGTalk[((ToolStripMenuItem)sender).OwnerItem.Text, Service.GTalk].ConnectionState == ConnectionState.Disconnected)
				{
					FrmAddAccount frm = new FrmAddAccount();
					frm.modifyAccount = Program.account.AccountGTalk[((ToolStripMenuItem)sender).OwnerItem.Text, Service.GTalk];
					frm.ShowDialog(formAccountManager);
				}
				else
				{
					OMMessageBox frm = new OMMessageBox();
					frm.Show (this,
					          Program.Language["HaveToDisconnectBeforeModifying"],
					          Program.Language["ModifyAccount"],
					          MessageBoxButtons.OK,
					          MessageBoxIcon.Exclamation);
				}
			}
			catch (Exception ex)
			{
				Program.SaveExceptionError("miGTalkStatusAccount_Click", "FrmMain", ex.ToString());
			}
		}

		/// <summary>
		/// Clears the custom message by passing an empty string. The next menu build then checks
		/// the plain Available entry.
		/// </summary>
		private void miGTalkStatusAvailable_Click(object sender, System.EventArgs e)
		{
			try
			{
				((ServiceGTalk)chattingGTalkAccount[((ToolStripMenuItem)sender).OwnerItem.OwnerItem.Text]).SetStatus(XMPP.protocol.client.ShowType.NONE, "");
			}
			catch (Exception ex)
			{
				Program.SaveExceptionError("miGTalkStatusAvailable_Click", "FrmMain", ex.ToString());
			}
		}

		/// <summary>
		/// Sets dnd with an empty message, which the menu builder shows as plain Busy.
		/// </summary>
		private void miGTalkStatusBusy_Click(object sender, System.EventArgs e)
		{
			try
			{
				((ServiceGTalk)chattingGTalkAccount[((ToolStripMenuItem)sender).OwnerItem.OwnerItem.Text]).SetStatus(XMPP.protocol.client.ShowType.dnd, "");
			}
			catch (Exception ex)
			{
				Program.SaveExceptionError("miGTalkStatusBusy_Click", "FrmMain", ex.ToString());
			}
		}
		#endregion Fuc_GTalk

		#region Fuc_MSN
		/// <summary>
		/// Does the same as getMenuGTalk, but for MSN accounts. Presence comes from the session's
		/// Messenger.Owner.Status. The status submenu holds separators, which is fine here because
		/// it is never cast entry by entry.
		/// </summary>
		private ToolStripItem[] getMenuMSN()
		{
			try
			{
				ToolStripItem[] itm = new ToolStripItem[Program.account.AccountMSN.Count];
				for (int i = 0; i < Program.account.AccountMSN.Count; i++)
				{
					ToolStripMenuItem msn = new ToolStripMenuItem(Program.account.AccountMSN[i].UserID);
					msn.Name = Program.account.AccountMSN[i].UserID;
					ToolStripMenuItem signIn = new ToolStripMenuItem(Program.Language["SignIn"]);
					signIn.Click += new EventHandler(miMSNStatusSignIn_Click);
					ToolStripMenuItem signOut = new ToolStripMenuItem(Program.Language["SignOut"]);
					signOut.Click += new EventHandler(miMSNStatusSignOut_Click);
					ToolStripMenuItem status = new ToolStripMenuItem(Program.Language["Status"]);

					ToolStripMenuItem online = new ToolStripMenuItem(Program.Language["Online"]);
					online.Click += new EventHandler(miMSNStatusOnline_Click);
					ToolStripMenuItem busy = new ToolStripMenuItem(Program.Language["Busy"]);
					busy.Click += new EventHandler(miMSNStatusBusy_Click);

					ToolStripMenuItem beRightBack = new ToolStripMenuItem(Program.Language["BeRightBack"]);
					beRightBack.Click += new EventHandler(miMSNStatusBeRightBack_Click);

					ToolStripMenuItem away = new ToolStripMenuItem(Program.Language["Away"]);
					away.Click += new EventHandler(miMSNStatusAway_Click);

					ToolStripMenuItem inACall = new ToolStripMenuItem(Program.Language["InaCall"]);
					inACall.Click += new EventHandler(miMSNStatusInACall_Click);

					ToolStripMenuItem outToLunch = new ToolStripMenuItem(Program.Language["OutToLunch"]);
					outToLunch.Click += new EventHandler(miMSNStatusOutToLunch_Click);

					ToolStripMenuItem appearOffline = new ToolStripMenuItem(Program.Language["AppearOffline"]);
					appearOffline.Click += new EventHandler(miMSNAppearOffline_Click);

					status.DropDownItems.AddRange(new ToolStripItem[] {  
						online, new ToolStripSeparator (), busy, beRightBack, away, inACall, outToLunch, new ToolStripSeparator(), appearOffline
					});

					ToolStripMenuItem cMail = new ToolStripMenuItem(Program.Language["checkhotmail"]);
					cMail.Click += new EventHandler(miMSNStatusCheckHotmail_Click);
					ToolStripMenuItem account = new ToolStripMenuItem(Program.Language["Account"]);
					account.Click += new EventHandler(miMSNStatusAccount_Click);

					// Each presence that is handled checks its own entry. All of them show the
					// online icon except AppearOffline, which shows the offline icon although the
					// account is connected.
					if (Program.account.AccountMSN[i].ConnectionState == ConnectionState.Connected)
					{
						switch (((ServiceMSN)chattingMSNAccount[Program.account.AccountMSN[i].UserID]).Messenger.Owner.Status)
						{
							case MSNLibrary.PresenceStatus.Away:
							{
								msn.Image = global::GARVAVIK.Properties.Resources.MSN_online;
								away.Checked = true;
							}
								break;
							case MSNLibrary.PresenceStatus.BeRightBack:
							{
								msn.Image = global::GARVAVIK.Properties.Resources.MSN_online;
								beRightBack.Checked = true;
							}
								break;
							case MSNLibrary.PresenceStatus.Busy:
							{
								msn.Image = global::GARVAVIK.Properties.Resources.MSN_online;
								busy.Checked = true;
							}
								break;
							case MSNLibrary.PresenceStatus.OutToLunch:
							{
								msn.Image = global::GARVAVIK.Properties.Resources.MSN_online;
								outToLunch.Checked = true;
							}
								break;
							case MSNLibrary.PresenceStatus.OnThePhone:
							{
								msn.Image = global::GARVAVIK.Properties.Resources.MSN_online;
								inACall.Checked = true;
							}
								break;
							case MSNLibrary.PresenceStatus.Online:
							{
								msn.Image = global::GARVAVIK.Properties.Resources.MSN_online;
								online.Checked = true;
							}
								break;
							case MSNLibrary.PresenceStatus.AppearOffline:
							{
								msn.Image = global::GARVAVIK.Properties.Resources.MSN_offline;
								appearOffline.Checked = true;
							}
								break;
							// A connected account with a presence not listed above gets the
							// offline icon and no checked entry.
							default:
							{
								msn.Image = global::GARVAVIK.Properties.Resources.MSN_offline;
							}
								break;
						}
					}
					else
					{
						msn.Image = global::GARVAVIK.Properties.Resources.MSN_offline;
					}
					// Applies the same enabling rules as for GTalk: sign in only when
					// Disconnected, and sign out and status only when Connected.
					if (Program.account.AccountMSN[i].ConnectionState != ConnectionState.Disconnected)
						signIn.Enabled = false;
					if (Program.account.AccountMSN[i].ConnectionState != ConnectionState.Connected)
					{
						status.Enabled = false;
						signOut.Enabled = false;
					}
					msn.DropDownItems.AddRange(new ToolStripItem[] { signIn, signOut, new ToolStripSeparator(), 
											status , new ToolStripSeparator(), cMail, new ToolStripSeparator(), account});
					itm[i] = msn;
				}
				return itm;
			}
			catch (Exception ex)
			{
				Program.SaveExceptionError("getMenuMSN", "FrmMain", ex.ToString());
				return null;
			}
		}
		
		/// <summary>
		/// An MSN account can be modified only when Disconnected. It is found through AccountMSN
		/// using the top item's UserID and Service.MSN.
		/// </summary>
		private void miMSNStatusAccount_Click(object sender, System.EventArgs e)
		{
			try
			{
				if (Program.account.AccountMSN[((ToolStripMenuItem)sender).OwnerItem.Text, Service.MSN].ConnectionState == ConnectionState.Disconnected)
				{
					FrmAddAccount frm = new FrmAddAccount();
					frm.modifyAccount = Program.account.AccountMSN[((ToolStripMenuItem)sender).OwnerItem.Text, Service.MSN];
					frm.ShowDialog(formAccountManager);
				}
				else
				{
					OMMessageBox frm = new OMMessageBox();
					frm.Show (this,
					          Program.Language["HaveToDisconnectBeforeModifying"],
					          Program.Language["ModifyAccount"],
					          MessageBoxButtons.OK,
					          MessageBoxIcon.Exclamation);
				}
			}
			catch (Exception ex)
			{
				Program.SaveExceptionError("miMSNStatusAccount_Click", "FrmMain", ex.ToString());
			}
		}
		
		/// <summary>
		/// Opens the fixed mail address through CheckMail for any MSN account.
		/// </summary>
		private void miMSNStatusCheckHotmail_Click(object sender, System.EventArgs e)
		{
			try
			{
				CheckMail("http://www.hotmail.com");
			}
			catch (Exception ex)
			{
				Program.SaveExceptionError("miMSNStatusCheckHotmail_Click", "FrmMain", ex.ToString());
			}
		}
		
		/// <summary>
		/// Sets AppearOffline and then marks the account invisible with true. The account passed to
		/// SetNodeFontAccInvisible is looked up by the session owner's Mail, not by the menu text.
		/// </summary>
		private void miMSNAppearOffline_Click(object sender, System.EventArgs e)
		{
			try
			{
				((ServiceMSN)chattingMSNAccount[((ToolStripMenuItem)sender).OwnerItem.OwnerItem.Text]).
					SetStatus(MSNLibrary.PresenceStatus.AppearOffline);
				// This assumes that Owner's Mail matches the key under which the account is stored
				// in Program.account for Service.MSN.
				SetNodeFontAccInvisible(Program.account[((MSNLibrary.Contact)((ServiceMSN)chattingMSNAccount[((ToolStripMenuItem)sender).OwnerItem.OwnerItem.Text]).Messenger.Owner).Mail, Service.MSN], true);
			}
			catch (Exception ex)
			{
				Program.SaveExceptionError("miMSNAppearOffline_Click", "FrmMain", ex.ToString());
			}
		}
		
		/// <summary>
		/// Sets OutToLunch and passes false, which clears the invisible display. The In a Call,
		/// Away and Be Right Back handlers below repeat this pattern with their own presence
		/// values.
		/// </summary>
		private void miMSNStatusOutToLunch_Click(object sender, System.EventArgs e)
		{
			try
			{
				((ServiceMSN)chattingMSNAccount[((ToolStripMenuItem)sender).OwnerItem.OwnerItem.Text]).
					SetStatus(MSNLibrary.PresenceStatus.OutToLunch);
				SetNodeFontAccInvisible(Program.account[((MSNLibrary.Contact)((ServiceMSN)chattingMSNAccount[((ToolStripMenuItem)sender).OwnerItem.OwnerItem.Text]).Messenger.Owner).Mail, Service.MSN], false);
			}
			catch (Exception ex)
			{
				Program.SaveExceptionError("miMSNStatusOutToLunch_Click", "FrmMain", ex.ToString());
			}
		}
		
		/// <summary>
		/// The In a Call entry maps to PresenceStatus.OnThePhone, and the menu builder checks
		/// inACall for that same value.
		/// </summary>
		private void miMSNStatusInACall_Click(object sender, System.EventArgs e)
		{
			try
			{
				((ServiceMSN)chattingMSNAccount[((ToolStripMenuItem)sender).OwnerItem.OwnerItem.Text]).
					SetStatus(MSNLibrary.PresenceStatus.OnThePhone);
				SetNodeFontAccInvisible(Program.account[((MSNLibrary.Contact)((ServiceMSN)chattingMSNAccount[((ToolStripMenuItem)sender).OwnerItem.OwnerItem.Text]).Messenger.Owner).Mail, Service.MSN], false);
			}
			catch (Exception ex)
			{
				Program.SaveExceptionError("miMSNStatusInACall_Click", "FrmMain", ex.ToString());
			}
		}
		
		private void miMSNStatusAway_Click(object sender, System.EventArgs e)
		{
			try
			{
				((ServiceMSN)chattingMSNAccount[((ToolStripMenuItem)sender).OwnerItem.OwnerItem.Text]).
					SetStatus(MSNLibrary.PresenceStatus.Away);
				SetNodeFontAccInvisible(Program.account[((MSNLibrary.Contact)((ServiceMSN)chattingMSNAccount[((ToolStripMenuItem)sender).OwnerItem.OwnerItem.Text]).Messenger.Owner).Mail, Service.MSN], false);
			}
			catch (Exception ex)
			{
				Program.SaveExceptionError("miMSNStatusAway_Click", "FrmMain", ex.ToString());
			}
		}

		private void miMSNStatusBeRightBack_Click(object sender, System.EventArgs e)
		{
			try
			{
				((ServiceMSN)chattingMSNAccount[((ToolStripMenuItem)sender).OwnerItem.OwnerItem.Text]).
					SetStatus(MSNLibrary.PresenceStatus.BeRightBack);
				SetNodeFontAccInvisible(Program.account[((MSNLibrary.Contact)((ServiceMSN)chattingMSNAccount[((ToolStripMenuItem)sender).OwnerItem.OwnerItem.Text]).Messenger.Owner).Mail, Service.MSN], false);
			}
			catch (Exception ex)
			{
				Program.SaveExceptionError("miMSNStatusBeRightBack_Click", "FrmMain", ex.ToString());
			}
		}
		#endregion Fuc_MSN
	}
}
