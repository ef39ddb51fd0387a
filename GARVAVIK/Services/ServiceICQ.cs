/*
 * Runs one ICQ account's session for the main window and keeps the shared contact store and
 * contact tree in step with it. The constructor builds the session from the account and password,
 * attaches a handler to each session event it uses, and logs on, directly or through a SOCKS proxy
 * chosen from the configuration. Session events can arrive off the UI thread, so most handlers
 * first re-dispatch themselves onto mainForm with Invoke or BeginInvoke before they touch
 * Program.contact, Program.account or the tree. Once the contact list arrives,
 * sessICQ_ContactListFinished replays every group and buddy into the contact store and builds the
 * tree nodes. Later status and info events then update each contact's node through buddyOnOff. The
 * public methods let the UI send messages, typing notices, status changes, authorization answers
 * and contact edits; _edit and _fromAcc record the last edit so that sessICQ_SSIEditComplete can
 * reconcile the list when the server confirms it.
 */
using System;
using System.IO;
using System.Net;
using System.Text;
using System.Drawing;
using System.Xml.Serialization;
using System.Data;
using System.Windows.Forms;
using System.Runtime.Serialization.Formatters.Soap;

using optlynxntc.OscarLib;
using optlynxntc.OscarLib.ChatHelper;
using optlynxntc.OscarLib.Files;

using GARVAVIK.Controls;
using System.Collections.Generic;
using optlynxntc.OscarLib.Network.ProxySocket;
using Authorization = optlynxntc.OscarLib.Authorization;
namespace GARVAVIK.Services
{
	/// <summary>
	/// One instance serves one ICQ account; after login it is registered in
	/// mainForm.chattingICQAccount under accountICQ, and other code looks it up there.
	/// </summary>
	public class ServiceICQ
	{
		
		public int newMail = 0;
		/// <summary>
		/// The single session every call in this class goes through; the constructor creates it and
		/// nothing here replaces it.
		/// </summary>
		private optlynxntc.OscarLib.Session sessICQ;

		private string accountICQ;
		private string passICQ;
		/// <summary>
		/// Starts as the account ID and is replaced by the account's nickname when
		/// sessICQ_ICQAccountInfo fires; new conversation tabs receive this value.
		/// </summary>
		public string disNameICQAcc;
	   
		
		private FrmMain mainForm;
		/// <summary>
		/// Conversation tab most recently found or created by sessICQ_MessageReceived.
		/// </summary>
		private TabPageICQ messageForm;
		/// <summary>
		/// Group last passed to sessICQ_GroupItemReceived; addContact places new buddies into it
		/// using its ID and current child count.
		/// </summary>
		private SSIGroup groupICQ;

		/// <summary>
		/// Local copy of this account's own status, written by setICQStatus and by the Status
		/// property.
		/// </summary>
		[NonSerializedAttribute()]
		private ICQAccountStatus status = ICQAccountStatus.Online;
		[NonSerializedAttribute()]
		private ICQSSIEdit _edit = ICQSSIEdit.None;
		/// <summary>
		/// Screen name reported by the session at login; stays null until sessICQ_LoginCompleted
		/// runs and is exposed through ICQAccount.
		/// </summary>
		private string _screenname = null;
		/// <summary>
		/// Screen name of the contact most recently added or removed; it feeds the authorization
		/// dialog in MessageErrorReturn and, through FromAccountAutho, the removal step of
		/// sessICQ_SSIEditComplete.
		/// </summary>
		private string _fromAcc = null;
		/// <summary>
		/// Snapshot of the buddy array taken when the contact list finished loading;
		/// sessICQ_SSIEditComplete compares its length with the live list to detect a removal. It
		/// is null until that snapshot is taken.
		/// </summary>
		private SSIBuddy[] buddiesStore = null;
		/// <summary>
		/// Holder for a buddy array, filled from the session's list in sessICQ_SSIEditComplete.
		/// </summary>
		internal class ContactListGroup
		{
			public SSIBuddy[] buddies;
		}

		/// <summary>
		/// Any exception thrown during setup or logon, including a FormatException from a
		/// non-numeric port in loginICQ, is shown to the user. If the account is registered, it is
		/// then marked Disconnected and the main form is told to close this service.
		/// </summary>
		public ServiceICQ(FrmMain _mainForm, string _acountICQ, string _passICQ)
		{
			try
			{
				this.accountICQ = _acountICQ;
				this.passICQ = _passICQ;
				this.disNameICQAcc = this.accountICQ;
				this.mainForm = _mainForm;
				// The session must exist before the handler subscriptions below, since each +=
				// attaches to this instance.
				this.sessICQ = new optlynxntc.OscarLib.Session(accountICQ, passICQ);

				// Capability flags the session advertises for this client: chat, file rendezvous,
				// buddy icons, buddy-list transfer, XtraZ and RTF messages.
				this.sessICQ.ClientCapabilities = Capabilities.Chat | Capabilities.SendFileRendezvous | Capabilities.BuddyIcon
													| Capabilities.BUDDYLIST_TRANSFER | Capabilities.XtraZ | Capabilities.RTFMsgs;
				// Every handler is attached before loginICQ is called at the end, so events raised
				// by the logon reach them.
				this.sessICQ.LoginCompleted += new LoginCompletedHandler(sessICQ_LoginCompleted);
				this.sessICQ.ErrorMessage += new ErrorMessageHandler(sessICQ_ErrorMessage);
				this.sessICQ.WarningMessage += new WarningMessageHandler(sessICQ_WarningMessage);
				this.sessICQ.LoginFailed += new LoginFailedHandler(sessICQ_LoginFailed);
				
				this.sessICQ.UserStatusReceived += new UserStatusReceivedHandler(sessICQ_UserStatusReceived);
				this.sessICQ.UserInfoReceived += new UserInfoReceivedHandler(sessICQ_UserInfoReceived);
				this.sessICQ.UndeliverableMessage += new UndeliverableMessageHandler(sessICQ_UndeliverableMessage);

				// The contact-list handlers are attached here, but the group handler is attached
				// later, in sessICQ_ContactListFinished, after the initial replay of groups.
				this.sessICQ.MasterGroupItemReceived += new MasterGroupItemReceivedHandler(sessICQ_MasterGroupItemReceived);
				this.sessICQ.BuddyItemReceived += new BuddyItemReceivedHandler(sessICQ_BuddyItemReceived);
				this.sessICQ.ContactListFinished += new ContactListFinishedHandler(sessICQ_ContactListFinished);
				this.sessICQ.MessageReceived += new MessageReceivedHandler(sessICQ_MessageReceived);
				this.sessICQ.MessageAccepted += new MessageAcceptedHandler(sessICQ_MessageAccepted);
				this.sessICQ.SearchByEmailResults += new SearchByEmailResultsHandler(sessICQ_SearchByEmailResults);
				this.sessICQ.UserOffline += new UserOfflineHandler(sessICQ_UserOffline);
				this.sessICQ.TypingNotification += new TypingNotificationHandler(sessICQ_TypingNotification);
				
				this.sessICQ.MessageOfTheDayReceived += new MessageOfTheDayReceivedHandler(sessICQ_MessageOfTheDayReceived);
				this.sessICQ.SSIEditComplete += new SSIEditCompleteHandler(sessICQ_SSIEditComplete);
				this.sessICQ.BuddyIconDownloadCompleted += new BuddyIconDownloadCompletedHandler(sessICQ_BuddyIconDownloadCompleted);
				this.sessICQ.BuddyIconDownloadFailed += new BuddyIconDownloadFailedHandler(sessICQ_BuddyIconDownloadFailed);

				this.sessICQ.PopupMessage += new PopupMessageHandler(sessICQ_PopupMessage);

				this.sessICQ.ChatRoomCreated += new ChatRoomCreatedHandler(sessICQ_ChatRoomCreated);
				this.sessICQ.ChatRoomMessageReceived += new ChatRoomMessageReceivedHandler(sessICQ_ChatRoomMessageReceived);
				this.sessICQ.ChatRoomUserJoined += new ChatRoomUserJoinedHandler(sessICQ_ChatRoomUserJoined);
				this.sessICQ.ChatRoomUserLeft += new ChatRoomUserLeftHandler(sessICQ_ChatRoomUserLeft);
				this.sessICQ.BuddyIconUploadCompleted += new BuddyIconUploadCompletedHandler(sessICQ_BuddyIconUploadCompleted);
				this.sessICQ.BuddyIconUploadFailed += new BuddyIconUploadFailedHandler(sessICQ_BuddyIconUploadFailed);
				this.sessICQ.StatusUpdate += new InformationMessageHandler(sessICQ_StatusUpdate);
				this.sessICQ.LoginStatusUpdate += new LoginStatusUpdateHandler(sessICQ_LoginStatusUpdate);
				this.sessICQ.AuthorizationRequestRespone += new AuthorizationRequestResponeHandler(sessICQ_AuthorizationRequestRespone);
				this.sessICQ.AuthorizationRequest += new AuthorizationRequestHandler(sessICQ_AuthorizationRequest);
				this.sessICQ.ICQAccountInfo += new ICQAccountInforHandler(sessICQ_ICQAccountInfo);

				// Logon comes last, once every handler is in place.
				this.loginICQ();
			}
			catch(Exception ex)
			{
				MessageBox.Show(mainForm, ex.Message, "ICQ" + Program.Language["Service"]);
				// The cleanup runs only for an account that Program.account already knows, so a
				// failure for an unregistered account just shows the message.
				if (Program.account.Contains(Service.ICQ, _acountICQ))
				{
					Program.account[_acountICQ, Service.ICQ].ConnectionState = ConnectionState.Disconnected;
					mainForm.ServiceOnClose(Service.ICQ, _acountICQ);
				}
			}
		}
		/// <summary>
		/// Logs on only when both the authentication host and port are configured and the session
		/// is not already logged in. The proxy comes from the ICQ page unless that page says "Use
		/// Global Proxy Settings", in which case the global network settings apply. "SOCKS5" and
		/// "SOCKS4" route through the proxy; any other value connects directly. For example,
		/// ProxyType "SOCKS4" with PortProxyType "1080" calls Logon(HostProxyType, 1080, user,
		/// pass, AuHost, AuPort, Socks4). Ports are parsed with int.Parse, which throws on
		/// non-numeric text.
		/// </summary>
		private void loginICQ()
		{
			if (string.IsNullOrEmpty(Program.configInfo.PageICQ.AuHost) == false && string.IsNullOrEmpty(Program.configInfo.PageICQ.AuPort) == false)
			{
				if (!sessICQ.LoggedIn)
				{
					// The global branch reads its proxy kind from NetworkInfo.NetProxy rather than
					// from the ICQ page.
					if (Program.configInfo.PageICQ.ProxyType.Equals("Use Global Proxy Settings"))
					{
						if (Program.configInfo.NetworkInfo.NetProxy.Equals("SOCKS5"))
						{
							this.sessICQ.Logon(
											Program.configInfo.NetworkInfo.NetHost,
											int.Parse(Program.configInfo.NetworkInfo.NetPort),
											Program.configInfo.NetworkInfo.NetUser,
											Program.configInfo.NetworkInfo.NetPass,
											Program.configInfo.PageICQ.AuHost,
											int.Parse(Program.configInfo.PageICQ.AuPort), ProxySocket.ProxyTypes.Socks5);
						}
						else if (Program.configInfo.NetworkInfo.NetProxy.Equals("SOCKS4"))
						{
							this.sessICQ.Logon(
											Program.configInfo.NetworkInfo.NetHost,
											int.Parse(Program.configInfo.NetworkInfo.NetPort),
											Program.configInfo.NetworkInfo.NetUser,
											Program.configInfo.NetworkInfo.NetPass,
											Program.configInfo.PageICQ.AuHost,
											int.Parse(Program.configInfo.PageICQ.AuPort), ProxySocket.ProxyTypes.Socks4);
						}
						else
						{

							// A global proxy kind other than SOCKS5 or SOCKS4 falls back to a
							// direct connection to the authentication server.
							this.sessICQ.Logon(Program.configInfo.PageICQ.AuHost, int.Parse(Program.configInfo.PageICQ.AuPort));
						}
					}
					else
					{
						if (Program.configInfo.PageICQ.ProxyType.Equals("SOCKS5"))
						{
							this.sessICQ.Logon(
											Program.configInfo.PageICQ.HostProxyType,
											int.Parse(Program.configInfo.PageICQ.PortProxyType),
											Program.configInfo.PageICQ.UserProxyType,
											Program.configInfo.PageICQ.PassProxyType,
											Program.configInfo.PageICQ.AuHost,
											int.Parse(Program.configInfo.PageICQ.AuPort), ProxySocket.ProxyTypes.Socks5);
						}
						else if (Program.configInfo.PageICQ.ProxyType.Equals("SOCKS4"))
						{
							this.sessICQ.Logon(
											Program.configInfo.PageICQ.HostProxyType,
											int.Parse(Program.configInfo.PageICQ.PortProxyType),
											Program.configInfo.PageICQ.UserProxyType,
											Program.configInfo.PageICQ.PassProxyType,
											Program.configInfo.PageICQ.AuHost,
											int.Parse(Program.configInfo.PageICQ.AuPort), ProxySocket.ProxyTypes.Socks4);
						}
						else
						{
							// An ICQ-page proxy kind other than SOCKS5 or SOCKS4 also connects
							// directly.
							this.sessICQ.Logon(Program.configInfo.PageICQ.AuHost, int.Parse(Program.configInfo.PageICQ.AuPort));
						}
					}
				}
			}
			else
			{
				// With no host or port, only a message is shown: no logon is attempted, nothing is
				// thrown and the account is not closed.
				OMMessageBox frm = new OMMessageBox();
				frm.Show(Program.Language["CantNotConnectToServerPlease"]);
			}
		}

