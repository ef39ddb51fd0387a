/*
 * Saves the preference form's edits into Program.configInfo, asks for confirmation on close or
 * cancel, fills every caption from the language table, and adds avatar images. btNetSave.Enabled
 * serves as the form's unsaved-changes flag. Saving clears it, adding an avatar sets it, and the
 * Cancel and Close handlers read it to decide whether to prompt. The avatar index currentImage
 * points into both ilAccountIcon and pathImage, so btAddAvatar appends to both and the save reads
 * pathImage[currentImage]. Saving rebuilds each configuration section from the controls and then
 * calls Program.saveConfig once at the end.
 */
namespace GARVAVIK
{
	using System;
	using System.ComponentModel;
	using System.Drawing;
	using System.Windows.Forms;
	using System.IO;
	using System.Text.RegularExpressions;
	using Microsoft.Win32;

	public partial class FrmSettingPreference : System.Windows.Forms.Form
	{
		#region ------- Button Save Setting Preference --------

		/// <summary>
		/// Sections of Program.configInfo are replaced one after another before saveConfig runs, so
		/// an exception partway through leaves the earlier sections already changed in memory but
		/// not written out. The exception is then shown in a message box, and btNetSave stays
		/// enabled.
		/// </summary>
		private void btNetSave_Click(object sender, System.EventArgs e) 
		{
			//kiem tra tat ca cac textbox, comobox nhap dung hay khong
			bool isCheck = this.Check();
			// When Check() fails, nothing is saved and no extra message is shown here; btNetSave
			// stays enabled, so the form still counts as having unsaved changes.
			if (isCheck)
			{
				try
				{
					// A non-empty tooltip on a port box marks that port as invalid. If any listed
					// box still carries one, the whole save is skipped silently, and the form
					// stays dirty.
					if(ttValidData.GetToolTip(this.maskNetPort) == "" 
						&& ttValidData.GetToolTip(this.maskPagerPort) == ""
						&& ttValidData.GetToolTip(this.maskPagerPortJapan) == ""
						&& ttValidData.GetToolTip(this.maskFilePort) == ""
						&& ttValidData.GetToolTip(this.maskFilePortJapan) == ""
						&& ttValidData.GetToolTip(this.maskPortSkype) == ""
						&& ttValidData.GetToolTip(this.maskPortGoogle) == ""
						&& ttValidData.GetToolTip(this.maskAuthPortAIM) == ""
						&& ttValidData.GetToolTip(this.maskPortProxyAIM) == ""
						&& ttValidData.GetToolTip(this.maskPortMSN) == ""
						&& ttValidData.GetToolTip(this.maskPortProxyMSN) == ""
						&& ttValidData.GetToolTip(this.maskPortProxyICQ) == ""
						&& ttValidData.GetToolTip(this.maskAuthPortICQ) == ""
						)
					{
						// currentImage of -1 means no avatar is selected. Forcing the "do not use
						// icon" radio here, before PageAccount is built, keeps the saved choice
						// consistent with having no image.
						if (this.currentImage == -1)
						{
							rdDoNotAccIcon.Checked = true;
						}
						// The alert checkboxes are shared by all four events, so only the entry
						// for the currently selected event is rebuilt; the other three keep their
						// stored values. The index order matches the items ApplyLanguage adds:
						// online, offline, message, email. With SelectedIndex -1, no entry is
						// touched.
						if(lsAlertMeWhen.SelectedIndex == 0)
						{
							Program.configInfo.AlertContactOnline = new AlertContactOnline(chkShowMessageAlert.Checked, chkPlayingAlert.Checked, txtURLSoundAlert.Text);
						}
						else if(lsAlertMeWhen.SelectedIndex == 1)
						{
							Program.configInfo.AlertContactOffline = new AlertContactOffline(chkShowMessageAlert.Checked, chkPlayingAlert.Checked, txtURLSoundAlert.Text);
						}
						else if(lsAlertMeWhen.SelectedIndex == 2)
						{
							// The message alert takes the flashing and bottom-message checkboxes,
							// and the email alert below takes the tray-icon checkbox, so each
							// event reads a different subset of the shared controls.
							Program.configInfo.AlertReceiveMessange = new AlertReceiveMessange(chkFlashingAlert.Checked, chkPlayingAlert.Checked, chkShowMessageAlertBottom.Checked, txtURLSoundAlert.Text);
						}
						else if(lsAlertMeWhen.SelectedIndex == 3)
						{
							Program.configInfo.AlertReceiveEmail = new AlertReceiveEmail(chkShowMessageAlert.Checked, chkPlayingAlert.Checked, chkShowIconAlert.Checked, txtURLSoundAlert.Text);
						}
						//Delete Image name
						if(this.imageNameDelete.Count > 0)
						{
							// Names queued for deletion are removed from disk only if ImageName no
							// longer lists them, so an image that was queued and then added again
							// keeps its file. Any delete failure is swallowed by the empty catch
							// and leaves the file in place.
							foreach(string imageName in this.imageNameDelete)
							{
								if(!Program.configInfo.ImageName.Contains(imageName))
								{
									try
									{
										System.IO.File.Delete(pathImageAvatar + "\\Avatar\\" + imageName);
									}
									catch{}
								}
							}
						}


					
						//--- Save - Network Connection
						Program.configInfo.NetworkInfo	= new NetworkInfo(chkAutodetect.Checked, 
																		txtPublicIP.Text, 
																		chkManual.Checked, 
																		Convert.ToInt16(domStartPort.Value), 
																		Convert.ToInt16(domEndPort.Value), 
																		cbNetProxyTpe.Text, 
																		txtNetHost.Text, 
																		maskNetPort.Text, 
																		txtNetUser.Text, 
																		this.txtNetPass.Text, 
																		this.cbNetworkAuthen.Checked);
						
						//--- Save - Account - Graphic
						Program.configInfo.PageAccount = new PageAccount(currentImage, txtNickName.Text, rdDefaulAccIcon.Checked, rdOtherAccIcon.Checked, rdDoNotAccIcon.Checked);
						
						//--- Save - Y!M Setting
						Program.configInfo.PageYahoo = new PageYahoo(txtHostProxyYahoo.Text, maskPortProxyYahoo.Text, txtUserProxyYahoo.Text, txtPasswordProxyYahoo.Text, txtPagerHost.Text, maskPagerPort.Text, txtFileHost.Text, maskFilePort.Text, txtChatRoom.Text, cbYahooProxy.Text, this.chkVoidChat.Checked, this.chkVideoChat.Checked, this.chkFileTransfer.Checked, this.cbYahooAuthentication.Checked);
						
						//--- Save - YJ Setting
						Program.configInfo.PageYahooJapan = new PageYahooJapan(this.txtHostProxyYahooJapan.Text, this.maskPortProxyYahooJapan.Text, this.txtUserProxyYahooJapan.Text, this.txtPasswordProxyYahooJapan.Text, this.txtPagerHostJapan.Text, this.maskPagerPortJapan.Text, this.txtFileHostJapan.Text, this.maskFilePortJapan.Text, this.txtChatRoomJapan.Text, this.cbYahooProxyJapan.Text, this.chkVoidChatJapan.Checked, this.chkVideoChatJapan.Checked, this.chkFileTransferJapan.Checked, this.cbYahooJapanAuthentication.Checked);
						//--- Save - Page Alert Setting
						Program.configInfo.PageAlert = new PageAlert(chkEnableAlert.Checked, lsAlertMeWhen.SelectedIndex);
						
						//--- Save - Skype Setting
						Program.configInfo.PageSkype = new PageSkype(cbProxySkype.Text, txtHostSkype.Text, maskPortSkype.Text, this.chkAuthenSkype.Checked, txtUserSkype.Text, this.txtPassSkype.Text, this.chkVoidChatSkype.Checked, this.chkVideoChatSkype.Checked);
						
						//--- Save - File Setting
						Program.configInfo.PageFile = new PageFile(txtThisFolder.Text, txtVirusScaner.Text, cbUserOnContactFile.Text, cbUserNotOnContactFile.Text, chkCreateFolderOnChat.Checked, chkCreateFolderMyChat.Checked, chkCreateFolderOnSender.Checked, chkMinFileTransfer.Checked, chkCloseFileTransfer.Checked);
							
						//--- Save - Google Setting
						Program.configInfo.PageGoggle = new PageGoggle(rdDetectProxyGoogle.Checked, rdUsingProxyGoogle.Checked, chkProxyAuthenGoogle.Checked, chkVoidChatGoogle.Checked, this.txtHostGoogle.Text, this.maskPortGoogle.Text, this.txtUserGoogle.Text, this.txtPassGoogle.Text, this.cbProxyTypeGtalk.Text);
						
						//--- Save - Typing notify
						Program.configInfo.TypingNotify = new TypingNotify(tvTyping.Nodes[0].Checked, chkShowTypingMessage.Checked, chkUpdateInactiveTyping.Checked, chkShowTypingNoMessage.Checked, rdFlashTrayTyping.Checked, rdShowBalloonTyping.Checked);
						
						//--- Save - Log message
						Program.configInfo.PageArchive = new PageArchive(cbLogFormat.Text, chkLogMessage.Checked, chkLogChat.Checked, chkEnable.Checked, chkLog_login.Checked, chkLogIdle.Checked, chkLogAway.Checked);
						
						//--- Save - AIM Setting
						Program.configInfo.PageAIM = new PageAIM(this.txtHostProxyAIM.Text, this.maskPortProxyAIM.Text, this.txtUserProxyAIM.Text, this.txtPasswordProxyAIM.Text, this.txtAuthHostAIM.Text, this.maskAuthPortAIM.Text, this.txtEncodingAIM.Text, this.cbProxyAIM.Text, this.chkVoidChatAIM.Checked, this.chkVideoAIM.Checked, this.chkFileAIM.Checked, this.cbAIMAuthentication.Checked);
						
						//--- Save - ICQ Setting
						Program.configInfo.PageICQ = new PageICQ(txtExternalIP.Text, 
																chkUseProxyICQ.Checked, 
																chkAuthenticationICQ.Checked, 
																chkExternalIP.Checked, 
																this.txtHostProxyICQ.Text, 
																this.maskPortProxyICQ.Text, 
																this.txtUserProxyICQ.Text, 
																this.txtPasswordProxyICQ.Text, 
																this.txtAuthHostICQ.Text, 
																this.maskAuthPortICQ.Text, 
																this.txtEncodingICQ.Text, 
																this.cbProxyICQ.Text, 
																this.chkVoidChatICQ.Checked, 
																this.chkVideoChatICQ.Checked, 
																this.chkFileICQ.Checked);
						//--- Save - MSN Setting
						Program.configInfo.PageMSN = new PageMSN(this.txtHostProxyMSN.Text, 
																	this.maskPortProxyMSN.Text, 
																	this.txtUserProxyMSN.Text, 
																	this.txtPasswordProxyMSN.Text, 
																	this.chkConversation.Checked, 
																	this.chkTimeOut.Checked, 
																	this.txtLogServerMSN.Text, 
																	this.maskPortMSN.Text, 
																	this.chkUseHTTPMSN.Checked, 
																	this.cbProxyTypeMSN.Text, 
																	this.chkVoidChatMSN.Checked, 
																	this.chkVieoMSN.Checked, 
																	this.chkFileMSN.Checked, 
																	this.cbMSNAuthentication.Checked);
						
						//--- Save - POP3 Setting
						Program.configInfo.PagePOP3 = new PagePOP3(fullName, txtPOP3Server.Text, 
																		maskPOP3Port.Text, 
																		txtUserNamePOP3.Text, 
																		txtPasswordPOP3.Text, 
																		txtEmailProgram.Text);

						//--- Save - Current Image
						if(currentImage != -1)
						{
							// pathImage is indexed by the same position as the image list. For
							// example, if three icons were loaded and one was added, currentImage
							// is 3 and pathImage[3] holds the copied file's path, as long as both
							// lists grew together.
							Program.configInfo.PathAvatar = pathImage[this.currentImage].ToString();							
						}
						else
						{
							// An empty PathAvatar is how the saved config records that no avatar
							// is in use.
							Program.configInfo.PathAvatar = "";
					}

						//--- Save configInfo
						Program.saveConfig();
						// Disabling the button marks the form as saved. btNetClose checks this
						// right after calling this handler to learn whether the save went through.
						this.btNetSave.Enabled = false;
					}
				}
				catch(Exception err)
				{
					// The message includes currentImage because an out-of-range avatar index is
					// one of the ways this block can throw.
					OMMessageBox mBox = new OMMessageBox();
					// The label is concatenated straight onto the exception text with no
					// separator.
					mBox.Show(err.Message + "current Image:" + currentImage + "");
				}
			}
		}
		/// <summary>
		/// Closes without saving. When there are unsaved edits, it first asks for confirmation; any
		/// answer other than Yes leaves the form open with the edits intact.
		/// </summary>
		private void btNetCancel_Click(object sender, System.EventArgs e) 
		{
			// The enabled Save button is the dirty flag, so a form with nothing changed closes
			// without a prompt.
			if(this.btNetSave.Enabled)
			{
				OMMessageBox mBox = new OMMessageBox();
				if(mBox.Show(Program.Language["AreYouSureToCancel"], "ALVELIO Messenger", MessageBoxButtons.YesNo) == DialogResult.Yes)
				{
					Close();
				}
			}
			else
			{
				Close();
			}

		}

