/*
 * Fills the network-related pages of the preferences form from settings objects, and manages the
 * POP3 account list and the avatar image list. Each page loader takes a settings object. When it
 * is null, the loader builds one from the controls' current values and writes it straight back, so
 * the page stays as it is. The POP3 handlers keep Program.configInfo.AccountPOP3 and
 * lsAccountListPOP3 in step, because one selected index is used to reach both. Errors in every
 * method are logged through Program.SaveExceptionError rather than rethrown, so a failure partway
 * leaves a page only partly filled.
 */
using System;
using System.Drawing;
using System.Collections;
using System.Windows.Forms;
using System.IO;

namespace GARVAVIK
{
    public partial class FrmSettingPreference : Form
    {
        #region load page Google

        /// <summary>
        /// Copies a PageGoggle into the Google proxy controls. A null argument is replaced by one
        /// built from the same controls, in the constructor's parameter order, so the copy-back is
        /// effectively a refresh.
        /// </summary>
        private void loadPageGoggle(PageGoggle pg)
        {
            try
            {
                if (pg == null)
                {
                    pg = new PageGoggle(this.rdDetectProxyGoogle.Checked, this.rdUsingProxyGoogle.Checked,
                    this.chkProxyAuthenGoogle.Checked, chkVoidChatGoogle.Checked, this.txtHostGoogle.Text,
                    this.maskPortGoogle.Text, this.txtUserGoogle.Text, this.txtPassGoogle.Text, this.cbProxyTypeGtalk.Text);
                }
                // Assignments run in this order. If one throws, the catch logs it and the controls
                // after it keep their old values.
                this.cbProxyTypeGtalk.Text = pg.ProxyType;
                // These two radio buttons are set one after the other. If both sit in one
                // container with AutoCheck on, setting one Checked to true clears the other, so
                // the later true value wins.
                this.rdDetectProxyGoogle.Checked = pg.AutoProxy;
                this.rdUsingProxyGoogle.Checked = pg.UseProxy;
                this.chkProxyAuthenGoogle.Checked = pg.ReqProxy;
                this.chkVoidChatGoogle.Checked = pg.VoidChat;
                this.txtHostGoogle.Text = pg.Host;
                this.maskPortGoogle.Text = pg.Port;
                this.txtUserGoogle.Text = pg.UserName;
                this.txtPassGoogle.Text = pg.Pass;
            }
            catch (Exception ex)
            {
                // Logged under "loadPageGoogle", which is the name to search for in the error log.
                Program.SaveExceptionError("loadPageGoogle", "FrmSettingPreference", ex.Message);
            }
        }
        #endregion

        #region load page typing notify

        /// <summary>
        /// Copies a TypingNotify into the typing page. NewContact maps to the check state of the
        /// first node of tvTyping.
        /// </summary>
        private void loadTypingNotify(TypingNotify tn)
        {
            try
            {
                // Reading tvTyping.Nodes[0] needs the tree to have at least one node. If it has
                // none, the indexer throws, the catch logs it, and no control is changed.
                if (tn == null)
                {
                    tn = new TypingNotify(this.tvTyping.Nodes[0].Checked, this.chkShowTypingMessage.Checked,
                        this.chkUpdateInactiveTyping.Checked, this.chkShowTypingNoMessage.Checked, 
                        this.rdFlashTrayTyping.Checked, this.rdShowBalloonTyping.Checked);
                }
                this.tvTyping.Nodes[0].Checked = tn.NewContact;
                this.chkShowTypingMessage.Checked=tn.ShowNotify;
                this.chkUpdateInactiveTyping.Checked = tn.UpdateWindows;
                this.chkShowTypingNoMessage.Checked = tn.ShowNotiNoMess;
                // Flash and Popup drive two radio buttons, and Popup is assigned last. When both
                // radio buttons share a container with AutoCheck on, a true Popup ends up as the
                // checked one.
                this.rdFlashTrayTyping.Checked = tn.Flash;
                this.rdShowBalloonTyping.Checked = tn.Popup;
            }
            catch (Exception ex)
            {
                Program.SaveExceptionError("loadTypingNotify", "FrmSettingPreference", ex.Message);
            }
        }
        #endregion

        #region load page archive