		/// <summary>
		/// Logs the session off first and then tells the main form to close this account's service.
		/// </summary>
		public void logOutICQ()
		{
			this.sessICQ.Logoff();
			mainForm.ServiceOnClose(Service.ICQ, this.accountICQ);
		}

		private void sessICQ_LoginStatusUpdate(Session _sessICQ, string reasion, double doubUnk)
		{
			if (reasion.Equals("Contact list received"))
			{
			}
			 
		}
		private void sessICQ_StatusUpdate(Session _sessICQ, string reasion)
		{
		}

		

		/// <summary>
		/// Shows only the message text; the width, height, delay and URL arguments are not used.
		/// </summary>
		private void sessICQ_PopupMessage(Session _sessICQ, int width, int height, int delay, string url, string message)
		{
			OMMessageBox frm = new OMMessageBox();
			frm.Show(message);
		}
		/// <summary>
		/// Puts the bundled no-avatar image on the contact in place of the failed icon. Unlike the
		/// completion handler, this one does not re-dispatch to the UI thread.
		/// </summary>
		private void sessICQ_BuddyIconDownloadFailed(Session _sessICQ, string screename, string reason)
		{

            Program.contact[screename, Program.account[accountICQ, Service.ICQ]].Avatar = Properties.Resources.noavatar; 
		}
		/// <summary>
		/// Re-posts itself to the UI thread, then decodes the stream into an Image and sets it as
		/// the avatar of the contact with this screen name under this account.
		/// </summary>
		private void sessICQ_BuddyIconDownloadCompleted(Session _sessICQ, string screenName, Stream avatar)
		{
			if (mainForm.InvokeRequired)
			{
				mainForm.BeginInvoke(new BuddyIconDownloadCompletedHandler(sessICQ_BuddyIconDownloadCompleted), new object[] { _sessICQ, screenName, avatar });
			}
			else
			{
				

				int BytesToRead = (int)avatar.Length;
				byte[] Buffer = new byte[BytesToRead];

				avatar.Read(Buffer, 0, BytesToRead);
				Image img = Image.FromStream(avatar);
                Program.contact[screenName, Program.account[accountICQ, Service.ICQ]].Avatar = img; 
			}
		}
		/// <summary>
		/// Runs when the server confirms a contact-list edit. First, every buddy in the session's
		/// list is copied into Program.contact: existing entries are updated, and missing ones are
		/// created in group "Others". The follow-up then depends on _edit: Modify renames the
		/// selected tree node, Add rebuilds the tree, and Remove drops the contact named by
		/// FromAccountAutho. _edit is not reset here. Every exception is swallowed.
		/// </summary>
		private void sessICQ_SSIEditComplete(Session _sessICQ)
		{
			try
			{
				if (mainForm.InvokeRequired)
				{
					mainForm.BeginInvoke(new SSIEditCompleteHandler(sessICQ_SSIEditComplete), new object[] { _sessICQ });
				}
				else
				{
					ContactListGroup contactList = new ContactListGroup();
					contactList.buddies = _sessICQ.SSI.GetBuddies();
					foreach (SSIBuddy b in contactList.buddies)
					{
						if (Program.contact.Contains(b.Name, Program.account[accountICQ, Service.ICQ]) == true)
						{
							Program.contact[b.Name, Program.account[accountICQ, Service.ICQ]].Email = b.Email;
							Program.contact[b.Name, Program.account[accountICQ, Service.ICQ]].ScreenName = b.DisplayName;
							Program.contact[b.Name, Program.account[accountICQ, Service.ICQ]].OnServer = true;
							Program.contact[b.Name, Program.account[accountICQ, Service.ICQ]].Tag = b;
							// The buddy's numeric ID is stored as text in LastName; the other sync
							// paths in this class do the same.
							Program.contact[b.Name, Program.account[accountICQ, Service.ICQ]].LastName = b.ID.ToString();
						}
						else
						{
							// New contacts take the buddy's name, email, display name and ID as
							// text, and go into group "Others" with the SSIBuddy attached.
							ContactInfo cnInfo = new ContactInfo(
									Program.account[accountICQ, Service.ICQ],
									b.Name.ToString(),
									b.Email,
									b.DisplayName,
									"", b.ID.ToString(), "", "Others", b);
							cnInfo.OnServer = true;
							cnInfo.Tag = b;
							Program.contact.Add(cnInfo);
						}
						if(_edit == ICQSSIEdit.Modify){
							if (mainForm.tvContacts.SelectedNode.Name.Equals(b.Name + "@" + accountICQ + ".ICQ"))
							{
								mainForm.tvContacts.SelectedNode.Text = b.DisplayName;
								((ContactInfo)mainForm.tvContacts.SelectedNode.Tag).ScreenName = b.DisplayName;
								// This return leaves the whole handler, so buddies after the
								// renamed one are not synced on this pass and the Add and Remove
								// checks are skipped.
								return;
							}
						}
					}
					if (_edit == ICQSSIEdit.Add)
					{
						// After an add, the tree is rebuilt for this account through CreatTreeNode
						// with mode 1.
						mainForm.CreatTreeNode(1, Program.account[accountICQ, Service.ICQ]);
					}
					else if (_edit == ICQSSIEdit.Remove)
					{
						// A removal is detected by the live list being shorter than the snapshot.
						// For example, with 5 buddies in buddiesStore and 4 on the server, 5 > 4,
						// so the contact named by FromAccountAutho is removed if present.
						if (this.buddiesStore.Length > this.sessICQ.SSI.GetBuddies().Length)
						{
							if (Program.contact.Contains(this.FromAccountAutho, Program.account[accountICQ, Service.ICQ]))
								Program.contact.Remove(Program.contact[this.FromAccountAutho, Program.account[accountICQ, Service.ICQ]]);
						}
					}
				}
			}
			catch (Exception ex) { }
		}

