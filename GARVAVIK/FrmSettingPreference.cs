/*
 * Runs the preferences window: a tree on the left chooses which one of many settings panels is
 * shown at (176, 12), and only that panel stays in the form's Controls. tvSettings_AfterSelect
 * maps the selected node to a panel by its position under the first root or by its caption. It
 * swaps panels either with hand-written Remove calls or through ShowPage. The checkbox and radio
 * handlers turn dependent controls on or off, and all but one of them enable btNetSave to mark an
 * unsaved change. frmSettingPreference_Load records the current settings in the *Start fields,
 * picks a profile, first-run or normal layout, reloads the configuration, refills the controls and
 * then disables Save.
 */
using System;
using System.Drawing;
using System.Collections;
using System.Windows.Forms;
using System.Media;

namespace GARVAVIK
{
	public partial class FrmSettingPreference : System.Windows.Forms.Form
	{
		// Messages and captions of the current language, set by ApplyLanguage.
		private string accountExisted, addAccount, comeOnline, goOffline, retreiveIM, retreiveEmail;
		private string emailInvalid, fileDefault, invalid, invalidData, invalidValue, passInvalid, serverInvalid, ttInvalidType, userInvalid;
		// Mail address (user@domain) of the POP3 account being added or replaced.
		private string fullName;
		// Folder holding the Avatar folder.
		private string pathImageAvatar = Program.PathApp;
		// Index of the chosen avatar in ilAccountIcon (-1: none), number of default avatars, index when the form opened.
		private int currentImage = -1;
		private int defaultImageCount;
		private int imageIndexStart;
		// Set by a port box whose text did not parse; relaxes the port checks of Check().
		private bool flags;
		// Which alert kind the shared alert controls show now.
		private bool online, offline, message, email;
		// Avatar names removed in this session, and the full path of each avatar in ilAccountIcon.
		private ArrayList imageNameDelete;
		private ArrayList pathImage;
		// Settings as they stood when the form opened, put back when it closes unsaved.
		private AccountPOP3 accPOP3Start;
		private ImageName imageNameStart;
		private AlertContactOnline acoStart;
		private AlertContactOffline acofStart;
		private AlertReceiveEmail areStart;
		private AlertReceiveMessange armStart;

		public FrmSettingPreference()
		{
			InitializeComponent();
		}

		/// <summary>
		/// Shows one settings panel at (176, 12) in place of all the others.
		/// </summary>
		private void ShowPage(Control page)
		{
			// Every listed panel except page leaves this.Controls, so whatever panel was showing
			// is hidden without being tracked. A panel that is not on the form is simply not
			// removed. A new panel added to the form must also be added to this array, or it stays
			// on screen when another page is chosen.
			foreach (Control c in new Control[] { tabControlSettings, grConnection, grYahoo, grYahooJapan, grMSN, grGoogle, grICQ, grAIM, grSkype,
				grArchive, grPlugins, grPOP3, grTyping, grAlert, grAudio, grVideo, grFile, grAccountIcon })
			{
				if (c != page)
				{
					this.Controls.Remove(c);
				}
			}
			// Location is set before Add so the panel appears straight at the shared spot to the
			// right of the tree.
			page.Location = new System.Drawing.Point(176, 12);
			this.Controls.Add(page);
		}