        /// <summary>
        /// Copies a PageArchive into the archive-logging controls, one property per control. The
        /// null case rebuilds the object from the controls in constructor order.
        /// </summary>
        private void loadPageArchive(PageArchive par)
        {
            try
            {
                if (par == null)
                {
                    par = new PageArchive(this.cbLogFormat.Text, this.chkLogMessage.Checked, 
                        this.chkLogChat.Checked, this.chkEnable.Checked, this.chkLog_login.Checked, 
                        this.chkLogIdle.Checked, this.chkLogAway.Checked);
                }
                this.cbLogFormat.Text=par.LogFormat;
                this.chkLogMessage.Checked=par.InstMess;
                this.chkLogChat.Checked=par.Chat;
                this.chkEnable.Checked=par.LogSystem;
                this.chkLog_login.Checked=par.Log;
                this.chkLogIdle.Checked=par.Ilde;
                this.chkLogAway.Checked=par.LogGo;
            }
            catch (Exception ex)
            {
                Program.SaveExceptionError("loadPageArchive", "FrmSettingPreference", ex.Message);
            }
        }
        #endregion

        #region load page AIM

        /// <summary>
        /// Copies a PageAIM into the AIM proxy page. The proxy-authentication flag also decides
        /// whether the proxy user and password labels and boxes are enabled.
        /// </summary>
        private void loadPageAIM(PageAIM pai)
        {
            try
            {
                if (pai == null)
                {
                    pai = new PageAIM(this.txtHostProxyAIM.Text, this.maskPortProxyAIM.Text,
                        this.txtUserProxyAIM.Text, this.txtPasswordProxyAIM.Text, 
                        this.txtAuthHostAIM.Text, this.maskAuthPortAIM.Text, this.txtEncodingAIM.Text, 
                        this.cbProxyAIM.Text, this.chkVoidChatAIM.Checked,
                        this.chkVideoAIM.Checked, this.chkFileAIM.Checked,this.cbAIMAuthentication.Checked);
                }
                // The enabled state comes from pai.ProxyAuthentication, not from the checkbox, so
                // it is right even before the checkbox's own handlers run. The user and password
                // text is still filled in below when the fields are disabled.
                this.cbAIMAuthentication.Checked = pai.ProxyAuthentication;
                this.lbUserProxyAIM.Enabled = pai.ProxyAuthentication;
                this.lbPasswordProxyAIM.Enabled = pai.ProxyAuthentication;
                this.txtUserProxyAIM.Enabled = pai.ProxyAuthentication;
                this.txtPasswordProxyAIM.Enabled = pai.ProxyAuthentication;

                this.txtHostProxyAIM.Text=pai.HostProxyType;
                this.maskPortProxyAIM.Text=pai.PortProxyType;
                this.txtUserProxyAIM.Text=pai.UserProxyType;
                this.txtPasswordProxyAIM.Text=pai.PassProxyType;
                this.txtAuthHostAIM.Text=pai.AuHost;
                this.maskAuthPortAIM.Text=pai.AuPort;
                this.txtEncodingAIM.Text=pai.Encode;
                this.cbProxyAIM.Text=pai.ProxyType;
                this.chkVoidChatAIM.Checked=pai.VoidChat;
                this.chkVideoAIM.Checked=pai.VideoChat;
                this.chkFileAIM.Checked=pai.FileTranfer;
            }
            catch (Exception ex)
            {
                Program.SaveExceptionError("loadPageAIM", "FrmSettingPreference", ex.Message);
            }
        }

        #endregion

        #region load page ICQ