		private void sessICQ_FileTransferProgress(Session _sessICQ, string cookie, UInt32 BytesTransfered, UInt32 BytesTotal)
		{
		}

		private void sessICQ_FileTransferCompleted(Session _sessICQ, string cookie)
		{
			
		 
		}

		/// <summary>
		/// Shows the reason for the aborted transfer in an information box.
		/// </summary>
		private void sessICQ_FileTransferCancelled(Session _sessICQ, string cookie, string reason)
		{
			MessageBox.Show(mainForm, "File transfer aborted.\n" + reason, "ALVELIO System", MessageBoxButtons.OK, MessageBoxIcon.Information);
		}
		/// <summary>
		/// Re-posts itself to the UI thread. It records the screen name, registers this service
		/// once per account, marks the account Connected, and sets status Online with the WebAware
		/// flag. It then asks for offline messages and for the alias of its own screen name.
		/// </summary>
		private void sessICQ_LoginCompleted(optlynxntc.OscarLib.Session _sessICQ)
		{
			if (mainForm.InvokeRequired)
			{
				mainForm.BeginInvoke(new LoginCompletedHandler(sessICQ_LoginCompleted), new object[] { _sessICQ });
			}
			else
			{
                this._screenname = sessICQ.ScreenName;
                // The ContainsKey guard keeps a repeated login from adding the same account key a
                // second time.
                if (!mainForm.chattingICQAccount.ContainsKey(accountICQ))
                    mainForm.chattingICQAccount.Add(accountICQ, this);
				Program.account[accountICQ, Service.ICQ].ConnectionState = ConnectionState.Connected;
				sessICQ.SetExtendedICQStatus(ICQFlags.WebAware, ICQStatus.Online);
				sessICQ.RequestOfflineMessages();
				sessICQ.GetAliasICQ(_sessICQ.ScreenName);
 
			}
		}

		/// <summary>
		/// Re-posts itself to the UI thread, shows the localized text for the error code, and
		/// closes this account's service.
		/// </summary>
		private void sessICQ_LoginFailed(Session _sessICQ, LoginErrorCode error)
		{
		 
			if (mainForm.InvokeRequired)
			{
				mainForm.BeginInvoke(new LoginFailedHandler(sessICQ_LoginFailed), new object[] { _sessICQ, error });
			}
			else
			{
				OMMessageBox msg = new OMMessageBox();
				msg.Show(this.ErrorLog(error),"ICQ" + Program.Language["Service"]);
				mainForm.ServiceOnClose(Service.ICQ, accountICQ);
			}
			 
		}
		/************* Error Report (Log) *****************/
		#region Error Log report
		private string ErrorLog(LoginErrorCode error)
		{
			string errorStr = null;
			switch (error)
			{
				case LoginErrorCode.IncorrectPassword:
				case LoginErrorCode.IncorrectScreennameOrPassword:
					errorStr = Program.Language["IncorrectScreennameOrPass"];
					break;
				case LoginErrorCode.ServiceTemporarilyUnavailable:
					errorStr = Program.Language["ServiceUnavailable"];
					break;
				case LoginErrorCode.ThisScreennameIsInvalid:
					errorStr = Program.Language["AccountInvalid"];
					break;
				case LoginErrorCode.YourAccountIsSuspendedForID_Mismatch:
					errorStr = Program.Language["AccountSuspended"];
					break;
				case LoginErrorCode.MismachedAccount:
					errorStr = Program.Language["BadAuthorizationInfo"];
					break;
				case LoginErrorCode.RateLimitExceeded:
					errorStr = Program.Language["RateLimitExceeded"];
					break;
				case LoginErrorCode.CantReachBOSServer:
					errorStr = Program.Language["CantReachBOSServer"];
					break;
				case LoginErrorCode.ThisScreennameIsDeleted:
					errorStr = Program.Language["ThisAccountDeleted"];
					break;
				case LoginErrorCode.AccountExpired:
					errorStr = Program.Language["AccountExpired"];
					break;
				case LoginErrorCode.Unknown_4:
					errorStr = Program.Language["IncorrectScreennameOrPass"];
					break;
				case LoginErrorCode.CantReachAuthServer:
					errorStr = Program.Language["CantReachAuthServer"];
					break;
				case LoginErrorCode.LoggingOnTooFast:
					errorStr = Program.Language["AccountSuspendedBecauseOfAge"];
					break;
				case LoginErrorCode.CantRegisterWhenLoginICQ:
					errorStr = Program.Language["CantRegisterICQ"];
					break;
				default:
					break;
			}
			return errorStr;
		}
		#endregion
		private void sessICQ_MessageAccepted(Session _sessICQ, UInt16 host, string str)
		{
		}
		/// <summary>
		/// Re-posts itself to the UI thread and returns, so the work below runs once, on the UI
		/// thread. The sender is shown by the contact's stored ScreenName when one exists and is
		/// non-empty, otherwise by the raw screen name. Tabs are keyed by account plus sender:
		/// account "12345" and sender "67890" give key "1234567890".
		/// </summary>
		private void sessICQ_MessageReceived(Session _sess, IM iMessage)
		{
			try
			{
				if (mainForm.InvokeRequired)
				{
					mainForm.BeginInvoke(new MessageReceivedHandler(sessICQ_MessageReceived), new object[] { _sess, iMessage });
					return;
				}
				string name = iMessage.ScreenName;
				if (Program.contact.Contains(iMessage.ScreenName, Program.account[accountICQ, Service.ICQ]))
					if (!string.IsNullOrEmpty(Program.contact[iMessage.ScreenName, Program.account[accountICQ, Service.ICQ]].ScreenName))
						name = Program.contact[iMessage.ScreenName, Program.account[accountICQ, Service.ICQ]].ScreenName;
				// A tab parked in tabItemCollection but not open is moved into tabConversation and
				// removed from the parked collection, so it exists in one place only.
				if (mainForm.formConversation.tabItemCollection.Items.ContainsKey(accountICQ + iMessage.ScreenName) && !mainForm.formConversation.tabConversation.Items.ContainsKey(accountICQ + iMessage.ScreenName))
				{
					mainForm.formConversation.tabConversation.Items.Add(mainForm.formConversation.tabItemCollection.Items[accountICQ + iMessage.ScreenName]);
					mainForm.formConversation.tabItemCollection.Items.RemoveByKey(accountICQ + iMessage.ScreenName);
					messageForm = (TabPageICQ)mainForm.formConversation.tabConversation.Items[accountICQ + iMessage.ScreenName];
				}
				else if (!mainForm.formConversation.tabItemCollection.Items.ContainsKey(accountICQ + iMessage.ScreenName) && mainForm.formConversation.tabConversation.Items.ContainsKey(_sess.ScreenName + iMessage.ScreenName))
				{
					messageForm = (TabPageICQ)mainForm.formConversation.tabConversation.Items[accountICQ + iMessage.ScreenName];
				}
				else
				{
					// No usable tab exists, so a new one is created. Its Name is set to the
					// account-plus-sender key so the ContainsKey checks above find it on the next
					// message.
					messageForm = new TabPageICQ(this, mainForm, disNameICQAcc, accountICQ, iMessage.ScreenName, name);
					messageForm.Title = 
						name + " (ICQ)";
					mainForm.formConversation.tabConversation.Items.Add(messageForm);
					mainForm.formConversation.tabConversation.TabIndex = 0;
					messageForm.Name = accountICQ + iMessage.ScreenName;
				}
				// The message is added under the resolved display name, not the raw screen name.
				messageForm.AddMessage(name, iMessage.Message);
				 
			}
			catch (Exception ex)
			{
				// Any failure is shown in a message box headed with the localized ICQ service
				// name.
				MessageBox.Show(mainForm, "ICQ" + Program.Language["Service"] + "\n      " + ex.Message);
			}
		}

