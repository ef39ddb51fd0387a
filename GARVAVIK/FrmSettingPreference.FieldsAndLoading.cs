/*
 * Backs the preference dialog: change handlers on its pages enable btNetSave or btAddUsername,
 * validation handlers show a tooltip and hold focus on bad port input, checkPOP3 checks the POP3
 * entry fields, and the load routines copy stored settings into the controls. InitializeConfig
 * fills every section of Program.configInfo that is still null with defaults taken from the
 * controls' current values, then saves once if it created anything. loadSettingPreference reads
 * each section and passes it to a page loader. Each loader treats a null section as "keep what the
 * controls show now" and logs exceptions through Program.SaveExceptionError instead of rethrowing.
 */
#region using space
using System;
using System.Drawing;
using System.ComponentModel;
using System.Windows.Forms;

using System.Net.Sockets;

using System.IO;
using System.Xml.Schema;

using System.Text.RegularExpressions;
#endregion

namespace GARVAVIK
{
	/// <summary>
	/// Display a perference' form of user
	/// </summary>
	public partial class FrmSettingPreference : System.Windows.Forms.Form
	{
		//*****************************************************************************
		//*****************************************************************************
		///<summary> 
		///CodeLog:200612.18.GARVAVIK.0000
		///Subject: Event CheckedChanged
		///References: 
		///Description: Event chkAuthenticationICQ_CheckedChanged.
		///</summary> 
		//*****************************************************************************
		private void chkAuthenticationICQ_CheckedChanged(object sender, System.EventArgs e)
		{
			// Any toggle counts as an unsaved change, so the save button is enabled before the
			// branch, whichever way the box was switched.
			btNetSave.Enabled = true;
			// The proxy user and password fields and their labels follow this box; unchecking it
			// only disables them and leaves any typed text in place.
			if (chkAuthenticationICQ.Checked == true)
			{
				txtUserProxyICQ.Enabled = true;
				txtPasswordProxyICQ.Enabled = true;
				lbUserProxyICQ.Enabled = true;
				lbPasswosrdProxyICQ.Enabled = true;
			}
			else
			{
				txtUserProxyICQ.Enabled = false;
				lbUserProxyICQ.Enabled = false;
				lbPasswosrdProxyICQ.Enabled = false;
				txtPasswordProxyICQ.Enabled = false;
			}
		}


		//*****************************************************************************
		//*****************************************************************************
		///<summary> 
		///CodeLog:200612.18.GARVAVIK.0000
		///Subject: Event TextChanged
		///References: 
		///Description: Event txtExternalIP_TextChanged.
		///</summary> 
		//*****************************************************************************
		private void txtExternalIP_TextChanged(object sender, System.EventArgs e)
		{
			// Editing the ICQ external address marks the network settings as changed.
			btNetSave.Enabled = true;
		}


		//*****************************************************************************
		//*****************************************************************************
		///<summary> 
		///CodeLog:200612.18.GARVAVIK.0000
		///Subject: Event CheckedChanged
		///References: 
		///Description: Event chkExternalIP_CheckedChanged.
		///</summary> 
		//*****************************************************************************
		private void chkExternalIP_CheckedChanged(object sender, System.EventArgs e)
		{
			// As with the other network-side handlers, the change itself enables saving before
			// txtExternalIP follows the box's state.
			btNetSave.Enabled = true;
			// txtExternalIP is editable only while this box is checked; its text is kept when the
			// box is cleared.
			if (chkExternalIP.Checked == true)
			{
				txtExternalIP.Enabled = true;
			}
			else
			{
				txtExternalIP.Enabled = false;
			}
		}


		/// <summary>
		/// These ICQ option handlers and the two text box handlers below do nothing except enable
		/// btNetSave, so any edit on those controls makes saving possible again.
		/// </summary>
		private void chkUseProxyICQ_CheckedChanged(object sender, System.EventArgs e)
		{
			btNetSave.Enabled = true;
		}

		private void chkVoidChatICQ_CheckedChanged(object sender, System.EventArgs e)
		{
			btNetSave.Enabled = true;
		}

		private void chkVideoChatICQ_CheckedChanged(object sender, System.EventArgs e)
		{
			btNetSave.Enabled = true;
		}

		private void chkFileICQ_CheckedChanged(object sender, System.EventArgs e)
		{
			btNetSave.Enabled = true;
		}


		private void textBox1_TextChanged(object sender, System.EventArgs e)
		{
			btNetSave.Enabled = true;
		}

		private void textBox4_TextChanged(object sender, System.EventArgs e)
		{
			btNetSave.Enabled = true;
		}

		//*****************************************************************************
		//*****************************************************************************
		///<summary> 
		///CodeLog:200612.18.GARVAVIK.0000
		///Subject: Event TextChanged
		///References: 
		///Description: Event txtPasswordPOP3_TextChanged.
		///</summary> 
		//*****************************************************************************
		private void txtPasswordPOP3_TextChanged(object sender, System.EventArgs e)
		{
			// Unlike the _1 handlers further down, this one and txtUserNamePOP3_TextChanged enable
			// btNetSave, not btAddUsername.
			btNetSave.Enabled = true;
		}


		//*****************************************************************************
		//*****************************************************************************
		///<summary> 
		///CodeLog:200612.18.GARVAVIK.0000
		///Subject: Event TextChanged
		///References: 
		///Description: Event txtUserNamePOP3_TextChanged.
		///</summary> 
		//*****************************************************************************
		private void txtUserNamePOP3_TextChanged(object sender, System.EventArgs e)
		{
			btNetSave.Enabled = true;
		}


		//*****************************************************************************
		//*****************************************************************************
		///<summary> 
		///CodeLog:200612.18.GARVAVIK.0000
		///Subject: Event TextChanged
		///References: 
		///Description: Event textBox5_TextChanged.
		///</summary> 
		//*****************************************************************************
		private void textBox5_TextChanged(object sender, System.EventArgs e)
		{
			// This handler and the POP3 handlers below enable btAddUsername rather than btNetSave,
			// so edits on the POP3 entry fields arm the add-account button.
			btAddUsername.Enabled = true;
		}

		//*****************************************************************************
		//*****************************************************************************
		///<summary> 
		///CodeLog:200612.18.GARVAVIK.0000
		///Subject: Event TextChanged
		///References: 
		///Description: Event txtPOP3Server_TextChanged.
		///</summary> 
		//*****************************************************************************
		private void txtPOP3Server_TextChanged(object sender, System.EventArgs e)
		{
			btAddUsername.Enabled = true;
		}


		//*****************************************************************************
		//*****************************************************************************
		///<summary> 
		///CodeLog:200612.18.GARVAVIK.0000
		///Subject: Event TextChanged
		///References: 
		///Description: Event maskPOP3Port_TextChanged.
		///</summary> 
		//*****************************************************************************
		private void maskPOP3Port_TextChanged(object sender, System.EventArgs e)
		{
			btAddUsername.Enabled = true;
		}


