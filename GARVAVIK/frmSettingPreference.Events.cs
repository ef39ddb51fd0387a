/*
 * Handles control events on the preference form, mostly by enabling btNetSave so that any edit
 * marks the settings as changed, while a few handlers also enable, show or move dependent
 * controls. The alert page holds shared state: the flags online, offline, message and email record
 * which alert kind lsAlertMeWhen is showing. Switching kinds first writes the on-screen values
 * into Program.configInfo under the old kind, then reuses the same controls for the new kind. The
 * proxy combo handlers for each account page show host, port and option controls based on the
 * selected type text. The port range, sound preview and browse handlers check or fill single
 * values.
 */
using System;
using System.Collections.Generic;
using System.Media;
using System.Windows.Forms;
using System.Drawing;
using System.Drawing.Imaging;
using System.Security.Cryptography;
namespace GARVAVIK
{
    public partial class FrmSettingPreference : System.Windows.Forms.Form
    {
        /// <summary>
        /// Uses one shared set of alert controls for four alert kinds, picked by list index 0 to 3
        /// and guarded by the online, offline, message and email flags. Each branch first stores
        /// the visible control values in Program.configInfo under the kind that was showing. It
        /// then clears panel1, re-adds and places only the controls its own kind uses, and loads
        /// the stored values for the new kind into them. The save must run before the load call,
        /// because loading overwrites the same checkboxes and sound path.
        /// </summary>
        private void lsAlertMeWhen_SelectedIndexChanged(object sender, EventArgs e)
        {
            // Any exception raised while saving, rearranging or loading is caught and dropped, so
            // a failed switch leaves the page as far as it got and shows no error.
            try {
                // Any selection counts as an edit, even re-selecting the kind already shown.
                btNetSave.Enabled = true;
                // The !online guard skips all work when index 0 is already the kind shown, so a
                // repeated selection does not save and reload the same values.
                if (this.lsAlertMeWhen.SelectedIndex == 0 && !online)
                {
                    // Setting this flag before the save is harmless, since the save below checks
                    // only the other three flags. It also marks index 0 as the kind shown for the
                    // next switch.
                    online = true;
                    // Example: the email page is showing (email true) and the user picks index 0.
                    // Offline and message are false, so the email branch stores
                    // chkShowMessageAlert, chkPlayingAlert, chkShowIconAlert and the path into
                    // AlertReceiveEmail and clears email. The online layout is then built and
                    // loaded.
                    if (offline)
                    {
                        // Offline alerts keep three values: the show-message checkbox, the play
                        // checkbox and the sound path.
                        Program.configInfo.AlertContactOffline = new AlertContactOffline(this.chkShowMessageAlert.Checked, this.chkPlayingAlert.Checked,this.txtURLSoundAlert.Text);
                        offline = false;
                    }
                    else 
                        if (message) {
                            // Message alerts store the flashing, play and bottom-message
                            // checkboxes plus the sound path. This is the only kind that reads
                            // chkFlashingAlert and chkShowMessageAlertBottom.
                            Program.configInfo.AlertReceiveMessange = new AlertReceiveMessange(this.chkFlashingAlert.Checked, this.chkPlayingAlert.Checked, this.chkShowMessageAlertBottom.Checked,this.txtURLSoundAlert.Text);
                            message = false;
                    }
                    else if (email)
                    {
                            // Email alerts store show-message, play, chkShowIconAlert and the
                            // sound path.
                            Program.configInfo.AlertReceiveEmail = new AlertReceiveEmail(this.chkShowMessageAlert.Checked, this.chkPlayingAlert.Checked, this.chkShowIconAlert.Checked, this.txtURLSoundAlert.Text);
                            email = false;
                    }
                 
                   // Removing all eight alert controls first means each layout only re-adds what
                   // it needs. Controls used only by the previous kind, such as chkFlashingAlert
                   // or chkShowIconAlert, therefore do not stay on the panel.
                   this.removeControlAlert();
                    // Online layout: the sound row (play checkbox, path box, play and browse
                    // buttons) sits at y 232 with left edges at x 40, 144, 344 and 384. The
                    // show-message checkbox goes above it at y 200.
                    this.chkPlayingAlert.Location = new System.Drawing.Point(40, 232);
                    this.txtURLSoundAlert.Location = new System.Drawing.Point(144, 232);
                    this.btPlaySoundAlert.Location = new System.Drawing.Point(344, 232);
                    this.btBrowseAlert.Location = new System.Drawing.Point(384, 232);
                    this.chkShowMessageAlert.Location = new System.Drawing.Point(40, 200);
                    // The order in which controls are added differs from the tab order. The
                    // TabIndex values below, not the add order, decide keyboard focus order.
                    panel1.Controls.Add(this.chkShowMessageAlert);
                    panel1.Controls.Add(this.txtURLSoundAlert);
                    panel1.Controls.Add(this.chkPlayingAlert);
                    panel1.Controls.Add(this.btPlaySoundAlert);
                    panel1.Controls.Add(this.btBrowseAlert);
                    // Tab order runs from the top checkbox and then left to right along the sound
                    // row.
                    this.chkShowMessageAlert.TabIndex = 3;
                    this.chkPlayingAlert.TabIndex = 4;
                    this.txtURLSoundAlert.TabIndex = 5;
                    this.btPlaySoundAlert.TabIndex = 6;
                    this.btBrowseAlert.TabIndex = 7;
                       // Fills the re-added controls from the stored online settings. The previous
                       // kind's values were already kept by the save above.
                       this.loadAlertOnline(Program.configInfo.AlertContactOnline);
                       
                     
                }
                // Index 1 uses the same layout as index 0. Only the kind saved on leaving and the
                // settings loaded differ.
                if (this.lsAlertMeWhen.SelectedIndex == 1 && !offline)
                 {
                     offline = true;
                     // Here the save chain is an explicit if/else block, but it still stores at
                     // most one previous kind, checked in the order online, message, email.
                     if (online) {
                            Program.configInfo.AlertContactOnline = new AlertContactOnline(this.chkShowMessageAlert.Checked, this.chkPlayingAlert.Checked,this.txtURLSoundAlert.Text);
                            online = false;
                     }
                     else
                     {
                         if (message)
                         {
                                 Program.configInfo.AlertReceiveMessange = new AlertReceiveMessange(this.chkFlashingAlert.Checked, this.chkPlayingAlert.Checked, this.chkShowMessageAlertBottom.Checked,this.txtURLSoundAlert.Text);
                                 message = false;
                         }
                         else if (email)
                         {
                                 Program.configInfo.AlertReceiveEmail = new AlertReceiveEmail(this.chkShowMessageAlert.Checked, this.chkPlayingAlert.Checked, this.chkShowIconAlert.Checked, this.txtURLSoundAlert.Text);
                                 email = false;
                         }
                     }
                     // The layout matches the online page, since both kinds keep the same three
                     // values.
                     this.removeControlAlert();
                     this.chkPlayingAlert.Location = new System.Drawing.Point(40, 232);
                     this.txtURLSoundAlert.Location = new System.Drawing.Point(144, 232);
                     this.btPlaySoundAlert.Location = new System.Drawing.Point(344, 232);
                     this.btBrowseAlert.Location = new System.Drawing.Point(384, 232);
                     this.chkShowMessageAlert.Location = new System.Drawing.Point(40, 200);
                     panel1.Controls.Add(this.chkShowMessageAlert);
                     panel1.Controls.Add(this.txtURLSoundAlert);
                     panel1.Controls.Add(this.chkPlayingAlert);
                     panel1.Controls.Add(this.btPlaySoundAlert);
                     panel1.Controls.Add(this.btBrowseAlert);
                     this.chkShowMessageAlert.TabIndex = 3;
                     this.chkPlayingAlert.TabIndex = 4;
                     this.txtURLSoundAlert.TabIndex = 5;
                     this.btPlaySoundAlert.TabIndex = 6;
                     this.btBrowseAlert.TabIndex = 7;
                    // Loads the stored offline settings into the shared controls.
                    this.loadAlertOffline(Program.configInfo.AlertContactOffline);
                }
                // Index 2, the message kind, is the only layout that shows chkFlashingAlert and
                // chkShowMessageAlertBottom.
                if (this.lsAlertMeWhen.SelectedIndex == 2 && !message)
                {
                    message = true;
                    if (online)
                    {
                            // Leaving the online or offline page stores the same three values
                            // those pages show. Leaving the email page also stores
                            // chkShowIconAlert.
                            Program.configInfo.AlertContactOnline = new AlertContactOnline(this.chkShowMessageAlert.Checked, this.chkPlayingAlert.Checked,this.txtURLSoundAlert.Text);
                            online = false;
                    }
                    else
                        if (offline)
                        {
                                Program.configInfo.AlertContactOffline = new AlertContactOffline(this.chkShowMessageAlert.Checked, this.chkPlayingAlert.Checked,this.txtURLSoundAlert.Text);
                                offline = false;
                        }
                        else if (email)
                        {
                                Program.configInfo.AlertReceiveEmail = new AlertReceiveEmail(this.chkShowMessageAlert.Checked, chkPlayingAlert.Checked, chkShowIconAlert.Checked,this.txtURLSoundAlert.Text);
                                email = false;
                        }
                    this.removeControlAlert();
                    // Message layout: flashing checkbox at y 200, sound row at y 232,
                    // bottom-message checkbox at y 264.
                    this.chkFlashingAlert.Location = new System.Drawing.Point(40, 200);
                    this.chkPlayingAlert.Location = new System.Drawing.Point(40, 232);
                    this.txtURLSoundAlert.Location = new System.Drawing.Point(144, 232);
                    this.btPlaySoundAlert.Location = new System.Drawing.Point(344, 232);
                    this.btBrowseAlert.Location = new System.Drawing.Point(384, 232);
                    this.chkShowMessageAlertBottom.Location = new System.Drawing.Point(40, 264);
                    // Both checkboxes are made visible before being added, so the page shows them
                    // whatever Visible state they were left in.
                    this.chkFlashingAlert.Visible = true;
                    this.chkShowMessageAlertBottom.Visible = true;
                    panel1.Controls.Add(this.chkFlashingAlert);
                    panel1.Controls.Add(this.txtURLSoundAlert);
                    panel1.Controls.Add(this.chkPlayingAlert);
                    panel1.Controls.Add(this.btPlaySoundAlert);
                    panel1.Controls.Add(this.btBrowseAlert);
                    panel1.Controls.Add(this.chkShowMessageAlertBottom);
                    this.chkFlashingAlert.TabIndex = 3;
                    this.chkPlayingAlert.TabIndex = 4;
                    this.txtURLSoundAlert.TabIndex = 5;
                    this.btPlaySoundAlert.TabIndex = 6;
                    this.btBrowseAlert.TabIndex = 7;
                    this.chkShowMessageAlertBottom.TabIndex = 8;
                    // Loads the stored message-alert settings into the rearranged controls.
                    this.loadAlertReceiveMessage(Program.configInfo.AlertReceiveMessange);
                }
                // Index 3, the email kind, moves the sound row up to y 200 and puts
                // chkShowMessageAlert below it at y 232.
                if (this.lsAlertMeWhen.SelectedIndex == 3 && !email)
                {
                    email = true;
                    if (online)
                    {
                        Program.configInfo.AlertContactOnline=new AlertContactOnline(this.chkShowMessageAlert.Checked,chkPlayingAlert.Checked,txtURLSoundAlert.Text);
                        online = false;
                    }
                    else
                        if (offline)
                        {
                            Program.configInfo.AlertContactOffline = new AlertContactOffline(this.chkShowMessageAlert.Checked,chkPlayingAlert.Checked,txtURLSoundAlert.Text);
                            offline = false;
                        }
                        else if (message)
                        {
                            Program.configInfo.AlertReceiveMessange = new AlertReceiveMessange(this.chkFlashingAlert.Checked, this.chkPlayingAlert.Checked, this.chkShowMessageAlertBottom.Checked,this.txtURLSoundAlert.Text);
                            message = false;
                        }
                    this.removeControlAlert();
                    this.chkPlayingAlert.Location = new System.Drawing.Point(40, 200);
                    this.txtURLSoundAlert.Location = new System.Drawing.Point(144, 200);
                    this.btPlaySoundAlert.Location = new System.Drawing.Point(344, 200);
                    this.btBrowseAlert.Location = new System.Drawing.Point(384, 200);
                    // chkShowIconAlert is placed at y 264 and added to the panel, but it is set
                    // hidden. Only the sound row and the show-message checkbox appear.
                    this.chkShowIconAlert.Location = new System.Drawing.Point(40, 264);
                    this.chkShowMessageAlert.Location = new System.Drawing.Point(40, 232);
                    this.chkShowIconAlert.Visible = false;
                    panel1.Controls.Add(this.txtURLSoundAlert);
                    panel1.Controls.Add(this.chkPlayingAlert);
                    panel1.Controls.Add(this.btPlaySoundAlert);
                    panel1.Controls.Add(this.btBrowseAlert);
                    panel1.Controls.Add(this.chkShowIconAlert);
                    panel1.Controls.Add(this.chkShowMessageAlert);
                    this.chkPlayingAlert.TabIndex = 4;
                    this.txtURLSoundAlert.TabIndex = 5;
                    this.btPlaySoundAlert.TabIndex = 6;
                    this.btBrowseAlert.TabIndex = 7;
                    this.chkShowIconAlert.TabIndex = 8;
                    this.chkShowMessageAlert.TabIndex = 9;
                    // When leaving this page, chkShowIconAlert.Checked is still read by the save
                    // lines even while the checkbox is hidden.
                    this.loadAlertReceiveEmail(Program.configInfo.AlertReceiveEmail);
                    
                }
            }
            catch (Exception) { }
        }
        /// <summary>
        /// Detaches every control the alert layouts use from panel1. The controls remain in the
        /// form's fields, so the switch handler can re-add, move and reload them. Each removal
        /// targets a control that may not be on the panel for the current layout, so one call
        /// covers every layout.
        /// </summary>
        private void removeControlAlert() {
            panel1.Controls.Remove(this.chkShowMessageAlert);
            panel1.Controls.Remove(this.chkShowIconAlert);
            panel1.Controls.Remove(this.chkPlayingAlert);
            panel1.Controls.Remove(this.txtURLSoundAlert);
            panel1.Controls.Remove(this.btPlaySoundAlert);
            panel1.Controls.Remove(this.chkFlashingAlert);
            panel1.Controls.Remove(this.btBrowseAlert);
            panel1.Controls.Remove(this.chkShowMessageAlertBottom);
        }
        /// <summary>
        /// Lets the user pick the alert sound. The filter limits the dialog to .wav files, which
        /// matches the SoundPlayer used for preview. Cancelling keeps the current path. Accepting
        /// writes it to txtURLSoundAlert, whose TextChanged handler then enables btNetSave.
        /// </summary>
        private void btBrowseAlert_Click(object sender, EventArgs e)
        {
            ofdSettingPreference.Filter = "WAV file|*.wav";
            if (ofdSettingPreference.ShowDialog() == DialogResult.OK)
            {
                this.txtURLSoundAlert.Text = this.ofdSettingPreference.FileName;
            }
        }
       

