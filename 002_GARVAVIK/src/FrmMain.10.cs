using System;
using System.Collections;
using System.Drawing;
using System.Collections.Generic;
using System.Data;
using System.Windows.Forms;
using JScriptEngine;
using skycode.net;
using GARVAVIK.Services;

namespace GARVAVIK
{
    public partial class FrmMain : System.Windows.Forms.Form
    {
        #region variables

        public static Hashtable contactAIMInfor = new Hashtable();

        public static Hashtable contactICQInfor = new Hashtable();

        #endregion

        #region User Define Method

        private delegate void KillScrollDelegate();

        #endregion

        private void cmStatus_VisibleChanged(object sender, System.EventArgs e)
        {
            try
            {
                if (cmStatus.Visible)
                {
                    if (chattingAIMAccount.Count == 0
                        && chattingGTalkAccount.Count == 0
                        && chattingICQAccount.Count == 0
                        && chattingMSNAccount.Count == 0
                        && chattingYahooAccount.Count == 0
                        && chattingSkypeAccount == null
                        )
                    {
                        miStatusAvailable.Enabled = false;
                        miStatusAvailableWithMessage.Enabled = false;
                        miStatusAway.Enabled = false;
                        miStatusAwayWithMessage.Enabled = false;
                        miStatusInvisible.Enabled = false;
                    }
                    else
                    {
                        miStatusAvailable.Enabled = true;
                        miStatusAvailableWithMessage.Enabled = true;
                        miStatusAway.Enabled = true;
                        miStatusAwayWithMessage.Enabled = true;
                        miStatusInvisible.Enabled = true;
                    }
                }
            }
            catch (Exception ex)
            {
                Program.SaveExceptionError("cmStatus_VisibleChanged", "FrmMain", ex.ToString());
            }
        }

        #region Menu Event

        private void miAllSignIn_Click(object sender, System.EventArgs e)
        {
            try
            {
                System.Windows.Forms.Application.DoEvents();

                foreach (AccountInfo accInfo in Program.account)
                {
                    if (accInfo.ConnectionState == ConnectionState.Disconnected)
                        ConnectService(accInfo);
                }
            }
            catch (Exception ex)
            {
                Program.SaveExceptionError("miAllSignIn_Click", "FrmMain", ex.ToString());
            }
        }

        
        private void miAllSignOff_Click(object sender, System.EventArgs e)
        {
            try
            {
                System.Windows.Forms.Application.DoEvents();

                foreach (AccountInfo accInfo in Program.account.ConnectedAccount)
                {
                    DisconnectService(accInfo);
                }
                tvContacts.Nodes.Clear();
            }
            catch (Exception ex)
            {
                Program.SaveExceptionError("miAllSignOff_Click", "FrmMain", ex.ToString());
            }
        }