        /// <summary>
        /// Copies a PageICQ into the ICQ proxy page. The credential fields' enabled state follows
        /// the authentication flag.
        /// </summary>
        private void loadPageICQ(PageICQ pi)
        {
            try
            {
                if (pi == null)
                {
                    // Unlike the other loaders, the null case does not read cbProxyICQ. It passes
                    // the fixed string "No Proxy" in that constructor slot, so the combo can
                    // change even when no settings object is given.
                    pi = new PageICQ(this.txtExternalIP.Text, this.chkUseProxyICQ.Checked,
                        this.chkAuthenticationICQ.Checked,  this.chkExternalIP.Checked, 
                        this.txtHostProxyICQ.Text,
                        this.maskPortProxyICQ.Text, this.txtUserProxyICQ.Text, 
                        this.txtPasswordProxyICQ.Text, this.txtAuthHostICQ.Text, this.maskAuthPortICQ.Text, 
                       this.txtEncodingICQ.Text, "No Proxy", this.chkVoidChatICQ.Checked, 
                       this.chkVideoChatICQ.Checked, this.chkFileICQ.Checked);
                }
                // Proxy type, external IP and authentication are set before the credential fields.
                // The later enable lines depend on chkAuthenticationICQ already holding
                // pi.Authentication.
                this.cbProxyICQ.Text=pi.ProxyType;
                this.txtExternalIP.Text=pi.ExternalProxyIP;
                this.chkExternalIP.Checked=pi.CheckProxyIP;
                this.chkAuthenticationICQ.Checked= pi.Authentication;
                // Credential fields follow the authentication flag; the last two lines of this block
                // set the same two fields again from the checkbox just assigned, giving the same result.
                this.txtUserProxyICQ.Enabled=pi.Authentication;
                this.txtPasswordProxyICQ.Enabled=pi.Authentication;
                this.lbUserProxyICQ.Enabled=pi.Authentication;
                this.lbPasswosrdProxyICQ.Enabled=pi.Authentication;
                this.chkUseProxyICQ.Checked=pi.UseProxy;
                this.txtHostProxyICQ.Text=pi.HostProxyType;
                this.maskPortProxyICQ.Text=pi.PortProxyType;
                this.txtUserProxyICQ.Text=pi.UserProxyType;
                this.txtPasswordProxyICQ.Text=pi.PassProxyType;
                this.txtAuthHostICQ.Text=pi.AuHost;
                this.maskAuthPortICQ.Text=pi.AuPort;
                this.txtEncodingICQ.Text=pi.Encode;
                this.chkVoidChatICQ.Checked=pi.VoidChat;
                this.chkVideoChatICQ.Checked=pi.VideoChat;
                this.chkFileICQ.Checked=pi.FileTranfer;
                this.txtUserProxyICQ.Enabled = this.chkAuthenticationICQ.Checked;
                this.txtPasswordProxyICQ.Enabled = this.chkAuthenticationICQ.Checked; 
                
            }
            catch (Exception ex)
            {
                Program.SaveExceptionError("loadPageICQ", "FrmSettingPreference", ex.Message);
            }
        }

        #endregion

        #region load page MSN

        /// <summary>
        /// Copies a PageMSN into the MSN page, covering proxy, login server, HTTP use, media
        /// options and proxy authentication.
        /// </summary>
        private void loadPageMSN(PageMSN pm)
        {
            try
            {
                if (pm == null)
                {
                    pm = new PageMSN(this.txtHostProxyMSN.Text, this.maskPortProxyMSN.Text
                        ,this.txtUserProxyMSN.Text, this.txtPasswordProxyMSN.Text
                        ,this.chkConversation.Checked, this.chkTimeOut.Checked, this.txtLogServerMSN.Text
                        ,this.maskPortMSN.Text, this.chkUseHTTPMSN.Checked,this.cbProxyTypeMSN.Text,
                        this.chkVoidChatMSN.Checked,this.chkVieoMSN.Checked,this.chkFileMSN.Checked,this.cbMSNAuthentication.Checked);
                }
                // As on the AIM page, the authentication flag enables or disables the proxy
                // credential labels and boxes before their text is filled.
                this.cbMSNAuthentication.Checked = pm.ProxyAuthentication;
                this.lbPasswordProxyMSN.Enabled = pm.ProxyAuthentication; ;
                this.lbUserProxyMSN.Enabled = pm.ProxyAuthentication;
                this.txtUserProxyMSN.Enabled = pm.ProxyAuthentication;
                this.txtPasswordProxyMSN.Enabled = pm.ProxyAuthentication;

                this.txtHostProxyMSN.Text=pm.HostProxyType;
                this.maskPortProxyMSN.Text=pm.PortProxyType;
                this.txtUserProxyMSN.Text=pm.UserProxyType;
                this.txtPasswordProxyMSN.Text= pm.PassProxyType;
                this.chkConversation.Checked=pm.DisplayConv;
                this.chkTimeOut.Checked=pm.DisplayTime;
                this.txtLogServerMSN.Text=pm.LoginServer;
                this.maskPortMSN.Text=pm.Port;
                this.chkUseHTTPMSN.Checked=pm.UseHTTP;
                this.cbProxyTypeMSN.Text=pm.ProxyType;
                this.chkVoidChatMSN.Checked=pm.VoidChat;
                this.chkVieoMSN.Checked=pm.VideoChat;
                this.chkFileMSN.Checked=pm.FileTranfer;
                
            }
            catch (Exception ex)
            {
                Program.SaveExceptionError("loadPageMSN", "FrmSettingPreference", ex.Message);
            }
        }