		/// <summary>
		/// Re-posts itself to the UI thread, marks the contact Offline but still on the server, and
		/// moves it through mainForm.OfflineContacts. It shows an alert when offline alerts are
		/// enabled, then brings the conversation window to the front if it is visible, otherwise
		/// the main form. The contact indexer expects the contact to exist.
		/// </summary>
		private void sessICQ_UserOffline(Session _sessICQ, UserInfo userinfo)
		{
			if (mainForm.InvokeRequired)
			{
				mainForm.BeginInvoke(new UserOfflineHandler(sessICQ_UserOffline), new object[] { _sessICQ, userinfo });
			}
			else
			{
				Program.contact[userinfo.ScreenName, Program.account[accountICQ, Service.ICQ]].Status = ContactStatus.Offline;
				Program.contact[userinfo.ScreenName, Program.account[accountICQ, Service.ICQ]].OnServer = true;
				mainForm.OfflineContacts(Program.contact[userinfo.ScreenName, Program.account[accountICQ, Service.ICQ]]);
				if (Program.configInfo.AlertContactOffline.AlertMess)
				{
					FrmStatusAlert frmST = new FrmStatusAlert(userinfo.ScreenName, Service.ICQ, ContactStatus.Offline);
					frmST.Show();
				}
				if (mainForm.formConversation != null)
				{
					if (mainForm.formConversation.Visible) mainForm.formConversation.Activate();
					else mainForm.Activate();
				}
			}
		}
		/// <summary>
		/// Applies the new presence to the contact and its tree node through buddyOnOff, then
		/// requests the buddy icon if one is advertised.
		/// </summary>
		private void sessICQ_UserInfoReceived(Session _sessICQ, UserInfoResponse userResponse)
		{
			if (mainForm.InvokeRequired)
			{
				mainForm.BeginInvoke(new UserInfoReceivedHandler(sessICQ_UserInfoReceived), new object[] { _sessICQ, userResponse });
			}
			else
			{
				this.buddyOnOff(userResponse);
				CheckIconInfo(userResponse.Info.ScreenName, userResponse.Info.Icon);
			}
		}
		/// <summary>
		/// Status reports for screen names not in the server-side buddy list are dropped before any
		/// UI work. This handler uses the blocking Invoke, so the raising thread waits. The full
		/// info it then requests comes back through sessICQ_UserInfoReceived, which updates the
		/// tree.
		/// </summary>
		private void sessICQ_UserStatusReceived(Session _sessICQ, UserInfo userinfo)
		{
			bool b = false;
			foreach (SSIBuddy ssibuddy in this.sessICQ.SSI.Buddies)
			{
				if (ssibuddy.Name.Equals(userinfo.ScreenName))
					b = true;
			}
			if (!b) return;
			if (mainForm.InvokeRequired)
			{
				mainForm.Invoke(new UserStatusReceivedHandler(sessICQ_UserStatusReceived), new object[] { _sessICQ, userinfo });
			}
			else
			{
				sessICQ.RequestUserInfo(userinfo.ScreenName, UserInfoRequest.InfoRequest);
				CheckIconInfo(userinfo.ScreenName, userinfo.Icon);
			}
		}
		/// <summary>
		/// A null icon means there is nothing to fetch, so no download is requested.
		/// </summary>
		private void CheckIconInfo(string key, IconInfo icon)
		{
			if (icon != null)
			{
				sessICQ.GetBuddyIcon(key, icon);
			}
		}
	 
		/// <summary>
		/// Uses the blocking Invoke. ServerNotResponding is ignored; any other server error closes
		/// this account's service. Exceptions from the handling are shown in a message box.
		/// </summary>
		private void sessICQ_ErrorMessage(Session _sessICQ, ServerErrorCode error)
		{
			try
			{
				if (mainForm.InvokeRequired)
				{
					mainForm.Invoke(new ErrorMessageHandler(sessICQ_ErrorMessage), new object[] { _sessICQ, error });
				}
				else
				{
					if (error == ServerErrorCode.ServerNotResponding)
						return;
					mainForm.ServiceOnClose(Service.ICQ, accountICQ);
				}
			}
			catch (Exception ex)
			{
				MessageBox.Show(mainForm, ex.Message);
			}
		}
		/// <summary>
		/// MessageErrorReturn runs before the ServerNotResponding check because it has side
		/// effects: for regIssueMUstAskForAuthorize it opens a modal dialog and may update
		/// contacts.
		/// </summary>
		private void sessICQ_WarningMessage(Session _sessICQ, ServerErrorCode error)
		{
			try
			{
				if (mainForm.InvokeRequired)
				{
					mainForm.Invoke(new WarningMessageHandler(sessICQ_WarningMessage), new object[] { _sessICQ, error });
				}
				else
				{
					string message = this.MessageErrorReturn(_sessICQ, error);
					if (error == ServerErrorCode.ServerNotResponding)
						return;
				}
			}
			catch (Exception ex)
			{
				MessageBox.Show(mainForm,ex.Message);
			}
		}
		/// <summary>
		/// Maps a server error code to text. Some entries are literal English and some are
		/// Program.Language entries. ServerNotResponding, ICQServerNotResponding and any code not
		/// listed give "". The regIssueMUstAskForAuthorize case instead shows the authorization
		/// dialog for _fromAcc and leaves the text empty.
		/// </summary>
		private string MessageErrorReturn(Session _sess, ServerErrorCode error)
		{
			string errorStr = "";
			switch (error)
			{
				case ServerErrorCode.AmbiguousrSNAC:
					errorStr = "Ambiguous request";
					break;
				case ServerErrorCode.ClientSendingTooFast:
					errorStr = "Client late limited";
					break;
				case ServerErrorCode.InsufficientRights:
					errorStr = "Insufficient rights";
					break;
				case ServerErrorCode.InvalidSnac:
					errorStr = "InvalidSNACFormat";
					break;
				case ServerErrorCode.InvalidSnacHeader:
					errorStr = "InvalidSNACHeader";
					break;
				case ServerErrorCode.ListOverflow:
					errorStr = "List overflow";
					break;
				case ServerErrorCode.NetworkFailure:
					errorStr = Program.Language["NetworkFailed"];
					break;
				case ServerErrorCode.YouWereSignedOff:
					errorStr = Program.Language["YouWasSignedOn"];
					break;
				case ServerErrorCode.NoMatch:
					errorStr = "NoMatch";
					break;
				case ServerErrorCode.NotOnAOL:
					errorStr = "NotOnAOL";
					break;
				case ServerErrorCode.NotSupportedByClient:
					errorStr = "Not supported by client";
					break;
				case ServerErrorCode.NotSupportedByServer:
					errorStr = "Not supported by server";
					break;
				case ServerErrorCode.ObsoleteSnac:
					errorStr = "ObsoleteSNAC";
					break;
				case ServerErrorCode.OscarIssueUnsupportFunction:
					errorStr = Program.Language["OscarUnsupportFunction"];
					break;
				case ServerErrorCode.ReceiverBlockedYou:
					errorStr = Program.Language["ReceiverBlocked"]; ;
					break;
				case ServerErrorCode.ReceiverWarningLevelTooHigh:
					errorStr = Program.Language["ReceiverWarning"];
					break;
				case ServerErrorCode.RefusedByClient:
					errorStr = Program.Language["RefusedByClient"];
					break;
				case ServerErrorCode.ReplyToBig:
					errorStr = Program.Language["ReplyToBig"];
					break;
				case ServerErrorCode.RequestDenied:
					errorStr = "Request denied";
					break;
				case ServerErrorCode.ServerNotResponding:
					break;
				case ServerErrorCode.ServiceUnknown:
					errorStr = "Requested service unknown";
					break;
				case ServerErrorCode.TooManyResponseLost:
					errorStr = "Responses lost";
					break;
				case ServerErrorCode.regIssueCanNotAdded:
					errorStr = Program.Language["CanNotAddContact"];
					break;
				case ServerErrorCode.RegIssueExistInList:
					errorStr = "Contact has already exist in contact list.";
					break;
				case ServerErrorCode.regIssueReachLimit:
					errorStr = Program.Language["ContactLimitExceeded"];
					break;
				case ServerErrorCode.regIssueNotExistThisContact:
					errorStr = Program.Language["CouldNotFoundContact"];
					break;
				case ServerErrorCode.regIssueMUstAskForAuthorize:
					// Asks about the contact last added or removed (_fromAcc). If the user
					// confirms with OK, that buddy is flagged as awaiting authorization and synced
					// into Program.contact the same way sessICQ_SSIEditComplete does it.
					FrmAddRequest frm = new FrmAddRequest(this, _fromAcc, false, false);
					if (frm.ShowDialog(mainForm) == DialogResult.OK)
					{
						foreach (SSIBuddy buddy in _sess.SSI.Buddies)
						{
							if (buddy.Name == _fromAcc)
							{
								buddy.AwaitingAuthorization = true;
								if (Program.contact.Contains(buddy.Name, Program.account[accountICQ, Service.ICQ]))
								{
									Program.contact[buddy.Name, Program.account[accountICQ, Service.ICQ]].Email = buddy.Email;
									Program.contact[buddy.Name, Program.account[accountICQ, Service.ICQ]].ScreenName = buddy.DisplayName;
									Program.contact[buddy.Name, Program.account[accountICQ, Service.ICQ]].OnServer = true;
									Program.contact[buddy.Name, Program.account[accountICQ, Service.ICQ]].Tag = buddy;
									Program.contact[buddy.Name, Program.account[accountICQ, Service.ICQ]].LastName = buddy.ID.ToString();
								}
								else
								{
									ContactInfo cnInfo = new ContactInfo(
											Program.account[accountICQ, Service.ICQ],
											buddy.Name.ToString(),
											buddy.Email,
											buddy.DisplayName,
											"", buddy.ID.ToString(), "", "Others", buddy);
									cnInfo.OnServer = true;
									cnInfo.Tag = buddy;
									Program.contact.Add(cnInfo);
								}
								// Only the first buddy whose name matches is handled.
								break;
							}
						}
					}
					break;
				case ServerErrorCode.SenderWarningTooHigh:
					errorStr = "SenderWarningTooHigh";
					break;
				case ServerErrorCode.ServerQueueFull:
					errorStr = "Server queue full";
					break;
				case ServerErrorCode.ServerRateLimited:
					errorStr = "Server rate limited";
					break;
				case ServerErrorCode.UnknownError:
					errorStr = "UnknownError";
					break;
				case ServerErrorCode.UnknownMessageChannel:
					errorStr = "Unknown message channel";
					break;
				case ServerErrorCode.UnknownRendezvousChannel:
					errorStr = "Unknown rendezvous channel";
					break;
				case ServerErrorCode.UnknownSnacFamily:
					errorStr = "Unknown SNACFamily";
					break;
				case ServerErrorCode.UnrequestedChatRoomInformation:
					errorStr = "Unrequested chat room information ";
					break;
				case ServerErrorCode.UserUnavailable:
					errorStr = "User unavailable";
					break;
				case ServerErrorCode.ICQServerNotResponding:
					break;
			}
			return errorStr;
		}