		//*****************************************************************************
		//*****************************************************************************
		///<summary> 
		///CodeLog:200612.18.GARVAVIK.0000
		///Subject: Event TextChanged
		///References: 
		///Description: Event txtUserNamePOP3_TextChanged_1.
		///</summary> 
		//*****************************************************************************
		private void txtUserNamePOP3_TextChanged_1(object sender, System.EventArgs e)
		{
			btAddUsername.Enabled = true;
		}

		//*****************************************************************************
		//*****************************************************************************
		///<summary> 
		///CodeLog:200612.18.GARVAVIK.0000
		///Subject: Event TextChanged
		///References: 
		///Description: Event txtPasswordPOP3_TextChanged_1.
		///</summary> 
		//*****************************************************************************
		private void txtPasswordPOP3_TextChanged_1(object sender, System.EventArgs e)
		{
			btAddUsername.Enabled = true;
		}


		//*****************************************************************************
		//*****************************************************************************
		///<summary> 
		///CodeLog:200612.18.GARVAVIK.0000
		///Subject: Event SelectedIndexChanged
		///References: 
		///Description: Event lsAccountListPOP3_SelectedIndexChanged.
		///</summary> 
		//*****************************************************************************
		private void lsAccountListPOP3_SelectedIndexChanged(object sender, System.EventArgs e)
		{
			// SelectedIndex is -1 when no row is selected, for example right after
			// lsAccountListPOP3.Items.Clear() in loadSettingPreference.
			int selectedIndex = lsAccountListPOP3.SelectedIndex;
			if (selectedIndex == -1)
			{
				// With no selection there is nothing to remove, and the entry fields are left as
				// they are rather than cleared.
				btRemoveUsername.Enabled = false;
			}
			else
			{
				// A real selection both arms removal and hands the row index to loadPagePOP3, so
				// the row's position in the list is what identifies the account.
				btRemoveUsername.Enabled = true;
				loadPagePOP3(selectedIndex);
			}
		}


		//*****************************************************************************
		//*****************************************************************************
		///<summary> 
		///CodeLog:200612.18.GARVAVIK.0000
		///Descriptionrefresh page POP3
		///</summary> 
		//*****************************************************************************
		private void refreshPagePOP3()
		{
			// Empties the POP3 entry fields so a new account can be typed; loadSettingPreference
			// calls this before the account list is rebuilt.
			txtPOP3Server.Text = "";
			txtUserNamePOP3.Text = "";
			txtPasswordPOP3.Text = "";
			txtEmailProgram.Text = "";
			// The port is reset to 110, the standard POP3 port, rather than to an empty mask.
			maskPOP3Port.Text = "110";
		}

		//*****************************************************************************
		//*****************************************************************************
		///<summary> 
		///CodeLog:200612.18.GARVAVIK.0000
		///Description: Testing input's char of user is string or not
		///</summary> 
		//*****************************************************************************
		private bool ValidDataString(string dataString)
		{
			// Only emptiness is tested: a string of spaces passes, and a null argument would throw
			// on Length rather than return false.
			if (dataString.Length == 0)
			{
				return false;
			}
			return true;
		}

		//*****************************************************************************
		//*****************************************************************************
		///<summary> 
		///CodeLog:200612.18.GARVAVIK.0000
		///Description: Email program is always accepted
		///</summary> 
		//*****************************************************************************
		private bool IsValidEmailProgram(string strIn)
		{
			// Every email program string is accepted; checkPOP3 does not call this method and
			// checks txtEmailProgram only for being non-empty.
			return true;
			
		}


		//*****************************************************************************
		//*****************************************************************************
		///<summary> 
		///CodeLog:200612.18.GARVAVIK.0000
		///Description: Address of POP3 (Mail server) or not 
		///</summary> 
		//*****************************************************************************
		private bool IsServerPOP3(string strIn)
		{
			// The pattern takes a run of word characters, hyphens or dots, then any one character
			// (the dot is unescaped), then either a bracketed three-octet prefix or one or more
			// "label." parts, and ends with 2 to 4 letters or 1 to 3 digits and an optional "]".
			// For "pop.example.com" the first group takes "pop", the dot takes ".", the labels
			// take "example." and the letters take "com". A single name without a dot, such as
			// "mailserver", fails because at least one "label." part is required.
			return Regex.IsMatch(strIn, @"^([\w-\.]+).((\[[0-9]{1,3}\.[0-9]{1,3}\.[0-9]{1,3}\.)|(([\w-]+\.)+))([a-zA-Z]{2,4}|[0-9]{1,3})(\]?)$");
		}
		//*****************************************************************************
		//*****************************************************************************
		///<summary> 
		///CodeLog:200612.18.GARVAVIK.0000
		///Event: maskPOP3Port_TypeValidationCompleted
		///Description: Show tooltip message when user input port failly
		///</summary> 
		//*****************************************************************************
		public void maskPOP3Port_TypeValidationCompleted(object sender,System.Windows.Forms.TypeValidationEventArgs e)
		{
			// IsValidInput is false when the masked text could not be parsed as the control's
			// ValidatingType.
			if (!e.IsValidInput)
			{
				// The tooltip title and text come from the form's invalidValue and ttInvalidType
				// strings, which every port handler in this file shares.
				ttValidData.ToolTipTitle = invalidValue;
				// No duration is passed here, unlike the other port handlers, which pass 5000 ms,
				// so this tooltip stays up until it is hidden.
				ttValidData.Show(ttInvalidType, maskPOP3Port);
				// Cancel set to true keeps focus in maskPOP3Port until the port parses.
				e.Cancel=true;
			}	
		}

		//*****************************************************************************
		//*****************************************************************************
		///<summary> 
		///CodeLog:200612.18.GARVAVIK.0000
		///Checking between all information on page POP3 is right or not
		///</summary> 
		//*****************************************************************************
		private bool checkPOP3()
		{
			// flag starts true and each test below runs only while it is still true, so checking
			// stops at the first bad field and only that field gets a tooltip. The order is: user
			// name, server format, server non-empty, password, email program.
			bool flag = true;
			if(flag == true)
			{
				if(this.ValidDataString(txtUserNamePOP3.Text) == false)
				{
					// Each failure shows its message at the offending control for 5000 ms and
					// turns flag false.
					ttValidData.Show(userInvalid, txtUserNamePOP3, 5000);
					flag = false;
				}
			}

			if(flag == true)
			{
				// The server must match the IsServerPOP3 pattern; an empty server already fails
				// here, so serverInvalid is shown for both a bad format and an empty field.
				if(this.IsServerPOP3(txtPOP3Server.Text)==false)
				{
					ttValidData.Show(serverInvalid, txtPOP3Server, 5000);
					flag = false;
				}
			}
			if(flag == true)
			{
				// The server is also checked for being non-empty, with the same message as a
				// format failure.
				if(this.ValidDataString(txtPOP3Server.Text) ==false)
				{
					ttValidData.Show(serverInvalid, txtPOP3Server, 5000);
					flag = false;
				}
			}
			if(flag == true)
			{
				if(this.ValidDataString(txtPasswordPOP3.Text) ==false)
				{
					ttValidData.Show(passInvalid, txtPasswordPOP3, 5000);
					flag = false;
				}
			}
			if(flag == true)
			{
				// The email program only needs to be non-empty; IsValidEmailProgram is not used.
				if(this.ValidDataString(txtEmailProgram.Text) == false)
				{
					ttValidData.Show(emailInvalid, txtEmailProgram, 5000);
					flag = false;
				}
			}
			// True means every field passed; false means exactly one tooltip was shown, at the
			// first field that failed.
			return flag;
		}