		/// <summary>
		/// Two kinds of match are used: position under the first root (Nodes[0].Nodes[n]), and, for
		/// the service nodes, the caption text of the selected node. Reordering the first root's
		/// children or renaming a service caption changes which panel a node opens. Each
		/// hand-written branch removes every other panel and adds its own at (176, 12), the same
		/// work ShowPage does.
		/// </summary>
		private void tvSettings_AfterSelect(object sender, System.Windows.Forms.TreeViewEventArgs e)
		{
			// Child 0 of the first root opens the connection panel; this test comes before the
			// caption tests, so it wins whatever that node's caption is.
			if(e.Node == tvSettings.Nodes[0].Nodes[0])
			{
				this.Controls.Remove(tabControlSettings);
				this.Controls.Remove(grGoogle);
				this.Controls.Remove(grMSN);
				this.Controls.Remove(grICQ);
				this.Controls.Remove(grAIM);
				this.Controls.Remove(grArchive);
				this.Controls.Remove(grMSN);
				this.Controls.Remove(grAudio);
				this.Controls.Remove(grVideo);
				this.Controls.Remove(grAlert);
				this.Controls.Remove(grPlugins);
				this.Controls.Remove(grPOP3);
				this.Controls.Remove(grFile);
				this.Controls.Remove(grYahoo);
				this.Controls.Remove(grYahooJapan);
				this.Controls.Remove(grSkype);
				this.Controls.Remove(grTyping);
				this.Controls.Remove(grAccountIcon);
				grConnection.Location	= new System.Drawing.Point(176, 12);
				this.Controls.Add(grConnection);
			}
			else if(tvSettings.SelectedNode.Text == "Yahoo")
			{
				this.Controls.Remove(tabControlSettings);
				this.Controls.Remove(grGoogle);
				this.Controls.Remove(grMSN);
				this.Controls.Remove(grYahooJapan);
				this.Controls.Remove(grICQ);
				this.Controls.Remove(grAIM);
				this.Controls.Remove(grArchive);
				this.Controls.Remove(grConnection);
				this.Controls.Remove(grMSN);
				this.Controls.Remove(grAudio);
				this.Controls.Remove(grVideo);
				this.Controls.Remove(grAlert);
				this.Controls.Remove(grPlugins);
				this.Controls.Remove(grFile);
				this.Controls.Remove(grPOP3);
				this.Controls.Remove(grSkype);
				this.Controls.Remove(grTyping);
				this.Controls.Remove(grAccountIcon);
				grYahoo.Location	= new System.Drawing.Point(176, 12);
				this.Controls.Add(grYahoo);
			}
			else if(tvSettings.SelectedNode.Text == "Yahoo Japan")
			{
				this.Controls.Remove(tabControlSettings);
				this.Controls.Remove(grGoogle);
				this.Controls.Remove(grMSN);
				this.Controls.Remove(grYahoo);
				this.Controls.Remove(grICQ);
				this.Controls.Remove(grAIM);
				this.Controls.Remove(grArchive);
				this.Controls.Remove(grConnection);
				this.Controls.Remove(grMSN);
				this.Controls.Remove(grAudio);
				this.Controls.Remove(grVideo);
				this.Controls.Remove(grAlert);
				this.Controls.Remove(grPlugins);
				this.Controls.Remove(grFile);
				this.Controls.Remove(grPOP3);
				this.Controls.Remove(grSkype);
				this.Controls.Remove(grTyping);
				this.Controls.Remove(grAccountIcon);
				grYahooJapan.Location	= new System.Drawing.Point(176, 12);
				this.Controls.Add(grYahooJapan);
			}
			else if(tvSettings.SelectedNode.Text == "MSN")
			{
				this.Controls.Remove(tabControlSettings);
				this.Controls.Remove(grGoogle);
				this.Controls.Remove(grYahoo);
				this.Controls.Remove(grICQ);
				this.Controls.Remove(grAIM);
				this.Controls.Remove(grArchive);
				this.Controls.Remove(grConnection);
				this.Controls.Remove(grYahooJapan);
				this.Controls.Remove(grAudio);
				this.Controls.Remove(grVideo);
				this.Controls.Remove(grAlert);
				this.Controls.Remove(grPlugins);
				this.Controls.Remove(grPOP3);
				this.Controls.Remove(grFile);
				this.Controls.Remove(grSkype);
				this.Controls.Remove(grTyping);
				this.Controls.Remove(grAccountIcon);
				grMSN.Location = new System.Drawing.Point(176, 12);
				this.Controls.Add(grMSN);
			}
			else if(tvSettings.SelectedNode.Text == "Google")
			{
				this.Controls.Remove(tabControlSettings);
				this.Controls.Remove(grMSN);
				this.Controls.Remove(grYahoo);
				this.Controls.Remove(grICQ);
				this.Controls.Remove(grAIM);
				this.Controls.Remove(grArchive);
				this.Controls.Remove(grConnection);
				this.Controls.Remove(grMSN);
				this.Controls.Remove(grYahooJapan);
				this.Controls.Remove(grAudio);
				this.Controls.Remove(grVideo);
				this.Controls.Remove(grAlert);
				this.Controls.Remove(grPlugins);
				this.Controls.Remove(grPOP3);
				this.Controls.Remove(grFile);
				this.Controls.Remove(grSkype);
				this.Controls.Remove(grTyping);
				this.Controls.Remove(grAccountIcon);
				this.Controls.Remove(grTyping);
				grGoogle.Location = new System.Drawing.Point(176, 12);
				this.Controls.Add(grGoogle);
			}
			else if(tvSettings.SelectedNode.Text == "ICQ")
			{
				this.Controls.Remove(tabControlSettings);
				this.Controls.Remove(grMSN);
				this.Controls.Remove(grYahoo);
				this.Controls.Remove(grGoogle);
				this.Controls.Remove(grAIM);
				this.Controls.Remove(grArchive);
				this.Controls.Remove(grConnection);
				this.Controls.Remove(grMSN);
				this.Controls.Remove(grYahooJapan);
				this.Controls.Remove(grAudio);
				this.Controls.Remove(grVideo);
				this.Controls.Remove(grAlert);
				this.Controls.Remove(grPlugins);
				this.Controls.Remove(grPOP3);
				this.Controls.Remove(grFile);
				this.Controls.Remove(grSkype);
				this.Controls.Remove(grTyping);
				this.Controls.Remove(grTyping);
				this.Controls.Remove(grAccountIcon);
				grICQ.Location = new System.Drawing.Point(176, 12);
				this.Controls.Add(grICQ);

			}
			else if(tvSettings.SelectedNode.Text == "AIM")
			{
				this.Controls.Remove(tabControlSettings);
				this.Controls.Remove(grMSN);
				this.Controls.Remove(grYahoo);
				this.Controls.Remove(grGoogle);
				this.Controls.Remove(grICQ);
				this.Controls.Remove(grArchive);
				this.Controls.Remove(grConnection);
				this.Controls.Remove(grMSN);
				this.Controls.Remove(grYahooJapan);
				this.Controls.Remove(grAudio);
				this.Controls.Remove(grVideo);
				this.Controls.Remove(grAlert);
				this.Controls.Remove(grPlugins);
				this.Controls.Remove(grPOP3);
				this.Controls.Remove(grFile);
				this.Controls.Remove(grSkype);
				this.Controls.Remove(grTyping);
				this.Controls.Remove(grAccountIcon);
				grAIM.Location = new System.Drawing.Point(176, 12);
				this.Controls.Add(grAIM);
			}
			else if(tvSettings.SelectedNode.Text == "Skype")
			{
				this.Controls.Remove(tabControlSettings);
				this.Controls.Remove(grMSN);
				this.Controls.Remove(grYahoo);
				this.Controls.Remove(grGoogle);
				this.Controls.Remove(grICQ);
				this.Controls.Remove(grAIM);
				this.Controls.Remove(grArchive);
				this.Controls.Remove(grConnection);
				this.Controls.Remove(grMSN);
				this.Controls.Remove(grYahooJapan);
				this.Controls.Remove(grAudio);
				this.Controls.Remove(grVideo);
				this.Controls.Remove(grAlert);
				this.Controls.Remove(grPlugins);
				this.Controls.Remove(grPOP3);
				this.Controls.Remove(grFile);
				this.Controls.Remove(grTyping);
				this.Controls.Remove(grAccountIcon);
				grSkype.Location = new System.Drawing.Point(176, 12);
				this.Controls.Add(grSkype);
			}
			else if (e.Node == tvSettings.Nodes[0].Nodes[1])
			{
				this.Controls.Remove(tabControlSettings);
				this.Controls.Remove(grMSN);
				this.Controls.Remove(grYahoo);
				this.Controls.Remove(grGoogle);
				this.Controls.Remove(grICQ);
				this.Controls.Remove(grAIM);
				this.Controls.Remove(grSkype);
				this.Controls.Remove(grConnection);
				this.Controls.Remove(grMSN);
				this.Controls.Remove(grYahooJapan);
				this.Controls.Remove(grAudio);
				this.Controls.Remove(grVideo);
				this.Controls.Remove(grAlert);
				this.Controls.Remove(grFile);
				this.Controls.Remove(grPlugins);
				this.Controls.Remove(grPOP3);
				this.Controls.Remove(grTyping);
				this.Controls.Remove(grAccountIcon);
				grArchive.Location = new System.Drawing.Point(176, 12);
				this.Controls.Add(grArchive);
			}


			// This is a separate if chain, not part of the one above. Every selection is tested
			// against these node positions too, so a node matched above and also matched
			// here ends with this chain's panel shown.
			if(e.Node == tvSettings.Nodes[0].Nodes[4])
			{
				// Child 4 opens the typing panel. A node that matches none of the tests in this
				// chain has indexes 4, 5, 9, 2, 3, 6, 7 and 8 all read, so the first root needs at
				// least ten children or the TreeNodeCollection indexer throws
				// ArgumentOutOfRangeException.
				this.Controls.Remove(tabControlSettings);
				this.Controls.Remove(grMSN);
				this.Controls.Remove(grYahoo);
				this.Controls.Remove(grGoogle);
				this.Controls.Remove(grICQ);
				this.Controls.Remove(grAIM);
				this.Controls.Remove(grSkype);
				this.Controls.Remove(grArchive);
				this.Controls.Remove(grConnection);
				this.Controls.Remove(grMSN);
				this.Controls.Remove(grYahooJapan);
				this.Controls.Remove(grPlugins);
				this.Controls.Remove(grPOP3);
				this.Controls.Remove(grAudio);
				this.Controls.Remove(grVideo);
				this.Controls.Remove(grFile);
				this.Controls.Remove(grAlert);
				this.Controls.Remove(grAccountIcon);
				grTyping.Location = new System.Drawing.Point(176, 12);
				this.Controls.Add(grTyping);
				// AutoSize is set each time the typing panel opens; once it is on, setting it
				// again changes nothing.
				this.chkShowTypingMessage.AutoSize = true;
				this.chkUpdateInactiveTyping.AutoSize = true;
			}
			else if(e.Node == tvSettings.Nodes[0].Nodes[5])
			{
				this.Controls.Remove(tabControlSettings);
				this.Controls.Remove(grMSN);
				this.Controls.Remove(grYahoo);
				this.Controls.Remove(grGoogle);
				this.Controls.Remove(grICQ);
				this.Controls.Remove(grAIM);
				this.Controls.Remove(grSkype);
				this.Controls.Remove(grArchive);
				this.Controls.Remove(grConnection);
				this.Controls.Remove(grMSN);
				this.Controls.Remove(grYahooJapan);
				this.Controls.Remove(grPlugins);
				this.Controls.Remove(grPOP3);
				this.Controls.Remove(grAudio);
				this.Controls.Remove(grVideo);
				this.Controls.Remove(grFile);
				this.Controls.Remove(grTyping);
				this.Controls.Remove(grAccountIcon);
				grAlert.Location = new System.Drawing.Point(176, 12);
				this.Controls.Add(grAlert);
			}
			else if(e.Node == tvSettings.Nodes[0].Nodes[9])
			{
				this.Controls.Remove(tabControlSettings);
				this.Controls.Remove(grMSN);
				this.Controls.Remove(grYahoo);
				this.Controls.Remove(grGoogle);
				this.Controls.Remove(grICQ);
				this.Controls.Remove(grAIM);
				this.Controls.Remove(grSkype);
				this.Controls.Remove(grArchive);
				this.Controls.Remove(grConnection);
				this.Controls.Remove(grMSN);
				this.Controls.Remove(grYahooJapan);
				this.Controls.Remove(grPlugins);
				this.Controls.Remove(grPOP3);
				this.Controls.Remove(grAlert);
				this.Controls.Remove(grVideo);
				this.Controls.Remove(grFile);
				this.Controls.Remove(grAudio);
				this.Controls.Remove(grTyping);
				// Child 9 opens the avatar panel; frmSettingPreference_Load selects this same node
				// when the form is opened from the profile menu item.
				grAccountIcon.Location = new System.Drawing.Point(176, 12);
				this.Controls.Add(grAccountIcon);
			}
			else if(e.Node == tvSettings.Nodes[0].Nodes[2])
			{
				// The remaining positions use ShowPage, which removes the same set of panels as
				// the hand-written branches above.
				ShowPage(grPlugins);
			}
			else if(e.Node == tvSettings.Nodes[0].Nodes[3])
			{
				ShowPage(grPOP3);
			}
			else if(e.Node == tvSettings.Nodes[0].Nodes[6])
			{
				ShowPage(grAudio);
			}
			else if(e.Node == tvSettings.Nodes[0].Nodes[7])
			{
				ShowPage(grVideo);
			}
			else if(e.Node == tvSettings.Nodes[0].Nodes[8])
			{
				ShowPage(grFile);
			}

		}

