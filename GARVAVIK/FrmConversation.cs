using System;
using System.Collections.Generic;
using System.Windows.Forms;
using FarsiLibrary.Win;

namespace GARVAVIK
{
    /// <summary>
    /// The chat window: one tab per conversation, keyed by Name (account + contact). A closed tab,
    /// or every tab when the window is closed, is kept in tabItemCollection, so the services can
    /// bring it back with its history; the window itself only hides.
    /// </summary>
    public partial class FrmConversation : Form
    {
        public FrmMain formMain;

        #region "Constructor"
        public FrmConversation(FrmMain _formMain)
        {
            InitializeComponent();

            formMain = _formMain;
        }
        #endregion

        #region "Methods"
        public void ApplyLanguage()
        {
            if (tabConversation.SelectedItem == null)
                this.Text = Program.Language["Conversation"];
        }

        /// <summary>Brings the window forward with the caret in the selected tab's input box.</summary>
        public void FocusInput()
        {
            UsCtrTabpage tabpage = ChatPanel(tabConversation.SelectedItem);
            if (tabpage == null)
                return;
            this.Activate();
            tabpage.rtbInput.Focus();
        }

        /// <summary>Shows each contact's current avatar.</summary>
        public void refreshAvata()
        {
            foreach (UsCtrTabpage tabpage in ChatPanels())
                if (tabpage.ci != null)
                    tabpage.ImageSetFriend(tabpage.ci.Avatar);
        }

        /// <summary>Shows or hides the typing notices as the preferences say.</summary>
        public void TypingVisible()
        {
            bool show = Program.configInfo == null || Program.configInfo.TypingNotify == null || Program.configInfo.TypingNotify.ShowNotify;
            foreach (UsCtrTabpage tabpage in ChatPanels())
                tabpage.lblStatus.Visible = show;
        }

        private static UsCtrTabpage ChatPanel(FATabStripItem item)
        {
            if (item == null || item.Controls.Count == 0)
                return null;
            return item.Controls[0] as UsCtrTabpage;
        }

        private List<UsCtrTabpage> ChatPanels()
        {
            List<UsCtrTabpage> list = new List<UsCtrTabpage>();
            foreach (FATabStripItem item in tabConversation.Items)
                if (ChatPanel(item) != null) list.Add(ChatPanel(item));
            foreach (FATabStripItem item in tabItemCollection.Items)
                if (ChatPanel(item) != null) list.Add(ChatPanel(item));
            return list;
        }
        #endregion

        #region "Events"
        private void tabConversation_ControlAdded(object sender, ControlEventArgs e)
        {
            // A conversation that opens, or comes back, shows the window.
            TypingVisible();
            if (!this.Visible)
                this.Show();
        }

        private void tabConversation_TabStripItemClosing(TabStripItemClosingEventArgs e)
        {
            try
            {
                tabItemCollection.Items.Add(e.Item);
                if (tabConversation.Items.Count <= 1)
                    this.Hide();
            }
            catch (Exception ex)
            {
                Program.SaveExceptionError("tabConversation_TabStripItemClosing", "FrmConversation", ex.ToString());
            }
        }

        private void tabConversation_TabStripItemSelectionChanged(TabStripItemChangedEventArgs e)
        {
            if (e.Item != null)
            {
                this.Text = e.Item.Title;
                if (this.ContainsFocus && ChatPanel(e.Item) != null)
                    ChatPanel(e.Item).rtbInput.Focus();
            }
            else
                this.Text = Program.Language["Conversation"];
        }

        private void FrmConversation_FormClosing(object sender, FormClosingEventArgs e)
        {
            // Closing by the user keeps every tab and only hides the window.
            if (e.CloseReason != CloseReason.UserClosing)
                return;
            e.Cancel = true;
            foreach (FATabStripItem item in tabConversation.Items)
            {
                tabItemCollection.Items.Add(item);
                tabConversation.Items.Remove(item);
            }
            this.Hide();
        }

        private void FrmConversation_Move(object sender, EventArgs e)
        {
            if (formMain != null)
                formMain.Refresh();
        }
        #endregion
    }

    /// <summary>The closed conversation tabs, looked up by Name like the items of a tab strip.</summary>
    public class TabItemHolder
    {
        public readonly TabItemList Items = new TabItemList();

        public class TabItemList : List<FATabStripItem>
        {
            public FATabStripItem this[string key]
            {
                get { return Find(delegate(FATabStripItem item) { return item.Name == key; }); }
            }

            public bool ContainsKey(string key)
            {
                return this[key] != null;
            }

            public void RemoveByKey(string key)
            {
                RemoveAll(delegate(FATabStripItem item) { return item.Name == key; });
            }

            public new void Add(FATabStripItem item)
            {
                if (!Contains(item))
                    base.Add(item);
            }
        }
    }
}