		//*****************************************************************************
		//*****************************************************************************
		///<summary> 
		///CodeLog:200612.18.GARVAVIK.0000
		///Description:  show tooltip when user input port failly on google page
		///</summary> 
		//*****************************************************************************
		private void maskPortGoogle_TypeValidationCompleted(object sender,System.Windows.Forms.TypeValidationEventArgs e)
		{
			// Same pattern as the POP3 port handler: on unparsable input, show the shared title
			// and text at the control for 5000 ms and cancel so the control keeps focus.
			if (!e.IsValidInput)
			{
				ttValidData.ToolTipTitle = invalidValue;
				ttValidData.Show(ttInvalidType,maskPortGoogle, 5000);
				e.Cancel=true;
			}	
		}
		//*****************************************************************************
		//*****************************************************************************
		///<summary> 
		///CodeLog:200612.18.GARVAVIK.0000
		///Description:  show tooltip when user input port failly on yahoo page
		///</summary> 
		//*****************************************************************************
		private void maskPagerPort_TypeValidationCompleted(object sender,System.Windows.Forms.TypeValidationEventArgs e)
		{
			// Yahoo pager port validation, handled the same way as the other port fields.
			if (!e.IsValidInput)
			{
				ttValidData.ToolTipTitle = invalidValue;
				ttValidData.Show(ttInvalidType, maskPagerPort, 5000);
				e.Cancel=true;
			}	
			
		}
		//*****************************************************************************
		//*****************************************************************************
		///<summary> 
		///CodeLog:200612.18.GARVAVIK.0000
		///Description:  show tooltip when user input port failly File transfers
		///</summary> 
		//*****************************************************************************
		private void maskFilePort_TypeValidationCompleted(object sender,System.Windows.Forms.TypeValidationEventArgs e)
		{
			// File transfer port validation; a bad value keeps focus in maskFilePort.
			if (!e.IsValidInput)
			{
				ttValidData.ToolTipTitle = invalidValue;
				ttValidData.Show(ttInvalidType, maskFilePort, 5000);
				e.Cancel=true;
			}	
		}

		//*****************************************************************************
		//*****************************************************************************
		///<summary> 
		///CodeLog:200612.18.GARVAVIK.0000
		///Description:  show tooltip when user input port failly on SKYPE
		///</summary> 
		//*****************************************************************************
		private void maskPortSkype_TypeValidationCompleted(object sender,System.Windows.Forms.TypeValidationEventArgs e)
		{
			// Skype port validation; the tooltip is anchored to maskPortSkype so it appears beside
			// that field.
			if (!e.IsValidInput)
			{
				ttValidData.ToolTipTitle = invalidValue;
				ttValidData.Show(ttInvalidType, maskPortSkype, 5000);
				e.Cancel=true;
			}	
		}
		//*****************************************************************************
		//*****************************************************************************
		///<summary> 
		///CodeLog:200612.18.GARVAVIK.0000
		///Description:  show tooltip when user input port failly on Paging japan
		///</summary> 
		//*****************************************************************************
		private void maskPagerPortJapan_TypeValidationCompleted(object sender,System.Windows.Forms.TypeValidationEventArgs e)
		{
			// Japan pager port validation, handled like maskPagerPort.
			if (!e.IsValidInput)
			{
				ttValidData.ToolTipTitle = invalidValue;
				ttValidData.Show(ttInvalidType, maskPagerPortJapan, 5000);
				e.Cancel=true;
			}	
		}
		//*****************************************************************************
		//*****************************************************************************
		///<summary> 
		///CodeLog:200612.18.GARVAVIK.0000
		///Description:  show tooltip when user input port failly on japan file transfer
		///</summary> 
		//*****************************************************************************
		private void maskFilePortJapan_TypeValidationCompleted(object sender,System.Windows.Forms.TypeValidationEventArgs e)
		{
			// Japan file transfer port validation, handled like maskFilePort.
			if (!e.IsValidInput)
			{
				ttValidData.ToolTipTitle = invalidValue;
				ttValidData.Show(ttInvalidType, maskFilePortJapan, 5000);
				e.Cancel=true;
			}	
		}

		//*****************************************************************************
		//*****************************************************************************
		///<summary> 
		///CodeLog:200612.18.GARVAVIK.0000
		///Description: Check when user input port
		///</summary> 
		//*****************************************************************************
		private void maskNetPort_TextChanged(object sender, System.EventArgs e)
		{
			 // Any change to the network proxy port enables saving; this handler does no range or
			 // format check on the port.
			 btNetSave.Enabled = true;
				
		}

		//*****************************************************************************
		//*****************************************************************************
		///<summary> 
		///CodeLog:200612.18.GARVAVIK.0000
		///Event: maskAuthPortAIM_TypeValidationCompleted
		///</summary> 
		//*****************************************************************************
		private void maskAuthPortAIM_TypeValidationCompleted(object sender, System.Windows.Forms.TypeValidationEventArgs e)
		{
		}

		//*****************************************************************************
		//*****************************************************************************
		///<summary> 
		///CodeLog:200612.18.GARVAVIK.0000
		///Risk: Check invalid value
		///Event: maskPortMSN_TypeValidationCompleted
		///</summary> 
		//*****************************************************************************
		private void maskPortMSN_TypeValidationCompleted(object sender, System.Windows.Forms.TypeValidationEventArgs e)
		{
			// Besides the usual tooltip and cancel, this handler and the ICQ authentication port
			// and Yahoo Japan proxy port handlers set flags to true; the AIM, MSN and ICQ proxy
			// port handlers do not.
			if (!e.IsValidInput)
			{
				ttValidData.ToolTipTitle = invalidValue;
				ttValidData.Show(ttInvalidType, maskPortMSN, 5000);
				e.Cancel=true;
				flags = true;
			}	
		}

		//*****************************************************************************
		//*****************************************************************************
		///<summary> 
		///CodeLog:200612.18.GARVAVIK.0000
		///Risk: Check invalid value
		///Event: maskAuthPortICQ_TypeValidationCompleted
		///</summary> 
		//*****************************************************************************
		private void maskAuthPortICQ_TypeValidationCompleted(object sender, System.Windows.Forms.TypeValidationEventArgs e)
		{
			// Same as the MSN port handler, including setting flags, but anchored to
			// maskAuthPortICQ.
			if (!e.IsValidInput)
			{
				ttValidData.ToolTipTitle = invalidValue;
				ttValidData.Show(ttInvalidType, maskAuthPortICQ, 5000);
				e.Cancel=true;
				flags = true;
			}	
		}