		private void sessICQ_UndeliverableMessage(Session _sessICQ, UInt16 channel, UserInfo userinfo, UInt16 numbermissed, UndeliverableMessageReason reason)
		{
		}

		private void sessICQ_SearchByEmailResults(Session _sessICQ, string str1, string[] str2)
		{
		  
		}

		private void sessICQ_MessageOfTheDayReceived(Session _sessICQ, UInt16 hort, string str)
		{
		
		}
		private void sessICQ_BuddyIconUploadCompleted(Session _sessICQ)
		{
			
		}
		 
		private void sessICQ_BuddyIconUploadFailed(Session _sessICQ, string reason)
		{
		
		}
		/// <summary>
		/// Strips embedded NUL characters from the nickname before it becomes the display name
		/// passed to new conversation tabs.
		/// </summary>
		private void sessICQ_ICQAccountInfo(Session _sessICQ, ICQInfo accinfo)
		{
			this.disNameICQAcc = accinfo.Nickname.Replace("\0", "");
		}
		/// <summary>
		/// The chat-room handlers write to the console only.
		/// </summary>
		private void sessICQ_ChatRoomCreated(Session sess, ChatRoomInfo newroom)
		{
			Console.WriteLine("Chat room created OK");
		}

		private void sessICQ_ChatRoomMessageReceived(Session sess, ChatRoomInfo room, UserInfo sender, string message, System.Text.Encoding encoding, string language)
		{
			Console.WriteLine(sender.ScreenName + "@" + room.DisplayName + ": " + message);
			// Every chat-room message received is answered in the same room with the fixed text
			// "OUCH", using the incoming encoding and language.
			sess.SendMessageToChatroom(room, "OUCH", encoding, language);
		}

		private void sessICQ_ChatRoomUserJoined(Session sess, ChatRoomInfo room, UserInfo ui)
		{
			Console.WriteLine(ui.ScreenName + " joined " + room.DisplayName);
		}