        #endregion

        #region Load user name
        
		/// <summary>
		/// Adds a POP3 account from the edit fields. checkPOP3 must pass first, then the server,
		/// user name and password must pass ValidDataString and the email program must pass
		/// IsValidEmailProgram. A duplicate server and user pair only shows a message. Otherwise a
		/// PagePOP3 is appended to both the configuration collection and the list box, and then
		/// selected.
		/// </summary>
		private void btAddUsername_Click(object sender, System.EventArgs e)
		{
            try
            {

                bool check = this.checkPOP3();
                // Save is enabled before any check, so it turns on even when nothing is added.
                this.btNetSave.Enabled = true;
                if (check == true)
                {
                    // The && chain short-circuits, so the later checks run only while the earlier
                    // ones hold. The "== true" on the password check changes nothing.
                    if ((ValidDataString(this.txtPOP3Server.Text) && ValidDataString(this.txtUserNamePOP3.Text) &&
                        ValidDataString(this.txtPasswordPOP3.Text)==true) && IsValidEmailProgram(this.txtEmailProgram.Text))                       
                    {

                    
                    try
                    {
                        // Accounts are matched on the server text together with the user name. A
                        // second account on the same server with a different user name is allowed.
                        if (Program.configInfo.AccountPOP3.Contains(this.txtPOP3Server.Text, this.txtUserNamePOP3.Text))
                        {
                            OMMessageBox first = new OMMessageBox();
                            first.Show(this.accountExisted, this.addAccount, MessageBoxButtons.OK);
                        }
                        else
                        {
                            // i is taken before the insert, so the new name goes at the end of the
                            // list box. Removal and loading later use one index for both the list
                            // box and AccountPOP3, so the two must stay aligned.
                            int i = this.lsAccountListPOP3.Items.Count;
                            if (this.txtPOP3Server.Text.Contains("."))
                            {
                                int count = 0;
                                // Counts every '.' in the server text to decide between the
                                // one-dot and many-dot rule.
                                for (int j = 0; j < this.txtPOP3Server.Text.Length; j++)
                                    if (this.txtPOP3Server.Text[j].Equals('.'))
                                        count = count + 1;
                                if (count == 1)
                                {
                                    this.fullName = this.txtUserNamePOP3.Text + "@" + this.txtPOP3Server.Text;

                                }
                                if (count > 1)
                                {
                                    string mailDomain = "";
                                    mailDomain = this.txtPOP3Server.Text.Substring(this.txtPOP3Server.Text.IndexOf('.') + 1);

                                    this.fullName = this.txtUserNamePOP3.Text + "@" + mailDomain;

                                }


                            }
                            PagePOP3 pp = new PagePOP3(this.fullName, this.txtPOP3Server.Text, this.maskPOP3Port.Text,
                                this.txtUserNamePOP3.Text, this.txtPasswordPOP3.Text, this.txtEmailProgram.Text);
                            Program.configInfo.AccountPOP3.Add(pp);
                            // The list box Tag holds only the most recently added account, not one
                            // account per item.
                            this.lsAccountListPOP3.Tag = pp;
                            this.lsAccountListPOP3.Items.Insert(i, this.fullName);
                            this.lsAccountListPOP3.SelectedIndex = i;
                            this.lsAccountListPOP3.SelectedIndex = i;

                        }
                    }
                    catch (Exception ex)
                    {
                        Program.SaveExceptionError("btAddUsername_Click", "FrmSettingPreference", ex.Message);
                    }
                }
                else
                    {
                        // Shown when a field fails the string or email-program validation. When
                        // checkPOP3 itself fails, nothing is shown here.
                        OMMessageBox check1 = new OMMessageBox();
                        check1.Show(this.invalidData,this.invalid);
                    }
                }
            }
            catch(Exception ex)
            {
                // The outer catch logs ex.ToString(), which includes the stack trace, while the
                // inner catch logs only the message.
                Program.SaveExceptionError("btAddUsername_Click", "FrmSettingPreference", ex.ToString());
            }
           
        }