		//*****************************************************************************
		//*****************************************************************************
		///<summary> 
		///CodeLog:200612.18.GARVAVIK.0000
		///Risk: Check invalid value
		///Event: maskPortProxyYahooJapan_TypeValidationCompleted
		///</summary> 
		//*****************************************************************************
		private void maskPortProxyYahooJapan_TypeValidationCompleted(object sender, System.Windows.Forms.TypeValidationEventArgs e)
		{
			// Same pattern for the Yahoo Japan proxy port; flags is set here too.
			if (!e.IsValidInput)
			{
				ttValidData.ToolTipTitle = invalidValue;
				ttValidData.Show(ttInvalidType, maskPortProxyYahooJapan, 5000);
				e.Cancel=true;
				flags = true;
			}	
		}

		//*****************************************************************************
		//*****************************************************************************
		///<summary> 
		///CodeLog:200612.18.GARVAVIK.0000
		///Risk: Check invalid value
		///Event: maskPortProxyAIM_TypeValidationCompleted
		///</summary> 
		//*****************************************************************************
		private void maskPortProxyAIM_TypeValidationCompleted(object sender, System.Windows.Forms.TypeValidationEventArgs e)
		{
			// AIM proxy port validation shows the tooltip and keeps focus but leaves flags
			// unchanged.
			if (!e.IsValidInput)
			{
				ttValidData.ToolTipTitle = invalidValue;
				ttValidData.Show(ttInvalidType, maskPortProxyAIM, 5000);
				e.Cancel=true;
			}	
		}

		//*****************************************************************************
		//*****************************************************************************
		///<summary> 
		///CodeLog:200612.18.GARVAVIK.0000
		///Risk: Check invalid value
		///Event: maskPortProxyMSN_TypeValidationCompleted
		///</summary> 
		//*****************************************************************************
		private void maskPortProxyMSN_TypeValidationCompleted(object sender, System.Windows.Forms.TypeValidationEventArgs e)
		{
			// MSN proxy port validation, like the AIM proxy handler: no change to flags.
			if (!e.IsValidInput)
			{
				ttValidData.ToolTipTitle = invalidValue;
				ttValidData.Show(ttInvalidType, maskPortProxyMSN, 5000);
				e.Cancel=true;
			}
		}

		//*****************************************************************************
		//*****************************************************************************
		///<summary> 
		///CodeLog:200612.18.GARVAVIK.0000
		///Risk: Check invalid value
		///Event: maskPortProxyICQ_TypeValidationCompleted
		///</summary> 
		//*****************************************************************************
		private void maskPortProxyICQ_TypeValidationCompleted(object sender, System.Windows.Forms.TypeValidationEventArgs e)
		{
			// ICQ proxy port validation, also without touching flags.
			if (!e.IsValidInput)
			{
				ttValidData.ToolTipTitle = invalidValue;
				ttValidData.Show(ttInvalidType, maskPortProxyICQ, 5000);
				e.Cancel=true;
			}	
		}