        private ToolStripItem[] MailMenuItem()
        {
            try
            {
                ToolStripItem[] miMails = new ToolStripItem[6];
                int i = 0;

                if (Program.account.AccountYahoo.Count > 0 || Program.account.AccountYahooJanpan.Count > 0)
                {
                    bool haveMail = false;
                    ToolStripMenuItem miMail = new ToolStripMenuItem("Yahoo");
                    for (int n = 0; n < Program.account.AccountYahoo.Count; n++)
                    {
                        String numberMail = "";
                        if (chattingYahooAccount.ContainsKey(Program.account.AccountYahoo[n].UserID))
                        {
                            if (((ServiceYahoo)chattingYahooAccount[Program.account.AccountYahoo[n].UserID]).newMail > 0)
                            {
                                numberMail = " (" + ((ServiceYahoo)chattingYahooAccount[Program.account.AccountYahoo[n].UserID]).newMail.ToString() + ")";
                            }
                        }
                        ToolStripMenuItem miMailChild = new ToolStripMenuItem(Program.account.AccountYahoo[n].UserID + "@yahoo.com" + numberMail);
                        miMailChild.Name = Program.account.AccountYahoo[n].UserID + "@yahoo.com";
                        if (numberMail != "")
                        {
                            haveMail = true;
                            miMailChild.Image = global::GARVAVIK.Properties.Resources.haveMail;
                        }
                        miMailChild.Click += new System.EventHandler(MailAccountClick);
                        miMail.DropDownItems.Add(miMailChild);
                    }

                    for (int n = 0; n < Program.account.AccountYahooJanpan.Count; n++)
                    {
                        String numberMail = "";
                        if (chattingYahooAccount.ContainsKey(Program.account.AccountYahooJanpan[n].UserID))
                        {
                            if (((ServiceYahooJP)chattingYahooAccount[Program.account.AccountYahooJanpan[n].UserID]).newMail > 0)
                            {
                                numberMail = " (" + ((ServiceYahooJP)chattingYahooAccount[Program.account.AccountYahooJanpan[n].UserID]).newMail.ToString() + ")";
                            }
                        }

                        ToolStripMenuItem miMailChild = new ToolStripMenuItem(Program.account.AccountYahooJanpan[n].UserID + "@yahoo.co.jp" + numberMail);
                        miMailChild.Name = Program.account.AccountYahooJanpan[n].UserID + "@yahoo.co.jp";

                        if (numberMail != "")
                        {
                            haveMail = true;
                            miMailChild.Image = global::GARVAVIK.Properties.Resources.haveMail;
                        }
                        miMailChild.Click += new System.EventHandler(MailAccountClick);
                        miMail.DropDownItems.Add(miMailChild);
                    }

                    if (haveMail)
                    {
                        miMail.Image = global::GARVAVIK.Properties.Resources.haveMail;
                    }

                    if (miMail.DropDownItems.Count > 0)
                    {
                        miMails[i++] = miMail;
                    }
                }

                if (Program.account.AccountMSN.Count > 0)
                {
                    bool haveMail = false;
                    ToolStripMenuItem miMail = new ToolStripMenuItem("MSN");
                    for (int n = 0; n < Program.account.AccountMSN.Count; n++)
                    {
                        String numberMail = "";
                        if (chattingMSNAccount.ContainsKey(Program.account.AccountMSN[n].UserID))
                        {
                            if (((ServiceMSN)chattingMSNAccount[Program.account.AccountMSN[n].UserID]).newmail > 0)
                            {
                                numberMail = " (" + ((ServiceMSN)chattingMSNAccount[Program.account.AccountMSN[n].UserID]).newmail.ToString() + ")";
                            }
                        }
                        ToolStripMenuItem miMailChild = new ToolStripMenuItem(Program.account.AccountMSN[n].UserID + numberMail);
                        miMailChild.Name = Program.account.AccountMSN[n].UserID;
                        if (numberMail != "")
                        {
                            haveMail = true;
                            miMailChild.Image = global::GARVAVIK.Properties.Resources.haveMail;
                        }
                        miMailChild.Click += new System.EventHandler(MailAccountClick);
                        miMail.DropDownItems.Add(miMailChild);
                    }

                    if (haveMail)
                    {
                        miMail.Image = global::GARVAVIK.Properties.Resources.haveMail;
                    }

                    if (miMail.DropDownItems.Count > 0)
                    {
                        miMails[i++] = miMail;
                    }
                }

                if (Program.account.AccountICQ.Count > 0)
                {
                    bool haveMail = false;
                    ToolStripMenuItem miMail = new ToolStripMenuItem("ICQ");
                    for (int n = 0; n < Program.account.AccountICQ.Count; n++)
                    {
                        String numberMail = "";
                        if (chattingICQAccount.ContainsKey(Program.account.AccountICQ[n].UserID))
                        {
                            if (((ServiceICQ)chattingICQAccount[Program.account.AccountICQ[n].UserID]).newMail > 0)
                            {
                                numberMail = " (" + ((ServiceICQ)chattingICQAccount[Program.account.AccountICQ[n].UserID]).newMail.ToString() + ")";
                            }
                        }
                        ToolStripMenuItem miMailChild = new ToolStripMenuItem(Program.account.AccountICQ[n].UserID + "@icqmail.com" + numberMail);
                        miMailChild.Name = Program.account.AccountICQ[n].UserID + "@icqmail.com";
                        if (numberMail != "")
                        {
                            miMailChild.Image = global::GARVAVIK.Properties.Resources.haveMail;
                            haveMail = true;
                        }
                        miMailChild.Click += new System.EventHandler(MailAccountClick);
                        miMail.DropDownItems.Add(miMailChild);
                    }

                    if (haveMail)
                    {
                        miMail.Image = global::GARVAVIK.Properties.Resources.haveMail;
                    }

                    if (miMail.DropDownItems.Count > 0)
                    {
                        miMails[i++] = miMail;
                    }
                }

                if (Program.account.AccountAIM.Count > 0)
                {
                    bool haveMail = false;
                    ToolStripMenuItem miMail = new ToolStripMenuItem("AOL");
                    for (int n = 0; n < Program.account.AccountAIM.Count; n++)
                    {
                        String numberMail = "";
                        if (chattingAIMAccount.ContainsKey(Program.account.AccountAIM[n].UserID))
                        {
                            if (((ServiceAIM)chattingAIMAccount[Program.account.AccountAIM[n].UserID]).newMail > 0)
                            {
                                numberMail = " (" + ((ServiceAIM)chattingAIMAccount[Program.account.AccountAIM[n].UserID]).newMail.ToString() + ")";
                            }
                        }
                        ToolStripMenuItem miMailChild = new ToolStripMenuItem(Program.account.AccountAIM[n].UserID + "@aol.com" + numberMail);
                        miMailChild.Name = Program.account.AccountAIM[n].UserID + "@aol.com";
                        if (numberMail != "")
                        {
                            miMailChild.Image = global::GARVAVIK.Properties.Resources.haveMail;
                            haveMail = true;
                        }
                        miMailChild.Click += new System.EventHandler(MailAccountClick);
                        miMail.DropDownItems.Add(miMailChild);
                    }

                    if (haveMail)
                    {
                        miMail.Image = global::GARVAVIK.Properties.Resources.haveMail;
                    }

                    if (miMail.DropDownItems.Count > 0)
                    {
                        miMails[i++] = miMail;
                    }
                }
                //GTalk
                if (Program.account.AccountGTalk.Count > 0)
                {
                    bool haveMail = false;
                    ToolStripMenuItem miMail = new ToolStripMenuItem("Google");
                    for (int n = 0; n < Program.account.AccountGTalk.Count; n++)
                    {
                        String numberMail = "";
                        if (chattingGTalkAccount.ContainsKey(Program.account.AccountGTalk[n].UserID))
                        {
                            if (((ServiceGTalk)chattingGTalkAccount[Program.account.AccountGTalk[n].UserID]).newMail > 0)
                            {
                                numberMail = " (" + ((ServiceGTalk)chattingGTalkAccount[Program.account.AccountGTalk[n].UserID]).newMail.ToString() + ")";
                            }
                        }
                        ToolStripMenuItem miMailChild = new ToolStripMenuItem(Program.account.AccountGTalk[n].UserID + "@gmail.com" + numberMail);
                        miMailChild.Name = Program.account.AccountGTalk[n].UserID + "@gmail.com";
                        if (numberMail != "")
                        {
                            miMailChild.Image = global::GARVAVIK.Properties.Resources.haveMail;
                            haveMail = true;
                        }
                        miMailChild.Click += new System.EventHandler(MailAccountClick);
                        miMail.DropDownItems.Add(miMailChild);
                    }

                    if (haveMail)
                    {
                        miMail.Image = global::GARVAVIK.Properties.Resources.haveMail;
                    }

                    if (miMail.DropDownItems.Count > 0)
                    {
                        miMails[i++] = miMail;
                    }
                }
                //POP3
                if (Program.configInfo.AccountPOP3.Count > 0)
                {
                    bool haveMail = false;
                    ToolStripMenuItem miMail = new ToolStripMenuItem("POP3");
                    for (int n = 0; n < Program.configInfo.AccountPOP3.Count; n++)
                    {
                        String numberMail = "";

                        if (Program.configInfo.AccountPOP3[n].FullName != null)
                        {
                            if (POP3EMail.ContainsKey(Program.configInfo.AccountPOP3[n].FullName))
                            {
                                ((POP3client)POP3EMail[Program.configInfo.AccountPOP3[n].FullName]).GetMail();
                                if (((POP3client)POP3EMail[Program.configInfo.AccountPOP3[n].FullName]).newEmail > 0) numberMail = " (" + ((POP3client)POP3EMail[Program.configInfo.AccountPOP3[n].FullName]).newEmail.ToString() + ")";
                            }
                        }

                        ToolStripMenuItem miMailChild = new ToolStripMenuItem(Program.configInfo.AccountPOP3[n].FullName + numberMail);
                        miMailChild.Name = Program.configInfo.AccountPOP3[n].FullName;
                        if (numberMail != "")
                        {
                            miMailChild.Image = global::GARVAVIK.Properties.Resources.haveMail;
                            haveMail = true;
                        }
                        miMailChild.Click += new System.EventHandler(MailAccountClick);
                        miMail.DropDownItems.Add(miMailChild);

                    }

                    if (haveMail)
                    {
                        miMail.Image = global::GARVAVIK.Properties.Resources.haveMail;
                    }

                    if (miMail.DropDownItems.Count > 0)
                    {
                        miMails[i++] = miMail;
                    }
                }

                return miMails;
            }
            catch (Exception ex)
            {
                Program.SaveExceptionError("MailMenuItem", "FrmMain", ex.ToString());
            }
            return null;
        }