		private void sessICQ_ChatRoomUserLeft(Session sess, ChatRoomInfo room, UserInfo ui)
		{
			Console.WriteLine(ui.ScreenName + " left " + room.DisplayName);
		}
		/// <summary>
		/// Lower-cases with the current culture; a null screen name throws.
		/// </summary>
		public string GetKey(string screenName)
		{
			return screenName.ToLower();
		}
		public void sendMessICQ(string screenNameBuddy, string messages)
		{
		   // Sends with Encoding.Default, whose code page depends on the runtime and system
		   // settings.
		   sessICQ.SendMessage(screenNameBuddy, messages, System.Text.Encoding.Default, MessageFlags.Auto);
		}
		private void sessICQ_MasterGroupItemReceived(Session sess, int k)
		{
		}
		/// <summary>
		/// Keeps only the most recent group. During the contact-list replay, every group is passed
		/// here in order, so groupICQ ends up as the last group in SSI.Groups.
		/// </summary>
		private void sessICQ_GroupItemReceived(Session sess, SSIGroup group)
		{
			this.groupICQ = group;
		}
		/// <summary>
		/// Uses the blocking Invoke, then copies the buddy into Program.contact. Both existing and
		/// new contacts are set to Offline; later status events restore their presence. Existing
		/// entries also get their NickName cleared. New entries receive "UnBlock" as their fifth
		/// constructor argument and go into group "Others".
		/// </summary>
		private void sessICQ_BuddyItemReceived(Session _sessICQ, SSIBuddy buddy)
		{
			if (mainForm.InvokeRequired)
			{
				mainForm.Invoke(new BuddyItemReceivedHandler(sessICQ_BuddyItemReceived), new object[] { _sessICQ, buddy });
			}
			else
			{
				string strBlock = "UnBlock";
					if (Program.contact.Contains(buddy.Name, Program.account[accountICQ, Service.ICQ]))
					{
						Program.contact[buddy.Name, Program.account[accountICQ, Service.ICQ]].Status = ContactStatus.Offline;
						Program.contact[buddy.Name, Program.account[accountICQ, Service.ICQ]].Email = buddy.Email;
						Program.contact[buddy.Name, Program.account[accountICQ, Service.ICQ]].ScreenName = buddy.DisplayName;
						Program.contact[buddy.Name, Program.account[accountICQ, Service.ICQ]].OnServer = true;
						Program.contact[buddy.Name, Program.account[accountICQ, Service.ICQ]].Tag = buddy;
						Program.contact[buddy.Name, Program.account[accountICQ, Service.ICQ]].NickName = "";
						Program.contact[buddy.Name, Program.account[accountICQ, Service.ICQ]].LastName = buddy.ID.ToString();
					}
					else
					{
						ContactInfo cnInfo = new ContactInfo(
								Program.account[accountICQ, Service.ICQ],
								buddy.Name.ToString(),
								buddy.Email,
								buddy.DisplayName,
								strBlock,
								buddy.ID.ToString(), "", "Others", buddy);
						cnInfo.OnServer = true;
						cnInfo.Status = ContactStatus.Offline;
						cnInfo.Tag = buddy;


						Program.contact.Add(cnInfo);
					}
			}
		}
		/// <summary>
		/// Re-posts itself to the UI thread. It snapshots the buddies for later removal checks and
		/// replays every group and buddy through the item handlers. Only then does it attach the
		/// live group handler, activate the buddy list and upload the configured avatar. Finally it
		/// builds the tree through CreatTreeNode with mode 0. Any exception is shown in a message
		/// box.
		/// </summary>
		private void sessICQ_ContactListFinished(Session _sessICQ)
		{
			try
			{
				if (mainForm.InvokeRequired)
				{
					mainForm.BeginInvoke(new ContactListFinishedHandler(sessICQ_ContactListFinished), new object[] { _sessICQ });
				}
				else
				{
					buddiesStore = _sessICQ.SSI.GetBuddies();
					foreach (SSIGroup ssiGroup in sessICQ.SSI.Groups)
					{
						sessICQ_GroupItemReceived(_sessICQ, ssiGroup);
					}
					foreach (SSIBuddy ssiBuddy in _sessICQ.SSI.Buddies)
					{
						sessICQ_BuddyItemReceived(_sessICQ, ssiBuddy);
					}
					// Attached only after the replay above, so groups that arrive later also
					// update groupICQ.
					this.sessICQ.GroupItemReceived += new GroupItemReceivedHandler(sessICQ_GroupItemReceived);
					
					_sessICQ.ActivateBuddyList();
					if (!string.IsNullOrEmpty(Program.configInfo.PathAvatar))
						this.SetAvatar(Program.configInfo.PathAvatar);

					// With an empty buddy list, the top-level header nodes for the current sort
					// type are created, so the tree still shows them: "ICQ" for service sort,
					// "Online" and "Offline" for status sort, or every name in Program.GroupList
					// for group sort. Existing nodes are not duplicated.
					if (_sessICQ.SSI.Buddies.Count == 0)
					{
						switch (mainForm.SortType)
						{
							case (int)SortType.Service:
								if (mainForm.tvContacts.Nodes.ContainsKey("ICQ") == false)
								{
									TreeNode tnLocal = new TreeNode();
									tnLocal.Name = "ICQ";
									tnLocal.Text = "ICQ";

									mainForm.tvContacts.Nodes.Add(tnLocal);
								}
								break;
							case (int)SortType.Status:
								if (mainForm.tvContacts.Nodes.ContainsKey("Online") == false)
								{
									TreeNode tnLocal = new TreeNode();
									tnLocal.Name = "Online";
									tnLocal.Text = "Online";

									mainForm.tvContacts.Nodes.Add(tnLocal);
								}
								if (mainForm.tvContacts.Nodes.ContainsKey("Offline") == false)
								{
									TreeNode tnLocal = new TreeNode();
									tnLocal.Name = "Offline";
									tnLocal.Text = "Offline";
									mainForm.tvContacts.Nodes.Add(tnLocal);
								}
								break;
							case (int)SortType.Group:
								foreach (string st in Program.GroupList)
								{
									if (mainForm.tvContacts.Nodes.ContainsKey(st) == false)
									{
										TreeNode tnLocal = new TreeNode();
										tnLocal.Name = st;
										tnLocal.Text = st;

										mainForm.tvContacts.Nodes.Add(tnLocal);
									}
								}
								break;
						}
					}

					mainForm.CreatTreeNode(0, Program.account[accountICQ, Service.ICQ]);
				}
			}
			catch (Exception ex)
			{
				MessageBox.Show(ex.Message);
			}
		}
		/// <summary>
		/// Uses the blocking Invoke. On a denial, the buddy is removed from the server, the user is
		/// told, and its tree node and contact entry are deleted; the method returns after the
		/// first match. Any other answer is treated as a grant: the user is told and the stored
		/// SSIBuddy is no longer flagged as awaiting authorization.
		/// </summary>
		private void sessICQ_AuthorizationRequestRespone(Session _sess, Authorization author, string screename)
		{
			if (mainForm.InvokeRequired){
				mainForm.Invoke(new AuthorizationRequestResponeHandler(sessICQ_AuthorizationRequestRespone), new object[] { _sess, author, screename });
			}else if (author == Authorization.Denied)
			{
				foreach (SSIBuddy ssi_buddy in _sess.SSI.Buddies)
				{
					if (ssi_buddy.Name.Equals(screename))
					{
						sessICQ.RemoveBuddy(ssi_buddy.ItemID);
						OMMessageBox fm = new OMMessageBox();
						fm.Show(mainForm, screename + " " + Program.Language["DeniedRequest"], "ICQ" + Program.Language["Service"]);

						string strGroup = "";
						// The parent group is worked out while the contact still exists; the
						// group-sort case reads the contact's Group, which would be gone after the
						// removal below. For an unrecognized sort type, the node is searched at
						// the top level instead.
						switch (mainForm.SortType)
						{
							case (int)SortType.Service:
								strGroup = "ICQ";
								break;
							case (int)SortType.Status:
								strGroup = "Offline";
								break;
							case (int)SortType.Group:
								strGroup = Program.contact[screename, Program.account[accountICQ, Service.ICQ]].Group;
								break;
							default:
								if (mainForm.tvContacts.Nodes.ContainsKey(screename + "@" + accountICQ + ".ICQ") == true)
								{
									mainForm.tvContacts.Nodes[screename + "@" + accountICQ + ".ICQ"].Remove();
								}
								break;
						}
						if (mainForm.tvContacts.Nodes.ContainsKey(strGroup) && mainForm.tvContacts.Nodes[strGroup].Nodes.ContainsKey(screename + "@" + accountICQ + ".ICQ") == true)
						{
							mainForm.tvContacts.Nodes[strGroup].Nodes[screename + "@" + accountICQ + ".ICQ"].Remove();
						}
						if (Program.contact.Contains(screename, Program.account[accountICQ, Service.ICQ]))
						{
							Program.contact.Remove(Program.contact[screename, Program.account[accountICQ, Service.ICQ]]);
						}
						return;
					}
				}
			}
			 
			else
			{
				OMMessageBox fm = new OMMessageBox();
				fm.Show(mainForm, screename + " " + Program.Language["GrantedRequest"], "ICQ" + Program.Language["Service"]);
				if (Program.contact.Contains(screename, Program.account[accountICQ, Service.ICQ]))
				{
					((SSIBuddy)Program.contact[screename, Program.account[accountICQ, Service.ICQ]].Tag).AwaitingAuthorization = false;
				}
			}
		}
		/// <summary>
		/// Re-posts itself to the UI thread, then shows the requester in a modal FrmAddRequest
		/// dialog owned by the main form.
		/// </summary>
		private void sessICQ_AuthorizationRequest(Session _sess, string screenname, string reason)
		{
			if (mainForm.InvokeRequired)
			{
				mainForm.BeginInvoke(new AuthorizationRequestHandler(sessICQ_AuthorizationRequest), new object[] { _sess, screenname, reason });
			}
			else
			{
				FrmAddRequest frm = new FrmAddRequest(this, screenname,true,false);
				frm.ShowDialog(mainForm);
			}
		}
		/// <summary>
		/// Offline presence marks the contact Offline and returns early. Otherwise the new status
		/// is stored and the parent node is chosen from the sort type: "ICQ", "Online"/"Offline" or
		/// the contact's group. An unrecognized sort type updates a top-level node and returns
		/// without an alert. Example: status 0x0001 maps to Away and the "ICQ_busy" image. With
		/// away message "&lt;b&gt;At lunch&lt;/b&gt;", the tags are dropped and the node text
		/// becomes the display name plus " (" + the converted message + ")".
		/// </summary>
		private void buddyOnOff(UserInfoResponse userInfo)
		{
			try
			{
				if (this.getContactStatus(userInfo.Info.ICQUserStatus) == ContactStatus.Offline)
				{
                    Program.contact[userInfo.Info.ScreenName, Program.account[accountICQ, Service.ICQ]].Status = ContactStatus.Offline;
					mainForm.OfflineContacts(Program.contact[userInfo.Info.ScreenName, Program.account[accountICQ, Service.ICQ]]);
				    return;
				}
				// Stays false when the contact is not in Program.contact, so no online alert is
				// shown for it.
				bool wasOffline = false;
				if (Program.contact.Contains(userInfo.Info.ScreenName, Program.account[accountICQ, Service.ICQ]))
				{
				    wasOffline = Program.contact[userInfo.Info.ScreenName, Program.account[accountICQ, Service.ICQ]].Status == ContactStatus.Offline;
				    Program.contact[userInfo.Info.ScreenName, Program.account[accountICQ, Service.ICQ]].Status = getContactStatus(userInfo.Info.ICQUserStatus);
                }
				string contactGroup = "";
				switch (mainForm.SortType)
				{
					case (int)SortType.Service:
						contactGroup = "ICQ";
						break;
					case (int)SortType.Status:
						if (!(Program.contact[userInfo.Info.ScreenName, Program.account[accountICQ, Service.ICQ]].Status == ContactStatus.Offline))
						{
							contactGroup = "Online";
						}
						else
						{
							contactGroup = "Offline";
						}
						break;
					case (int)SortType.Group:
						contactGroup = Program.contact[userInfo.Info.ScreenName, Program.account[accountICQ, Service.ICQ]].Group;
						break;
					default:
						    mainForm.OnlineContacts(Program.contact[userInfo.Info.ScreenName, Program.account[accountICQ, Service.ICQ]]);

                        string strName = userInfo.Info.ScreenName;
                        if (!string.IsNullOrEmpty(((ContactInfo)mainForm.tvContacts.Nodes[userInfo.Info.ScreenName + "@" + accountICQ + ".ICQ"].Tag).ScreenName))
                        {
                            strName = ((ContactInfo)mainForm.tvContacts.Nodes[userInfo.Info.ScreenName + "@" + accountICQ + ".ICQ"].Tag).ScreenName;
                        }
                        /*Display Message Status */
                        if (!(this.getContactStatus(userInfo.Info.ICQUserStatus) == ContactStatus.Offline))
                        {
                            if (getContactStatus(userInfo.Info.ICQUserStatus) == ContactStatus.Online)
                            {
                                mainForm.tvContacts.Nodes[userInfo.Info.ScreenName + "@" + accountICQ + ".ICQ"].Text = strName;
                            }
                            else
                            {
                                // The away message is added only for non-Online states, and only
                                // when the text is non-blank after HTML stripping.
                                if(!string.IsNullOrEmpty(HTMLConvert(userInfo.AwayMessage).Trim()))
                                mainForm.tvContacts.Nodes[userInfo.Info.ScreenName + "@" + accountICQ + ".ICQ"].Text = strName + " (" + HTMLConvert(userInfo.AwayMessage) + ")";
                                else
                                    mainForm.tvContacts.Nodes[userInfo.Info.ScreenName + "@" + accountICQ + ".ICQ"].Text = strName;
                            }
                        }
                        else
                        {
                            mainForm.tvContacts.Nodes[userInfo.Info.ScreenName + "@" + accountICQ + ".ICQ"].Text = strName;
                            Program.contact[userInfo.Info.ScreenName, Program.account[accountICQ, Service.ICQ]].Status = ContactStatus.Offline;
                            mainForm.OfflineContacts(Program.contact[userInfo.Info.ScreenName, Program.account[accountICQ, Service.ICQ]]);
                            return;
                        }

                        mainForm.tvContacts.Nodes[userInfo.Info.ScreenName + "@" + accountICQ + ".ICQ"].ImageKey = this.getImageStatus(userInfo.Info.ICQUserStatus);
                        mainForm.tvContacts.Nodes[userInfo.Info.ScreenName + "@" + accountICQ + ".ICQ"].SelectedImageKey = this.getImageStatus(userInfo.Info.ICQUserStatus);
                        ((ContactInfo)mainForm.tvContacts.Nodes[userInfo.Info.ScreenName + "@" + accountICQ + ".ICQ"].Tag).Status = this.getContactStatus(userInfo.Info.ICQUserStatus);
                        // A reached contact is drawn in this fixed RGB colour (153, 141, 72).
                        mainForm.tvContacts.Nodes[userInfo.Info.ScreenName + "@" + accountICQ + ".ICQ"].ForeColor = Color.FromArgb(153, 141, 72);
						return;
				}

				// If the parent node is not in the tree, no node is updated, but the online alert
				// below can still appear.
				if (mainForm.tvContacts.Nodes.ContainsKey(contactGroup))
				{
					if (mainForm.SortType == (int)SortType.Status) contactGroup = "Online";
					mainForm.OnlineContacts(Program.contact[userInfo.Info.ScreenName, Program.account[accountICQ, Service.ICQ]]);

                    string strName = userInfo.Info.ScreenName;
                    if (!string.IsNullOrEmpty(((ContactInfo)mainForm.tvContacts.Nodes[contactGroup].Nodes[userInfo.Info.ScreenName + "@" + accountICQ + ".ICQ"].Tag).ScreenName))
                    {
                        strName = ((ContactInfo)mainForm.tvContacts.Nodes[contactGroup].Nodes[userInfo.Info.ScreenName + "@" + accountICQ + ".ICQ"].Tag).ScreenName;
                    }
                    /*Display Message Status */
                    if (!(this.getContactStatus(userInfo.Info.ICQUserStatus) == ContactStatus.Offline))
                    {
                        if (getContactStatus(userInfo.Info.ICQUserStatus) == ContactStatus.Online)
                        {
                            mainForm.tvContacts.Nodes[contactGroup].Nodes[userInfo.Info.ScreenName + "@" + accountICQ + ".ICQ"].Text = strName;
                        }
                        else
                        {
                            if (!string.IsNullOrEmpty(HTMLConvert(userInfo.AwayMessage).Trim()))
                                mainForm.tvContacts.Nodes[contactGroup].Nodes[userInfo.Info.ScreenName + "@" + accountICQ + ".ICQ"].Text = strName + " (" + HTMLConvert(userInfo.AwayMessage) + ")";
                            else
                                mainForm.tvContacts.Nodes[contactGroup].Nodes[userInfo.Info.ScreenName + "@" + accountICQ + ".ICQ"].Text = strName;
                        }
                    }
                    else
                    {
                        mainForm.tvContacts.Nodes[contactGroup].Nodes[userInfo.Info.ScreenName + "@" + accountICQ + ".ICQ"].Text = strName;
                        Program.contact[userInfo.Info.ScreenName, Program.account[accountICQ, Service.ICQ]].Status = ContactStatus.Offline;
                        mainForm.OfflineContacts(Program.contact[userInfo.Info.ScreenName, Program.account[accountICQ, Service.ICQ]]);
                        return;
                    }

                    mainForm.tvContacts.Nodes[contactGroup].Nodes[userInfo.Info.ScreenName + "@" + accountICQ + ".ICQ"].ImageKey = getImageStatus(userInfo.Info.ICQUserStatus);
                    mainForm.tvContacts.Nodes[contactGroup].Nodes[userInfo.Info.ScreenName + "@" + accountICQ + ".ICQ"].SelectedImageKey = getImageStatus(userInfo.Info.ICQUserStatus);
                    mainForm.tvContacts.Nodes[contactGroup].Nodes[userInfo.Info.ScreenName + "@" + accountICQ + ".ICQ"].ForeColor = Color.FromArgb(153, 141, 72);
				}
				// An online alert appears only for a contact that was offline, and only when
				// enabled. Focus then returns to the conversation window if visible, otherwise to
				// the main form.
				if (wasOffline)
				{
					if (Program.configInfo.AlertContactOnline.AlertMess)
					{
						FrmStatusAlert frmST = new FrmStatusAlert(userInfo.Info.ScreenName, Service.ICQ, ContactStatus.Online);
						frmST.Show();
					}
					if (mainForm.formConversation != null)
					{
						if (mainForm.formConversation.Visible) mainForm.formConversation.Activate();
						else mainForm.Activate();
					}
				}
			}
			catch (Exception ex) { MessageBox.Show(mainForm, ex.Message); }
		}
		#region Protected Methods