		//*****************************************************************************
		//*****************************************************************************
		///<summary> 
		///CodeLog:200612.18.GARVAVIK.0000
		///Description: Show the selected avatar
		///Event: lvAccountIcon_ItemSelectionChanged
		///</summary> 
		//*****************************************************************************
		private void lvAccountIcon_ItemSelectionChanged(object sender, ListViewItemSelectionChangedEventArgs e)
		{
			// Saving is enabled for every selection event, including the one raised when an item
			// is deselected.
			btNetSave.Enabled = true;
			try
			{
				// Deselection events are ignored for display, so the picture box keeps the last
				// selected image until another item is selected.
				if(e.IsSelected==true)
				{
					// The list view item index is used directly as an index into ilAccountIcon, so
					// item i must correspond to image i; an index past the image list's end throws
					// and is caught below.
					currentImage = e.ItemIndex;
					// currentImage is shared state: InitializeConfig and loadPageAccount pass it
					// to the PageAccount constructor, and loadPageAccount also sets it from stored
					// settings.
					pbAccountIcon.Image = ilAccountIcon.Images[currentImage];
					btRemoveAvatar.Enabled = true;
				}
			}
			catch(Exception ex)
			{
				// Only the exception message is logged, and the dialog carries on with whatever
				// state was set before the failure.
				Program.SaveExceptionError("lvAccountIcon_ItemSelectionChanged", "FrmSettingPreference",ex.Message);
			}
		}





		
		#region Save and read file config
		//*****************************************************************************
		//*****************************************************************************
		///<summary> 
		///CodeLog:200612.18.GARVAVIK.0000
		///Description:  initialize configuration of user
		///</summary> 
		//*****************************************************************************
		public void InitializeConfig()
		{
			// This local flags is separate from the flags that the port validation handlers set;
			// it only records whether any section was created in this call.
			bool flags = false;
			
			// Each block below repeats one rule: if a section of Program.configInfo is missing,
			// build it from the controls' current state, with fixed values where noted, and mark
			// that a save is needed. Sections that already exist are never overwritten.
			if(Program.configInfo.ImageName==null)
			{
				Program.configInfo.ImageName=new ImageName();
				flags=true;
			}

			if(Program.configInfo.NetworkInfo==null)
			{
				// Proxy type is fixed at "No Proxy" here, whereas loadNetworkInfo's fallback takes
				// it from the combo box. Convert.ToInt16 rounds the decimal spinner values and
				// throws OverflowException above 32767, and nothing in this method catches it.
				Program.configInfo.NetworkInfo=new NetworkInfo(chkAutodetect.Checked, txtPublicIP.Text, chkManual.Checked, Convert.ToInt16(domStartPort.Value), Convert.ToInt16(domEndPort.Value), "No Proxy", txtNetHost.Text, maskNetPort.Text, txtNetUser.Text, txtNetPass.Text, cbNetworkAuthen.Checked);
				flags=true;
			}
			
			if(Program.configInfo.PageAccount==null)
			{
				
				// currentImage at this point is whatever the form holds before any stored account
				// has been loaded.
				Program.configInfo.PageAccount=new PageAccount(currentImage, txtNickName.Text, rdDefaulAccIcon.Checked, rdOtherAccIcon.Checked, rdDoNotAccIcon.Checked);
				flags=true;
			}

			if(Program.configInfo.PageYahoo==null)
			{
				
				// Both Yahoo sections start with "No Proxy" regardless of what cbYahooProxy shows.
				Program.configInfo.PageYahoo=new PageYahoo(txtHostProxyYahoo.Text, maskPortProxyYahoo.Text, txtUserProxyYahoo.Text, txtPasswordProxyYahoo.Text, txtPagerHost.Text, maskPagerPort.Text, txtFileHost.Text, maskFilePort.Text, txtChatRoom.Text, "No Proxy", chkVoidChat.Checked, chkVideoChat.Checked, chkFileTransfer.Checked, cbYahooAuthentication.Checked);
				flags=true;
			}

			if(Program.configInfo.PageYahooJapan==null)
			{			
				Program.configInfo.PageYahooJapan=new PageYahooJapan(txtHostProxyYahooJapan.Text, maskPortProxyYahooJapan.Text, txtUserProxyYahooJapan.Text, txtPasswordProxyYahooJapan.Text, txtPagerHostJapan.Text, maskPagerPortJapan.Text, txtFileHostJapan.Text, maskFilePortJapan.Text, txtChatRoomJapan.Text, "No Proxy", chkVoidChatJapan.Checked, chkVideoChatJapan.Checked, chkFileTransferJapan.Checked, cbYahooJapanAuthentication.Checked);
				flags=true;
			}

			if(Program.configInfo.PageAlert==null)
			{
				// Alert index 0 selects the contact-online alert when loadPageAlert later reads
				// this section.
				Program.configInfo.PageAlert=new PageAlert(chkEnableAlert.Checked, 0);
				flags=true;
			}
			
			if(Program.configInfo.AlertContactOnline==null)
			{
				// The three alert sections that play sounds default to media\type.wav, a path
				// relative to the working directory.
				Program.configInfo.AlertContactOnline=new AlertContactOnline(chkShowMessageAlert.Checked, true, @"media\type.wav");
				flags=true;
			}

			if(Program.configInfo.AlertContactOffline==null)
			{
				Program.configInfo.AlertContactOffline=new AlertContactOffline(chkShowMessageAlert.Checked, true, @"media\type.wav");
				flags=true;
			}

			if(Program.configInfo.AlertReceiveMessange==null)
			{
				// The received-message alert defaults flashing and sound on, and takes only the
				// bottom-message option from its checkbox.
				Program.configInfo.AlertReceiveMessange=new AlertReceiveMessange(true, true, chkShowMessageAlertBottom.Checked, @"media\type.wav");
				flags=true;
			}
			if(Program.configInfo.AlertReceiveEmail==null)
			{
				// Unlike the fallback block near the end of this method, this one takes the
				// play-sound setting from chkPlayingAlert rather than fixing it at true.
				Program.configInfo.AlertReceiveEmail=new AlertReceiveEmail(chkShowMessageAlert.Checked, chkPlayingAlert.Checked, chkShowIconAlert.Checked, @"media\type.wav");
				flags=true;
			}
			
			if(Program.configInfo.PageSkype==null)
			{
				// Skype's proxy setting starts as "Auto Detect" rather than the "No Proxy" used
				// for the other networks.
				Program.configInfo.PageSkype=new PageSkype("Auto Detect", txtHostSkype.Text, maskPortSkype.Text, chkAuthenSkype.Checked, txtUserSkype.Text, txtPassSkype.Text, chkVoidChatSkype.Checked, chkVideoChatSkype.Checked);
				flags=true;
			}	
			
			if(Program.configInfo.PageFile==null)
			{			
				Program.configInfo.PageFile=new PageFile(txtThisFolder.Text ,txtVirusScaner.Text ,cbUserOnContactFile.Text, cbUserNotOnContactFile.Text, chkCreateFolderOnChat.Checked,chkCreateFolderMyChat.Checked, chkCreateFolderOnSender.Checked, chkMinFileTransfer.Checked, chkCloseFileTransfer.Checked);
				flags=true;
			}
			
			if(Program.configInfo.PageGoggle==null)
			{		
				Program.configInfo.PageGoggle=new PageGoggle(rdDetectProxyGoogle.Checked, rdUsingProxyGoogle.Checked, chkProxyAuthenGoogle.Checked, chkVoidChatGoogle.Checked, txtHostGoogle.Text, maskPortGoogle.Text, txtUserGoogle.Text, txtPassGoogle.Text, "No Proxy");
				flags=true;
			}
			
			if(Program.configInfo.TypingNotify==null)
			{	
				// The typing setting reads the first node of tvTyping, so this assumes the tree
				// has at least one node; with none, indexing Nodes[0] throws.
				Program.configInfo.TypingNotify=new TypingNotify(tvTyping.Nodes[0].Checked, chkShowTypingMessage.Checked, chkUpdateInactiveTyping.Checked, chkShowTypingNoMessage.Checked, rdFlashTrayTyping.Checked, rdShowBalloonTyping.Checked);
				flags=true;
			}
			
			if(Program.configInfo.PageArchive==null)
			{	
				// Archive format defaults to "HTML"; the other archive options come from their
				// checkboxes.
				Program.configInfo.PageArchive=new PageArchive("HTML", chkLogMessage.Checked, chkLogChat.Checked, chkEnable.Checked, chkLog_login.Checked, chkLogIdle.Checked, chkLogAway.Checked);
				flags=true;
			}
			
			if(Program.configInfo.PageAIM==null)
			{	
				Program.configInfo.PageAIM=new PageAIM(txtHostProxyAIM.Text, maskPortProxyAIM.Text, txtUserProxyAIM.Text, txtPasswordProxyAIM.Text, txtAuthHostAIM.Text, maskAuthPortAIM.Text, txtEncodingAIM.Text, "No Proxy", chkVoidChatAIM.Checked, chkVideoAIM.Checked, chkFileAIM.Checked, cbAIMAuthentication.Checked);
				flags=true;
			}
			
			if(Program.configInfo.PageICQ==null)
			{	
				Program.configInfo.PageICQ=new PageICQ(txtExternalIP.Text, chkUseProxyICQ.Checked, chkAuthenticationICQ.Checked, chkExternalIP.Checked, txtHostProxyICQ.Text, maskPortProxyICQ.Text, txtUserProxyICQ.Text, txtPasswordProxyICQ.Text, txtAuthHostICQ.Text, maskAuthPortICQ.Text, txtEncodingICQ.Text, "No Proxy", chkVoidChatICQ.Checked, chkVideoChatICQ.Checked, chkFileICQ.Checked);
				flags=true;
			}
			
			if(Program.configInfo.PageMSN==null)
			{	
				Program.configInfo.PageMSN=new PageMSN(txtHostProxyMSN.Text, maskPortProxyMSN.Text, txtUserProxyMSN.Text, txtPasswordProxyMSN.Text, chkConversation.Checked, chkTimeOut.Checked, txtLogServerMSN.Text, maskPortMSN.Text, chkUseHTTPMSN.Checked, "No Proxy", chkVoidChatMSN.Checked, chkVieoMSN.Checked, chkFileMSN.Checked, cbMSNAuthentication.Checked);
				flags=true;
			}	
			
			if(Program.configInfo.PagePOP3==null)
			{
				// fullName is passed as the first argument, while the other POP3 values come from
				// the entry fields, which may be empty at this point.
				Program.configInfo.PagePOP3=new PagePOP3(fullName, txtPOP3Server.Text, maskPOP3Port.Text, txtUserNamePOP3.Text, txtPasswordPOP3.Text, txtEmailProgram.Text);
				flags=true;
			}
			
			if(Program.configInfo.AccountPOP3==null)
			{
				// The POP3 account collection starts empty; loadAccountPOP3 reads it when the list
				// is rebuilt.
				Program.configInfo.AccountPOP3 = new AccountPOP3();
				flags=true;
			}			
			
			// These four alert blocks repeat checks made earlier in this method, so by this point
			// the sections are already set unless their earlier construction left them null.
			if(Program.configInfo.AlertContactOffline==null)
			{
				Program.configInfo.AlertContactOffline=new AlertContactOffline(chkShowMessageAlert.Checked, true, @"media\type.wav");
				flags=true;
			}
			
			if(Program.configInfo.AlertContactOnline==null)
			{
				Program.configInfo.AlertContactOnline=new AlertContactOnline(chkShowMessageAlert.Checked, true, @"media\type.wav");
				flags=true;
			}

			if(Program.configInfo.AlertReceiveEmail==null)
			{
				Program.configInfo.AlertReceiveEmail=new AlertReceiveEmail(chkShowMessageAlert.Checked, true, chkShowIconAlert.Checked, @"media\type.wav");
				flags=true;
			}

			if(Program.configInfo.AlertReceiveMessange==null)
			{
				Program.configInfo.AlertReceiveMessange=new AlertReceiveMessange(true, true, chkShowMessageAlertBottom.Checked, @"media\type.wav");
				flags=true;
			}
			// A single save covers every section created above; if all sections already existed,
			// nothing is written.
			if(flags==true)
			{
				Program.saveConfig();
			}
		}


