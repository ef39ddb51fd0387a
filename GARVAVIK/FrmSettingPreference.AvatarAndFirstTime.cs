/*
 * Event handlers for the preferences and first-run form, working on shared state: the avatar lists
 * (ilAccountIcon, lvAccountIcon, pathImage), the selection index currentImage, and the global
 * Program.configInfo. Removing an avatar keeps the image list, the list view, the path list and
 * the configured image names aligned, and records each removed name in imageNameDelete. On
 * closing, the form rolls the configuration back to its starting values while btNetSave is still
 * enabled. On the first run it bumps Count instead. Either way it then pushes the nickname and
 * avatar to the owning FrmMain. The Next button saves the account page, closes the form and opens
 * the account manager; the remaining handlers only enable, show or toggle controls.
 */
namespace GARVAVIK
{
    #region Using Derective
    using System;
    using System.ComponentModel;
    using System.Drawing;
    using System.Windows.Forms;
    using Microsoft.Win32;
    #endregion

    /// <summary>
    /// Setting Preference.
    /// </summary>
    public partial class FrmSettingPreference : System.Windows.Forms.Form
    {
        #region Event.

        /// <summary>
        /// Event when click remove.
        /// </summary>
        /// <param name="sender">Knows the object that raised the event.</param>
        /// <param name="e">An EventArgs that contains the event data.</param>
        private void btRemoveAvatar_Click(object sender, System.EventArgs e)
        {
            string path;
            int count;
            OMMessageBox form;

            try
            {
                // Only user-added images can be removed. This branch covers the first image when
                // there are no default images, so the list index and the ImageName index are the
                // same. Afterwards no image is selected: currentImage becomes -1, "do not use an
                // icon" is chosen, and Remove is disabled.
                if (currentImage == 0 && defaultImageCount == 0)
                {
                    path = Program.configInfo.ImageName[currentImage];
                    ilAccountIcon.Images.RemoveAt(currentImage);
                    lvAccountIcon.Items.RemoveAt(currentImage);

                    // Removes the entry by its value rather than by its index.
                    Program.configInfo.ImageName.Remove(path);

                    imageNameDelete.Add(path);

                    //remove path image picturebox
                    pbAccountIcon.Image = null;
                    pathImage.RemoveAt(currentImage);

                    // Removing an image shifts every later image down one slot, so each later list
                    // view item's ImageIndex is renumbered to match its new position. For example,
                    // removing index 2 of 5 leaves items 2 and 3 pointing at images 2 and 3.
                    for (count = currentImage; count < ilAccountIcon.Images.Count; count++)
                    {
                        lvAccountIcon.Items[count].ImageIndex = count;
                    }

                    currentImage = currentImage - 1;

                    rdDoNotAccIcon.Checked = true;
                    btRemoveAvatar.Enabled = false;
                }
                else if (currentImage >= defaultImageCount)
                {
                    // ImageName holds only user images, while the lists hold the default images
                    // first. So the name sits defaultImageCount places lower: with 3 default
                    // images, list index 5 maps to ImageName[2].
                    path = Program.configInfo.ImageName[currentImage - defaultImageCount];
                    ilAccountIcon.Images.RemoveAt(currentImage);
                    lvAccountIcon.Items.RemoveAt(currentImage);

                    Program.configInfo.ImageName.Remove(path);

                    //remove path image picturebox
                    pathImage.RemoveAt(currentImage);

                    imageNameDelete.Add(path);

                    for (count = currentImage; count < ilAccountIcon.Images.Count; count++)
                    {
                        lvAccountIcon.Items[count].ImageIndex = count;
                    }

                    // Selects the previous image and displays it. If the removed image was the
                    // first user image, that is the last default image.
                    currentImage = currentImage - 1;
                    pbAccountIcon.Image = ilAccountIcon.Images[currentImage];                      
                }
                else
                {
                    // currentImage points at a default image (or at nothing), which cannot be
                    // removed; the message text comes from fileDefault.
                    form = new OMMessageBox();
                    form.Show(fileDefault, "ALVELIO Messenger", MessageBoxButtons.OK);
                }
            }
            catch (System.IO.IOException ioError)
            {
                // IO and null-argument failures are only logged. Any other failure is shown to the
                // user along with the selection index and the number of configured image names.
                Program.SaveExceptionError("btRemoveAvatar_Click", "FrmSettingPreference", ioError.ToString());
            }
            catch (System.ArgumentNullException argError)
            {
                Program.SaveExceptionError("btRemoveAvatar_Click", "FrmSettingPreference", argError.ToString());
            }
            catch (System.Exception e1)
            {
                form = new OMMessageBox();
                form.Show(e1.Message + "currentImage:" + currentImage.ToString() + "count:" + Program.configInfo.ImageName.Count.ToString());
            }
        }