		/// <summary>
		/// Walks the string once. A "&lt;" through the next "&gt;" is dropped. A "&amp;" through
		/// the next ";" is handed to InsertEntity. A "&lt;" or "&amp;" with no closing mark is kept
		/// as is, and null or empty input gives "". Trace: "a &amp;amp; &lt;i&gt;b&lt;/i&gt;"
		/// becomes "a &amp; b". Because the search for ";" runs to the end of the string, "AT&amp;T
		/// rocks; ok" takes "T rocks" as the entity name, which InsertEntity puts back as "&amp;t
		/// rocks;". The result is passed through FrmMain.getUnicode.
		/// </summary>
		protected string HTMLConvert(string htmlTag)
		{
			string retStr = "";
			int i = 0;

			if (htmlTag == null || htmlTag.Length == 0)
				return retStr;

			char unichar = '\0';

			for (; i < htmlTag.Length; i++)
			{
				unichar = htmlTag[i];
				switch (unichar)
				{
					case '<':
						int closeIdx = htmlTag.IndexOf(">", i);
						if (closeIdx < 0)
						{
							retStr += unichar.ToString();
							break;
						}
						string tagcontents = htmlTag.Substring(i + 1, closeIdx - i - 1);
						i = closeIdx;
						break;
					case '&':
						int endidx = htmlTag.IndexOf(";", i);
						if (endidx < 0)
						{
							retStr += unichar.ToString();
							break;
						}
						string entitycontents = htmlTag.Substring(i + 1, endidx - i - 1);
						InsertEntity(entitycontents, ref retStr);
						i = endidx;
						break;
					default:
						retStr += unichar.ToString();
						break;
				}
			}
			return FrmMain.getUnicode(retStr);
		}
		/****************************************
		0x3C is less than (<),
		0x3E is greater than (>),
		0x22 is double quote (&quot;),
		0x26 is ampersand (&amp;)
		0xA9 is copyright (&copy;)
		0xAE is registered trademark (&reg;).
		 * */
		protected void InsertEntity(string entitycontents, ref string htmlTag)
		{
			// Lower-casing lets "&AMP;" match like "&amp;". An unknown name is written back as
			// "&name;" in lower case, so "&Eacute;" returns as "&eacute;". The text is appended to
			// the caller's string through ref.
			entitycontents = entitycontents.ToLower();
			if (entitycontents == "quot")
			{
				htmlTag += "\"";
			}
			else if (entitycontents == "lt")
			{
				htmlTag += "<";
			}
			else if (entitycontents == "gt")
			{
				htmlTag += ">";
			}
			else if (entitycontents == "amp")
			{
				htmlTag += "&";
			}
			else if (entitycontents == "copy")
			{
				htmlTag += "ｩ";
			}
			else if (entitycontents == "reg")
			{
				htmlTag += "ｮ";
			}
			else
			{
				htmlTag = htmlTag + "&" + entitycontents + ";";
			}
		}
		/// <summary>
		/// Turns a status word into display text: 0x0000 gives "", the listed values give their
		/// labels, and anything else gives "Offline".
		/// </summary>
		private string getMessageStatus(ushort statusUint)
		{
			switch (statusUint)
			{
				case (ushort)0x0000:
					return "";
				case (ushort)0x0001:
					return "Away";
				case (ushort)0x0002:
					return "Do not disturb";
				case (ushort)0x0011:
					return "Occupied";
				case (ushort)0x0010:
					return "Occupied";
				case (ushort)0x0004:
					return "Not Available";
				case (ushort)0x0005:
					return "Not Available";
				case (ushort)0x0020:
					return "Free for chat";
				case (ushort)0x0013:
					return "Do not disturb";
			}
			return "Offline";
		}
		/// <summary>
		/// Uses the same status words as the other two mappers. 0x0010 and 0x0011 both give
		/// Occupied, and 0x0002 and 0x0013 both give DoNotDisturb. Any unlisted value gives
		/// Offline, which buddyOnOff relies on for its early return.
		/// </summary>
		private ContactStatus getContactStatus(ushort statusUint)
		{
			switch (statusUint)
			{
				case 0x0011:
					return ContactStatus.Occupied;
				case 0x0010:
					return ContactStatus.Occupied;
				case (ushort)0x0001:
					return ContactStatus.Away;
				case (ushort)0x0005:
					return ContactStatus.NotAvailable;
				case (ushort)0x0004:
					return ContactStatus.NotAvailable;
				case (ushort)0x0020:
					return ContactStatus.FreeForChat;
				case (ushort)0x0013:
					return ContactStatus.DoNotDisturb;
				case (ushort)0x0002:
					return ContactStatus.DoNotDisturb;
				case (ushort)0x0000:
					return ContactStatus.Online;
			}
			return ContactStatus.Offline;
		}
		/// <summary>
		/// 0x0000 gives "ICQ_online", each other listed value gives "ICQ_busy", and the rest give
		/// "ICQ_offline". These keys are used as tree node image keys.
		/// </summary>
		private string getImageStatus(ushort statusUint)
		{
			switch (statusUint)
			{
				case (ushort)0x0000:
					return "ICQ_online";
				case (ushort)0x0001:
					return "ICQ_busy";
				case (ushort)0x0002:
					return "ICQ_busy";
				case (ushort)0x0011:
					return "ICQ_busy";
				case (ushort)0x0010:
					return "ICQ_busy";
				case (ushort)0x0004:
					return "ICQ_busy";
				case (ushort)0x0005:
					return "ICQ_busy";
				case (ushort)0x0020:
					return "ICQ_busy";
				case (ushort)0x0013:
					return "ICQ_busy";
			}
			return "ICQ_offline";
		}
		#endregion

		/// <summary>
		/// Removes by server item ID only; it sets neither _edit nor _fromAcc.
		/// </summary>
		public void removeBuddyICQ(UInt16 buddyID)
		{
			sessICQ.RemoveBuddy(buddyID);
		}

		/// <summary>
		/// Any exception from sending the request is swallowed.
		/// </summary>
		public void SendAuthorizationRequest(string strScreenname)
		{
			try
			{
				sessICQ.SendAuthorizationRequest(strScreenname);
			}
			catch (Exception) { }
		}
		/// <summary>
		/// Records the name in _fromAcc before removing, so the follow-up in
		/// sessICQ_SSIEditComplete and the authorization dialog can find it. Only the first match
		/// is removed, and an unknown name does nothing. This method does not set _edit; callers
		/// set Remove through TypeEdit to get the removal follow-up.
		/// </summary>
		public void RemoveBuddyCancelAuthor(string screenname)
		{
			foreach (SSIBuddy buddy in sessICQ.SSI.Buddies)
			{
				if (buddy.Name.Equals(screenname))
				{
					this._fromAcc = screenname;
					this.removeBuddyICQ(buddy.ItemID);
					return;
				}
			}
		}
		public void searchEmail(String strEmaiICQ)
		{
		   
		}
		