		//*****************************************************************************
		//*****************************************************************************
		///<summary> 
		///CodeLog:200612.18.GARVAVIK.0000
		///Description:  load the stored configuration into the pages
		///</summary> 
		//*****************************************************************************
		private void loadSettingPreference()
		{
			// The POP3 entry fields and account list are reset first, so a reload never shows
			// entries left over from an earlier load.
			refreshPagePOP3();
			lsAccountListPOP3.Items.Clear();
			// Each section is read once into a local and passed to its loader; a null section is
			// allowed, and every loader handles that case itself.
			NetworkInfo networkInfoTemplate = Program.configInfo.NetworkInfo;
			PageAccount accountTemplate = Program.configInfo.PageAccount;
			PageYahoo yahooTemplate = Program.configInfo.PageYahoo;
			PageAlert alertTemplate = Program.configInfo.PageAlert;
			PageYahooJapan yahooJapanTemplate = Program.configInfo.PageYahooJapan;
			PageSkype skypeTemplate = Program.configInfo.PageSkype;
			PageFile fileTemplate = Program.configInfo.PageFile;
			PageGoggle googleTemplate = Program.configInfo.PageGoggle;
			TypingNotify isTypingTemplate = Program.configInfo.TypingNotify;
			PageArchive archiveTemplate = Program.configInfo.PageArchive;
			PageAIM aimInfoTemplate = Program.configInfo.PageAIM;
			PageICQ icqInfoTemplate = Program.configInfo.PageICQ;
			PageMSN msnInfoTemplate = Program.configInfo.PageMSN;
			

			// Network settings load before the avatar list and account page.
			loadNetworkInfo(networkInfoTemplate);			
			// The avatar list is filled only when it is empty, so repeated calls to this method do
			// not call loadAvatar again.
			if(lvAccountIcon.Items.Count==0)
			{
				this.loadAvatar();
			}
			// loadPageAccount indexes ilAccountIcon with the stored image index, so it runs after
			// the avatar step above.
			loadPageAccount(accountTemplate);
			loadPageYahoo(yahooTemplate);
			loadPageAlert(alertTemplate);
			loadPageYahooJapan(yahooJapanTemplate);
			loadPageSkype(skypeTemplate);
			loadPageFile(fileTemplate);
			loadPageGoggle(googleTemplate);
			loadTypingNotify(isTypingTemplate);
			loadPageArchive(archiveTemplate);
			loadPageAIM(aimInfoTemplate);
			loadPageICQ(icqInfoTemplate);			
			loadPageMSN(msnInfoTemplate);
			// POP3 accounts load last, after the list and entry fields were cleared at the top of
			// this method.
			loadAccountPOP3();
		}


		//*****************************************************************************
		//*****************************************************************************
		///<summary> 
		///CodeLog:200612.18.GARVAVIK.0000
		///Description:  load network infomation
		///</summary> 
		//*****************************************************************************
		private void loadNetworkInfo(NetworkInfo ni)
		{
			try
			{
				// With no stored network section, the proxy combo is reset to its first entry and
				// a section is built from the current controls, so the assignments below write
				// back the same values.
				if(ni ==null)
				{
					cbNetProxyTpe.SelectedIndex=0;
					ni= new NetworkInfo(chkAutodetect.Checked, txtPublicIP.Text, chkManual.Checked, Convert.ToInt16(domStartPort.Value), Convert.ToInt16(domEndPort.Value), cbNetProxyTpe.Text, txtNetHost.Text, maskNetPort.Text, txtNetUser.Text, txtNetPass.Text, cbNetworkAuthen.Checked );
				}

				chkAutodetect.Checked = ni.AutoDetect;
				txtPublicIP.Text = ni.PublicIP;
				chkManual.Checked = ni.CheckManual;
				// NumericUpDown.Value throws ArgumentOutOfRangeException when the stored port is
				// outside the control's Minimum and Maximum. Because one try covers every
				// assignment, a failure here leaves all later network controls unchanged.
				domStartPort.Value = ni.StartPort;
				domEndPort.Value = ni.EndPort;
				cbNetProxyTpe.Text = ni.NetProxy;
				txtNetHost.Text = ni.NetHost;
				maskNetPort.Text = ni.NetPort;
				txtNetUser.Text = ni.NetUser;
				txtNetPass.Text = ni.NetPass;
				cbNetworkAuthen.Checked = ni.ProxyAuthen;
			}
			catch(Exception ex)
			{
				// Only the message is logged, so the page may be partly loaded after an exception.
				Program.SaveExceptionError("loadNetworkInfo", "FrmSettingPreference",ex.Message);
			}
		}
		

		//*****************************************************************************
		//*****************************************************************************
		///<summary> 
		///CodeLog:200612.18.GARVAVIK.0000
		///Description:  load account
		///</summary> 
		//*****************************************************************************
		public void loadPageAccount(PageAccount pa)
		{
			try
			{
				
				// A null section is replaced by one built from the current controls, which makes
				// the copy below leave the page as it is, apart from the image logic.
				if(pa==null)
				{
					pa=new PageAccount(currentImage, txtNickName.Text, rdDefaulAccIcon.Checked, rdOtherAccIcon.Checked, rdDoNotAccIcon.Checked);
				}
				txtNickName.Text = pa.NickName;
				rdDefaulAccIcon.Checked = pa.DefaultIcon;
				rdOtherAccIcon.Checked = pa.OtherIcon;
				rdDoNotAccIcon.Checked = pa.NotIcon;
				// The index branch below sets btRemoveAvatar again in both cases, so that branch
				// decides the button's final state.
				btRemoveAvatar.Enabled = pa.DefaultIcon;
				// An index of -1 means no avatar: the picture is cleared and removal is disabled.
				if(pa.IndexImage==-1)
				{
					pbAccountIcon.Image=null;
					btRemoveAvatar.Enabled=false;
				}
				else
				{
					// A stored index is adopted as currentImage; if it is past the end of
					// ilAccountIcon, the lookup throws and the general catch logs it.
					currentImage = pa.IndexImage;
					pbAccountIcon.Image = ilAccountIcon.Images[currentImage];
					btRemoveAvatar.Enabled =true;	
				}
			}
			catch(ArgumentNullException et1)
			{
				// ArgumentNullException is logged with ToString(), which includes the stack trace,
				// while other exceptions log only their message.
				Program.SaveExceptionError("loadPageAccount", "FrmSettingPreference",et1.ToString());
			}
			catch(Exception exx)
			{
				Program.SaveExceptionError("loadPageAccount", "FrmSettingPreference",exx.Message);
			}

		}