        /// <summary>
        /// Like the many one-line handlers below, this only enables btNetSave so an edit to this
        /// field marks the settings as changed. None of these handlers check the value entered.
        /// </summary>
        private void txtAuthHostICQ_TextChanged(object sender, EventArgs e)
        {
            btNetSave.Enabled = true;
        }
        private void txtPublicIP_TextChanged(object sender, EventArgs e)
        {
            btNetSave.Enabled = true;
        }

       

     

        /// <summary>
        /// Keeps the port range ordered. Example: end is 4000 and start is raised to 4001, so the
        /// invalid message is shown and start is set back to 4000. Assigning Value raises this
        /// handler once more, but then start equals end and nothing further happens.
        /// </summary>
        private void domStartPort_ValueChanged(object sender, EventArgs e)
        {
            btNetSave.Enabled = true;
            if (domStartPort.Value > domEndPort.Value) {
                OMMessageBox ms = new OMMessageBox();
                ms.Show(invalid); 
                domStartPort.Value = domEndPort.Value;
            }
        }

     

        /// <summary>
        /// Previews the sound named in txtURLSoundAlert.
        /// </summary>
        private void btPlaySoundAlert_Click(object sender, EventArgs e)
        {
            // Makes a relative path in the box resolve against Program.PathApp. This changes the
            // working directory for the whole process, not just for this call.
            Environment.CurrentDirectory = Program.PathApp;
            try
            {
                // An empty path shows invalidValue instead of creating a player.
                if (txtURLSoundAlert.Text != "")
                {
                    // If the file is missing or cannot be read as a wave sound, the player throws.
                    // The catch below turns that into a message instead of an unhandled error.
                    System.Media.SoundPlayer play = new System.Media.SoundPlayer(txtURLSoundAlert.Text);
                    play.Play();
                }
                else
                {
                    OMMessageBox ms = new OMMessageBox();
                    ms.Show(invalidValue);
                }
            }
            catch
            {
                OMMessageBox ms = new OMMessageBox();
                ms.Show("Can not play this file.");
            }
        }


       

