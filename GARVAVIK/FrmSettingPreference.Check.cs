/*
 * Validates the preferences form's input boxes before the settings are accepted. Check walks a
 * fixed list of text and masked boxes in order. At the first box that fails, it selects a node in
 * tvSettings, shows the invalidValue message in the ttValidData tooltip beside that box for five
 * seconds, moves focus there and returns false. Each test runs only while res is still true, so at
 * most one failure is reported per call, and reordering the blocks changes which problem the user
 * sees first. Port boxes are also passed to IsInt, which parses the text as a 32-bit integer and
 * discards the number.
 */
using System.Windows.Forms;

namespace GARVAVIK
{
	public partial class FrmSettingPreference : System.Windows.Forms.Form
	{
		/// <summary>
		/// Returns true only when every box that the guards select passes its test. On failure it
		/// also changes tree selection, tooltip, focus and sometimes the tab as side effects, so it
		/// needs the form's controls to exist and the tree to contain every node path used below.
		/// </summary>
		private bool Check()
		{
			// Starts true; every block is wrapped in if (res), so once one block sets it false the
			// rest are skipped without touching the UI again.
			bool res = true;

			if (res)
			{
				// The Enabled && Visible guard skips this box entirely when it is disabled or
				// hidden, and short-circuit evaluation means ValidDataString is not even called
				// for it then.
				if (this.txtPublicIP.Enabled && this.txtPublicIP.Visible
					&& !this.ValidDataString(this.txtPublicIP.Text))
				{
					// Selecting the tree node reveals the section holding the bad box; if
					// tvSettings has fewer nodes than this path needs, the TreeNodeCollection
					// indexer throws ArgumentOutOfRangeException instead of returning false.
					this.tvSettings.SelectedNode = this.tvSettings.Nodes[0].Nodes[0];
					// An empty title makes the tooltip show the message alone, with no title line
					// above it.
					this.ttValidData.ToolTipTitle = "";
					// ToolTip.Show(text, control, duration) places the balloon relative to the
					// given box and hides it after 5000 milliseconds.
					this.ttValidData.Show(this.invalidValue,
											this.txtPublicIP, 5000);
					this.tabControlSettings.SelectedIndex = 0;
					this.txtPublicIP.Focus();
					// Setting res false here halts every later block, so only this box is
					// reported.
					res = false;
				}
			}
			if (res)
			{
				// Unlike the first block, the nickname is tested with no Enabled or Visible guard,
				// so it is checked even when its box is hidden.
				if (!this.ValidDataString(this.txtNickName.Text))
				{
					this.tvSettings.SelectedNode = this.tvSettings.Nodes[0].Nodes[9];
					this.ttValidData.ToolTipTitle = "";
					this.ttValidData.Show(this.invalidValue,
											this.txtNickName, 5000);
					this.txtNickName.Focus();
					// Tab index 17 is used only by this block; the other blocks pick tab 0, tab 1
					// or leave the tab unchanged.
					this.tabControlSettings.SelectedIndex = 17;
					res = false;
				}
			}
			if (res)
			{
				// Same guarded pattern as the public IP box, repeated for the host, password and
				// user boxes that share tree node Nodes[0].Nodes[0] and tab 0.
				if (this.txtNetHost.Enabled && this.txtNetHost.Visible
					&& !this.ValidDataString(this.txtNetHost.Text))
				{
					this.tvSettings.SelectedNode = this.tvSettings.Nodes[0].Nodes[0];
					this.ttValidData.ToolTipTitle = "";
					this.ttValidData.Show(this.invalidValue,
											this.txtNetHost, 5000);
					this.txtNetHost.Focus();
					this.tabControlSettings.SelectedIndex = 0;
					res = false;
				}
			}
			if (res)
			{
				if (this.txtNetPass.Enabled && this.txtNetPass.Visible
					&& !this.ValidDataString(this.txtNetPass.Text))
				{
					this.tvSettings.SelectedNode = this.tvSettings.Nodes[0].Nodes[0];
					this.ttValidData.ToolTipTitle = "";
					this.ttValidData.Show(this.invalidValue,
											this.txtNetPass, 5000);
					this.txtNetPass.Focus();
					this.tabControlSettings.SelectedIndex = 0;
					res = false;
				}
			}
			if (res)
			{
				if (this.txtNetUser.Enabled && this.txtNetUser.Visible
					&& !this.ValidDataString(this.txtNetUser.Text))
				{
					this.tvSettings.SelectedNode = this.tvSettings.Nodes[0].Nodes[0];
					this.ttValidData.ToolTipTitle = "";
					this.ttValidData.Show(this.invalidValue,
											 this.txtNetUser, 5000);
					this.txtNetUser.Focus();
					this.tabControlSettings.SelectedIndex = 0;
					res = false;
				}
			}
			if (res)
			{
				// In the inner test && binds tighter than ||, so it reads (!ValidDataString &&
				// !flags) || !IsInt. With flags true and text "abc", the first part is false but
				// IsInt fails, so the box is rejected. With flags false and text "8080", the box
				// is still rejected if ValidDataString returns false.
				if (this.maskNetPort.Enabled && this.maskNetPort.Visible
					&& (!this.ValidDataString(this.maskNetPort.Text)
					&& !flags || !IsInt(this.maskNetPort.Text)))
				{
					this.tvSettings.SelectedNode = this.tvSettings.Nodes[0].Nodes[0];
					this.ttValidData.ToolTipTitle = "";
					this.ttValidData.Show(this.invalidValue,
											this.maskNetPort, 5000);
					this.maskNetPort.Focus();
					this.tabControlSettings.SelectedIndex = 0;
					res = false;
				}
			}
			if (res)
			{
				// The pager host has no Enabled or Visible guard and is always tested; this block
				// and the next three move to tab 1.
				if (!this.ValidDataString(this.txtPagerHost.Text))
				{
					// This is a three-level node path, one level below the node used for the
					// network boxes above.
					this.tvSettings.SelectedNode = this.tvSettings.Nodes[0].Nodes[0].Nodes[0];
					this.ttValidData.ToolTipTitle = "";
					this.ttValidData.Show(this.invalidValue,
											this.txtPagerHost, 5000);
					this.txtPagerHost.Focus();
					this.tabControlSettings.SelectedIndex = 1;
					res = false;
				}
			}
			if (res)
			{
				// Only Visible is checked here, so a visible but disabled port box is still
				// validated, with the same (!ValidDataString && !flags) || !IsInt grouping as
				// above.
				if (this.maskPagerPort.Visible)
					if (!this.ValidDataString(this.maskPagerPort.Text) &&
						   !flags || !IsInt(this.maskPagerPort.Text))
					{
						this.tvSettings.SelectedNode = this.tvSettings.Nodes[0].Nodes[0].Nodes[0];
						this.ttValidData.ToolTipTitle = "";
						this.ttValidData.Show(this.invalidValue,
												this.maskPagerPort, 5000);
						this.maskPagerPort.Focus();
						this.tabControlSettings.SelectedIndex = 1;
						res = false;
					}
			}
			if (res)
			{
				if (!this.ValidDataString(this.txtFileHost.Text))
				{
					this.tvSettings.SelectedNode = this.tvSettings.Nodes[0].Nodes[0].Nodes[0];
					this.ttValidData.ToolTipTitle = "";
					this.ttValidData.Show(this.invalidValue,
											this.txtFileHost, 5000);
					this.txtFileHost.Focus();
					this.tabControlSettings.SelectedIndex = 1;
					res = false;
				}
			}
			if (res)
			{
				// The file port has no visibility guard at all, so IsInt runs on its text in every
				// call; an empty box fails because int.TryParse rejects an empty string.
				if (!this.ValidDataString(this.maskFilePort.Text)
					&& !flags || !IsInt(this.maskFilePort.Text))
				{
					this.tvSettings.SelectedNode = this.tvSettings.Nodes[0].Nodes[0].Nodes[0];
					this.ttValidData.ToolTipTitle = "";
					this.ttValidData.Show(this.invalidValue,
											this.maskFilePort, 5000);
					this.maskFilePort.Focus();
					this.tabControlSettings.SelectedIndex = 1;
					res = false;
				}
			}
			if (res)
			{
				if (!this.ValidDataString(this.txtChatRoom.Text))
				{
					this.tvSettings.SelectedNode = this.tvSettings.Nodes[0].Nodes[0].Nodes[0];
					this.ttValidData.ToolTipTitle = "";
					this.ttValidData.Show(this.invalidValue,
											this.txtChatRoom, 5000);
					this.txtChatRoom.Focus();
					this.tabControlSettings.SelectedIndex = 1;
					res = false;
				}
			}
			if (res)
			{
				// From here the proxy blocks select a tree node but do not set
				// tabControlSettings.SelectedIndex, so the tab stays as it was when Check was
				// called.
				if (this.txtHostProxyYahoo.Visible && this.txtHostProxyYahoo.Enabled
					&& !this.ValidDataString(this.txtHostProxyYahoo.Text))
				{
					this.tvSettings.SelectedNode = this.tvSettings.Nodes[0].Nodes[0].Nodes[0];
					this.ttValidData.ToolTipTitle = "";
					this.ttValidData.Show(this.invalidValue,
											this.txtHostProxyYahoo, 5000);
					this.txtHostProxyYahoo.Focus();
					res = false;
				}
			}
			if (res)
			{
				// Visible && Enabled and the port test are combined in one condition; the
				// parentheses keep the || inside the port test, so a hidden or disabled box is
				// never rejected.
				if (this.maskPortProxyYahoo.Visible && this.maskPortProxyYahoo.Enabled
					&& (!this.ValidDataString(this.maskPortProxyYahoo.Text)
					&& !flags || !IsInt(this.maskPortProxyYahoo.Text)))
				{
					this.tvSettings.SelectedNode = this.tvSettings.Nodes[0].Nodes[0].Nodes[0];
					this.ttValidData.ToolTipTitle = "";
					this.ttValidData.Show(this.invalidValue,
											this.maskPortProxyYahoo, 5000);
					this.maskPortProxyYahoo.Focus();
					res = false;
				}
			}
			if (res)
			{
				if (this.txtUserProxyYahoo.Visible && this.txtUserProxyYahoo.Enabled
					&& !this.ValidDataString(this.txtUserProxyYahoo.Text))
				{
					this.tvSettings.SelectedNode = this.tvSettings.Nodes[0].Nodes[0].Nodes[0];
					this.ttValidData.ToolTipTitle = "";
					this.ttValidData.Show(this.invalidValue,
											this.txtUserProxyYahoo, 5000);
					this.txtUserProxyYahoo.Focus();
					res = false;
				}
			}
			if (res)
			{
				if (this.txtPasswordProxyYahoo.Visible && this.txtPasswordProxyYahoo.Enabled
					&& !this.ValidDataString(this.txtPasswordProxyYahoo.Text))
				{
					this.tvSettings.SelectedNode = this.tvSettings.Nodes[0].Nodes[0].Nodes[0];
					this.ttValidData.ToolTipTitle = "";
					this.ttValidData.Show(this.invalidValue,
											this.txtPasswordProxyYahoo, 5000);
					this.txtPasswordProxyYahoo.Focus();
					res = false;
				}
			}
			if (res)
			{
				if (!this.ValidDataString(this.txtPagerHostJapan.Text))
				{
					// A four-level path; the blocks for this second set of pager, file, chat and
					// proxy boxes all select this same node.
					this.tvSettings.SelectedNode = this.tvSettings.Nodes[0].Nodes[0].Nodes[0].Nodes[1];
					this.ttValidData.ToolTipTitle = "";
					this.ttValidData.Show(this.invalidValue,
											this.txtPagerHostJapan, 5000);
					this.txtPagerHostJapan.Focus();
					res = false;
				}
			}
			if (res)
			{
				// Mirrors the pager port check above for the second set of boxes: visibility alone
				// gates it, and IsInt can reject regardless of flags.
				if (this.maskPagerPortJapan.Visible)
					if (!this.ValidDataString(this.maskPagerPortJapan.Text)
						&& !flags || !IsInt(this.maskPagerPortJapan.Text))
					{
						this.tvSettings.SelectedNode = this.tvSettings.Nodes[0].Nodes[0].Nodes[0].Nodes[1];
						this.ttValidData.ToolTipTitle = "";
						this.ttValidData.Show(this.invalidValue,
												this.maskPagerPortJapan, 5000);
						this.maskPagerPortJapan.Focus();
						res = false;
					}
			}
			if (res)
			{
				if (!this.ValidDataString(this.txtFileHostJapan.Text))
				{
					this.tvSettings.SelectedNode = this.tvSettings.Nodes[0].Nodes[0].Nodes[0].Nodes[1];
					this.ttValidData.ToolTipTitle = "";
					this.ttValidData.Show(this.invalidValue,
											this.txtFileHostJapan, 5000);
					this.txtFileHostJapan.Focus();
					res = false;
				}
			}
			if (res)
			{
				// Like maskFilePort, this port box has no guard and is always parsed.
				if (!this.ValidDataString(this.maskFilePortJapan.Text)
					&& !flags || !IsInt(this.maskFilePortJapan.Text))
				{
					this.tvSettings.SelectedNode = this.tvSettings.Nodes[0].Nodes[0].Nodes[0].Nodes[1];
					this.ttValidData.ToolTipTitle = "";
					this.ttValidData.Show(this.invalidValue,
											this.maskFilePortJapan, 5000);
					this.maskFilePortJapan.Focus();
					res = false;
				}
			}
			if (res)
			{
				if (!this.ValidDataString(this.txtChatRoomJapan.Text))
				{
					this.tvSettings.SelectedNode = this.tvSettings.Nodes[0].Nodes[0].Nodes[0].Nodes[1];
					this.ttValidData.ToolTipTitle = "";
					this.ttValidData.Show(this.invalidValue,
											this.txtChatRoomJapan, 5000);
					this.txtChatRoomJapan.Focus();
					res = false;
				}
			}
			if (res)
			{
				if (this.txtHostProxyYahooJapan.Visible && this.txtHostProxyYahooJapan.Enabled
					&& !this.ValidDataString(this.txtHostProxyYahooJapan.Text))
				{
					this.tvSettings.SelectedNode = this.tvSettings.Nodes[0].Nodes[0].Nodes[0].Nodes[1];
					this.ttValidData.ToolTipTitle = "";
					this.ttValidData.Show(this.invalidValue,
											this.txtHostProxyYahooJapan, 5000);
					this.txtHostProxyYahooJapan.Focus();
					res = false;
				}
			}
			if (res)
			{
				// Here !flags is part of the outer guard, so when flags is true the whole check is
				// skipped. Otherwise the text must pass both ValidDataString and IsInt. This
				// differs from the grouping used above, where IsInt still runs when flags is true.
				if (this.maskPortProxyYahooJapan.Visible && !flags)
					if (!this.ValidDataString(this.maskPortProxyYahooJapan.Text)
						|| !IsInt(this.maskPortProxyYahooJapan.Text))
					{
						this.tvSettings.SelectedNode = this.tvSettings.Nodes[0].Nodes[0].Nodes[0].Nodes[1];
						this.ttValidData.ToolTipTitle = "";
						this.ttValidData.Show(this.invalidValue,
												this.maskPortProxyYahooJapan, 5000);
						this.maskPortProxyYahooJapan.Focus();
						res = false;
					}
			}
			if (res)
			{
				if (this.txtUserProxyYahooJapan.Visible && this.txtUserProxyYahooJapan.Enabled
					&& !this.ValidDataString(this.txtUserProxyYahooJapan.Text))
				{
					this.tvSettings.SelectedNode = this.tvSettings.Nodes[0].Nodes[0].Nodes[0].Nodes[1];
					this.ttValidData.ToolTipTitle = "";
					this.ttValidData.Show(this.invalidValue,
											this.txtUserProxyYahooJapan, 5000);
					this.txtUserProxyYahooJapan.Focus();
					res = false;
				}
			}
			if (res)
			{
				if (this.txtPasswordProxyYahooJapan.Visible && this.txtPasswordProxyYahooJapan.Enabled
					&& !this.ValidDataString(this.txtPasswordProxyYahooJapan.Text))
				{
					this.tvSettings.SelectedNode = this.tvSettings.Nodes[0].Nodes[0].Nodes[0].Nodes[1];
					this.ttValidData.ToolTipTitle = "";
					this.ttValidData.Show(this.invalidValue,
											this.txtPasswordProxyYahooJapan, 5000);
					this.txtPasswordProxyYahooJapan.Focus();
					res = false;
				}
			}
			if (res)
			{
				// This host is tested unconditionally; the MSN blocks that follow all select node
				// Nodes[0].Nodes[0].Nodes[1].
				if (!this.ValidDataString(this.txtLogServerMSN.Text))
				{
					this.tvSettings.SelectedNode = this.tvSettings.Nodes[0].Nodes[0].Nodes[1];
					this.ttValidData.ToolTipTitle = "";
					this.ttValidData.Show(this.invalidValue,
											this.txtLogServerMSN, 5000);
					this.txtLogServerMSN.Focus();
					res = false;
				}
			}
			if (res)
			{
				// Uses the (!ValidDataString && !flags) || !IsInt grouping, gated only by Visible.
				if (this.maskPortMSN.Visible)
					if (!this.ValidDataString(this.maskPortMSN.Text)
						&& !flags || !IsInt(this.maskPortMSN.Text))
					{
						this.tvSettings.SelectedNode = this.tvSettings.Nodes[0].Nodes[0].Nodes[1];
						this.ttValidData.ToolTipTitle = "";
						this.ttValidData.Show(this.invalidValue,
												this.maskPortMSN, 5000);
						// res is set before Focus in this block; the order of these two lines does
						// not change the returned value.
						res = false;
						this.maskPortMSN.Focus();
					}
			}
			if (res)
			{
				// The guard is written as nested ifs rather than &&, but the effect is the same: a
				// hidden or disabled box is skipped.
				if (this.txtHostProxyMSN.Visible && this.txtHostProxyMSN.Enabled)
					if (!this.ValidDataString(this.txtHostProxyMSN.Text))
					{
						this.tvSettings.SelectedNode = this.tvSettings.Nodes[0].Nodes[0].Nodes[1];
						this.ttValidData.ToolTipTitle = "";
						this.ttValidData.Show(this.invalidValue,
												this.txtHostProxyMSN, 5000);
						res = false;
						this.txtHostProxyMSN.Focus();
					}
			}
			if (res)
			{
				// Same shape as the other proxy port check that uses !flags in its guard: skipped
				// entirely when flags is true.
				if (this.maskPortProxyMSN.Visible && !flags)
					if (!this.ValidDataString(this.maskPortProxyMSN.Text)
						|| !IsInt(this.maskPortProxyMSN.Text))
					{
						this.tvSettings.SelectedNode = this.tvSettings.Nodes[0].Nodes[0].Nodes[1];
						this.ttValidData.ToolTipTitle = "";
						this.ttValidData.Show(this.invalidValue,
												this.maskPortProxyMSN, 5000);
						res = false;
						this.maskPortProxyMSN.Focus();
					}
			}
			if (res)
			{
				if (this.txtUserProxyMSN.Visible && this.txtUserProxyMSN.Enabled)
					if (!this.ValidDataString(this.txtUserProxyMSN.Text))
					{
						this.tvSettings.SelectedNode = this.tvSettings.Nodes[0].Nodes[0].Nodes[1];
						this.ttValidData.ToolTipTitle = "";
						this.ttValidData.Show(this.invalidValue,
												this.txtUserProxyMSN, 5000);
						res = false;
						this.txtUserProxyMSN.Focus();
					}
			}
			if (res)
			{
				if (this.txtPasswordProxyMSN.Visible && this.txtPasswordProxyMSN.Enabled)
					if (!this.ValidDataString(this.txtPasswordProxyMSN.Text))
					{
						this.tvSettings.SelectedNode = this.tvSettings.Nodes[0].Nodes[0].Nodes[1];
						this.ttValidData.ToolTipTitle = "";
						this.ttValidData.Show(this.invalidValue,
												this.txtPasswordProxyMSN, 5000);
						res = false;
						this.txtPasswordProxyMSN.Focus();
					}
			}
			if (res)
			{
				// These checks cover the boxes under node Nodes[0].Nodes[0].Nodes[2], each skipped
				// unless both enabled and visible.
				if (this.txtHostGoogle.Enabled && this.txtHostGoogle.Visible)
					if (!this.ValidDataString(this.txtHostGoogle.Text))
					{
						this.tvSettings.SelectedNode = this.tvSettings.Nodes[0].Nodes[0].Nodes[2];
						this.ttValidData.ToolTipTitle = "";
						this.ttValidData.Show(this.invalidValue,
												this.txtHostGoogle, 5000);
						res = false;
						this.txtHostGoogle.Focus();
					}
			}
			if (res)
			{
				// Three conditions are spread over two nested ifs: Enabled with !flags first, then
				// Visible, and then both ValidDataString and IsInt must pass.
				if (this.maskPortGoogle.Enabled && !flags)
				{
					if (this.maskPortGoogle.Visible)
						if (!this.ValidDataString(this.maskPortGoogle.Text)
							|| !IsInt(this.maskPortGoogle.Text))
						{
							this.tvSettings.SelectedNode = this.tvSettings.Nodes[0].Nodes[0].Nodes[2];
							this.ttValidData.ToolTipTitle = "";
							this.ttValidData.Show(this.invalidValue,
													this.maskPortGoogle, 5000);
							res = false;
							this.maskPortGoogle.Focus();
						}
				}
			}
			if (res)
			{
				if (this.txtUserGoogle.Enabled && this.txtUserGoogle.Visible)
					if (!this.ValidDataString(this.txtUserGoogle.Text))
					{
						this.tvSettings.SelectedNode = this.tvSettings.Nodes[0].Nodes[0].Nodes[2];
						this.ttValidData.ToolTipTitle = "";
						this.ttValidData.Show(this.invalidValue,
												this.txtUserGoogle, 5000);
						res = false;
						this.txtUserGoogle.Focus();
					}
			}
			if (res)
			{
				if (this.txtPassGoogle.Enabled && this.txtPassGoogle.Visible)
					if (!this.ValidDataString(this.txtPassGoogle.Text))
					{
						this.tvSettings.SelectedNode = this.tvSettings.Nodes[0].Nodes[0].Nodes[2];
						this.ttValidData.ToolTipTitle = "";
						this.ttValidData.Show(this.invalidValue,
												this.txtPassGoogle, 5000);
						this.txtPassGoogle.Focus();
						res = false;
					}
			}
			if (res)
			{
				// The auth host is tested with no guard; the blocks down to the ICQ proxy password
				// all select node Nodes[0].Nodes[0].Nodes[3].
				if (!this.ValidDataString(this.txtAuthHostICQ.Text))
				{
					this.tvSettings.SelectedNode = this.tvSettings.Nodes[0].Nodes[0].Nodes[3];
					this.ttValidData.ToolTipTitle = "";
					this.ttValidData.Show(this.invalidValue,
											this.txtAuthHostICQ, 5000);
					res = false;
					this.txtAuthHostICQ.Focus();
				}
			}
			if (res)
			{
				// This port test has no IsInt call: it fails only when ValidDataString rejects the
				// text and flags is false, so when flags is true any text is accepted.
				if (this.maskAuthPortICQ.Visible)
					if (!this.ValidDataString(this.maskAuthPortICQ.Text)
						&& !flags)
					{
						this.tvSettings.SelectedNode = this.tvSettings.Nodes[0].Nodes[0].Nodes[3];
						this.ttValidData.ToolTipTitle = "";
						this.ttValidData.Show(this.invalidValue,
												this.maskAuthPortICQ, 5000);
						this.maskAuthPortICQ.Focus();
						res = false;
					}
			}
			if (res)
			{
				// The encoding box is tested unconditionally, like the auth host above it.
				if (!this.ValidDataString(this.txtEncodingICQ.Text))
				{
					this.tvSettings.SelectedNode = this.tvSettings.Nodes[0].Nodes[0].Nodes[3];
					this.ttValidData.ToolTipTitle = "";
					this.ttValidData.Show(this.invalidValue,
											this.txtEncodingICQ, 5000);
					this.txtEncodingICQ.Focus();
					res = false;
				}
			}
			if (res)
			{
				if (this.txtHostProxyICQ.Visible && this.txtHostProxyICQ.Enabled
					&& !this.ValidDataString(this.txtHostProxyICQ.Text))
				{
					this.tvSettings.SelectedNode = this.tvSettings.Nodes[0].Nodes[0].Nodes[3];
					this.ttValidData.ToolTipTitle = "";
					this.ttValidData.Show(this.invalidValue,
											this.txtHostProxyICQ, 5000);
					this.txtHostProxyICQ.Focus();
					res = false;
				}
			}
			if (res)
			{
				// When flags is false the text must pass both tests; when flags is true the check
				// is skipped.
				if (this.maskPortProxyICQ.Visible && !flags)
					if (!this.ValidDataString(this.maskPortProxyICQ.Text)
						|| !IsInt(this.maskPortProxyICQ.Text))
					{
						this.tvSettings.SelectedNode = this.tvSettings.Nodes[0].Nodes[0].Nodes[3];
						this.ttValidData.ToolTipTitle = "";
						this.ttValidData.Show(this.invalidValue,
												this.maskPortProxyICQ, 5000);
						res = false;
						this.maskPortProxyICQ.Focus();
					}
			}
			if (res)
			{
				// The external IP is checked only when the box is both enabled and visible.
				if (this.txtExternalIP.Enabled && this.txtExternalIP.Visible)
					if (!this.ValidDataString(this.txtExternalIP.Text))
					{
						this.tvSettings.SelectedNode = this.tvSettings.Nodes[0].Nodes[0].Nodes[3];
						this.ttValidData.ToolTipTitle = "";
						this.ttValidData.Show(this.invalidValue,
												this.txtExternalIP, 5000);
						this.txtExternalIP.Focus();
						res = false;
					}
			}
			if (res)
			{
				if (this.txtUserProxyICQ.Visible && this.txtUserProxyICQ.Enabled
					&& !this.ValidDataString(this.txtUserProxyICQ.Text))
				{
					this.tvSettings.SelectedNode = this.tvSettings.Nodes[0].Nodes[0].Nodes[3];
					this.ttValidData.ToolTipTitle = "";
					this.ttValidData.Show(this.invalidValue,
											this.txtUserProxyICQ, 5000);
					this.txtUserProxyICQ.Focus();
					res = false;
				}
			}
			if (res)
			{
				if (this.txtPasswordProxyICQ.Visible && this.txtPasswordProxyICQ.Enabled
					&& !this.ValidDataString(this.txtPasswordProxyICQ.Text))
				{
					this.tvSettings.SelectedNode = this.tvSettings.Nodes[0].Nodes[0].Nodes[3];
					this.ttValidData.ToolTipTitle = "";
					this.ttValidData.Show(this.invalidValue,
											this.txtPasswordProxyICQ, 5000);
					this.txtPasswordProxyICQ.Focus();
					res = false;
				}
			}
			if (res)
			{
				// Start of the blocks for node Nodes[0].Nodes[0].Nodes[4], in the same order as
				// the preceding group: auth host, auth port, encoding, then proxy host, port, user
				// and password.
				if (!this.ValidDataString(this.txtAuthHostAIM.Text))
				{
					this.tvSettings.SelectedNode = this.tvSettings.Nodes[0].Nodes[0].Nodes[4];
					this.ttValidData.ToolTipTitle = "";
					this.ttValidData.Show(this.invalidValue,
											this.txtAuthHostAIM, 5000);
					this.txtAuthHostAIM.Focus();
					res = false;
				}
			}
			if (res)
			{
				// Same shape as the earlier auth port check: no integer parse, and it is rejected
				// only when ValidDataString fails and flags is false.
				if (this.maskAuthPortAIM.Visible)
					if (!this.ValidDataString(this.maskAuthPortAIM.Text)
						&& !flags)
					{
						this.tvSettings.SelectedNode = this.tvSettings.Nodes[0].Nodes[0].Nodes[4];
						this.ttValidData.ToolTipTitle = "";
						this.ttValidData.Show(this.invalidValue,
												this.maskAuthPortAIM, 5000);
						this.maskAuthPortAIM.Focus();
						res = false;
					}
			}
			if (res)
			{
				if (!this.ValidDataString(this.txtEncodingAIM.Text))
				{
					this.tvSettings.SelectedNode = this.tvSettings.Nodes[0].Nodes[0].Nodes[4];
					this.ttValidData.ToolTipTitle = "";
					this.ttValidData.Show(this.invalidValue,
											this.txtEncodingAIM, 5000);
					this.txtEncodingAIM.Focus();
					res = false;
				}
			}
			if (res)
			{
				if (this.txtHostProxyAIM.Visible && this.txtHostProxyAIM.Enabled
					&& !this.ValidDataString(this.txtHostProxyAIM.Text))
				{
					this.tvSettings.SelectedNode = this.tvSettings.Nodes[0].Nodes[0].Nodes[4];
					this.ttValidData.ToolTipTitle = "";
					this.ttValidData.Show(this.invalidValue,
											this.txtHostProxyAIM, 5000);
					this.txtHostProxyAIM.Focus();
					res = false;
				}
			}
			if (res)
			{
				// Combined guard with the (!ValidDataString && !flags) || !IsInt grouping, so
				// non-numeric text is rejected even when flags is true.
				if (this.maskPortProxyAIM.Visible && this.maskPortProxyAIM.Enabled
					&& (!this.ValidDataString(this.maskPortProxyAIM.Text)
					&& !flags || !IsInt(this.maskPortProxyAIM.Text)))
				{
					this.tvSettings.SelectedNode = this.tvSettings.Nodes[0].Nodes[0].Nodes[4];
					this.ttValidData.ToolTipTitle = "";
					this.ttValidData.Show(this.invalidValue,
											this.maskPortProxyAIM, 5000);
					this.maskPortProxyAIM.Focus();
					res = false;
				}
			}
			if (res)
			{
				if (this.txtUserProxyAIM.Visible && this.txtUserProxyAIM.Enabled
					&& !this.ValidDataString(this.txtUserProxyAIM.Text))
				{
					this.tvSettings.SelectedNode = this.tvSettings.Nodes[0].Nodes[0].Nodes[4];
					this.ttValidData.ToolTipTitle = "";
					this.ttValidData.Show(this.invalidValue,
											this.txtUserProxyAIM, 5000);
					this.txtUserProxyAIM.Focus();
					res = false;
				}
			}
			if (res)
			{
				if (this.txtPasswordProxyAIM.Visible && this.txtPasswordProxyAIM.Enabled
					&& !this.ValidDataString(this.txtPasswordProxyAIM.Text))
				{
					this.tvSettings.SelectedNode = this.tvSettings.Nodes[0].Nodes[0].Nodes[4];
					this.ttValidData.ToolTipTitle = "";
					this.ttValidData.Show(this.invalidValue,
											this.txtPasswordProxyAIM, 5000);
					this.txtPasswordProxyAIM.Focus();
					res = false;
				}
			}
			if (res)
			{
				// The last protocol group uses node Nodes[0].Nodes[0].Nodes[5]; each box here is
				// skipped unless enabled and visible.
				if (this.txtHostSkype.Enabled && this.txtHostSkype.Visible
					&& !this.ValidDataString(this.txtHostSkype.Text))
				{
					this.tvSettings.SelectedNode = this.tvSettings.Nodes[0].Nodes[0].Nodes[5];
					this.ttValidData.ToolTipTitle = "";
					this.ttValidData.Show(this.invalidValue,
											this.txtHostSkype, 5000);
					this.txtHostSkype.Focus();
					res = false;
				}
			}
			if (res)
			{
				// All three conditions are in one guard, so flags being true skips the port
				// entirely, as does a disabled or hidden box.
				if (this.maskPortSkype.Enabled && !flags && this.maskPortSkype.Visible)
					if (!this.ValidDataString(this.maskPortSkype.Text) ||
						!IsInt(this.maskPortSkype.Text))
					{
						this.tvSettings.SelectedNode = this.tvSettings.Nodes[0].Nodes[0].Nodes[5];
						this.ttValidData.ToolTipTitle = "";
						this.ttValidData.Show(this.invalidValue,
												this.maskPortSkype, 5000);
						this.maskPortSkype.Focus();
						res = false;
					}
			}
			if (res)
			{
				if (this.txtUserSkype.Enabled && this.txtUserSkype.Visible)
					if (!this.ValidDataString(this.txtUserSkype.Text))
					{
						this.tvSettings.SelectedNode = this.tvSettings.Nodes[0].Nodes[0].Nodes[5];
						this.ttValidData.ToolTipTitle = "";
						this.ttValidData.Show(this.invalidValue,
												this.txtUserSkype, 5000);
						res = false;
						this.txtUserSkype.Focus();
					}
			}
			if (res)
			{
				if (this.txtPassSkype.Enabled && this.txtPassSkype.Visible)
					if (!this.ValidDataString(this.txtPassSkype.Text))
					{
						this.tvSettings.SelectedNode = this.tvSettings.Nodes[0].Nodes[0].Nodes[5];
						this.ttValidData.ToolTipTitle = "";
						this.ttValidData.Show(this.invalidValue,
												this.txtPassSkype, 5000);
						this.txtPassSkype.Focus();
						res = false;
					}
			}
			if (res)
			{
				// The final check selects Nodes[0].Nodes[5], a sibling of the protocol section
				// rather than a child of it.
				if (this.txtURLSoundAlert.Enabled && this.txtURLSoundAlert.Visible)
					if (!this.ValidDataString(this.txtURLSoundAlert.Text))
					{
						this.tvSettings.SelectedNode = this.tvSettings.Nodes[0].Nodes[5];
						// Unlike the other blocks, ToolTipTitle is left unchanged here, so the
						// tooltip keeps whatever title it last had.
						this.ttValidData.Show(this.invalidValue,
												this.txtURLSoundAlert, 5000);
						res = false;
						this.txtURLSoundAlert.Focus();
					}
			}
			// true here means no selected box failed; skipped boxes count as passing.
			return res;
		}

		/// <summary>
		/// evals if is an integer
		/// </summary>
		/// <param name="t"></param>
		/// <returns></returns>
		private bool IsInt(string t)
		{
			// The parsed number goes into result and is then discarded; only the success flag is
			// returned.
			int result = 0;
			// Parses with int.TryParse's default integer style: "8080" and " -5 " give true, while
			// "", "abc", "80.5" and "99999999999" (above Int32.MaxValue) give false, and null
			// gives false instead of throwing.
			return int.TryParse(t, out result);
		}
	}
}