		//*****************************************************************************
		//*****************************************************************************
		///<summary> 
		///CodeLog:200612.18.GARVAVIK.0000
		///Description:  load page yahoo
		///</summary> 
		//*****************************************************************************
		private void loadPageYahoo(PageYahoo py)
		{
			try
			{
				// The null fallback copies the current Yahoo controls, including cbYahooProxy's
				// text, so loading a missing section changes nothing.
				if(py == null)
				{
					py= new PageYahoo(txtHostProxyYahoo.Text, maskPortProxyYahoo.Text, txtUserProxyYahoo.Text, txtPasswordProxyYahoo.Text, txtPagerHost.Text, maskPagerPort.Text, txtFileHost.Text, maskFilePort.Text, txtChatRoom.Text, cbYahooProxy.Text, chkVoidChat.Checked, chkVideoChat.Checked, chkFileTransfer.Checked, cbYahooAuthentication.Checked);
				}
				// The stored property names are used as they stand: PostTranfer holds the file
				// transfer port and VoidChat the voice chat option.
				txtHostProxyYahoo.Text = py.HostProxyType;
				maskPortProxyYahoo.Text = py.PortProxyType;
				txtUserProxyYahoo.Text = py.UserProxyType ;
				txtPasswordProxyYahoo.Text = py.PassProxyType;
				txtPagerHost.Text = py.HostPage;
				maskPagerPort.Text = py.PortPage;
				txtFileHost.Text = py.HostTranfer;
				// The stored port string is written straight into a masked box; a value that does
				// not fit the mask is not rejected here.
				maskFilePort.Text = py.PostTranfer;
				txtChatRoom.Text = py.LocaleChatRoom;
				cbYahooProxy.Text = py.ProxyType;
				chkVoidChat.Checked = py.VoidChat;
				chkVideoChat.Checked = py.VideoChat;
				chkFileTransfer.Checked = py.FileTranfer;
				cbYahooAuthentication.Checked = py.ProxyAuthen;
			}
			catch(Exception ex)
			{
				Program.SaveExceptionError("loadPageYahoo", "FrmSettingPreference",ex.Message);
			}

		}
		//*****************************************************************************
		//*****************************************************************************
		///<summary> 
		///CodeLog:200612.18.GARVAVIK.0000
		///Description:  load page japan
		///</summary> 
		//*****************************************************************************
		private void loadPageYahooJapan(PageYahooJapan pyj)
		{
			try
			{
				// Same fallback as loadPageYahoo, built from the Japan controls.
				if(pyj == null)
				{
					pyj= new PageYahooJapan(txtHostProxyYahooJapan.Text, maskPortProxyYahooJapan.Text, txtUserProxyYahooJapan.Text, txtPasswordProxyYahooJapan.Text, txtPagerHostJapan.Text, maskPagerPortJapan.Text, txtFileHostJapan.Text, maskFilePortJapan.Text, txtChatRoomJapan.Text, cbYahooProxyJapan.Text, chkVoidChatJapan.Checked, chkVideoChatJapan.Checked, chkFileTransferJapan.Checked, cbYahooJapanAuthentication.Checked);
				}
				// Field-for-field copy, mirroring loadPageYahoo but for the Japan controls.
				txtHostProxyYahooJapan.Text = pyj.HostProxyType;
				maskPortProxyYahooJapan.Text = pyj.PortProxyType;
				txtUserProxyYahooJapan.Text = pyj.UserProxyType ;
				txtPasswordProxyYahooJapan.Text = pyj.PassProxyType;
				txtPagerHostJapan.Text = pyj.HostPage;
				maskPagerPortJapan.Text = pyj.PortPage;
				txtFileHostJapan.Text = pyj.HostTranfer;
				maskFilePortJapan.Text = pyj.PostTranfer;
				txtChatRoomJapan.Text = pyj.LocaleChatRoom;
				cbYahooProxyJapan.Text = pyj.ProxyType;
				chkVoidChatJapan.Checked = pyj.VoidChat;
				chkVideoChatJapan.Checked = pyj.VideoChat;
				chkFileTransferJapan.Checked = pyj.FileTranfer;
				cbYahooJapanAuthentication.Checked = pyj.ProxyAuthen;
			}
			catch(Exception ex)
			{
				Program.SaveExceptionError("loadPageYahooJapan", "FrmSettingPreference",ex.Message);
			}

		}
		//*****************************************************************************
		//*****************************************************************************
		///<summary> 
		///CodeLog:200612.18.GARVAVIK.0000
		///Description:  load page alert
		///</summary> 
		//*****************************************************************************
		private void loadPageAlert(PageAlert pal)
		{
			try
			{
				// A missing alert section falls back to the current checkbox and list selection,
				// which may be -1 if nothing is selected.
				if(pal == null)
				{
					pal = new PageAlert(chkEnableAlert.Checked, lsAlertMeWhen.SelectedIndex);
				}
				chkEnableAlert.Checked = pal.AlertSound;
				// Setting SelectedIndex to a value outside -1 to Count-1 throws
				// ArgumentOutOfRangeException, which is caught below, so the sub-alert load and
				// the sound override are then skipped.
				lsAlertMeWhen.SelectedIndex = pal.AlertWhen;
				
				// AlertWhen picks which stored alert fills the shared controls: 0 online, 1
				// offline, 2 received message, 3 received email. Any other value loads none of
				// them. For example, AlertWhen 2 loads AlertReceiveMessange into the flash, sound,
				// bottom-message and sound-path controls.
				if(pal.AlertWhen ==0)
				{
					loadAlertOnline(Program.configInfo.AlertContactOnline);
				}
				else if (pal.AlertWhen==1)
				{
					loadAlertOffline(Program.configInfo.AlertContactOffline);
				}
				else if(pal.AlertWhen==2)
				{
					loadAlertReceiveMessage(Program.configInfo.AlertReceiveMessange);
				}
				else if(pal.AlertWhen==3)
				{
					loadAlertReceiveEmail(Program.configInfo.AlertReceiveEmail);
				}
				// This runs after the sub-alert load so it can override it: with alert sounds off,
				// the play box is cleared and locked even if the stored alert had sound on.
				if(pal.AlertSound ==false)
				{
					chkPlayingAlert.Checked = false;
					chkPlayingAlert.Enabled = false;
				}
			}
			catch(Exception ex)
			{
				Program.SaveExceptionError("loadPageAlert", "FrmSettingPreference",ex.Message);
			}
		}