        /// <summary>
        /// Mirror of the start-port check: if end drops below start, end is raised back to start.
        /// Example: start 5000 and end lowered to 4999, so end returns to 5000 after the message.
        /// </summary>
        private void domEndPort_ValueChanged(object sender, EventArgs e)
        {
            btNetSave.Enabled = true;
            if (domStartPort.Value > domEndPort.Value)
            {
                OMMessageBox ms = new OMMessageBox();
                ms.Show(invalid); 
                domEndPort.Value = domStartPort.Value;
            }
        }

        /// <summary>
        /// The public IP is typed in only while it is not detected automatically.
        /// </summary>
        private void chkAutodetect_CheckedChanged(object sender, EventArgs e)
        {
            btNetSave.Enabled = true;
            txtPublicIP.Enabled = !chkAutodetect.Checked;
        }

        /// <summary>
        /// The start and end port spinners can be edited only while chkManual is checked. Their
        /// values are kept while they are disabled.
        /// </summary>
        private void chkManual_CheckedChanged(object sender, EventArgs e)
        {
            btNetSave.Enabled = true;
            domStartPort.Enabled = chkManual.Checked;
            domEndPort.Enabled = chkManual.Checked;
        }

        /// <summary>
        /// Used by the proxy type and the authentication box: host, port and authentication apply
        /// only with a proxy, user and password only with authentication as well.
        /// </summary>
        private void cbNetProxyTpe_SelectedIndexChanged(object sender, EventArgs e)
        {
            btNetSave.Enabled = true;
            // No Proxy is matched by its display text, so any other item, or renamed text, counts
            // as a proxy.
            bool proxy = cbNetProxyTpe.Text != "No Proxy";
            txtNetHost.Enabled = proxy;
            maskNetPort.Enabled = proxy;
            cbNetworkAuthen.Enabled = proxy;
            // Example: with No Proxy selected, user and password stay disabled even if
            // cbNetworkAuthen is still checked.
            txtNetUser.Enabled = proxy && cbNetworkAuthen.Checked;
            txtNetPass.Enabled = proxy && cbNetworkAuthen.Checked;
        }