        /// <summary>
        /// Removes the selected POP3 account. The list box index is used directly as the index into
        /// AccountPOP3, which relies on both holding the same order.
        /// </summary>
        private void btRemoveUsername_Click(object sender, System.EventArgs e)
        {
            // Save is enabled even when no item is selected and nothing is removed.
            this.btNetSave.Enabled = true;
            try
            {
                int n = this.lsAccountListPOP3.SelectedIndex;
                // SelectedIndex is -1 when nothing is selected, so this guard skips the removal.
                if (n >= 0)
                {
                    PagePOP3 pp = Program.configInfo.AccountPOP3[n] as PagePOP3;
                    Program.configInfo.AccountPOP3.Remove(pp);
                    this.lsAccountListPOP3.Items.Remove(this.lsAccountListPOP3.SelectedItem);
 
                    // After removing an item past the first, the page shows account 0 and selects
                    // it. For example, removing index 2 of three leaves two accounts with the
                    // first one loaded.
                    if (n > 0)
                    {
                        this.loadPagePOP3(0);
                        this.lsAccountListPOP3.SelectedIndex = 0;
                    }
                    else if (n == 0)
                    {
                        // Removing index 0 clears the fields and disables the remove button. This
                        // happens even when other accounts remain in the list.
                        this.refreshPagePOP3();
                        this.btRemoveUsername.Enabled = false;
                    }

                }
            }
            catch (Exception ex)
            {
                Program.SaveExceptionError("btRemoveUsername_Click", "FrmSettingPreference", ex.Message);
            }
        }
        #endregion

        #region load icon

        /// <summary>
        /// Loads avatar images into ilAccountIcon and lvAccountIcon. Images from the Default folder
        /// come first, then the images named in Program.configInfo.ImageName. pathImage gets one
        /// full path per image added in this call, in the same order, and defaultImageCount counts
        /// the leading entries that came from Default. Both Avatar folders are created if absent,
        /// so the directory listing does not fail.
        /// </summary>
        public void loadAvatar()
        {
            try
            {
                if (Directory.Exists(this.pathImageAvatar + "\\Avatar")==false)
                {
                    Directory.CreateDirectory(this.pathImageAvatar + "\\Avatar");
                }
                if (Directory.Exists(this.pathImageAvatar + "\\Avatar\\Default") == false)
                {
                    Directory.CreateDirectory(this.pathImageAvatar + "\\Avatar\\Default");
                }
                this.defaultImageCount = 0;
                DirectoryInfo dirI = new DirectoryInfo(this.pathImageAvatar + "\\Avatar\\Default");
                FileInfo[] fileI = dirI.GetFiles();
                this.pathImage = new ArrayList(100);
                foreach (FileInfo fi in fileI)
                {
                    // Only files with one of these extensions are loaded, and any other file in
                    // the folder is ignored.
                    if ((fi.Extension==".bmp")||(fi.Extension==".jpg")||(fi.Extension==".jpeg")||(fi.Extension==".jpe")||(fi.Extension==".jfif")||(fi.Extension==".gif")||(fi.Extension==".tif")||(fi.Extension==".tiff")||(fi.Extension==".png")||(fi.Extension==".ico"))
                    {
                        // Image.FromFile keeps the file open for as long as the returned Image is
                        // alive.
                        this.ilAccountIcon.Images.Add(Image.FromFile(fi.FullName));
                        ListViewItem item = new ListViewItem("");
                        // The new image is the last one in the list, so Count - 1 is its index.
                        // This ties the ListView item to the image just added.
                        item.Tag = this.ilAccountIcon.Images[this.ilAccountIcon.Images.Count - 1];
                        item.ImageIndex = this.ilAccountIcon.Images.Count - 1;
                        this.lvAccountIcon.Items.Add(item);
                        this.pathImage.Add(fi.FullName);
                        this.defaultImageCount++;
                    }
                }
                // A null ImageName is replaced by an empty one, so the foreach below has something
                // to enumerate.
                if (Program.configInfo.ImageName == null)
                {
                    Program.configInfo.ImageName = new ImageName();
                }
                // Each name is appended directly after "\\Avatar", so it is expected to start with
                // a separator. For example, "\\x.png" resolves to pathImageAvatar\Avatar\x.png.
                // Names whose file is missing are skipped, and no item is added for them.
                foreach (string s in Program.configInfo.ImageName)
                {
                    if (File.Exists(this.pathImageAvatar+"\\Avatar" + s))
                    {
                        // GDI+ opens the file itself, so the path is given with this system's separator.
                        this.ilAccountIcon.Images.Add(Image.FromFile((this.pathImageAvatar + "\\Avatar" + s).Replace('\\', Path.DirectorySeparatorChar)));
                        ListViewItem item = new ListViewItem("");
                        item.Tag = this.ilAccountIcon.Images[this.ilAccountIcon.Images.Count - 1];
                        item.ImageIndex = this.ilAccountIcon.Images.Count - 1;
                        this.lvAccountIcon.Items.Add(item);
                        // The path stored in pathImage is the same normalized string that was
                        // loaded, so index k in pathImage matches the k-th item added here.
                        this.pathImage.Add((this.pathImageAvatar+"\\Avatar" + s).Replace('\\', Path.DirectorySeparatorChar));
                    }
                }
            }
            catch (Exception ex)
            {
                Program.SaveExceptionError("LoadAvatar", "FrmSettingPreference", ex.Message);
            }
        }