        #region  Main Menu
        private void MailAccountClick(object ob, EventArgs e)
        {
            try
            {
                System.Windows.Forms.Application.DoEvents();

                if (ob.ToString().Contains("yahoo.com"))
                {
                    CheckMail("http://mail.yahoo.com");
                    return;
                }
                else if (ob.ToString().Contains("yahoo.co.jp"))
                {
                    CheckMail("http://mail.yahoo.co.jp");
                    return;
                }
                else if (ob.ToString().Contains("hotmail.com"))
                {
                    CheckMail("http://hotmail.com");
                    return;
                }
                else if (ob.ToString().Contains("hotmail.co.jp"))
                {
                    CheckMail("http://hotmail.co.jp");
                    return;
                }
                else if (ob.ToString().Contains("gmail.com"))
                {
                    CheckMail("http://gmail.com");
                    return;
                }
                else if (ob.ToString().Contains("aol.com"))
                {
                    CheckMail("http://www.jp.aol.com/mail");
                    return;
                }
                else if (ob.ToString().Contains("icqmail.com"))
                {
                    CheckMail("http://www.icqmail.com");
                    return;
                }

                int index = ob.ToString().IndexOf("@");
                String domain = ob.ToString().Remove(0, index + 1);//キーからアドレスのドメインを取得
                index = domain.IndexOf(" (");
                if (index > 0)
                {
                    int maxLength = domain.Length - index;
                    domain = domain.Remove(index, maxLength);
                }

                CheckMail("http://www." + domain);
            }
            catch (Exception ex)
            {
                Program.SaveExceptionError("MailAccountClick", "FrmMain", ex.ToString());
            }
        }