        private void txtNetHost_TextChanged(object sender, EventArgs e)
        {
            btNetSave.Enabled = true;
        }

        private void txtNetUser_TextChanged(object sender, EventArgs e)
        {
            btNetSave.Enabled = true;
        }

        private void txtNetPass_TextChanged(object sender, EventArgs e)
        {
            btNetSave.Enabled = true;
        }
        private void flatTextBox1_TextChanged(object sender, EventArgs e)
        {
            btNetSave.Enabled = true;
        }

        /// <summary>
        /// Three radio buttons choose the account icon mode. Each handler acts only when its own
        /// button becomes checked, so the event for the button being unchecked only enables
        /// btNetSave.
        /// </summary>
        private void rdDefaulAccIcon_CheckedChanged(object sender, EventArgs e)
        {
            btNetSave.Enabled = true;
            // Default mode keeps the icon list and picture usable but turns off adding a custom
            // avatar.
            if (rdDefaulAccIcon.Checked) {
                btAddAvatar.Enabled = false;
                lvAccountIcon.Enabled = true;
                pbAccountIcon.Visible = true;
                // btRemoveAvatar is enabled only when a picture is shown. With no image it keeps
                // the state it already had.
                if (pbAccountIcon.Image != null)
                    btRemoveAvatar.Enabled = true;
            }
        }

        /// <summary>
        /// This mode differs from the default mode only by enabling btAddAvatar.
        /// </summary>
        private void rdOtherAccIcon_CheckedChanged(object sender, EventArgs e)
        {
            btNetSave.Enabled = true;
            if (rdOtherAccIcon.Checked)
            {
                btAddAvatar.Enabled = true;
                lvAccountIcon.Enabled = true;
                pbAccountIcon.Visible = true;
                if (pbAccountIcon.Image != null)
                    btRemoveAvatar.Enabled = true;
            }
        }

        /// <summary>
        /// The no-icon mode hides the picture and disables every avatar control, including remove.
        /// </summary>
        private void rdDoNotAccIcon_CheckedChanged(object sender, EventArgs e)
        {
            btNetSave.Enabled = true;
            if (rdDoNotAccIcon.Checked) {
                pbAccountIcon.Visible = false;
                btAddAvatar.Enabled = false;
                lvAccountIcon.Enabled = false;
                btRemoveAvatar.Enabled = false;
            }
        }
       
     
        private void txtPagerHost_TextChanged(object sender, EventArgs e)
        {
            btNetSave.Enabled = true;
        }

        private void txtFileHost_TextChanged(object sender, EventArgs e)
        {
            btNetSave.Enabled = true;
        }