		/// <summary>
		/// Offers three outcomes when edits are pending: Yes saves and then closes only on success,
		/// No closes and discards the edits, and anything else keeps the form open.
		/// </summary>
		private void btNetClose_Click(object sender, System.EventArgs e) 
		{

			if(this.btNetSave.Enabled)
			{
				// The initial None is overwritten by the dialog's result. Any result other than
				// Yes or No, such as Cancel, falls through both branches and leaves the form open.
				DialogResult dlResult = DialogResult.None;
				OMMessageBox mBox = new OMMessageBox();
				dlResult = mBox.Show(Program.Language["DoYouWantSaveTheChanges"], "ALVELIO Messenger", MessageBoxButtons.YesNoCancel);
				if(dlResult == DialogResult.Yes)
				{
					// The form closes only when the save went through, which disables btNetSave.
					// If the save did nothing, for example when a port tooltip is still set or
					// Check() failed, the form stays open with the edits kept.
					btNetSave_Click(sender, e);
					if(!this.btNetSave.Enabled)
					{
						Close();
					}
				}
				else if(dlResult == DialogResult.No)
				{
					// Choosing No discards the edits: they were never copied into
					// Program.configInfo, so closing loses them.
					Close();
				}
			}
			else
			{
				Close();
			}
		}
		#endregion