		private void btBrowseThisFile_Click(object sender, System.EventArgs e)
		{
			// Only OK copies the chosen folder; Cancel leaves txtThisFolder unchanged, and nothing
			// here enables btNetSave.
			if(this.folderBrowserDialog1.ShowDialog()==DialogResult.OK)
			{
				this.txtThisFolder.Text = this.folderBrowserDialog1.SelectedPath;
			}
		}

		private void chkVirusScanFile_CheckedChanged(object sender, System.EventArgs e)
		{
			// Any toggle counts as an unsaved change, so Save is enabled before the dependent
			// controls are updated.
			btNetSave.Enabled = true;
			// The scanner path box and its browse button are usable only while scanning is on;
			// switching it off disables them but keeps their text.
			if(chkVirusScanFile.Checked)
			{
				txtVirusScaner.Enabled = true;
				btBrowseVisrusFile.Enabled = true;
			}
			else
			{
				txtVirusScaner.Enabled = false;
				btBrowseVisrusFile.Enabled = false;
			}
		}

		private void btBrowseVisrusFile_Click(object sender, System.EventArgs e)
		{
			// The filter is set on the shared ofdSettingPreference dialog and stays there, so
			// later uses of that dialog start with the executable filter unless they set their
			// own.
			ofdSettingPreference.Filter = "Application Files(*.exe)|*.exe|All Files(*.*)|*.*";
			if(ofdSettingPreference.ShowDialog() == DialogResult.OK)
			{
				txtVirusScaner.Text = ofdSettingPreference.FileName;
			}
		}