        private void maskFilePort_TextChanged(object sender, EventArgs e)
        {
            btNetSave.Enabled = true;
        }

        private void txtChatRoom_TextChanged(object sender, EventArgs e)
        {
            btNetSave.Enabled = true;
        }
        /// <summary>
        /// Hides the options group and the host and port controls, so each selection handled by
        /// cbYahooProxy_SelectedIndexChanged only has to turn on what it needs.
        /// </summary>
        private void ApplyControlForcbYahooProxy()
        {
            grProxyOptionsYahoo.Visible = false;
            lbHostProxyYahoo.Visible = false;
            txtHostProxyYahoo.Visible = false;
            lbPortProxyYahoo.Visible = false;
            maskPortProxyYahoo.Visible = false;
        }
        /// <summary>
        /// Shows proxy controls according to the selected type text. Global or no proxy shows
        /// nothing, SOCKS4 shows host and port, and SOCKS5 or HTTP also show the options group. Any
        /// other text leaves everything hidden after the reset.
        /// </summary>
        private void cbYahooProxy_SelectedIndexChanged(object sender, EventArgs e)
        {
            btNetSave.Enabled = true;
            ApplyControlForcbYahooProxy();
            if (cbYahooProxy.Text == "Use Global Proxy Settings" || cbYahooProxy.Text == "No Proxy")
            {
                grProxyOptionsYahoo.Visible = false;
            }
            else if (cbYahooProxy.Text == "SOCKS4")
            {
                lbHostProxyYahoo.Visible = true;
                txtHostProxyYahoo.Visible = true;
                lbPortProxyYahoo.Visible = true;
                maskPortProxyYahoo.Visible = true;
            }
            else if (cbYahooProxy.Text == "SOCKS5" || cbYahooProxy.Text == "HTTP")
            {
                lbHostProxyYahoo.Visible = true;
                txtHostProxyYahoo.Visible = true;
                lbPortProxyYahoo.Visible = true;
                maskPortProxyYahoo.Visible = true;
                grProxyOptionsYahoo.Visible = true;
                // This step only disables the user and password controls. When authentication is
                // checked, they keep the enabled state set by
                // cbYahooAuthentication_CheckedChanged.
                if (!cbYahooAuthentication.Checked)
                {
                    lbUserProxyYahoo.Enabled = false;
                    txtUserProxyYahoo.Enabled = false;
                    lbPasswordProxyYahoo.Enabled = false;
                    txtPasswordProxyYahoo.Enabled = false;
                }
            }
        }

        /// <summary>
        /// Enables the user and password controls exactly when the authentication box is checked,
        /// whatever proxy type is selected.
        /// </summary>
        private void cbYahooAuthentication_CheckedChanged(object sender, EventArgs e)
        {
            btNetSave.Enabled = true;
            if (cbYahooAuthentication.Checked)
            {
                lbUserProxyYahoo.Enabled = true;
                txtUserProxyYahoo.Enabled = true;
                lbPasswordProxyYahoo.Enabled = true;
                txtPasswordProxyYahoo.Enabled = true;
            }
            else {
                lbUserProxyYahoo.Enabled = false;
                txtUserProxyYahoo.Enabled = false;
                lbPasswordProxyYahoo.Enabled = false;
                txtPasswordProxyYahoo.Enabled = false;
            }

        }

        /// <summary>
        /// The voice, video and file transfer checkboxes on each account page have no logic here
        /// beyond enabling btNetSave.
        /// </summary>
        private void chkVoidChat_CheckedChanged(object sender, EventArgs e)
        {
            btNetSave.Enabled = true;
        }

        private void chkVideoChat_CheckedChanged(object sender, EventArgs e)
        {
            btNetSave.Enabled = true;
        }

        private void chkFileTransfer_CheckedChanged(object sender, EventArgs e)
        {
            btNetSave.Enabled = true;
        }

    
        private void chkFlashingAlert_CheckedChanged(object sender, EventArgs e)
        {
            btNetSave.Enabled = true;
        }

        private void chkShowMessageAlert_CheckedChanged(object sender, EventArgs e)
        {
            btNetSave.Enabled = true;
        }

        private void txtURLSoundAlert_TextChanged(object sender, EventArgs e)
        {
            btNetSave.Enabled = true;
        }

        private void chkShowMessageAlertBottom_CheckedChanged(object sender, EventArgs e)
        {
            btNetSave.Enabled = true;
        }

        private void chkShowIconAlert_CheckedChanged(object sender, EventArgs e)
        {
            btNetSave.Enabled = true;
        }

        private void txtPagerHostJapan_TextChanged(object sender, EventArgs e)
        {
            btNetSave.Enabled = true;
        }

        private void maskPagerPortJapan_TextChanged(object sender, EventArgs e)
        {
            btNetSave.Enabled = true;
        }

        private void txtFileHostJapan_TextChanged(object sender, EventArgs e)
        {
            btNetSave.Enabled = true;
        }

        private void maskFilePortJapan_TextChanged(object sender, EventArgs e)
        {
            btNetSave.Enabled = true;
        }