		/// <summary>
		/// Starts a server search by email; results are delivered to the session's
		/// SearchByEmailResults event.
		/// </summary>
		public void searchUserByEmailICQ(string strEmail)
		{
			sessICQ.SearchUsersByEmail(strEmail);
		}

		public void sendFileICQ(string recipient, string filename)
		{
		}

		/// <summary>
		/// Re-posts itself to the UI thread and acts only while the conversation window is visible.
		/// The tab is found by account plus sender, and its first control is treated as a
		/// UsCtrTabpage. Started calls SetStatusOnline(true); Finished or Stop calls
		/// SetStatusOnline() with no argument. Other values are ignored.
		/// </summary>
		private void sessICQ_TypingNotification(Session _sessICQ, string screenname, TypingNotification typing)
		{
			if (mainForm.InvokeRequired)
			{
				mainForm.BeginInvoke(new TypingNotificationHandler(sessICQ_TypingNotification), new object[] { _sessICQ, screenname, typing });
			}
			else
			{
				if (mainForm.formConversation.Visible)
				{
					if (typing == TypingNotification.Started)
					{
						if (mainForm.formConversation.tabConversation.Items.ContainsKey(accountICQ + screenname))
							((UsCtrTabpage)mainForm.formConversation.tabConversation.Items[accountICQ + screenname].Controls[0]).SetStatusOnline(true);
					}
					else if (typing == TypingNotification.Finished || typing == TypingNotification.Stop)
					{
						if (mainForm.formConversation.tabConversation.Items.ContainsKey(accountICQ + screenname))
							((UsCtrTabpage)mainForm.formConversation.tabConversation.Items[accountICQ + screenname].Controls[0]).SetStatusOnline();
					}
				}
			}
		}
		/// <summary>
		/// Each of these three sends one typing state to the given screen name.
		/// </summary>
		public void sendTypingNotificationICQ_Started(string destination)
		{
			sessICQ.SendTypingNotification(destination, TypingNotification.Started);
		}
		public void sendTypingNotificationICQ_Finished(string destination)
		{
			sessICQ.SendTypingNotification(destination, TypingNotification.Finished);
		}
		public void sendTypingNotificationICQ_Stop(string destination)
		{
			sessICQ.SendTypingNotification(destination, TypingNotification.Stop);
		}
		/// <summary>
		/// Sets the server status with the WebAware flag and mirrors it in the local status field.
		/// Online and any unlisted value take the default branch. That branch and NotAvailable also
		/// drop the away message.
		/// </summary>
		public void setICQStatus(ICQStatus icqStatus)
		{
			switch (icqStatus)
			{
				case ICQStatus.Away:
					sessICQ.SetExtendedICQStatus(ICQFlags.WebAware, ICQStatus.Away);  
					status = ICQAccountStatus.Away;
					break;
				case ICQStatus.DoNotDisturb:
					sessICQ.SetExtendedICQStatus(ICQFlags.WebAware, ICQStatus.DoNotDisturb); 
					status = ICQAccountStatus.DN;
					break;
				case ICQStatus.FreeForChat:
					sessICQ.SetExtendedICQStatus(ICQFlags.WebAware, ICQStatus.FreeForChat);
					status = ICQAccountStatus.Free;
					break;
				case ICQStatus.Invisible:
					sessICQ.SetExtendedICQStatus(ICQFlags.WebAware, ICQStatus.Invisible);
					status = ICQAccountStatus.Invisible;
					break;
				case ICQStatus.NotAvailable:
					sessICQ.SetExtendedICQStatus(ICQFlags.WebAware, ICQStatus.NotAvailable);
					status = ICQAccountStatus.NotAvailable;
					sessICQ.DropAwayMessage();
					break;
				case ICQStatus.Occupied:
					sessICQ.SetExtendedICQStatus(ICQFlags.WebAware, ICQStatus.Occupied);
					status = ICQAccountStatus.Occupied;
					break;
				default:
					sessICQ.SetExtendedICQStatus(ICQFlags.WebAware,ICQStatus.Online);
					sessICQ.DropAwayMessage();
					status = ICQAccountStatus.Online;
					break;
			}
		}
		public void setAwayMessICQ(string messageICQ)
		{
			// The away message goes out as UTF-8, while the profile below uses Encoding.Default.
			sessICQ.SetAwayMessage(messageICQ, System.Text.Encoding.UTF8);
		}
		public string getAvailableMess()
		{
			// Returns a fixed prompt string.
			return "Hello! Please enter available message at here.";
		}
        public void SetProfileICQ(string messageICQ)
        {
            sessICQ.SetProfile(messageICQ, System.Text.Encoding.Default);
        }
		/// <summary>
		/// With no groups yet, an "Others" group is created and the buddy is added to it. Otherwise
		/// the buddy goes into groupICQ at a position equal to its current child count. _fromAcc
		/// and _edit = Add are recorded only if AddBuddy did not throw, and sessICQ_SSIEditComplete
		/// uses them to rebuild the tree. Failures, including a groupICQ that was never set, show
		/// the localized "cannot add" message.
		/// </summary>
		public void addContact(string screename, string alias, string email, string comment, string SMS, string soundFile, bool authentication)
		{
			try
			{
				if (sessICQ.SSI.Groups.Count <= 0)
				{
					sessICQ.SSI.AddGroup("Others", 0);
					sessICQ.AddBuddy(screename, 1, 0, alias, email, comment, SMS, soundFile,false);
				}
				else
				{
					 sessICQ.AddBuddy(screename, groupICQ.ID, groupICQ.Children.Length, alias, email, comment, SMS, soundFile, false);
				}
				this._fromAcc = screename;
                _edit = ICQSSIEdit.Add;
			}
			catch (Exception ex)
			{
                MessageBox.Show(mainForm, Program.Language["CannotAddContact"]);
			}
		}
		public void SendAuthorAcceptDenie(string screenname, Authorization author)
		{
			try
			{
				// Sends the answer with the fixed reason "No reason"; NotLoggedInException is
				// ignored and other exceptions propagate.
				sessICQ.SendAcceptOrDenieAuthorRequest(screenname, author, "No reason");
			}
			catch (NotLoggedInException) { }
		}
		//Chat room ICQ.....
		public void CreateChatRoom(string roomName, ushort exchange,string language, string chaset)
		{
			// This and the following chat-room methods forward straight to the session; room
			// events come back through the chat-room handlers above.
			sessICQ.CreateChatRoom(roomName, exchange, language, chaset);
		}
		public void InviteToChatRoom(ChatRoomInfo chatRoom, string screenName, string message)
		{
			sessICQ.InviteToChatRoom(chatRoom, screenName, message);
		}
		public void LeaveChatRoom(ChatRoomInfo roomInfo)
		{
			sessICQ.LeaveChatRoom(roomInfo);
		}
		public void SendMessageChatRoom(ChatRoomInfo room, string message, System.Text.Encoding encoding, string language)
		{
			sessICQ.SendMessageToChatroom(room, message, encoding, language);
		}
		public void SendChatInvitation(string destination, string message, ChatRoomInfo roomInfo)
		{
			sessICQ.SendChatInvitation(destination, message, roomInfo);
		}

		delegate void mailAlertDelegate(string str);
		/// <summary>
		/// Shows the email alert only when email alerts are enabled in the configuration.
		/// </summary>
		private void mailAlert(string str)
		{
			if (Program.configInfo.AlertReceiveEmail.AlertMess)
			{
				FrmEmailAlert frmAlert = new FrmEmailAlert(Service.ICQ, accountICQ, str);
				frmAlert.Show();
			}
		}

       

		#region Properties

		/// <summary>
		/// Setting Status changes only the local field; setICQStatus also updates the server.
		/// </summary>
		public ICQAccountStatus Status
		{
			set
			{
				status = value;
			}
			get
			{
				return status;
			}
		}
        /// <summary>
        /// Lets callers set the edit kind before an operation, for example Remove before
        /// RemoveBuddyCancelAuthor, so sessICQ_SSIEditComplete takes the matching branch.
        /// </summary>
        public ICQSSIEdit TypeEdit
        {
            set
            {
                _edit = value;
            }
            get
            {
                return _edit;
            }
        }
		/// <summary>
		/// Returns null until login completes.
		/// </summary>
		public string ICQAccount
		{
			get
			{
				return _screenname;
			}
		}
		/// <summary>
		/// Read by sessICQ_SSIEditComplete to know which contact a removal concerns.
		/// </summary>
		public string FromAccountAutho
		{
			get
			{
				return _fromAcc;
			}
		}

		#endregion

		/// <summary>
		/// Sends the modified buddy through a new SSIManager over this session, then sets _edit to
		/// Modify so the confirmation renames the selected tree node.
		/// </summary>
		public void RenameContactICQ(SSIBuddy buddy)
		{
			SSIManager ssiMana = new SSIManager(sessICQ);
			ssiMana.ModifyBuddy(buddy);
			this._edit = ICQSSIEdit.Modify;
		}
		 

		/// <summary>
		/// Any exception from uploading the icon is swallowed, so a bad path leaves the avatar
		/// unchanged without notice.
		/// </summary>
		public void SetAvatar(string fileName)
		{
			try
			{
				sessICQ.SetBuddyIcon(fileName);
			}
			catch (Exception) { } 
		}

		private void RequestContact()
		{
		}
	}
}