        /// <summary>
        /// Event when key press public IP.
        /// </summary>
        /// <param name="sender">Knows the object that raised the event.</param>
        /// <param name="e">An KeyPressEventArgs that contains the event data.</param>
        private void txtPublicIP_KeyPress(object sender, System.Windows.Forms.KeyPressEventArgs e)
        {
            // Beeps once the text reaches 150 characters. This handler does nothing else with the
            // key.
            if (txtPublicIP.Text.Length == 150)
            {
                System.Media.SystemSounds.Beep.Play();
            }
        }

        /// <summary>
        /// Event click.
        /// </summary>
        /// <param name="sender">Knows the object that raised the event.</param>
        /// <param name="e">An EventArgs that contains the event data.</param>
        private void btCancelFirstTime_Click(object sender, System.EventArgs e)
        {
            this.Close();
        }

        private void FrmSettingPreference_FormClosing(object sender, FormClosingEventArgs e)
        {
            try
            {
                // An enabled btNetSave means there are unsaved edits, so closing discards them by
                // restoring the values captured at start and saving. Count is 0 on the first run,
                // which skips this block. The next block runs only when Count is 0, so at most one
                // of the two saves happens on a close.
                if (btNetSave.Enabled && Program.configInfo.Count != 0)
                {
                    Program.configInfo.AccountPOP3 = accPOP3Start;
                    Program.configInfo.ImageName = imageNameStart;
                    Program.configInfo.AlertContactOnline = acoStart;
                    Program.configInfo.AlertContactOffline = acofStart;
                    Program.configInfo.AlertReceiveMessange = armStart;
                    Program.configInfo.AlertReceiveEmail = areStart;
                    if (imageIndexStart != currentImage)
                    {
                        currentImage = imageIndexStart;
                    }
                    // PageAccount is rebuilt with the restored image index, keeping the other four
                    // fields as they are.
                    Program.configInfo.PageAccount = new PageAccount(currentImage,
                        Program.configInfo.PageAccount.NickName,
                        Program.configInfo.PageAccount.DefaultIcon,
                        Program.configInfo.PageAccount.OtherIcon,
                        Program.configInfo.PageAccount.NotIcon
                        );
                    Program.saveConfig();
                }
                if (Program.configInfo.Count == 0)
                {
                    // Incrementing Count before saving means the next close takes the normal
                    // rollback path instead of the first-run path.
                    Program.configInfo.Count = Program.configInfo.Count + 1;
                    if (pbAccountIcon.Image != null && !Program.configInfo.PageAccount.NotIcon)
                    {
                        // The avatar path is taken from pathImage at the saved image index. This
                        // happens only when an image is shown and the "no icon" option is off.
                        Program.configInfo.PathAvatar = pathImage[Program.configInfo.PageAccount.IndexImage].ToString();
                    }
                    Program.saveConfig();
                }

                // The owner window is updated only when a nickname is set.
                if (Program.configInfo.PageAccount.NickName != "")
                {
                    // A usable avatar needs the icon enabled and a valid index. Otherwise the
                    // owner falls back to its designer image, and PathAvatar and the Tag are
                    // cleared so that nothing refers to a file.
                    if (Program.configInfo.PageAccount.NotIcon == false && Program.configInfo.PageAccount.IndexImage != -1)
                    {
                        ((FrmMain)Owner).pbAvatar.Image = System.Drawing.Image.FromFile(Program.configInfo.PathAvatar);
                        ((FrmMain)Owner).pbAvatar.Tag = Program.configInfo.PathAvatar;
                        ApplyAvatarForService(Program.configInfo.PathAvatar);
                    }
                    else
                    {
                        System.ComponentModel.ComponentResourceManager resources = new
                                                System.ComponentModel.ComponentResourceManager(typeof (FrmMain));
                        ((FrmMain)Owner).pbAvatar.Image = (System.Drawing.Image)(resources.GetObject("pbAvatar.Image"));
                        Program.configInfo.PathAvatar = "";
                        ((FrmMain)Owner).pbAvatar.Tag = Program.configInfo.PathAvatar;
                    }

                    ((FrmMain)Owner).lbUser.Text = Program.configInfo.PageAccount.NickName;
                    ((FrmMain)Owner).btUser.Text = Program.configInfo.PageAccount.NickName;
                    ((FrmMain)Owner).btUser.Width = ((FrmMain)Owner).lbUser.Width;
                }

                // The avatar now on the owner, whether loaded from file or the designer default,
                // becomes the current avatar used by conversations. Any exception in this handler
                // ends it silently, skipping the remaining updates.
                Program.imgCurrentAvatar = ((FrmMain)Owner).pbAvatar.Image;
                ((FrmMain)Owner).SetAvartaForConversation(Program.imgCurrentAvatar);
            }
            catch (Exception)
            {
            }
        }