		/// <summary>
		/// Looks up every caption by key in Program.Language and assigns it. It must run after the
		/// controls and tree nodes exist. The settings tree needs at least ten children under its
		/// first node, and child 3's text is left as it is. The method also stores translated
		/// message strings in fields for other members to use.
		/// </summary>
		public void ApplyLanguage()
		{
			this.Text = Program.Language["Preference"];
			btAddAvatar.Text = Program.Language["Add"];
			btRemoveAvatar.Text = Program.Language["Remove"];
			btAddUsername.Text = Program.Language["Add"];
			btRemoveUsername.Text = Program.Language["Remove"];
			btNetSave.Text = Program.Language["Save"];
			btNetClose.Text = Program.Language["Close"];
			btNetCancel.Text = Program.Language["Cancel"];
			grConnection.Text = Program.Language["NetworkConnection"];
			grArchive.Text = Program.Language["Archive"];
			grPlugins.Text = Program.Language["Plugins"];
			grTyping.Text = Program.Language["TypingNotify"];
			grAlert.Text = Program.Language["AlertSounds"];
			// Only an exact translation of "Alert Sounds" gets the ampersand form; any other
			// translation is left unchanged. The same check is repeated for the tree node below.
			if(grAlert.Text == "Alert Sounds")
			{
				grAlert.Text = "Alert & Sounds";
			}
			grAudio.Text = Program.Language["Audio"];
			grVideo.Text = Program.Language["Video"];
			grFile.Text = Program.Language["FileTransfer"];
			grAccountIcon.Text = Program.Language["AccountIcons"];

			//Group Option
			this.tvSettings.Nodes[0].Text = Program.Language["Preference"];
			this.tvSettings.Nodes[0].Nodes[0].Text = Program.Language["NetworkConnection"];
			this.tvSettings.Nodes[0].Nodes[1].Text = Program.Language["Archive"];
			this.tvSettings.Nodes[0].Nodes[2].Text = Program.Language["Plugins"];
			// Child index 3 is skipped, so that node keeps whatever text it already had.
			this.tvSettings.Nodes[0].Nodes[4].Text = Program.Language["TypingNotify"];
			this.tvSettings.Nodes[0].Nodes[5].Text = Program.Language["AlertSounds"];
			if(this.tvSettings.Nodes[0].Nodes[5].Text == "Alert Sounds")
			{
				this.tvSettings.Nodes[0].Nodes[5].Text = "Alert & Sounds";
			}
			this.tvSettings.Nodes[0].Nodes[6].Text = Program.Language["Audio"];
			this.tvSettings.Nodes[0].Nodes[7].Text = Program.Language["Video"];
			this.tvSettings.Nodes[0].Nodes[8].Text = Program.Language["FileTransfer"];
			this.tvSettings.Nodes[0].Nodes[9].Text = Program.Language["AccountIcons"];

			//Option Connection
			lbIPAddress.Text = Program.Language["IPAddress"];
			chkAutodetect.Text = Program.Language["AutodetectIPAddress"];
			lbPublicIP.Text = Program.Language["PublicIP"];
			lbPortNetwork.Text = Program.Language["Ports"];
			chkManual.Text = Program.Language["PortRange"];
			lbStartPort.Text = Program.Language["StartPort"];
			lbEndPort.Text = Program.Language["EndPort"];
			lbProxyNetwork.Text = Program.Language["Proxy"];
			lbProxyTypeNetwork.Text = Program.Language["ProxyType"];
			lbHostProxyNetwork.Text = Program.Language["Host"];
			lbPortProxyNetwork.Text = Program.Language["Port"];
			lbUserProxyNetwork.Text = Program.Language["User"];
			lbPassProxyNetwork.Text = Program.Language["Password"];

			//Archive option
			lbMessLog.Text = Program.Language["MessageLogs"];
			lbLogFomat.Text = Program.Language["LogFormat"];
			btNew.Text = Program.Language["Clear"];
			chkLogMessage.Text = Program.Language["LogAllInstanceMessange"];
			chkLogChat.Text = Program.Language["LogAllChat"];
			lbSystemLog.Text = Program.Language["SystemLog"];
			chkEnable.Text = Program.Language["EDSystemLog"];
			chkLog_login.Text = Program.Language["LogWhenUserLoginLogout"];
			chkLogIdle.Text = Program.Language["LogWhenBecomeIdleUnidle"];
			chkLogAway.Text = Program.Language["LogWhenUserGoAwayCom"];  

			//plugins options
			this.lvPlugins.Columns[0].Text = Program.Language["Load"];
			this.lvPlugins.Columns[1].Text = Program.Language["Name"];
			this.lvPlugins.Columns[2].Text = Program.Language["Description"];
			this.tabDescription.Text = Program.Language["Description"];
			this.tabDetails.Text = Program.Language["Details"];

			//POP3 options
			lbServerPOP3.Text = Program.Language["Pop3Server"];
			lbUserPOP3.Text = Program.Language["Username"];
			lbPortPOP3.Text = Program.Language["Port"];
			lbPasswordPOP3.Text = Program.Language["Password"];
			lbAccountList.Text = Program.Language["AccountList"];

			//Option typing
			lbTypingNotify.Text = Program.Language["SendTypingToUsers"];
			tvTyping.Nodes[0].Text = Program.Language["NewContact"];
			chkShowTypingNoMessage.Text = Program.Language["ShowTypingWhenOpen"];
			rdFlashTrayTyping.Text = Program.Language["Flash"];
			rdShowBalloonTyping.Text = Program.Language["ShowBalloon"];

			//Option - Alert sounds
			chkEnableAlert.Text = Program.Language["EnableAlertSounds"];
			grAlertWhen.Text = Program.Language["AlertMeWhen"];
			// Clearing before AddRange keeps repeated calls from stacking duplicate entries. It
			// also drops the current selection, so SelectedIndex is -1 until the user picks again,
			// and a save in that state updates no alert entry.
			lsAlertMeWhen.Items.Clear();
			// Keeping the four event names in fields lets other code reuse the same translated
			// strings that are shown in the list.
			comeOnline = Program.Language["ComeOnline"];
			goOffline = Program.Language["GoOffline"];
			retreiveIM = Program.Language["RetreiveIM"];
			retreiveEmail = Program.Language["RetreiveEmail"];
			lbAlertMe.Text = Program.Language["AlertMeBy"];
			// The order here defines the index mapping that btNetSave_Click relies on: 0 online, 1
			// offline, 2 message, 3 email.
			lsAlertMeWhen.Items.AddRange(new object[]
												   {comeOnline,
													goOffline,
													retreiveIM,
													retreiveEmail});															
				
			chkFlashingAlert.Text = Program.Language["FlashingMess"];
			chkShowMessageAlert.Text = Program.Language["ShowMessageAtBottomRight"];
			chkShowMessageAlertBottom.Text = Program.Language["ShowMessAtBottomRight"];
			chkShowIconAlert.Text = Program.Language["ShowIconSystemTray"];
			chkPlayingAlert.Text = Program.Language["PlaySound"];
			btBrowseAlert.Text = Program.Language["Browse"];

			//Option audio
			lbQuanlity.Text = Program.Language["Quality"];
			grMicroPhone.Text = Program.Language["Microphone"];
			lbVolumeMicro.Text = Program.Language["Volume"];
			lbDeviceMicro.Text = Program.Language["Device"];
			grSpeaker.Text = Program.Language["Speaker"];
			lbVolumeSpeaker.Text = Program.Language["Volume"];
			lbDeviceSpeaker.Text = Program.Language["Device"];
			grRingstone.Text = Program.Language["Ringstone"];
			chkPlayRingstone.Text = Program.Language["PlayRingtone"];
			lbFileRengstone.Text = Program.Language["FileSound"];
			btBrowseRingstone.Text = Program.Language["Browse"];
			// Assigning the same caption several times has the same result as assigning it once.
			btBrowseRingstone.Text = Program.Language["Browse"];
			btBrowseRingstone.Text = Program.Language["Browse"];
			btBrowseRingstone.Text = Program.Language["Browse"];

			//Option video
			lbQualityVideo.Text = Program.Language["Quality"];
			lbWebCamVideo.Text = Program.Language["SelectWebCam"];
			grAutoVideo.Text = Program.Language["AutomaticallyReceiveVideo"];
			rdNoOneAuto.Text = Program.Language["NoOne"];
			rdPeopleAuto.Text = Program.Language["PeopleInContactList"];
			grShowVideo.Text = Program.Language["ShowHaveVideo"];
			rdNoOneShow.Text = Program.Language["NoOne"];
			rdPeopleShow.Text = Program.Language["PeopleInContactList"];

			//Option file
			lbThisFolder.Text = Program.Language["ThisFolder"];
			grSaveFile.Text = Program.Language["SaveFileTo"];
			btBrowseThisFile.Text = Program.Language["Browser"];
			chkCreateFolderOnChat.Text = Program.Language["CreateFolderBasedOnChatNetwork"];
			chkCreateFolderMyChat.Text = Program.Language["CreateFolderBasedOnLoginName"];
			chkCreateFolderOnSender.Text = Program.Language["CreateFolderBasedOnSenderName"];
			grVirusScanFile.Text = Program.Language["UseVirusScaner"];
			chkVirusScanFile.Text = Program.Language["VirusScaner"];
			btBrowseVisrusFile.Text = Program.Language["Browse"];
			grAcceptingFile.Text = Program.Language["Accepting"];
			lbUserContactList.Text = Program.Language["UsersOnContactList"];
			lbUserNotContactList.Text = Program.Language["UsersNotOnContactList"];
			grOtherOptionFile.Text = Program.Language["OtherOption"];
			chkMinFileTransfer.Text = Program.Language["MinimizeTranferWindow"];
			chkCloseFileTransfer.Text = Program.Language["CloseTranferWindow"];
			

			//Option Account Icon
			lbNickNameAccount.Text = Program.Language["WhatNickName"];
			lbGraphichAccount.Text = Program.Language["WhichGraphic"];
			rdDefaulAccIcon.Text = Program.Language["DefaultIcon"];
			rdOtherAccIcon.Text = Program.Language["OtherIcon"];
			rdDoNotAccIcon.Text = Program.Language["DoNotUseIcon"];
			lbNickNameAccount.Text = Program.Language["WhatNickName"];
			lbNickNameAccount.Text = Program.Language["WhatNickName"];

			//Option Yahoo
			lbYahooOptions.Text = Program.Language["YahooOptions"];
			lbChatRoomYahoo.Text = Program.Language["ChatRoomLocation"];
			lbProxyOptions.Text = Program.Language["ProxyOptions"];
			lbAvailablityOption.Text = Program.Language["AvailabilityOption"];
			lbProxyTypeYahoo.Text = Program.Language["ProxyType"];
			chkVoidChat.Text = Program.Language["VoiceChat"];
			chkVideoChat.Text = Program.Language["VideoChat"];
			chkFileTransfer.Text = Program.Language["FileTransfer"];
			lbHostProxyYahoo.Text = Program.Language["Host"];
			lbPortProxyYahoo.Text = Program.Language["Port"];
			lbUserProxyYahoo.Text = Program.Language["User"];
			lbPasswordProxyYahoo.Text = Program.Language["Password"];

			//Option Yahoo Japan
			lbYahooJapanOptions.Text = Program.Language["YahooOptions"];
			lbChatRoomYahooJapan.Text = Program.Language["ChatRoomLocation"];
			lbProxyOptionsYahooJapan.Text = Program.Language["ProxyOptions"];
			lbProxyTypeYahooJapan.Text = Program.Language["ProxyType"];
			lbAvaiabilityOption.Text = Program.Language["AvailabilityOption"];
			chkVoidChatJapan.Text = Program.Language["VoiceChat"];
			chkVideoChatJapan.Text = Program.Language["VideoChat"];
			chkFileTransferJapan.Text = Program.Language["FileTransfer"];
			lbHostProxyYahooJapan.Text = Program.Language["Host"];
			lbPortProxyYahooJapan.Text = Program.Language["Port"];
			lbUserProxyYahooJapan.Text = Program.Language["User"];
			lbPasswordProxyYahooJapan.Text = Program.Language["Password"];

			//Option Skype
			lbProxySkype.Text = Program.Language["ProxyType"];
			lbHostSkype.Text = Program.Language["Host"];
			lbPortSkype.Text = Program.Language["Port"];
			chkAuthenSkype.Text = Program.Language["EnableProxyAuthentication"];
			lbUserSkype.Text = Program.Language["User"];
			lbPassSkype.Text = Program.Language["Password"];
			lbAvaSkype.Text = Program.Language["AvailabilityOption"];
			chkVoidChatSkype.Text = Program.Language["VoiceChat"];
			chkVideoChatSkype.Text = Program.Language["VideoChat"];

			//Option Google
			rdDetectProxyGoogle.Text = Program.Language["DetectProxy"];
			rdUsingProxyGoogle.Text = Program.Language["UsingProxy"];
			lbHostGoogle.Text = Program.Language["Host"];
			lbPortGoogle.Text = Program.Language["Port"];
			lblProxyTypeGtalk.Text = Program.Language["ProxyType"];
			chkProxyAuthenGoogle.Text = Program.Language["ProxyRequiresAuthentication"];
			lbUserGoogle.Text = Program.Language["User"];
			lbPassGoogle.Text = Program.Language["Password"];
			lbAvaOptionGoogle.Text = Program.Language["AvailabilityOption"];
			chkVoidChatGoogle.Text = Program.Language["VoiceChat"];

			//Option AIM
			lbAIMOptions.Text = Program.Language["AIMOptions"];
			lbAuthHostAIM.Text = Program.Language["AuthHost"];
			lbAuthPortAIM.Text = Program.Language["AuthPort"];
			lbENcodingAIM.Text = Program.Language["Encoding"];
			lbAuthHostAIM.Text = Program.Language["AuthHost"];
			lbAuthHostAIM.Text = Program.Language["AuthHost"];
			lbProxyOptionAIM.Text = Program.Language["ProxyOptions"];
			lbAvaOptionAIM.Text = Program.Language["AvailabilityOption"];
			lbProxyAIM.Text = Program.Language["ProxyType"];
			chkVoidChatAIM.Text = Program.Language["VoiceChat"];
			chkVideoAIM.Text = Program.Language["VideoChat"];
			chkFileAIM.Text = Program.Language["FileTransfer"];
			lbHostProxyAIM.Text = Program.Language["Host"];
			lbPortProxyAIM.Text = Program.Language["Port"];
			lbUserProxyAIM.Text = Program.Language["User"];
			lbPasswordProxyAIM.Text = Program.Language["Password"];

			//Option ICQ
			lbICQOptions.Text = Program.Language["ICQOptions"];
			lbAuthHostICQ.Text = Program.Language["AuthHost"];
			lbAuthPortICQ.Text = Program.Language["AuthPort"];
			lbEncodingICQ.Text = Program.Language["Encoding"];
			lbAuthHostICQ.Text = Program.Language["AuthHost"];
			lbAuthHostICQ.Text = Program.Language["AuthHost"];
			lbProxyOptionICQ.Text = Program.Language["ProxyOptions"];
			lbAvaOptionICQ.Text = Program.Language["AvailabilityOption"];
			lbProxyICQ.Text = Program.Language["ProxyType"];
			chkVoidChatICQ.Text = Program.Language["VoiceChat"];
			chkVideoChatICQ.Text = Program.Language["VideoChat"];
			chkFileICQ.Text = Program.Language["FileTransfer"];
			lbHostProxyICQ.Text = Program.Language["Host"];
			lbPortProxyICQ.Text = Program.Language["Port"];
			lbUserProxyICQ.Text = Program.Language["User"];
			lbPasswosrdProxyICQ.Text = Program.Language["Password"];
			chkAuthenticationICQ.Text = Program.Language["Authentication"];

			//Option Authentication
			this.cbAIMAuthentication.Text = Program.Language["Authentication"];
			this.cbMSNAuthentication.Text = Program.Language["Authentication"];
			chkUseProxyICQ.Text = Program.Language["UseProxyToResolveHostNames"];
			chkExternalIP.Text = Program.Language["ExternalProxyIP"];
			lbPasswordProxyAIM.Text = Program.Language["Password"];

			//Option MSN
			lbConversation.Text = Program.Language["Conversation"];
			chkConversation.Text = Program.Language["DisplayClosedNotices"];
			chkTimeOut.Text = Program.Language["DisplayTimeoutNotices"];
			lbMSNOption.Text = Program.Language["MSNOptions"];
			lbLogServer.Text = Program.Language["LoginServer"];
			lbPortMSN.Text = Program.Language["Port"];
			chkUseHTTPMSN.Text = Program.Language["UseHTTPMethods"];
			lbProxyOptionsMSN.Text = Program.Language["ProxyOptions"];
			lbAvOptionMSN.Text = Program.Language["AvailabilityOption"];
			lbProxyTypeMSN.Text = Program.Language["ProxyType"];
			chkVoidChatMSN.Text = Program.Language["VoiceChat"];
			chkVieoMSN.Text = Program.Language["VideoChat"];
			chkFileMSN.Text = Program.Language["FileTransfer"];
			lbHostProxyMSN.Text = Program.Language["Host"];
			lbPortProxyMSN.Text = Program.Language["Port"];
			lbUserProxyMSN.Text = Program.Language["User"];
			lbPasswordProxyMSN.Text = Program.Language["Password"];

			// These fields hold translated validation and account messages rather than control
			// captions, so other members show text in the current language.
			fileDefault = Program.Language["FileDefauld"];
			ttInvalidType = Program.Language["WeAreSorry"];
			invalid = Program.Language["Invalid"]; 
			emailInvalid = Program.Language["EmailInvalid"];
			invalidData = Program.Language["InvalidData"];
			invalidValue = Program.Language["InvalidValue"];
			userInvalid = Program.Language["UserInvalid"];
			serverInvalid = Program.Language["ServerInvalid"];
			passInvalid = Program.Language["PasswordInvalid"];
			accountExisted = Program.Language["AccountExisted"];
            addAccount = Program.Language["AddAccount"];
			btReplace.Text = Program.Language["Replace"];

			lbPagerHostYahoo.Text = Program.Language["PagerHost"];
			lbPagerPortYahoo.Text = Program.Language["PagerPost"];
			lbPageHostYahooJapan.Text = Program.Language["PagerHost"];
			lbPagePortYahooJapan.Text = Program.Language["PagerPost"];
			lbFileHostYahoo.Text = Program.Language["FileTransferHost"];
			lbFileHostYahooJapan.Text = Program.Language["FileTransferHost"];
			lbFilePortYahoo.Text = Program.Language["FileTransferPost"];
			lbFilePortYahooJapan.Text = Program.Language["FileTransferPost"];
			lblShowTyping.Text = Program.Language["ShowTypingWhenTyping"];
			lblUpdateInactiveMessage.Text = Program.Language["UpdateInactiveMessage"];
			this.cbNetworkAuthen.Text = Program.Language["Authentication"];
			this.cbYahooAuthentication.Text = Program.Language["Authentication"];
			this.cbYahooJapanAuthentication.Text = Program.Language["Authentication"];

		}