		private void chkPlayRingstone_CheckedChanged(object sender, System.EventArgs e)
		{
			// Unlike the other toggles in this form, this one leaves btNetSave as it is.
			if(chkPlayRingstone.Checked)
			{
				txtFileRingstone.Enabled = true;
				btBrowseRingstone.Enabled = true;
			}
			else
			{
				txtFileRingstone.Enabled = false;
				btBrowseRingstone.Enabled = false;
			}
		}

		private void btBrowseRingstone_Click(object sender, System.EventArgs e)
		{
			// No Filter is set here, so the dialog shows whatever filter it last had, for example
			// the executable filter once btBrowseVisrusFile_Click has run.
			if(ofdSettingPreference.ShowDialog() == DialogResult.OK)
			{
				txtFileRingstone.Text = ofdSettingPreference.FileName;
			}
		}

		private void chkAuthenSkype_CheckedChanged(object sender, System.EventArgs e)
		{
			btNetSave.Enabled = true;
			// User and password boxes follow the checkbox; disabling them keeps what was typed.
			if(chkAuthenSkype.Checked)
			{
				txtUserSkype.Enabled = true;
				txtPassSkype.Enabled = true;
			}
			else
			{
				txtUserSkype.Enabled = false;
				txtPassSkype.Enabled = false;
			}
		}