        private void txtChatRoomJapan_TextChanged(object sender, EventArgs e)
        {
            btNetSave.Enabled = true;
        }
        /// <summary>
        /// Same reset as ApplyControlForcbYahooProxy, applied to the Japan page controls.
        /// </summary>
        private void ApplyControlForcbYahooJapanProxy()
        {
            grProxyOptionsYahooJapan.Visible = false;
            lbHostProxyYahooJapan.Visible = false;
            txtHostProxyYahooJapan.Visible = false;
            lbPortProxyYahooJapan.Visible = false;
            maskPortProxyYahooJapan.Visible = false;
        }
        /// <summary>
        /// Same rules as cbYahooProxy_SelectedIndexChanged, applied to the Japan controls with
        /// cbYahooJapanAuthentication as the authentication box.
        /// </summary>
        private void cbYahooProxyJapan_SelectedIndexChanged(object sender, EventArgs e)
        {
            btNetSave.Enabled = true;
            ApplyControlForcbYahooJapanProxy();
            if (cbYahooProxyJapan.Text == "Use Global Proxy Settings" || cbYahooProxyJapan.Text == "No Proxy")
            {
                grProxyOptionsYahooJapan.Visible = false;
            }
            else if (cbYahooProxyJapan.Text == "SOCKS4")
            {
                lbHostProxyYahooJapan.Visible = true;
                txtHostProxyYahooJapan.Visible = true;
                lbPortProxyYahooJapan.Visible = true;
                maskPortProxyYahooJapan.Visible = true;
            }
            else if (cbYahooProxyJapan.Text == "SOCKS5" || cbYahooProxyJapan.Text == "HTTP")
            {
                lbHostProxyYahooJapan.Visible = true;
                txtHostProxyYahooJapan.Visible = true;
                lbPortProxyYahooJapan.Visible = true;
                maskPortProxyYahooJapan.Visible = true;
                grProxyOptionsYahooJapan.Visible = true;
                // As on the other page, user and password are only disabled here and are never
                // re-enabled by a proxy type change.
                if (!cbYahooJapanAuthentication.Checked)
                {
                    lbUserProxyYahooJapan.Enabled = false;
                    txtUserProxyYahooJapan.Enabled = false;
                    lbPasswordProxyYahooJapan.Enabled = false;
                    txtPasswordProxyYahooJapan.Enabled = false;
                }
            }
        }
        /// <summary>
        /// Mirrors cbYahooAuthentication_CheckedChanged for the Japan proxy user and password
        /// controls.
        /// </summary>
        private void cbYahooJapanAuthentication_CheckedChanged(object sender, EventArgs e)
        {
            btNetSave.Enabled = true;
            if (cbYahooJapanAuthentication.Checked)
            {
                lbUserProxyYahooJapan.Enabled = true;
                txtUserProxyYahooJapan.Enabled = true;
                lbPasswordProxyYahooJapan.Enabled = true;
                txtPasswordProxyYahooJapan.Enabled = true;
            }
            else {
                lbUserProxyYahooJapan.Enabled = false;
                txtUserProxyYahooJapan.Enabled = false;
                lbPasswordProxyYahooJapan.Enabled = false;
                txtPasswordProxyYahooJapan.Enabled = false;
            }

        }

        private void chkVoidChatJapan_CheckedChanged(object sender, EventArgs e)
        {
            btNetSave.Enabled = true;
        }

        private void chkVideoChatJapan_CheckedChanged(object sender, EventArgs e)
        {
            btNetSave.Enabled = true;
        }

        private void chkFileTransferJapan_CheckedChanged(object sender, EventArgs e)
        {
            btNetSave.Enabled = true;
        }

        /// <summary>
        /// Only the exact text Auto Detect disables the host and port fields. Every other selection
        /// enables them.
        /// </summary>
        private void cbProxySkype_SelectedIndexChanged(object sender, EventArgs e)
        {
            btNetSave.Enabled = true;
            if (cbProxySkype.Text == "Auto Detect")
            {
                txtHostSkype.Enabled = false;
                maskPortSkype.Enabled = false;
            }
            else {
                txtHostSkype.Enabled = true;
                maskPortSkype.Enabled = true;
            }
        }

       
        private void txtHostSkype_TextChanged(object sender, EventArgs e)
        {
            btNetSave.Enabled = true;
        }

        private void maskPortSkype_TextChanged(object sender, EventArgs e)
        {
            btNetSave.Enabled = true;
        }

        private void txtUserSkype_TextChanged(object sender, EventArgs e)
        {
            btNetSave.Enabled = true;
        }
      
        private void txtPassSkype_TextChanged(object sender, EventArgs e)
        {
            btNetSave.Enabled = true;
        }

        private void chkVoidChatSkype_CheckedChanged(object sender, EventArgs e)
        {
            btNetSave.Enabled = true;
        }

        private void chkVideoChatSkype_CheckedChanged(object sender, EventArgs e)
        {
            btNetSave.Enabled = true;
        }

        private void txtThisFolder_TextChanged(object sender, EventArgs e)
        {
            btNetSave.Enabled = true;
        }

        private void chkCreateFolderOnChat_CheckedChanged(object sender, EventArgs e)
        {
            btNetSave.Enabled = true;
        }

        private void chkCreateFolderOnSender_CheckedChanged(object sender, EventArgs e)
        {
            btNetSave.Enabled = true;
        }

        private void chkCreateFolderMyChat_CheckedChanged(object sender, EventArgs e)
        {
            btNetSave.Enabled = true;
        }

        private void txtVirusScaner_TextChanged(object sender, EventArgs e)
        {
            btNetSave.Enabled = true;
        }

        private void cbUserOnContactFile_SelectedIndexChanged(object sender, EventArgs e)
        {
            btNetSave.Enabled = true;
        }

        private void cbUserNotOnContactFile_SelectedIndexChanged(object sender, EventArgs e)
        {
            btNetSave.Enabled = true;
        }