		/// <summary>
		/// Marks the form dirty before the dialog opens, so Save stays enabled even if the user
		/// cancels the file picker.
		/// </summary>
		private void btAddAvatar_Click(object sender, System.EventArgs e)
		{
			this.btNetSave.Enabled = true;
			// With RestoreDirectory false, the process's current directory can be left at the
			// folder the user browsed to.
			ofdSettingPreference.RestoreDirectory = false;
			ofdSettingPreference.Filter = "Bitmap Files (*.bmp)|*.bmp|JPEG Files(*.jpg;*jpeg;*.jpe;*.jfif)|*.jpg;*jpeg;*.jpe;*.jfif|GIF Files (*.gif)|*.gif|PNG Files(*.png)|*.png|ICO Files (*.ico)|*.ico| All Picture Files|*.bmp;*.jpg;*jpeg;*.jpe;*.jfif;*.gif;*.png;*.ico; ";
           // FilterIndex is 1-based, so 6 selects the last filter entry, "All Picture Files", as
           // the default.
           ofdSettingPreference.FilterIndex = 6;
		try 
		{
			if (ofdSettingPreference.ShowDialog() == DialogResult.OK) 
			{
				try
				{
					// fileNameTemp keeps the leading separator, e.g. "C:\Pics\me.png" gives
					// "\me.png", so paths below are built as pathImageAvatar + "\\Avatar" +
					// fileNameTemp with no separator of their own. The same string is what gets
					// stored in ImageName.
					string fileNameTemp = ofdSettingPreference.FileName.Substring(ofdSettingPreference.FileName.LastIndexOf(Path.DirectorySeparatorChar));
					// Support for copy file to current folder
					if(Program.configInfo.ImageName == null)
					{
						// Creates the ImageName list on first use so that the Count, Contains and
						// Add calls below have a list to work on.
						Program.configInfo.ImageName = new GARVAVIK.ImageName();
					}
					// When the chosen name is not yet registered, a file with that name already in
					// the Avatar folder is left over from elsewhere. It is made writable and
					// deleted so the copy can replace it. IOException is ignored, while other
					// exceptions, such as access denied, reach the outer catch and abort the add.
					if(Program.configInfo.ImageName.Count > 0) // Whether is existed
					{
						try
						{
							if(!Program.configInfo.ImageName.Contains(fileNameTemp))
							{
								// File existed then delete
								if(File.Exists(this.pathImageAvatar + "\\Avatar" + fileNameTemp))
								{
									// Move READONLY mode to NORMAL
									File.SetAttributes(this.pathImageAvatar + "\\Avatar" + fileNameTemp, FileAttributes.Normal);
									File.Delete(this.pathImageAvatar + "\\Avatar" + fileNameTemp);
								}
							}
						}
						catch(System.IO.IOException){}
					}
					try
					{
						// Overwrite is true, so a registered name is simply replaced with the new
						// file's contents. IOException is ignored, and the steps below still run.
						File.Copy(ofdSettingPreference.FileName, this.pathImageAvatar + "\\Avatar" + fileNameTemp, true);
					}
					catch(System.IO.IOException){}
					// Recording the name here is what the save's deletion step checks, keeping
					// this file from being removed from disk.
					Program.configInfo.ImageName.Add(fileNameTemp);
					// Image.FromFile keeps the file open while the image is alive, so later
					// attempts in this session to delete or overwrite that avatar file can fail.
					// GDI+ opens the file itself, so it and pathImage get this system's separator.
					ilAccountIcon.Images.Add(this.pathImageAvatar + "\\Avatar" + fileNameTemp, Image.FromFile((this.pathImageAvatar + "\\Avatar" + fileNameTemp).Replace('\\', Path.DirectorySeparatorChar)));
					// The new image is appended last. For example, with four icons already in the
					// list, Count becomes 5 and currentImage becomes 4, which then selects it for
					// display and for the save.
					currentImage = ilAccountIcon.Images.Count - 1;
					
					System.Windows.Forms.ListViewItem lvIndex;
					lvIndex = new ListViewItem();
					// The list item shows only the icon: its ImageIndex points at the new image
					// and its text is empty.
					lvIndex.ImageIndex = currentImage;
					lvIndex.Text = "";
					lvAccountIcon.Items.Add( lvIndex);

					// The preview box shows the newly added image as the current avatar.
					pbAccountIcon.Image = this.ilAccountIcon.Images[currentImage];
					// Appending last keeps pathImage aligned with the image list, so
					// pathImage[currentImage] in btNetSave_Click resolves to this file.
					this.pathImage.Add((this.pathImageAvatar + "\\Avatar" + fileNameTemp).Replace('\\', Path.DirectorySeparatorChar));
				}
				catch(Exception err)
				{
					// Failures while copying or loading the image are logged through
					// Program.SaveExceptionError with the method and form names, and the user sees
					// no message.
					Program.SaveExceptionError("btAddAvatar", "FrmSettingPreference", err.Message);
				}
			}
		}
		catch(Exception err)
		{
			// The outer handler covers failures from showing the file dialog itself, and logs them
			// the same way.
			Program.SaveExceptionError("btAddAvatar", "FrmSettingPreference", err.Message);
		}
		}

	}
}