		private void rdUsingProxyGoogle_CheckedChanged(object sender, System.EventArgs e)
		{
			// Only marks a change; enabling or disabling grSubGoogle is left to
			// rdDetectProxyGoogle_CheckedChanged.
			btNetSave.Enabled = true;
		}

		private void rdDetectProxyGoogle_CheckedChanged(object sender, System.EventArgs e)
		{
			btNetSave.Enabled = true;
			// While automatic detection is chosen, grSubGoogle and every control inside it are
			// disabled; any other choice enables the group again.
			if(rdDetectProxyGoogle.Checked)
			{
				grSubGoogle.Enabled = false;
			}
			else
			{
				grSubGoogle.Enabled = true;
			}
		}

		

		private void chkProxyAuthenGoogle_CheckedChanged(object sender, System.EventArgs e)
		{
			btNetSave.Enabled = true;
			if(chkProxyAuthenGoogle.Checked)
			{
				txtUserGoogle.Enabled = true;
				txtPassGoogle.Enabled = true;
			}
			else
			{
				txtUserGoogle.Enabled = false;
				txtPassGoogle.Enabled = false;
			}
		}

		private void chkEnableAlert_CheckedChanged(object sender, System.EventArgs e)
		{
			btNetSave.Enabled = true;
			// Disabling chkPlayingAlert does not clear its Checked state, so its CheckedChanged
			// does not fire and the sound path, play and browse controls keep whatever enabled
			// state they had.
			if(chkEnableAlert.Checked)
			{
				chkPlayingAlert.Enabled = true;
			}
			else
			{
				chkPlayingAlert.Enabled = false;
			}
		}