        ///	<summary>
        /// Apply Avatar For All Service
        /// </summary>
        private void ApplyAvatarForService(string imagePath)
        {
            foreach (AccountInfo account in Program.account)
            {
                // Only connected accounts are updated, and of the listed services only Skype gets
                // the new avatar file; every other case does nothing.
                if (account.ConnectionState == ConnectionState.Connected)
                {
                    switch (account.Service)
                    {
                        case Service.AIM:
                            break;
                        case Service.GTalk:
                            break;
                        case Service.ICQ:
                            break;
                        case Service.MSN:
                            break;
                        case Service.Skype:
                            ((FrmMain)Owner).chattingSkypeAccount.setAvatar(imagePath);
                            break;
                        case Service.Yahoo:
                			break;
                        case Service.YahooJapan:
                			break;
                    }
                }
            }
        }

        /// <summary>
        /// Event when click next.
        /// </summary>
        /// <param name="sender">Knows the object that raised the event.</param>
        /// <param name="e">An EventArgs that contains the event data.</param>
        private void btNextFirstTime_Click(object sender, System.EventArgs e)
        {
            // The chosen image index, the nickname and the three icon radio states are stored
            // together as the account page before the form closes.
            Program.configInfo.PageAccount = new PageAccount(currentImage,
                txtNickName.Text,
                rdDefaulAccIcon.Checked,
                rdOtherAccIcon.Checked,
                rdDoNotAccIcon.Checked
                );
            Program.saveConfig();
            // The form closes before the account manager opens, so FormClosing above has already
            // run on the settings that were just saved. The manager is shown modeless, as the
            // main menu shows it: it only hides on close, and Mono enables the windows a modal
            // dialog disabled only when that dialog really closes.
            this.Close();
            ((FrmMain)Owner).formAccountManager.ApplyLanguage();
            ((FrmMain)Owner).formAccountManager.Show();
        }

        /// <summary>
        /// Event when text in nickname change.
        /// </summary>
        /// <param name="sender">Knows the object that raised the event.</param>
        /// <param name="e">An EventArgs that contains the event data.</param>
        private void txtNickName_TextChanged(object sender, System.EventArgs e)
        {
            // Any nickname edit counts as an unsaved change, which makes closing roll back unless
            // the form saves first.
            btNetSave.Enabled = true;

            // Next is usable only when the nickname is not empty.
            if (txtNickName.Text.Length > 0)
            {
                btNextFirstTime.Enabled = true;
            }
            else
            {
                btNextFirstTime.Enabled = false;
            }
        }

        /// <summary>
        /// Event when enabled state of remove changes.
        /// </summary>
        /// <param name="sender">Knows the object that raised the event.</param>
        /// <param name="e">An EventArgs that contains the event data.</param>
        private void btRemoveUsername_EnabledChanged(object sender, System.EventArgs e)
        {
            // Replace is enabled and disabled together with Remove.
            btReplace.Enabled = btRemoveUsername.Enabled; 
        }