        #endregion

        #region Change name

        /// <summary>
        /// Replaces the selected POP3 account with the edited fields. The selected account is
        /// removed first, then the edited one is added at the end of the list. If the new server
        /// and user pair already exists, the removed account is put back at the end and a message
        /// is shown. For example, replacing B in [A, B, C] gives [A, C, B'].
        /// </summary>
        private void btReplace_Click(object sender, System.EventArgs e)
		{
            try
            {
                this.btNetSave.Enabled = true;
                bool check = this.checkPOP3();
                if (check == true)
                {
                    if ((((this.ValidDataString(this.txtPOP3Server.Text) && this.ValidDataString(this.txtUserNamePOP3.Text))
                        && this.ValidDataString(this.txtPasswordPOP3.Text)) && this.ValidDataString(this.txtPasswordPOP3.Text))&& IsValidEmailProgram(txtEmailProgram.Text))
                    {
                        try
                        {
                            // With no selection, j is -1, nothing is removed, and the method
                            // behaves like a plain add.
                            int j = this.lsAccountListPOP3.SelectedIndex;
                            PagePOP3 ppc = null;
                            if (j >= 0)
                            {
                                ppc = Program.configInfo.AccountPOP3[j] as PagePOP3;
                                Program.configInfo.AccountPOP3.Remove(ppc);
                                this.lsAccountListPOP3.Items.Remove(this.lsAccountListPOP3.SelectedItem);
                            }

                            // j is taken again after the removal, so it is the position at the end
                            // of the shortened list.
                            j = this.lsAccountListPOP3.Items.Count;
                            if (this.ValidDataString(this.txtPOP3Server.Text) == true && this.ValidDataString(this.txtUserNamePOP3.Text) == true &&
                                this.ValidDataString(this.txtPasswordPOP3.Text) == true&&this.IsValidEmailProgram(this.txtEmailProgram.Text)==true)
                            {
                                
                                try {
                                    // This duplicate check runs after the selected account was
                                    // removed. Editing an account without changing its server or
                                    // user name therefore does not match itself.
                                    if (Program.configInfo.AccountPOP3.Contains(this.txtPOP3Server.Text, this.txtUserNamePOP3.Text))
                                    {
                                        // Puts the removed account back in both the collection and
                                        // the list at the end, so a refused replace still loses
                                        // nothing.
                                        if (ppc != null)
                                        {
                                            Program.configInfo.AccountPOP3.Add(ppc);
                                            this.lsAccountListPOP3.Items.Insert(j, ppc.FullName);
                                        }
                                        OMMessageBox first = new OMMessageBox();
                                        first.Show(this.accountExisted, this.addAccount, MessageBoxButtons.OK);
                                    }
                                    else
                                    {
                                        if (this.txtPOP3Server.Text.Contains("."))
                                        {
                                            int count = 0;
                                            for (int i = 0; i < this.txtPOP3Server.Text.Length; i++)
                                                if (this.txtPOP3Server.Text[i].Equals('.'))
                                                    count = count + 1;
                                            if (count == 1)
                                            {
                                                this.fullName = this.txtUserNamePOP3.Text + "@" + this.txtPOP3Server.Text;

                                            }
                                            if (count > 1)
                                            {
                                                string mailDomain = "";
                                                // Same domain rule as in the add handler: with more
                                                // than one dot, the text after the first dot becomes
                                                // the domain.
                                                mailDomain = this.txtPOP3Server.Text.Substring(this.txtPOP3Server.Text.IndexOf('.') + 1);
                                                this.fullName = this.txtUserNamePOP3.Text + "@" + mailDomain;

                                            }

                                        }
                                        PagePOP3 pp = new PagePOP3(this.fullName, this.txtPOP3Server.Text, this.maskPOP3Port.Text,
                                            this.txtUserNamePOP3.Text, this.txtPasswordPOP3.Text,this.txtEmailProgram.Text);
                                        Program.configInfo.AccountPOP3.Add(pp);
                                        this.lsAccountListPOP3.Tag = pp;
                                        this.lsAccountListPOP3.Items.Insert(j, this.fullName);
                                        // The page is refreshed before the new item is selected
                                        // and the list box takes focus.
                                        this.refreshPagePOP3();
                                        this.lsAccountListPOP3.SelectedIndex = j;
                                        this.lsAccountListPOP3.Focus();
                                    }
                                }
                                catch (Exception ex)
                                {
                                    Program.SaveExceptionError("btAddUsername_Click", "FrmSettingPreference", ex.Message);
                                }

                            }
                        }
                        catch (Exception ex)
                        {
                            Program.SaveExceptionError("btReplace_Click", "FrmSettingPreference", ex.Message);
                        }

                    }
                    else
                    {
                        OMMessageBox check1 = new OMMessageBox();
                        check1.Show(this.invalidData,this.invalid);
                    }
                }
                 // Runs on every path that does not throw, including after a successful replace,
                 // so the list ends with nothing selected.
                 this.lsAccountListPOP3.SelectedIndex = -1;  
            }

            catch (Exception ex)
            {
                Program.SaveExceptionError("btReplace_Click", "FrmSettingPreference", ex.ToString());
            }
        }