		private void chkPlayingAlert_CheckedChanged(object sender, System.EventArgs e)
		{
			btNetSave.Enabled = true;
			// These three controls follow only chkPlayingAlert, not chkEnableAlert.
			if(chkPlayingAlert.Checked)
			{
				txtURLSoundAlert.Enabled = true;
				btPlaySoundAlert.Enabled = true;
				btBrowseAlert.Enabled = true;
			}
			else
			{
				txtURLSoundAlert.Enabled = false;
				btPlaySoundAlert.Enabled = false;
				btBrowseAlert.Enabled = false;
			}
		}

		/// <summary>
		/// Picks one of three layouts in this order: opened from the profile menu item, first run
		/// with no accounts, or normal settings. The profile test comes first, so it wins even when
		/// Program.configInfo.Count is 0.
		/// </summary>
		private void frmSettingPreference_Load(object sender, System.EventArgs e)
		{
			// 100 is only the starting capacity; the list grows past it as needed.
			imageNameDelete = new ArrayList(100);

			rdOtherAccIcon.Enabled = true;
			// The current POP3, avatar and alert settings are read into the *Start fields here,
			// before Program.loadConfig runs further down.
			accPOP3Start = Program.configInfo.AccountPOP3;
			imageNameStart = Program.configInfo.ImageName;
			imageIndexStart = Program.configInfo.PageAccount.IndexImage;
			acofStart = Program.configInfo.AlertContactOffline;
			acoStart = Program.configInfo.AlertContactOnline;
			areStart = Program.configInfo.AlertReceiveEmail;
			armStart = Program.configInfo.AlertReceiveMessange;
			// The tab control is never used as a page here; it is taken off before any panel is
			// placed.
			this.Controls.Remove(tabControlSettings);
			tvSettings.Location = new System.Drawing.Point(10, 19);
			// The owner must be a FrmMain: with another owner the cast throws
			// InvalidCastException, and with no owner the member access throws
			// NullReferenceException.
			if(((FrmMain)Owner).miMyProfile.Checked)
			{
				grNorlefen.Visible = false;
				grAccountIcon.Location = new System.Drawing.Point(176, 12);
				this.Controls.Add(grAccountIcon);
				// The tree points at child 9, the avatar page, and miMyProfile is then unchecked
				// so the next opening takes one of the other paths.
				tvSettings.SelectedNode = tvSettings.Nodes[0].Nodes[9];
				((FrmMain)Owner).miMyProfile.Checked = false;
				tvSettings.Visible = true;
				// The first-run wizard buttons are swapped for the normal Save, Cancel and Close
				// buttons.
				this.Controls.Remove(btBackFirstTime);
				this.Controls.Remove(btNextFirstTime);
				this.Controls.Remove(btCancelFirstTime);
				this.Controls.Add(this.btNetSave);
				this.Controls.Add(this.btNetCancel);
				this.Controls.Add(this.btNetClose);

			}

			else if(Program.configInfo.Count == 0)
			{
				// No accounts yet: the tree is hidden and the form acts as a wizard that starts on
				// the avatar panel, with grNorlefen shown.
				rdOtherAccIcon.Enabled  = true;
				grNorlefen.Visible = true;
				grAccountIcon.Location = new System.Drawing.Point(176, 12);
				this.Controls.Add(grAccountIcon);
				tvSettings.Visible = false;
				this.Controls.Remove(btNetSave);
				this.Controls.Remove(btNetClose);
				this.Controls.Remove(btNetCancel);
				// The three wizard buttons sit in one row at y 435, 88 pixels apart: x 440, 528
				// and 616.
				btBackFirstTime.Location = new System.Drawing.Point(440, 435);
				btNextFirstTime.Location = new System.Drawing.Point(528, 435);
				btCancelFirstTime.Location = new System.Drawing.Point(616, 435);
				btCancelFirstTime.Visible  = true ;
				btBackFirstTime.Visible = true;
				btNextFirstTime.Visible = true;
				

				
			}
			else
			{
				// Normal opening: the connection panel is shown and its tree node is selected and
				// expanded.
				grNorlefen.Visible = false;
				grConnection.Location	= new System.Drawing.Point(176, 12);
				this.Controls.Add(grConnection);
				tvSettings.SelectedNode = tvSettings.Nodes[0].Nodes[0];
				tvSettings.Nodes[0].Nodes[0].Expand();
				tvSettings.Visible = true;
				this.Controls.Remove(btBackFirstTime);
				this.Controls.Remove(btNextFirstTime);
				this.Controls.Remove(btCancelFirstTime);
				this.Controls.Add(this.btNetSave);
				this.Controls.Add(this.btNetCancel);
				this.Controls.Add(this.btNetClose);

			}
			//This performed for clear icon from button list in Account list.
			lvAccountIcon.Items.Clear();
			// Both the list view and the image list are emptied before the reload and
			// loadSettingPreference, so anything they hold afterwards comes from that call.
			ilAccountIcon.Images.Clear();
			Program.loadConfig();
			loadSettingPreference();
			// Filling the controls can set Checked on boxes whose handlers above enable btNetSave;
			// disabling it afterwards makes Save start off until the user changes something.
			btNetSave.Enabled = false;
			Program.skinCrafter.ExcludeWnd(btPlaySoundAlert.Handle.ToInt32(), false);
			// The window size is set last, after all panels and buttons have been placed.
			Size = new Size(725, 501);
		}

		

		
	}
}