        private void txtEmailProgram_TextChanged(object sender, System.EventArgs e)
        {
            // Any edit to the email program text allows Add.
            btAddUsername.Enabled = true;
        }

        private void btNew_Click(object sender, System.EventArgs e)
        {
            refreshPagePOP3();
        }

        private void lblShowTyping_Click(object sender, System.EventArgs e)
        {
            // Clicking the label toggles its checkbox, so the text acts like part of the box.
            if (chkShowTypingMessage.Checked)
            {
                chkShowTypingMessage.CheckState = CheckState.Unchecked;
            }
            else
            {
                chkShowTypingMessage.CheckState = CheckState.Checked;
            }
        }

        private void lblUpdateInactiveMessage_Click(object sender, System.EventArgs e)
        {
            // Same label-to-checkbox toggle as above, for the inactive-typing option.
            if (chkUpdateInactiveTyping.Checked)
            {
                chkUpdateInactiveTyping.CheckState = CheckState.Unchecked;
            }
            else
            {
                chkUpdateInactiveTyping.CheckState = CheckState.Checked;
            }
        }

        private void FrmSettingPreference_Move(object sender, System.EventArgs e)
        {
            try
            {
                // Repaints the owner window as this form moves over it. A failure, including a
                // missing owner, is logged and not shown.
                Owner.Refresh();
            }
            catch (System.Exception o)
            {
                Program.SaveExceptionError("FrmSettingPreference_Move", "FrmSettingPreference", o.ToString());
            }
        }

        private void cbMSNAuthentication_CheckedChanged(object sender, System.EventArgs e)
        {
            // The MSN proxy user and password fields are usable only while authentication is
            // checked.
            lbUserProxyMSN.Enabled = cbMSNAuthentication.Checked;
            lbPasswordProxyMSN.Enabled = cbMSNAuthentication.Checked;
            txtUserProxyMSN.Enabled = cbMSNAuthentication.Checked;
            txtPasswordProxyMSN.Enabled = cbMSNAuthentication.Checked;
        }

        private void cbAIMAuthentication_CheckedChanged(object sender, System.EventArgs e)
        {
            // Same rule for the AIM proxy credential fields.
            lbUserProxyAIM.Enabled = cbAIMAuthentication.Checked;
            lbPasswordProxyAIM.Enabled = cbAIMAuthentication.Checked;
            txtUserProxyAIM.Enabled = cbAIMAuthentication.Checked;
            txtPasswordProxyAIM.Enabled = cbAIMAuthentication.Checked;
        }

        private void cbProxyTypeGtalk_SelectedIndexChanged(object sender, System.EventArgs e)
        {
            // Changing the proxy type counts as an unsaved change.
            btNetSave.Enabled = true;

            // The choice is read from the displayed text. Global or no proxy hides the host and
            // port. SOCKS4 shows the host and port but keeps grSubGoogle hidden. Any other type
            // shows all of them.
            if ((cbProxyTypeGtalk.Text == "Use Global Proxy Settings") || (cbProxyTypeGtalk.Text == "No Proxy"))
            {
                grSubGoogle.Visible = false;
                lbHostGoogle.Visible = false;
                txtHostGoogle.Visible = false;
                lbPortGoogle.Visible = false;
                maskPortGoogle.Visible = false;
            }
            else if ((cbProxyTypeGtalk.Text == "SOCKS4"))
            {
                grSubGoogle.Visible = false;
                lbHostGoogle.Visible = true;
                txtHostGoogle.Visible = true;
                lbPortGoogle.Visible = true;
                maskPortGoogle.Visible = true;
            }
            else
            {
                grSubGoogle.Visible = true;
                lbHostGoogle.Visible = true;
                txtHostGoogle.Visible = true;
                lbPortGoogle.Visible = true;
                maskPortGoogle.Visible = true;
            }
        }
        #endregion

        #region Creates/Destoys
        /// <summary>
        /// Clean up any resources being used.
        /// </summary>
        /// <param name="disposing">true if managed resources should be disposed; otherwise, false.</param>
        protected override void Dispose(bool disposing)
        {
            // components exists only when the designer created components that need disposing; the
            // base class then releases the form itself.
            if (disposing && (components != null))
            {
                components.Dispose();
            }
            base.Dispose(disposing);
        }
        #endregion
    }
}