        #endregion

        #region Load page POP3

        /// <summary>
        /// Copies the fields of the account at index i into the POP3 edit boxes. A negative i, as
        /// from an empty selection, is ignored. Any other value must be a valid index into
        /// AccountPOP3.
        /// </summary>
        private void loadPagePOP3(int i)
        {

            try
            {
                if (i >= 0)
                {
                    PagePOP3 pagePOP3 = Program.configInfo.AccountPOP3[i] as PagePOP3;
                    txtPOP3Server.Text = pagePOP3.Server;
                    maskPOP3Port.Text = pagePOP3.Port;
                    txtUserNamePOP3.Text = pagePOP3.UserName;
                    txtPasswordPOP3.Text = pagePOP3.Password;
                    txtEmailProgram.Text = pagePOP3.EmailProgram;
                }

            }
            catch (Exception ex)
            {
                Program.SaveExceptionError("loadPagePOP3", "FrmSettingPreference", ex.Message);
            }
        }
        #endregion

        #region extra

        /// <summary>
        /// Fills the list box from AccountPOP3, creating an empty collection first if none exists.
        /// Each FullName is inserted at its own position, so the list order matches the collection
        /// order. Each new item is selected in turn, so the last account ends up selected and in
        /// Tag. An empty collection leaves the list unchanged.
        /// </summary>
        private void loadAccountPOP3()
        {
            try
            {
                int i = 0;
                if (Program.configInfo.AccountPOP3 == null)
                {
                    Program.configInfo.AccountPOP3 = new AccountPOP3();
                }
                foreach (PagePOP3 pp in Program.configInfo.AccountPOP3)
                {
                    this.lsAccountListPOP3.Tag = pp;
                    this.lsAccountListPOP3.Items.Insert(i, pp.FullName);
                    this.lsAccountListPOP3.SelectedIndex = i;
                    i++;
                }


            }
            catch (Exception ex)
            {
                Program.SaveExceptionError("loadAccountPOP3", "FrmSettingPreference", ex.Message);
            }
        }

        #endregion
    }
}