        #endregion


        #endregion

        private void FrmMain_Activated(object sender, System.EventArgs e)
        {

            try
            {
                
                if (Program.account.NumberAccountOnConnect > 0)
                {
                    frmLoginAlert.typeLoad = 1;
                    frmLoginAlert.lbLoad.Text = "Signing in...";
                    frmLoginAlert.tmConnecting.Start();
                }
                else
                {
                    frmLoginAlert.Visible = false;
                    frmLoginAlert.tmConnecting.Stop();
                }
                formConversation.TypingVisible();
                this.Refresh();
                formConversation.Refresh();
            }
            catch (Exception ex)
            {
                Program.SaveExceptionError("FrmMain_Activated", "FrmMain", ex.ToString());
            }

        }

        private void miViewLog_Click(object sender, System.EventArgs e)
        {
            try
            {
                System.Windows.Forms.Application.DoEvents();

                FrmViewChat frmViewChat = new FrmViewChat();
                frmViewChat.Show(this);
            }
            catch (Exception ex)
            {
                Program.SaveExceptionError("miViewLog_Click", "FrmMain", ex.ToString());
            }
        }



        #region ICQContextMenu

        private void miRequestICQ_Click(object sender, EventArgs e)
        {
            try
            {
                ContactInfo ci = (ContactInfo)tvContacts.SelectedNode.Tag;
                if (ci != null)
                {
                    ServiceICQ service = (ServiceICQ)chattingICQAccount[ci.AccountInfo.UserID];
                    FrmAddRequest frmx = new FrmAddRequest(service, ci.UserID, false, true);
                    frmx.ShowDialog(this);
                }
            }
            catch (Exception ex)
            {
                Program.SaveExceptionError("miRequestICQ_Click", "FrmMain", ex.ToString());
            }
        }