        private void chkMinFileTransfer_CheckedChanged(object sender, EventArgs e)
        {
            btNetSave.Enabled = true;
        }

        private void chkCloseFileTransfer_CheckedChanged(object sender, EventArgs e)
        {
            btNetSave.Enabled = true;
        }

        private void txtHostGoogle_TextChanged(object sender, EventArgs e)
        {
            btNetSave.Enabled = true;
        }

        private void txtUserGoogle_TextChanged(object sender, EventArgs e)
        {
            btNetSave.Enabled = true;
        }

        private void chkVoidChatGoogle_CheckedChanged(object sender, EventArgs e)
        {
            btNetSave.Enabled = true;
        }

        private void txtPassGoogle_TextChanged(object sender, EventArgs e)
        {
            btNetSave.Enabled = true;
        }

        private void tvTyping_AfterCheck(object sender, TreeViewEventArgs e)
        {
            btNetSave.Enabled = true;
        }

        private void chkShowTypingMessage_CheckedChanged(object sender, EventArgs e)
        {
            btNetSave.Enabled = true;
        }

        private void chkUpdateInactiveTyping_CheckedChanged(object sender, EventArgs e)
        {
            btNetSave.Enabled = true;
        }

        private void chkShowTypingNoMessage_CheckedChanged(object sender, EventArgs e)
        {
            btNetSave.Enabled = true;
        }

        private void rdFlashTrayTyping_CheckedChanged(object sender, EventArgs e)
        {
            btNetSave.Enabled = true;
        }

        private void rdShowBalloonTyping_CheckedChanged(object sender, EventArgs e)
        {
            btNetSave.Enabled = true;
        }

        private void cbLogFormat_SelectedIndexChanged(object sender, EventArgs e)
        {
            btNetSave.Enabled = true;
        }

        private void chkLogMessage_CheckedChanged(object sender, EventArgs e)
        {
            btNetSave.Enabled = true;
        }

        private void chkLogChat_CheckedChanged(object sender, EventArgs e)
        {
            btNetSave.Enabled = true;
        }

        /// <summary>
        /// The login, idle and away logging options can be edited only while chkEnable is checked.
        /// Their checked states are left unchanged.
        /// </summary>
        private void chkEnable_CheckedChanged(object sender, EventArgs e)
        {
            btNetSave.Enabled = true;
            if (chkEnable.Checked)
            {
                chkLog_login.Enabled = true;
                chkLogIdle.Enabled = true;
                chkLogAway.Enabled = true;
            }
            else {
                chkLog_login.Enabled = false;
                chkLogIdle.Enabled = false;
                chkLogAway.Enabled = false;
            }
        }

        private void chkLog_login_CheckedChanged(object sender, EventArgs e)
        {
            btNetSave.Enabled = true;
        }

        private void chkLogIdle_CheckedChanged(object sender, EventArgs e)
        {
            btNetSave.Enabled = true;
        }

        private void chkLogAway_CheckedChanged(object sender, EventArgs e)
        {
            btNetSave.Enabled = true;
        }

        private void txtAuthHostAIM_TextChanged(object sender, EventArgs e)
        {
            btNetSave.Enabled = true;
        }

        private void maskAuthPortAIM_TextChanged(object sender, EventArgs e)
        {
            btNetSave.Enabled = true;
        }

        private void txtEncodingAIM_TextChanged(object sender, EventArgs e)
        {
            btNetSave.Enabled = true;
        }

        /// <summary>
        /// This page has no reset helper, so each branch sets the controls it handles directly.
        /// Global or no proxy hides everything, SOCKS4 shows host and port without the options
        /// group, and SOCKS5 shows all of them.
        /// </summary>
        private void cbProxyAIM_SelectedIndexChanged(object sender, EventArgs e)
        {
            btNetSave.Enabled = true;
            if (cbProxyAIM.Text == "Use Global Proxy Settings" || cbProxyAIM.Text == "No Proxy")
            {
                grProxyOptionsAIM.Visible = false;
                lbHostProxyAIM.Visible = false;
                txtHostProxyAIM.Visible = false;
                lbPortProxyAIM.Visible = false;
                maskPortProxyAIM.Visible = false;
            }
            else if (cbProxyAIM.Text == "SOCKS4")
            {
                lbHostProxyAIM.Visible = true;
                txtHostProxyAIM.Visible = true;
                lbPortProxyAIM.Visible = true;
                maskPortProxyAIM.Visible = true;
                grProxyOptionsAIM.Visible = false;
            }
            else if (cbProxyAIM.Text == "SOCKS5")
            {
                lbHostProxyAIM.Visible = true;
                txtHostProxyAIM.Visible = true;
                lbPortProxyAIM.Visible = true;
                maskPortProxyAIM.Visible = true;
                grProxyOptionsAIM.Visible = true;
            }
            else
            {
                // Any other type text only makes the options group visible. The host and port
                // controls are not touched in this branch.
                grProxyOptionsAIM.Visible = true;
            }
        }

        private void chkVoidChatAIM_CheckedChanged(object sender, EventArgs e)
        {
            btNetSave.Enabled = true;
        }

        private void chkVideoAIM_CheckedChanged(object sender, EventArgs e)
        {
            btNetSave.Enabled = true;
        }

        private void chkFileAIM_CheckedChanged(object sender, EventArgs e)
        {
            btNetSave.Enabled = true;
        }

        private void chkConversation_CheckedChanged(object sender, EventArgs e)
        {
            btNetSave.Enabled = true;
        }

        private void chkTimeOut_CheckedChanged(object sender, EventArgs e)
        {
            btNetSave.Enabled = true;
        }