		//*****************************************************************************
		//*****************************************************************************
		///<summary> 
		///CodeLog:200612.18.GARVAVIK.0000
		///Description:  load Alert when Contact Online
		///</summary> 
		//*****************************************************************************
		private void loadAlertOnline(AlertContactOnline aco)
		{
			// A null section keeps the shared controls' current values. Exceptions here are not
			// caught locally; they reach loadPageAlert's catch.
			if(aco ==null)
			{
				aco = new AlertContactOnline(chkShowMessageAlert.Checked, chkPlayingAlert.Checked, txtURLSoundAlert.Text);
			}
			// chkShowMessageAlert, chkPlayingAlert and txtURLSoundAlert are shared by every alert
			// type, so whichever alert was loaded last decides what they show.
			chkShowMessageAlert.Checked = aco.AlertMess;
			chkPlayingAlert.Checked = aco.ChkPlaySound;
			txtURLSoundAlert.Text = aco.PlaySound;
		}

		//*****************************************************************************
		//*****************************************************************************
		///<summary> 
		///CodeLog:200612.18.GARVAVIK.0000
		///Description:  loadAlertOffline
		///</summary> 
		//*****************************************************************************
		private void loadAlertOffline(AlertContactOffline acof)
		{
			// Same shape as loadAlertOnline, reading the contact-offline section into the shared
			// controls.
			if(acof ==null)
			{
				acof = new AlertContactOffline(chkShowMessageAlert.Checked, chkPlayingAlert.Checked, txtURLSoundAlert.Text);
			}
			chkShowMessageAlert.Checked = acof.AlertMess;
			chkPlayingAlert.Checked = acof.ChkPlaySound;
			txtURLSoundAlert.Text = acof.PlaySound;
		}

		//*****************************************************************************
		//*****************************************************************************
		///<summary> 
		///CodeLog:200612.18.GARVAVIK.0000
		///Description:  loadAlertReceiveMessage
		///</summary> 
		//*****************************************************************************
		private void loadAlertReceiveMessage(AlertReceiveMessange arm)
		{
			// The received-message alert fills chkFlashingAlert and chkShowMessageAlertBottom
			// instead of chkShowMessageAlert, so chkShowMessageAlert keeps its previous value.
			if(arm ==null)
			{
				arm = new AlertReceiveMessange(chkFlashingAlert.Checked, chkPlayingAlert.Checked, chkShowMessageAlertBottom.Checked, txtURLSoundAlert.Text);
			}
			chkFlashingAlert.Checked = arm.AlertFlash;
			chkPlayingAlert.Checked = arm.ChkPlaySound;
			chkShowMessageAlertBottom.Checked = arm.BotomMess;
			txtURLSoundAlert.Text = arm.PlaySound;
		}

		//*****************************************************************************
		//*****************************************************************************
		///<summary> 
		///CodeLog:200612.18.GARVAVIK.0000
		///Description:  loadAlertReceiveEmail
		///</summary> 
		//*****************************************************************************
		private void loadAlertReceiveEmail(AlertReceiveEmail are)
		{
			// The received-email alert also fills chkShowIconAlert, which the other alert types
			// leave untouched.
			if(are ==null)
			{
				are = new AlertReceiveEmail(chkShowMessageAlert.Checked, chkPlayingAlert.Checked, chkShowIconAlert.Checked, txtURLSoundAlert.Text);
			}
			chkShowMessageAlert.Checked = are.AlertMess;
			chkPlayingAlert.Checked = are.ChkPlaySound;
			chkShowIconAlert.Checked = are.AlertIcon;
			txtURLSoundAlert.Text = are.PlaySound;
		}

		//*****************************************************************************
		//*****************************************************************************
		///<summary> 
		///CodeLog:200612.18.GARVAVIK.0000
		///Description:  loadPageSkype
		///</summary> 
		//*****************************************************************************
		private void loadPageSkype(PageSkype ps)
		{
			try
			{
				// With no stored Skype section, the fallback uses the proxy combo's current text,
				// so the copy below changes nothing.
				if(ps==null)
				{
					ps=new PageSkype(cbProxySkype.Text, txtHostSkype.Text, maskPortSkype.Text, chkAuthenSkype.Checked, txtUserSkype.Text, txtPassSkype.Text, chkVoidChatSkype.Checked, chkVideoChatSkype.Checked);
				}
				cbProxySkype.Text = ps.ProxyType;
				txtHostSkype.Text= ps.HostPage;
				maskPortSkype.Text = ps.PortPage;
				// EnableProxy drives chkAuthenSkype; the stored user name and password follow
				// whatever that box shows.
				chkAuthenSkype.Checked = ps.EnableProxy;
				txtUserSkype.Text = ps.UserName;
				txtPassSkype.Text = ps.Password;
				chkVoidChatSkype.Checked = ps.VoidChat;
				chkVideoChatSkype.Checked = ps.VideoChat;
			}
			catch(Exception ex)
			{
				Program.SaveExceptionError("loadPageSkype", "FrmSettingPreference",ex.Message);
			}
		}

		//*****************************************************************************
		//*****************************************************************************
		///<summary> 
		///CodeLog:200612.18.GARVAVIK.0000
		///Description:  loadPageFile
		///</summary> 
		//*****************************************************************************
		private void loadPageFile(PageFile pf)
		{
			try
			{
				// A missing file section keeps the current folder, scanner and folder options.
				if(pf==null)
				{
					pf=new PageFile(txtThisFolder.Text ,txtVirusScaner.Text ,cbUserOnContactFile.Text, cbUserNotOnContactFile.Text, chkCreateFolderOnChat.Checked,chkCreateFolderMyChat.Checked, chkCreateFolderOnSender.Checked, chkMinFileTransfer.Checked, chkCloseFileTransfer.Checked);
				}
				txtThisFolder.Text=pf.SaveFolder;
				txtVirusScaner.Text=pf.ScanVirus;
				// The contact and non-contact choices are restored through Text; this sets the
				// combo's displayed text whether or not it matches an item in the list.
				cbUserOnContactFile.Text=pf.ListContact;
				cbUserNotOnContactFile.Text=pf.NotListContact;
				chkCreateFolderOnChat.Checked=pf.ChatNetwork;
				chkCreateFolderMyChat.Checked=pf.MyNetwork;
				chkCreateFolderOnSender.Checked=pf.SenderName;
				chkMinFileTransfer.Checked=pf.MiniWindows;
				chkCloseFileTransfer.Checked=pf.CloseWindows;
			}
			catch(Exception ex)
			{
				// Logged like the other page loaders; if an exception occurs, later file controls
				// keep their earlier values.
				Program.SaveExceptionError("loadPageFile", "FrmSettingPreference",ex.Message);
			}
		}
		#endregion
	}
}