        private void miHelpInfo_Click(object sender, System.EventArgs e)
        {
            try
            {
            }
            catch (Exception ex)
            {
                Program.SaveExceptionError("miHelpInfo_Click", "FrmMain", ex.ToString());
            }
        }

        #region SystemTray
        private void OMSystemTray_MouseDown(object sender, System.Windows.Forms.MouseEventArgs e)
        {
            try
            {
                if (e.Button == System.Windows.Forms.MouseButtons.Right)
                {
                    System.Windows.Forms.ContextMenuStrip cmSystray = new System.Windows.Forms.ContextMenuStrip();

                    cmSystray.Items.AddRange(getMenuSystem());

                    OMSystemTray.ContextMenuStrip = cmSystray;
                    ExitSysTray = false;
                }
            }
            catch
            {
            }
        }

        private ToolStripItem[] getMenuSystem()
        {
            try
            {
                ToolStripItem[] miMain = new ToolStripItem[12];
                miMain[0] = new ToolStripMenuItem("Yahoo", pbYahoo.Image, getMenuYahoo());
                miMain[1] = new ToolStripMenuItem("MSN", pbMSN.Image, getMenuMSN());
                miMain[2] = new ToolStripMenuItem("Skype", pbSkype.Image);
                miMain[3] = new ToolStripMenuItem("ICQ", pbICQ.Image,addMenuStatusICQ());
                miMain[4] = new ToolStripMenuItem("AIM", pbAIM.Image, addMenuStatusAIM());
                miMain[5] = new ToolStripMenuItem("Gtalk", pbGTalk.Image, getMenuGTalk());
                miMain[6] = new ToolStripSeparator();
                miMain[7] = new ToolStripMenuItem(Program.Language["AllSignIn"], null,
                    new System.EventHandler(miAllSignIn_Click));
                miMain[8] = new ToolStripMenuItem(Program.Language["AllSignOut"], null,
                    new System.EventHandler(miAllSignOff_Click), "miOut_");
                miMain[9] = new ToolStripSeparator();
                miMain[10] = new ToolStripMenuItem(Program.Language["ShowGARVAVIK"], null,
                    new System.EventHandler(miShowMain_Click), "miShow_");
                miMain[11] = new ToolStripMenuItem(Program.Language["Exit"], null,
                    new System.EventHandler(miSysExit_Click), "miExit_");

                if (Program.account.Count > 0 && Program.account.ConnectedAccount.Count > 0)
                    miMain[8].Enabled = true;
                else
                    miMain[8].Enabled = false;

                if (Program.account.Count > 0 && Program.account.ConnectedAccount.Count != Program.account.Count)
                    miMain[7].Enabled = true;
                else
                    miMain[7].Enabled = false;

                miMain[2].Enabled = false;
                if (Program.account.AccountSkype.Count > 0)
                {
                    ToolStripItem cmSkype = skypeMenuItem();
                    if (cmSkype != null)
                    {
                        miMain[2] = cmSkype;
                        miMain[2].Enabled = true;
                    }
                }
                miMain[0].Enabled = ((ToolStripMenuItem)(miMain[0])).HasDropDownItems;
                miMain[1].Enabled = ((ToolStripMenuItem)(miMain[1])).HasDropDownItems;
                miMain[3].Enabled = ((ToolStripMenuItem)(miMain[3])).HasDropDownItems;
                miMain[4].Enabled = ((ToolStripMenuItem)(miMain[4])).HasDropDownItems;
                miMain[5].Enabled = ((ToolStripMenuItem)(miMain[5])).HasDropDownItems;
                return miMain;
            }
            catch (Exception ex)
            {
                OMMessageBox msg = new OMMessageBox();
                msg.Show(ex.ToString());
                return null;
            }
        }

        private void miShowMain_Click(object sender, System.EventArgs e)
        {
            Show();
            Activate();
        }

        private void miSysExit_Click(object sender, System.EventArgs e)
        {
            try
            {
                ExitSysTray = true;
                Close();
            }
            catch (Exception ex)
            {
                Program.SaveExceptionError("miExit_Click", "FrmMain", ex.ToString());
            }
        }

        private void OMSystemTray_DoubleClick(object sender, System.EventArgs e)
        {
            Show();
            Activate();
        }
        #endregion
    }
    #endregion
}