        private void txtLogServerMSN_TextChanged(object sender, EventArgs e)
        {
            btNetSave.Enabled = true;
        }

        private void maskPortMSN_TextChanged(object sender, EventArgs e)
        {
            btNetSave.Enabled = true;
        }

        private void chkUseHTTPMSN_CheckedChanged(object sender, EventArgs e)
        {
            btNetSave.Enabled = true;
        }

        /// <summary>
        /// Every type other than global, no proxy and SOCKS4 shows host, port and the options group
        /// together.
        /// </summary>
        private void cbProxyTypeMSN_SelectedIndexChanged(object sender, EventArgs e)
        {
            btNetSave.Enabled = true;
            if (cbProxyTypeMSN.Text == "Use Global Proxy Settings" || cbProxyTypeMSN.Text == "No Proxy")
            {
                grProxyOptionsMSN.Visible = false;
                lbHostProxyMSN.Visible = false;
                txtHostProxyMSN.Visible = false;
                lbPortProxyMSN.Visible = false;
                maskPortProxyMSN.Visible = false;
            }
            else if (cbProxyTypeMSN.Text == "SOCKS4")
            {
                lbHostProxyMSN.Visible = true;
                txtHostProxyMSN.Visible = true;
                lbPortProxyMSN.Visible = true;
                maskPortProxyMSN.Visible = true;
                grProxyOptionsMSN.Visible = false;
            }
            else
            {
                lbHostProxyMSN.Visible = true;
                txtHostProxyMSN.Visible = true;
                lbPortProxyMSN.Visible = true;
                maskPortProxyMSN.Visible = true;
                grProxyOptionsMSN.Visible = true;
            }
        }

        private void chkVoidChatMSN_CheckedChanged(object sender, EventArgs e)
        {
            btNetSave.Enabled = true;
        }

        private void chkVieoMSN_CheckedChanged(object sender, EventArgs e)
        {
            btNetSave.Enabled = true;
        }

        private void chkFileMSN_CheckedChanged(object sender, EventArgs e)
        {
            btNetSave.Enabled = true;
        }

        private void txtAuthPortICQ_TextChanged(object sender, EventArgs e)
        {
            btNetSave.Enabled = true;
        }

        private void txtEncodingICQ_TextChanged(object sender, EventArgs e)
        {
            btNetSave.Enabled = true;
        }

        /// <summary>
        /// Besides visibility, each type resets the text of maskAuthPortICQ and sets related
        /// checkboxes. Choosing a type therefore overwrites any port typed in that box.
        /// </summary>
        private void cbProxyICQ_SelectedIndexChanged(object sender, EventArgs e)
        {
            btNetSave.Enabled = true;
            if (cbProxyICQ.Text == "Use Global Proxy Settings" || cbProxyICQ.Text == "No Proxy")
            {
                grProxyOptionsICQ.Visible = false;
                // Global and no proxy set the auth port text back to 5190 and hide all proxy
                // controls.
                maskAuthPortICQ.Text = "5190";
                lbHostProxyICQ.Visible = false;
                lbPortProxyICQ.Visible = false;
                txtHostProxyICQ.Visible = false;
                maskPortProxyICQ.Visible = false;
            }
            else
            {
                #region HTTP OR SOCKS4 OR SOCKS5 OR HTTPS

                // SOCKS4 hides the options group, disables and unchecks authentication, and
                // unchecks chkUseProxyICQ.
                if (cbProxyICQ.Text == "SOCKS4")
                {
                    grProxyOptionsICQ.Visible = false;
                    chkAuthenticationICQ.Enabled = false;
                    maskAuthPortICQ.Text = "5190";
                    chkUseProxyICQ.Checked = false;
                    chkAuthenticationICQ.Checked = false;
                    chkExternalIP.Enabled = true;

                }
                else if (cbProxyICQ.Text == "SOCKS5")
                {
                    // SOCKS5 shows the options group and checks chkUseProxyICQ. It enables
                    // authentication without changing whether it is checked.
                    grProxyOptionsICQ.Visible = true;
                    chkAuthenticationICQ.Enabled = true;
                    maskAuthPortICQ.Text = "5190";
                    chkUseProxyICQ.Checked = true;
                    chkExternalIP.Enabled = true;

                }
                else if (cbProxyICQ.Text == "HTTPS")
                {
                    // HTTPS is the only type that sets the auth port text to 443.
                    grProxyOptionsICQ.Visible = true;
                    chkAuthenticationICQ.Enabled = true;
                    maskAuthPortICQ.Text = "443";
                    chkUseProxyICQ.Checked = true;
                    // For HTTPS and HTTP, chkExternalIP is both disabled and unchecked. The SOCKS
                    // types enable it without changing its value.
                    chkExternalIP.Enabled = false;
                    chkExternalIP.Checked = false;
                }
                else if (cbProxyICQ.Text == "HTTP")
                {
                    grProxyOptionsICQ.Visible = true;
                    chkAuthenticationICQ.Enabled = true;
                    maskAuthPortICQ.Text = "5190";
                    chkUseProxyICQ.Checked = true;
                    chkExternalIP.Enabled = false;
                    chkExternalIP.Checked = false;
                }
                // Host and port are shown for every type that reaches this else branch. If the
                // text matches none of the four names above, only these four controls change.
                lbHostProxyICQ.Visible = true;
                lbPortProxyICQ.Visible = true;
                txtHostProxyICQ.Visible = true;
                maskPortProxyICQ.Visible = true;
                #endregion
            }
        }
       
      
    }
}
