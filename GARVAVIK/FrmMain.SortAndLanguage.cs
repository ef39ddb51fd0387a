/*
 * Keeps the contact tree in one of four layouts and switches the interface language. The layouts
 * are a flat list by name, or contacts grouped under status, group or service headers. Contacts
 * hidden from tvContacts are parked as nodes in tvTempContact: RemoveOffline moves offline,
 * pending and blocked contacts there, and AddOffline moves them back under headers it creates for
 * the checked sort item. SortContactList empties the visible tree into the temporary one and calls
 * AddOffline, and the sort-menu CheckedChanged handlers uncheck the other sort items, rebuild the
 * tree, then reapply the offline filter. Language menu items carry a parsed StringDictionary in
 * their Tag; choosing one sets Program.Language, and ApplyLanguage copies its strings into menus,
 * buttons, child forms and the Online and Offline headers.
 */
using System;
using System.IO;
using System.Xml;
using System.Web;
using System.Drawing;
using System.Xml.Xsl;
using System.Resources;
using System.Windows.Forms;
using System.Collections;
using System.Collections.Generic;
using System.ComponentModel;
using Microsoft.Win32;
using System.Collections.Specialized;


namespace GARVAVIK
{
    public partial class FrmMain : Form
    {
        #region behavious RemoveOffline
        /// <summary>
        /// Moves offline, pending and blocked contacts out of tvContacts into tvTempContact. With
        /// byName set it works on the flat list; otherwise it works on the children of the
        /// strService header.
        /// </summary>
        private void RemoveOffline(string strService, bool byName)
        {
            // An exception, such as a contact Tag that is not a ContactInfo, is logged through
            // Program.SaveExceptionError. The method then returns, and any nodes already moved
            // stay where they are.
            try
            {
                // The byName path works on contacts that sit directly at the top of tvContacts,
                // and strService is ignored there.
                if (byName)
                {
                    // Matches are collected first and moved in a second loop, because detaching
                    // nodes from tvContacts.Nodes while enumerating it would invalidate the
                    // enumerator.
                    ArrayList ArrDropContact2 = new ArrayList();
                    // This starting node is never added to a tree; tNode is reassigned on every
                    // pass.
                    TreeNode tNode = new TreeNode();
                    foreach (object o in tvContacts.Nodes)
                    {
                        tNode = (TreeNode)o;
                        if (tNode.Tag == null)
                        {
                            // A top node without a Tag is a header rather than a contact. Reaching
                            // one ends the method early, so nothing is moved and tvTempContact is
                            // not sorted.
                            return;
                        }
                        else
                        {
                            // Status is matched by its enum name text, so any status whose name
                            // contains "Offline", "Pending" or "Block" is hidden.
                            if ((((ContactInfo)tNode.Tag).Status).ToString().Contains("Offline") || (((ContactInfo)tNode.Tag).Status).ToString().Contains("Pending") || (((ContactInfo)tNode.Tag).Status).ToString().Contains("Block"))
                            {
                                ArrDropContact2.Add(tNode);
                            }
                        }
                    }
                    // Nodes are detached in the order they had in tvContacts, and tvTempContact
                    // keeps that order until the sort at the end.
                    foreach (object o1 in ArrDropContact2)
                    {
                        tNode = (TreeNode)o1;
                        // Remove detaches the node first, because a TreeNode can belong to only
                        // one tree at a time and adding an attached node elsewhere throws.
                        tNode.Remove();
                        // If tvTempContact already holds a node with the same Name, this node is
                        // detached from tvContacts but not added, so it ends up in neither tree.
                        if (!tvTempContact.Nodes.ContainsKey(tNode.Name)) tvTempContact.Nodes.Add(tNode);
                    }
                }
                else
                {
                    // For a service name with no matching header, neither tree changes apart from
                    // the final sort of tvTempContact.
                    if (tvContacts.Nodes.ContainsKey(strService))
                    {
                        ArrayList ArrDropContact = new ArrayList();
                        TreeNode tNode = new TreeNode();
                        // Only the header's direct children are tested, and each of them must
                        // carry a ContactInfo Tag. A null Tag makes the Status read throw, and the
                        // exception is logged.
                        foreach (object o in tvContacts.Nodes[strService].Nodes)
                        {
                            tNode = (TreeNode)o;
                            if ((((ContactInfo)tNode.Tag).Status).ToString().Contains("Offline") || (((ContactInfo)tNode.Tag).Status).ToString().Contains("Pending") || (((ContactInfo)tNode.Tag).Status).ToString().Contains("Block"))
                            {
                                ArrDropContact.Add(tNode);
                            }
                        }
                        foreach (object o in ArrDropContact)
                        {
                            tNode = (TreeNode)o;
                            tNode.Remove();
                            if (!tvTempContact.Nodes.ContainsKey(tNode.Name)) tvTempContact.Nodes.Add(tNode);
                        }
                        // The "Collapse" image is set on an emptied header for every sort mode
                        // except by service.
                        if (SortType != (int)GARVAVIK.SortType.Service)
                        {
                            // Only a header left with no children gets the image; a header that
                            // still has online contacts keeps its current image.
                            if (tvContacts.Nodes[strService].Nodes.Count == 0)
                            {
                                // ImageKey and SelectedImageKey name images in the tree's
                                // ImageList. Both are set so the header looks the same whether or
                                // not it is selected.
                                tvContacts.Nodes[strService].ImageKey = "Collapse";
                                tvContacts.Nodes[strService].SelectedImageKey = "Collapse";
                            }
                        }
                    }
                }
                // Sort orders tvTempContact's nodes, by text unless a TreeViewNodeSorter is set on
                // it, and AddOffline later walks them in that order.
                tvTempContact.Sort();
            }
            catch (Exception ex)
            {
                Program.SaveExceptionError("RemoveOffline", GetType().Name, ex.ToString());
            }
        }
        #endregion

        #region behavious AddOffline
        /// <summary>
        /// Moves contacts from tvTempContact back into tvContacts. Headers for the current sort
        /// mode are created as needed. The effect of showOff is inverted when sortCall is true; see
        /// SortContactList.
        /// </summary>
        private void AddOffline(string strService, bool byName, bool showOff, bool sortCall)
        {
            try
            {
                // Nothing happens unless at least one account is connected.
                if (Program.account.NumberAccountConnected > 0)
                {
                    // BeginUpdate suspends repainting while many nodes move. The matching
                    // EndUpdate is at the end of this block.
                    tvContacts.BeginUpdate();
                    #region (*) byName
                    // The byName path rebuilds the flat list: contacts go straight to the top
                    // level of tvContacts and no headers are created.
                    if (byName)
                    {
                        // The first pass over tvTempContact only chooses nodes and the second
                        // moves them, because moving a node out changes the collection being
                        // enumerated.
                        ArrayList ArrAddContact = new ArrayList();
                        // Removing the Tag-less node inside this loop does not disturb
                        // enumeration, because break leaves the loop right after it.
                        foreach (object o in tvTempContact.Nodes)
                        {
                            TreeNode tNode = (TreeNode)o;
                            // A Tag-less node in the temp tree is removed, and the loop stops at
                            // it, so nodes after it are left out of this pass.
                            if (tNode.Tag == null)
                            {
                                // The node is detached without being placed anywhere, so it leaves
                                // both trees.
                                tNode.Remove();
                                break;
                            }
                            else
                            {
                                // With showOff true every contact is chosen. Otherwise only
                                // contacts whose status is not ContactStatus.Offline itself are
                                // chosen, and RemoveOffline's name-based test is not applied here.
                                if (showOff)
                                    ArrAddContact.Add(tNode);
                                else
                                    if (((ContactInfo)tNode.Tag).Status != ContactStatus.Offline)
                                        ArrAddContact.Add(tNode);
                            }
                        }
                        foreach (object o in ArrAddContact)
                        {
                            TreeNode tNode = (TreeNode)o;
                            // Traced through both passes, sortCall true moves only contacts whose
                            // status is not ContactStatus.Offline, whatever showOff is. With
                            // showOff false the first pass has already left Offline contacts out,
                            // and with showOff true the test below skips them. With sortCall false
                            // and showOff true, every chosen contact is moved.
                            if (sortCall)
                            {
                                if (!showOff)
                                {
                                    tNode.Remove();
                                    if (!tvContacts.Nodes.ContainsKey(tNode.Name)) tvContacts.Nodes.Add(tNode);
                                }
                                else
                                {
                                    // A chosen contact whose status is ContactStatus.Offline is
                                    // left in tvTempContact.
                                    if (((ContactInfo)tNode.Tag).Status != ContactStatus.Offline)
                                    {
                                        tNode.Remove();
                                        if (!tvContacts.Nodes.ContainsKey(tNode.Name)) tvContacts.Nodes.Add(tNode);
                                    }
                                }
                            }
                            else
                            {
                                if (showOff)
                                {
                                    tNode.Remove();
                                    if (!tvContacts.Nodes.ContainsKey(tNode.Name)) tvContacts.Nodes.Add(tNode);
                                }
                                else
                                {
                                    // As above, a contact that is exactly Offline stays parked in
                                    // tvTempContact.
                                    if (((ContactInfo)tNode.Tag).Status != ContactStatus.Offline)
                                    {
                                        tNode.Remove();
                                        if (!tvContacts.Nodes.ContainsKey(tNode.Name)) tvContacts.Nodes.Add(tNode);
                                    }
                                }
                            }
                        }
                    }
                    #endregion
                    #region (*) byStatus or byGroup or byService
                    else
                    {
                        ArrayList ArrAddContact = new ArrayList();
                        foreach (object o in tvTempContact.Nodes)
                        {
                            // A Tag-less node ends selection the same way as in the flat branch,
                            // and the nodes after it wait for a later call.
                            TreeNode tNode = (TreeNode)o;
                            if (tNode.Tag == null)
                            {
                                tNode.Remove();
                                break;
                            }
                            else
                            {
                                if (showOff)
                                    ArrAddContact.Add(tNode);
                                else
                                    if (((ContactInfo)tNode.Tag).Status != ContactStatus.Offline)
                                        ArrAddContact.Add(tNode);
                            }
                        }
                        // Sort items are tested in the order status, group, service. If none of
                        // them is checked, the chosen contacts stay in tvTempContact and only
                        // ExpandAll runs.
                        if (miByStatus.Checked)
                        {
                            // The custom sorter is cleared so the Online and Offline headers keep
                            // the order in which they are inserted.
                            tvContacts.TreeViewNodeSorter = null;
                            // Headers are looked up by Name, so Online and Offline headers that
                            // already exist are reused instead of added twice. When both are new,
                            // Online is added before Offline.
                            if (!tvContacts.Nodes.ContainsKey("Online"))
                            {
                                TreeNode OnlineNode = new TreeNode();
                                // Each header gets its own bold 8.25-point font, which sets it
                                // apart from the contact nodes that use the tree's font.
                                OnlineNode.NodeFont = new Font("Microsoft Sans Serif", 8.25F, FontStyle.Bold);
                                // onlineNode holds the translated caption cached by ApplyLanguage,
                                // while the Name stays the fixed key "Online".
                                OnlineNode.Text = onlineNode;
                                OnlineNode.Name = "Online";
                                tvContacts.Nodes.Add(OnlineNode);
                            }
                            if (!tvContacts.Nodes.ContainsKey("Offline"))
                            {
                                TreeNode OfflineNode = new TreeNode();
                                OfflineNode.NodeFont = new Font("Microsoft Sans Serif", 8.25F, FontStyle.Bold);
                                OfflineNode.Text = offlineNode;
                                OfflineNode.Name = "Offline";
                                tvContacts.Nodes.Add(OfflineNode);
                            }
                            foreach (object o in ArrAddContact)
                            {
                                TreeNode tNode = (TreeNode)o;
                                ContactInfo contactInfo = (ContactInfo)tNode.Tag;
                                AccountInfo accountInfo = contactInfo.AccountInfo;
                                // When this is a sort call, showOff decides where a contact whose
                                // status is not exactly Offline goes, for example one whose status
                                // name contains "Pending". With showOff true it is put under
                                // Online without the name test; with showOff false the name test
                                // below sends it under Offline.
                                if (sortCall)
                                {
                                    if (!showOff)
                                    {
                                        // Remove must come before Add, because the node is still
                                        // attached to tvTempContact.
                                        tNode.Remove();
                                        // Pending and blocked contacts go under the Offline header
                                        // together with offline ones.
                                        if (!contactInfo.Status.ToString().Contains("Offline") && !((ContactInfo)tNode.Tag).Status.ToString().Contains("Pending") && !((ContactInfo)tNode.Tag).Status.ToString().Contains("Block"))
                                        {
                                            if (!tvContacts.Nodes["Online"].Nodes.ContainsKey(tNode.Name)) tvContacts.Nodes["Online"].Nodes.Add(tNode);
                                        }
                                        else
                                        {
                                            if (!tvContacts.Nodes["Offline"].Nodes.ContainsKey(tNode.Name)) tvContacts.Nodes["Offline"].Nodes.Add(tNode);
                                        }
                                    }
                                    else
                                    {
                                        // In this branch a contact can only go under Online, and a
                                        // chosen contact that is exactly Offline stays in
                                        // tvTempContact.
                                        if (contactInfo.Status != ContactStatus.Offline)
                                        {
                                            tNode.Remove();
                                            if (!tvContacts.Nodes["Online"].Nodes.ContainsKey(tNode.Name)) tvContacts.Nodes["Online"].Nodes.Add(tNode);
                                        }
                                    }
                                }
                                else
                                {
                                    // Outside a sort call, showOff true places every chosen
                                    // contact: online ones under Online, and offline, pending or
                                    // blocked ones under Offline by the name test.
                                    if (showOff)
                                    {
                                        tNode.Remove();
                                        if (!contactInfo.Status.ToString().Contains("Offline") && !((ContactInfo)tNode.Tag).Status.ToString().Contains("Pending") && !((ContactInfo)tNode.Tag).Status.ToString().Contains("Block"))
                                        {
                                            if (!tvContacts.Nodes["Online"].Nodes.ContainsKey(tNode.Name)) tvContacts.Nodes["Online"].Nodes.Add(tNode);
                                        }
                                        else
                                        {
                                            if (!tvContacts.Nodes["Offline"].Nodes.ContainsKey(tNode.Name)) tvContacts.Nodes["Offline"].Nodes.Add(tNode);
                                        }
                                    }
                                    else
                                    {
                                        // With showOff false only non-Offline contacts were
                                        // chosen, and every one of them goes under Online, even a
                                        // contact whose status name contains "Pending" or "Block".
                                        if (contactInfo.Status != ContactStatus.Offline)
                                        {
                                            tNode.Remove();
                                            if (!tvContacts.Nodes["Online"].Nodes.ContainsKey(tNode.Name)) tvContacts.Nodes["Online"].Nodes.Add(tNode);
                                        }
                                    }
                                }
                            }
                        }
                        else
                        {
                            if (miByGroup.Checked)
                            {
                                // One header is ensured for each name in Program.GroupList, in
                                // list order, before any contact is placed. The key and caption
                                // are the value getUnicode returns, and the same call on each
                                // contact's Group below makes the two match.
                                foreach (string groupName in Program.GroupList)
                                {
                                    string group = getUnicode(groupName);
                                    if (!tvContacts.Nodes.ContainsKey(group))
                                    {
                                        // Name and Text are both the getUnicode value, so the
                                        // header's key and caption are the same string.
                                        TreeNode GroupNode = new TreeNode();
                                        GroupNode.Text = group;
                                        GroupNode.Name = group;
                                        // "Others" is skipped here whatever its case, so that the
                                        // single "Others" header added below is always last.
                                        if (!group.ToLower().Equals("Others".ToLower()))
                                            tvContacts.Nodes.Add(GroupNode);
                                    }
                                }
                                // ContainsKey on a TreeNodeCollection ignores case, so "others"
                                // also finds the "Others" node.
                                if (!tvContacts.Nodes.ContainsKey("Others".ToLower()))
                                {
                                    TreeNode GroupNode = new TreeNode();
                                    GroupNode.Text = "Others";
                                    GroupNode.Name = "Others";
                                    tvContacts.Nodes.Add(GroupNode);
                                }
                                // Contacts are placed in tvTempContact's order into the headers
                                // created above.
                                foreach (object o in ArrAddContact)
                                {
                                    TreeNode tNode = (TreeNode)o;
                                    ContactInfo contactInfo = (ContactInfo)tNode.Tag;
                                    AccountInfo accountInfo = contactInfo.AccountInfo;
                                        // A contact with no group ends the whole method, so contacts
                                    // after it are not placed and EndUpdate is skipped.
                                    if (contactInfo.Group == string.Empty || contactInfo.Group == null)
                                        return;
                                    // A group that is not in Program.GroupList still gets a header
                                    // when it is first seen. That header is appended after
                                    // "Others".
                                    string group = getUnicode(contactInfo.Group);
                                    if (!tvContacts.Nodes.ContainsKey(group))
                                    {
                                        TreeNode GroupNode = new TreeNode();
                                        GroupNode.Name = group;
                                        GroupNode.Text = group;
                                        tvContacts.Nodes.Add(GroupNode);
                                    }
                                    // The same sortCall and showOff rules as in the flat branch
                                    // decide which chosen contacts move into the group header.
                                    if (sortCall)
                                    {
                                        if (!showOff)
                                        {
                                            tNode.Remove();
                                            // A contact whose Name is already under this header is
                                            // detached from tvTempContact but not added again.
                                            if (!tvContacts.Nodes[group].Nodes.ContainsKey(tNode.Name)) tvContacts.Nodes[group].Nodes.Add(tNode);
                                        }
                                        else
                                        {
                                            if (contactInfo.Status != ContactStatus.Offline)
                                            {
                                                tNode.Remove();
                                                if (!tvContacts.Nodes[group].Nodes.ContainsKey(tNode.Name)) tvContacts.Nodes[group].Nodes.Add(tNode); ;
                                            }
                                        }
                                    }
                                    else
                                    {
                                        if (showOff)
                                        {
                                            tNode.Remove();
                                            if (!tvContacts.Nodes[group].Nodes.ContainsKey(tNode.Name)) tvContacts.Nodes[group].Nodes.Add(tNode);
                                        }
                                        else
                                        {
                                            if (contactInfo.Status != ContactStatus.Offline)
                                            {
                                                tNode.Remove();
                                                if (!tvContacts.Nodes[group].Nodes.ContainsKey(tNode.Name)) tvContacts.Nodes[group].Nodes.Add(tNode);
                                            }
                                        }
                                    }
                                }
                            }
                            else
                                if (miByService.Checked)
                                {
                                    //IF account haven't contact in tvContact ==> Add account to tvContact
                                    foreach (object o in Program.account.ConnectedAccount)
                                    {
                                        AccountInfo account = (AccountInfo)o;
                                        // Service.ToString gives the enum member's name, which is
                                        // the header key. It must match the literal names used in
                                        // the switch below.
                                        if (!tvContacts.Nodes.ContainsKey(account.Service.ToString()))
                                        {
                                            // The new header's Name and Text come from the service
                                            // name, which is also the key used to file contacts
                                            // below.
                                            TreeNode TNode = new TreeNode();
                                            TNode.Name = account.Service.ToString();
                                            TNode.Text = account.Service.ToString();
                                            // The table is rebuilt for each missing header,
                                            // because every insert shifts the indexes of the
                                            // headers after it.
                                            Hashtable hashNode = new Hashtable();
                                            // This records the current index of each service
                                            // header already present. The inserts below use these
                                            // indexes to keep a fixed service order.
                                            if (tvContacts.Nodes.Count > 0)
                                            {
                                                // Only headers named after one of the seven services
                                                // are recorded. Headers are added only after a
                                                // ContainsKey check, so each name appears once and
                                                // Hashtable.Add never sees a repeated key.
                                                foreach (TreeNode node in tvContacts.Nodes)
                                                {
                                                    switch (node.Name)
                                                    {
                                                        case "AIM":
                                                            hashNode.Add("AIM", node.Index);
                                                            break;
                                                        case "ICQ":
                                                            hashNode.Add("ICQ", node.Index);
                                                            break;
                                                        case "Yahoo":
                                                            hashNode.Add("Yahoo", node.Index);
                                                            break;
                                                        case "YahooJapan":
                                                            hashNode.Add("YahooJapan", node.Index);
                                                            break;
                                                        case "Skype":
                                                            hashNode.Add("Skype", node.Index);
                                                            break;
                                                        case "GTalk":
                                                            hashNode.Add("GTalk", node.Index);
                                                            break;
                                                        case "MSN":
                                                            hashNode.Add("MSN", node.Index);
                                                            break;
                                                    }
                                                }
                                            }
                                            // When only service headers are present, the cases
                                            // below lay them out from the top as Yahoo,
                                            // YahooJapan, MSN, Skype, ICQ, AIM, GTalk. The first
                                            // four use fixed indexes that count which of the
                                            // earlier ones exist.
                                            switch (account.Service)
                                            {
                                                case Service.AIM:
                                                    TNode.Text = "AIM";
                                                    TNode.Name = "AIM";
                                                    if (!tvContacts.Nodes.ContainsKey("AIM"))
                                                    {
                                                        if ((hashNode.ContainsKey("ICQ")))
                                                        {
                                                            // AIM goes right after ICQ. If ICQ is at index 2,
                                                            // AIM is inserted at 3.
                                                            tvContacts.Nodes.Insert(int.Parse(hashNode["ICQ"].ToString()) + 1, TNode);
                                                        }
                                                        else
                                                            if (hashNode.ContainsKey("GTalk"))
                                                            {
                                                                // Without ICQ, AIM takes GTalk's current index,
                                                                // which puts it just above GTalk.
                                                                tvContacts.Nodes.Insert(int.Parse(hashNode["GTalk"].ToString()), TNode);
                                                            }
                                                            else
                                                            {
                                                                // With neither ICQ nor GTalk present, AIM is
                                                                // appended at the bottom.
                                                                tvContacts.Nodes.Add(TNode);
                                                            }
                                                    }
                                                    break;
                                                case Service.ICQ:
                                                    TNode.Text = "ICQ";
                                                    TNode.Name = "ICQ";
                                                    if (!tvContacts.Nodes.ContainsKey("ICQ"))
                                                    {
                                                        if (hashNode.ContainsKey("AIM"))
                                                        {
                                                            // ICQ takes AIM's current index and so lands just
                                                            // above AIM. With only GTalk present, it lands just
                                                            // above GTalk.
                                                            tvContacts.Nodes.Insert(int.Parse(hashNode["AIM"].ToString()), TNode);
                                                        }
                                                        else
                                                            if (hashNode.ContainsKey("GTalk"))
                                                            {
                                                                tvContacts.Nodes.Insert(int.Parse(hashNode["GTalk"].ToString()), TNode);
                                                            }
                                                            else
                                                            {
                                                                // With neither AIM nor GTalk present, ICQ is
                                                                // appended at the bottom.
                                                                tvContacts.Nodes.Add(TNode);
                                                            }
                                                    }
                                                    break;
                                                case Service.GTalk:
                                                    TNode.Text = "GTalk";
                                                    TNode.Name = "GTalk";
                                                    if (!tvContacts.Nodes.ContainsKey("GTalk"))
                                                    {
                                                        // GTalk has no neighbour check and is appended. It
                                                        // ends up last when the others are already in place.
                                                        tvContacts.Nodes.Add(TNode);
                                                    }
                                                    break;
                                                case Service.MSN:
                                                    TNode.Text = "MSN";
                                                    TNode.Name = "MSN";
                                                    if (!tvContacts.Nodes.ContainsKey("MSN"))
                                                    {
                                                        // MSN goes after whichever Yahoo headers exist. With
                                                        // both present it is inserted at 2, with one at 1,
                                                        // and with none at 0.
                                                        if (hashNode.ContainsKey("Yahoo") && hashNode.ContainsKey("YahooJapan"))
                                                        {
                                                            tvContacts.Nodes.Insert(2, TNode);
                                                        }
                                                        else
                                                            if (hashNode.ContainsKey("Yahoo") || hashNode.ContainsKey("YahooJapan"))
                                                            {
                                                                tvContacts.Nodes.Insert(1, TNode);
                                                            }
                                                            else
                                                            {
                                                                tvContacts.Nodes.Insert(0, TNode);
                                                            }
                                                    }
                                                    break;
                                                case Service.Skype:
                                                    TNode.Text = "Skype";
                                                    TNode.Name = "Skype";
                                                    if (!tvContacts.Nodes.ContainsKey("Skype"))
                                                    {
                                                        // Skype goes after the Yahoo headers and MSN, so its
                                                        // index is the number of those present. This assumes
                                                        // they are at the top of the list.
                                                        if (hashNode.ContainsKey("Yahoo") && hashNode.ContainsKey("YahooJapan") && hashNode.ContainsKey("MSN"))
                                                        {
                                                            tvContacts.Nodes.Insert(3, TNode);
                                                        }
                                                        else
                                                            if ((hashNode.ContainsKey("Yahoo") || hashNode.ContainsKey("YahooJapan")) && hashNode.ContainsKey("MSN"))
                                                            {
                                                                tvContacts.Nodes.Insert(2, TNode);
                                                            }
                                                            else
                                                                if ((hashNode.ContainsKey("Yahoo") || hashNode.ContainsKey("YahooJapan")) && !hashNode.ContainsKey("MSN"))
                                                                {
                                                                    tvContacts.Nodes.Insert(1, TNode);
                                                                }
                                                                else
                                                                {
                                                                    tvContacts.Nodes.Insert(0, TNode);
                                                                }
                                                    }
                                                    break;
                                                case Service.YahooJapan:
                                                    TNode.Text = "YahooJapan";
                                                    TNode.Name = "YahooJapan";
                                                    if (!tvContacts.Nodes.ContainsKey("YahooJapan"))
                                                    {
                                                        if (hashNode.ContainsKey("Yahoo"))
                                                        {
                                                            // YahooJapan goes to index 1, right below Yahoo,
                                                            // which assumes Yahoo is at index 0. Without Yahoo
                                                            // it takes the top slot.
                                                            tvContacts.Nodes.Insert(1, TNode);
                                                        }
                                                        else
                                                        {
                                                            tvContacts.Nodes.Insert(0, TNode);
                                                        }
                                                    }
                                                    break;
                                                case Service.Yahoo:
                                                    TNode.Text = "Yahoo";
                                                    TNode.Name = "Yahoo";
                                                    if (!tvContacts.Nodes.ContainsKey("Yahoo"))
                                                    {
                                                        // Yahoo always takes index 0 and pushes every
                                                        // existing header down by one.
                                                        tvContacts.Nodes.Insert(0, TNode);
                                                    }
                                                    break;
                                            }
                                        }
                                    }
                                    // Each contact then moves under the header keyed by its
                                    // account's service, under the same sortCall and showOff rules
                                    // as the other branches.
                                    foreach (object o in ArrAddContact)
                                    {
                                        TreeNode tNode = (TreeNode)o;
                                        ContactInfo contactInfo = (ContactInfo)tNode.Tag;
                                        AccountInfo accountInfo = contactInfo.AccountInfo;
                                                // The rules match the group branch, and only the
                                                // header key differs.
                                                if (sortCall)
                                        {
                                            if (!showOff)
                                            {
                                                tNode.Remove();
                                                // Each contact is put under its own service's
                                                // header. A missing header throws here, and the rest
                                                // of AddOffline is skipped.
                                                if (!tvContacts.Nodes[contactInfo.AccountInfo.Service.ToString()].Nodes.ContainsKey(tNode.Name)) tvContacts.Nodes[contactInfo.AccountInfo.Service.ToString()].Nodes.Add(tNode);
                                            }
                                            else
                                            {
                                                if (contactInfo.Status != ContactStatus.Offline)
                                                {
                                                    tNode.Remove();
                                                    if (!tvContacts.Nodes[contactInfo.AccountInfo.Service.ToString()].Nodes.ContainsKey(tNode.Name)) tvContacts.Nodes[contactInfo.AccountInfo.Service.ToString()].Nodes.Add(tNode);
                                                }
                                            }
                                        }
                                        else
                                        {
                                            if (showOff)
                                            {
                                                tNode.Remove();
                                                if (!tvContacts.Nodes[contactInfo.AccountInfo.Service.ToString()].Nodes.ContainsKey(tNode.Name)) tvContacts.Nodes[contactInfo.AccountInfo.Service.ToString()].Nodes.Add(tNode);
                                            }
                                            else
                                            {
                                                if (contactInfo.Status != ContactStatus.Offline)
                                                {
                                                    tNode.Remove();
                                                    if (!tvContacts.Nodes[contactInfo.AccountInfo.Service.ToString()].Nodes.ContainsKey(tNode.Name)) tvContacts.Nodes[contactInfo.AccountInfo.Service.ToString()].Nodes.Add(tNode);
                                                }
                                            }
                                        }
                                    }
                                }
                        }

                        // Groups are expanded in every grouped mode. The byName branch skips this
                        // call.
                        tvContacts.ExpandAll();
                    }
                    #endregion
                    // EndUpdate pairs with the BeginUpdate above, and the tree repaints once with
                    // all the moves applied.
                    tvContacts.EndUpdate();
                }
            }
            catch (Exception ex)
            {
                Program.SaveExceptionError("AddOffline", GetType().Name, ex.ToString());
            }

        }
        #endregion

        #region behavious SortContactList
        /// <summary>
        /// Every contact node is moved into tvTempContact, the tree is cleared, and it is rebuilt
        /// in the current sort mode through AddOffline.
        /// </summary>
        private void SortContactList()
        {
            try
            {
                // This is the same connected-account check as in AddOffline. Without it, the
                // contacts moved out below would not come back, because AddOffline does nothing
                // when no account is connected.
                if (Program.account.NumberAccountConnected > 0)
                {
                    // This BeginUpdate nests with the one inside AddOffline, and painting resumes
                    // only after the outer EndUpdate below.
                    tvContacts.BeginUpdate();
                    // In the flat view, top nodes whose Tag is set are contacts. Header nodes have
                    // no Tag.
                    if (CountTreeViewContactLevel == 1)
                    {
                        // Only Tag-bearing top nodes are collected. Headers stay behind and are
                        // removed by the Clear below.
                        ArrayList ArrAddContact = new ArrayList();
                        foreach (TreeNode node in tvContacts.Nodes)
                        {
                            if (node.Tag != null)
                                ArrAddContact.Add(node);
                        }
                        // Nodes are first collected and then moved, because removing nodes while
                        // enumerating the same collection would break the enumerator.
                        foreach (object o in ArrAddContact)
                        {
                            TreeNode node = (TreeNode)o;
                            node.Remove();
                            // A node already in tvTempContact under the same Name is not added
                            // again, and this detached copy is dropped.
                            if (!tvTempContact.Nodes.ContainsKey(node.Name)) tvTempContact.Nodes.Add(node);
                        }
                        tvTempContact.Sort();
                    }
                    else
                        if (CountTreeViewContactLevel == 2)
                        {
                            // In grouped views every header's children are moved out whatever
                            // their status. The headers themselves stay until the Clear below.
                            foreach (TreeNode node in tvContacts.Nodes)
                            {
                                if (node.Nodes.Count > 0)
                                {
                                    ArrayList ArrAddContact = new ArrayList();
                                    foreach (TreeNode CNode in node.Nodes)
                                    {
                                        ArrAddContact.Add(CNode);
                                    }
                                    foreach (object o in ArrAddContact)
                                    {
                                        TreeNode CNode = (TreeNode)o;
                                        CNode.Remove();
                                        if (!tvTempContact.Nodes.ContainsKey(CNode.Name)) tvTempContact.Nodes.Add(CNode);
                                    }
                                    // tvTempContact is sorted again after each header's children
                                    // arrive, so in the end it holds every contact in one sorted
                                    // list.
                                    tvTempContact.Sort();
                                }
                            }
                        }
                    // Any of the three grouped sort items rebuilds the tree with headers. When
                    // none of them is checked, the flat by-name list is rebuilt.
                    if (miByService.Checked || miByGroup.Checked || miByStatus.Checked)
                    {
                        // Clear drops the emptied headers so that AddOffline builds a fresh set
                        // for the current mode. The contact nodes survive because they were moved
                        // to tvTempContact first.
                        tvContacts.Nodes.Clear();
                        // The flag is passed in inverted. AddOffline's showOff branches are
                        // swapped while sortCall is true, so passing false here keeps offline
                        // contacts when the menu item is checked.
                        if (miShowOfflineContacts.Checked)
                        {
                            AddOffline("", false, false, true);
                        }
                        else
                        {
                            // Traced through AddOffline with sortCall true, both calls leave
                            // contacts whose status is ContactStatus.Offline in tvTempContact. In
                            // the status view they differ only in where pending or blocked
                            // contacts go: under Offline from the call above, under Online from
                            // this one.
                            AddOffline("", false, true, true);
                        }
                    }
                    else
                    {
                        // The flat mode makes the same call with byName true, so contacts return
                        // to the top level without headers.
                        tvContacts.Nodes.Clear();
                        if (miShowOfflineContacts.Checked)
                        {
                            AddOffline("", true, false, true);
                        }
                        else
                        {
                            AddOffline("", true, true, true);
                        }
                    }
                    tvContacts.EndUpdate();
                }
            }
            catch (Exception ex)
            {
                Program.SaveExceptionError("SortContactList", GetType().Name, ex.ToString());
            }
        }
        #endregion

        #region property CountTreeViewContactLevel

        /// <summary>
        /// Reports the depth of tvContacts: 0 when empty, 1 when every top node is a leaf (the
        /// by-name list), and 2 as soon as any top node has children (grouped views).
        /// </summary>
        public Int16 CountTreeViewContactLevel
        {
            get
            {
                // The depth starts at 0 and rises only when tvContacts has top nodes. After an
                // exception, the level reached so far is returned.
                short level = 0;
                try
                {
                    // An empty tree gives 0. SortContactList then moves nothing out, but it still
                    // clears the tree and rebuilds it from whatever tvTempContact holds.
                    if (tvContacts.Nodes.Count > 0)
                    {
                        level = 1;
                        foreach (TreeNode node in tvContacts.Nodes)
                        {
                            // A single top node with children is enough for 2. For example, a
                            // status view whose Online and Offline headers are both empty reports
                            // 1, and SortContactList then skips those Tag-less headers.
                            if (node.Nodes.Count > 0)
                            {
                                level = 2;
                                return level;
                            }
                        }
                        return level;
                    }

                }
                catch (Exception ex)
                {
                    Program.SaveExceptionError("CountTreeViewContactLevel", GetType().Name, ex.ToString());
                }
                return level;
            }
        }
        #endregion

        #region property SortType
        /// <summary>
        /// The sort mode is mapped to a code: 1 by service, 2 by status, 3 by group, and 4
        /// otherwise (by name). On an exception it falls back to 1.
        /// </summary>
        public Int16 SortType
        {
            get
            {
                try
                {
                    // Items are tested in the order service, status, group, so if more than one is
                    // checked the earlier one wins. The CheckedChanged handlers uncheck the others
                    // to keep a single item checked.
                    if (miByService.Checked)
                        return 1;
                    else
                        if (miByStatus.Checked)
                            return 2;
                        else
                            if (miByGroup.Checked)
                                return 3;
                            else
                                return 4;
                }
                catch (Exception e)
                {
                    Program.SaveExceptionError("SortType", GetType().Name, e.ToString());
                }

                return 1;
            }
        }
        #endregion

        #region OPL version 5
        /// <summary>
        /// Shows the configured nickname in lbUser and an avatar in pbAvatar. With an empty
        /// nickname, both controls keep what they already show.
        /// </summary>
        private void loadAccount()
        {
            try
            {

                // The avatar and nickname are shown only when a nickname is set.
                if (Program.configInfo.PageAccount.NickName != "")
                {
                    // When NotIcon is false, the avatar comes from formSettingPreference.
                    if (!Program.configInfo.PageAccount.NotIcon)
                    {
                        PageAccount p = Program.configInfo.PageAccount;
                        // The preference form loads the avatar first, and its picture box image is
                        // then reused for the main window.
                        formSettingPreference.loadAvatar();
                        formSettingPreference.loadPageAccount(p);
                        // The image is read after both calls, so pbAvatar gets whatever
                        // pbAccountIcon holds once they return.
                        pbAvatar.Image = formSettingPreference.pbAccountIcon.Image;
                    }
                    else
                    {
                        // With NotIcon set, the designer's built-in pbAvatar image is shown
                        // instead.
                        ComponentResourceManager resources = new ComponentResourceManager(typeof(FrmMain));
                        // GetObject reads the image stored under "pbAvatar.Image" in FrmMain's
                        // resources. If that key is absent it returns null, and the picture box is
                        // left without an image.
                        pbAvatar.Image = (System.Drawing.Image)(resources.GetObject("pbAvatar.Image"));
                    }

                    // The nickname is written to lbUser whichever avatar branch ran.
                    lbUser.Text = Program.configInfo.PageAccount.NickName;
                }
            }
            catch (Exception e)
            {
                Program.SaveExceptionError("loadAccount", GetType().Name, e.ToString());
            }
        }

        /// <summary>
        /// Builds the language dropdown from the XML files in the language folder under
        /// Program.PathApp, attaches each parsed dictionary to its item, and selects the item saved
        /// in settings.
        /// </summary>
        private void getLanguageList()
        {
            try
            {
                DirectoryInfo directory = new DirectoryInfo(Program.PathApp + "\\language");
                // Without a language folder only the built-in language is offered.
                FileInfo[] ListFileInfo = directory.Exists ? directory.GetFiles("*.xml") : new FileInfo[0];
                ToolStripMenuItem mi;
                XmlDocument doc = new XmlDocument();
                int i = 1;
                // MergeIndex follows the order GetFiles returns, so adding or removing a file can
                // make a stored UsingLanguage point at a different item.
                foreach (FileInfo fileInfo in ListFileInfo)
                {
                    doc = new XmlDocument();
                    // A malformed file throws here, and the exception ends the whole method. The
                    // remaining files, the default item's Tag and the saved selection below are
                    // then not set.
                    doc.Load(fileInfo.FullName);
                    // Each language file must have a "language" attribute on its root element.
                    // Without it, this line throws and the files after it are not listed.
                    mi = new ToolStripMenuItem(doc.DocumentElement.Attributes["language"].Value);
                    // Each file is parsed twice: once above for its language attribute, and again
                    // inside LoadLanguage for its strings.
                    mi.Tag = LoadLanguage(fileInfo.FullName);
                    // Items go after whatever the dropdown already holds. Their dropdown index
                    // matches MergeIndex only when exactly one item, the default, comes before
                    // them. With the default at index 0 and two files, the files sit at indexes 1
                    // and 2 with MergeIndex 1 and 2.
                    miLanguage.DropDownItems.Add(mi);
                    // MergeIndex records the item's position among the loaded files. mi_Click
                    // saves it as the chosen language, and 0 is kept for the built-in default.
                    mi.MergeIndex = i;
                    // getLanguageList adds a new item and handler for each file every time it
                    // runs, so a second call adds a second set of items.
                    mi.Click += new EventHandler(mi_Click);
                    i++;
                }
                // The default item's Tag holds the dictionary built from the embedded resource.
                // miDefaultLanguage_Click switches back to it.
                miDefaultLanguage.Tag = LoadLanguage();

                // A stored value of 0 selects the built-in dictionary. Any other value is checked
                // against the dropdown before it is used.
                if (Properties.Settings.Default.UsingLanguage != 0)
                {
                    // UsingLanguage is a MergeIndex. File items get indexes from 1 upward, and the
                    // bounds check keeps the dropdown index lookup from throwing for a stale
                    // stored value.
                    if (Properties.Settings.Default.UsingLanguage > 0 && Properties.Settings.Default.UsingLanguage < miLanguage.DropDownItems.Count && miLanguage.DropDownItems[Properties.Settings.Default.UsingLanguage] != null)
                    {
                        ((ToolStripMenuItem)miLanguage.DropDownItems[Properties.Settings.Default.UsingLanguage]).Checked = true;
                        // Each item's Tag already holds its parsed dictionary from
                        // getLanguageList, so choosing a language does not read its file again.
                        Program.Language = (StringDictionary)miLanguage.DropDownItems[Properties.Settings.Default.UsingLanguage].Tag;
                    }
                    else
                    {
                        // A stored index out of range falls back to the default language. For
                        // example, 3 is out of range when the dropdown holds only the default and
                        // two files.
                        miDefaultLanguage.Checked = true;
                        // LoadLanguage() parses the embedded resource again and gives a new
                        // dictionary, not the one stored in miDefaultLanguage.Tag.
                        Program.Language = LoadLanguage();
                    }
                }
                else
                {
                    // Only Program.Language and the check mark are set here. Control texts change
                    // when ApplyLanguage runs.
                    miDefaultLanguage.Checked = true;
                    Program.Language = LoadLanguage();
                }
            }
            catch (Exception e)
            {
                Program.SaveExceptionError("getLanguageList", GetType().Name, e.ToString());
            }
        }
        /// <summary>
        /// Reads one language file into a dictionary that maps element names to text. The
        /// dictionary is never null, even when the file cannot be read.
        /// </summary>
        private StringDictionary LoadLanguage(string path)
        {
            // StringDictionary stores keys in lower case. Lookups are therefore case-insensitive,
            // and a missing key reads back as null.
            StringDictionary stDictionaryLanguage = new StringDictionary();
            try
            {
                XmlDocument doc = new XmlDocument();
                doc.Load(path);
                // Only the root's direct children become entries. Any nested elements are
                // flattened into their parent's InnerText.
                foreach (XmlNode node in doc.DocumentElement.ChildNodes)
                {
                    // Each child element of the root becomes one entry, keyed by its element name.
                    // A repeated element name makes Add throw, so entries already added are
                    // returned and later ones are dropped.
                    stDictionaryLanguage.Add(node.Name, node.InnerText);
                }
                return stDictionaryLanguage;
            }
            catch (Exception e)
            {
                Program.SaveExceptionError("getLanguageList", GetType().Name, e.ToString());
            }
            // On a missing or malformed file this returns an empty or partial dictionary instead
            // of null.
            return stDictionaryLanguage;
        }
        /// <summary>
        /// Handles a click on a language file item: it checks that item alone, makes its dictionary
        /// current and relabels the interface.
        /// </summary>
        private void mi_Click(object sender, EventArgs e)
        {
            try
            {
                // Clicking an item that is already checked changes nothing.
                if (!((ToolStripMenuItem)sender).Checked)
                {
                    // This acts like a radio group: only the clicked item stays checked. Every
                    // dropdown item is cast to ToolStripMenuItem, so the dropdown must hold no
                    // separators.
                    foreach (ToolStripMenuItem mi in miLanguage.DropDownItems)
                    {
                        if (mi != (ToolStripMenuItem)sender)
                            mi.Checked = false;
                        else
                            mi.Checked = true;
                    }
                    // The Tag was set in getLanguageList from LoadLanguage(path), which never
                    // returns null, so ApplyLanguage always has a dictionary to read.
                    Program.Language = (StringDictionary)((ToolStripMenuItem)sender).Tag;
                    ApplyLanguage();
                    // The index is stored only after ApplyLanguage runs.
                    // Properties.Settings.Default.Save is not called here.
                    Properties.Settings.Default.UsingLanguage = (short)((ToolStripMenuItem)sender).MergeIndex;
                }
            }
            catch (Exception ex)
            {
                Program.SaveExceptionError("mi_Click", GetType().Name, ex.ToString());
            }
        }
        /// <summary>
        /// Builds the built-in dictionary from Properties.Resources.jp, the same way as the file
        /// overload.
        /// </summary>
        private StringDictionary LoadLanguage()
        {
            StringDictionary stDictionaryLanguage = new StringDictionary();
            try
            {
                XmlDocument doc = new XmlDocument();
                // The built-in language comes from an XML string resource with the same flat
                // layout as the files on disk.
                doc.LoadXml(Properties.Resources.jp);
                foreach (XmlNode node in doc.DocumentElement.ChildNodes)
                {
                    // Because keys are stored in lower case, two elements whose names differ only
                    // in case also count as repeated and make Add throw.
                    stDictionaryLanguage.Add(node.Name, node.InnerText);
                }
                return stDictionaryLanguage;
            }
            catch (Exception ex)
            {
                Program.SaveExceptionError("LoadLanguage", GetType().Name, ex.ToString());
            }
            return stDictionaryLanguage;
        }

        /// <summary>
        /// Switches back to the built-in language, but only when the default item is not already
        /// checked.
        /// </summary>
        private void miDefaultLanguage_Click(object sender, EventArgs e)
        {
            try
            {
                if (!miDefaultLanguage.Checked)
                {
                    miDefaultLanguage.Checked = true;
                    // The loop starts at 1, which treats index 0 as the default item itself.
                    for (int i = 1; i < miLanguage.DropDownItems.Count; i++)
                    {
                        ((ToolStripMenuItem)miLanguage.DropDownItems[i]).Checked = false;
                    }
                    // The dictionary cached in Tag by getLanguageList is reused, so the resource
                    // is not parsed again on each switch.
                    Program.Language = (StringDictionary)miDefaultLanguage.Tag;
                    ApplyLanguage();
                    // getLanguageList reads 0 as the built-in language. Settings are not saved
                    // here either.
                    Properties.Settings.Default.UsingLanguage = 0;
                }
            }
            catch (Exception ex)
            {
                Program.SaveExceptionError("miDefaultLanguage_Click", GetType().Name, ex.ToString());
            }
        }

        /// <summary>
        /// Copies strings from Program.Language into this form's menus and buttons, has the child
        /// forms do the same, and refreshes the cached Online and Offline captions.
        /// </summary>
        private void ApplyLanguage()
        {
            try
            {
                //File menu
                miFile.Text = Program.Language["File"];
                //    Account Manager
                miAccountManager.Text = Program.Language["AccountManager"];
                //    All sign on
                miAllSignIn.Text = Program.Language["AllSignIn"];
                //    All sign off
                miAllSignOff.Text = Program.Language["AllSignOut"];
                //    My profile
                miMyProfile.Text = Program.Language["MyProfile"];
                //    Status  
                miStatus.Text = Program.Language["status"];
                //        Available
                miAvailable.Text = Program.Language["Available"];
                //        Available with message
                miAvailableWithMessage.Text = Program.Language["availablewithmessage"];
                //        Away
                miAway.Text = Program.Language["away"];
                //        Away with message
                miAwayWithMessage.Text = Program.Language["Awaywithmessage"];
                //        Invisible
                miInvisible.Text = Program.Language["invisible"];
                //    Preference
                miPreference.Text = Program.Language["preference"];
                //    Language
                miLanguage.Text = Program.Language["language"];
                //    chat history
                miViewLog.Text = Program.Language["ViewLog"];
                //    Exit
                miExit.Text = Program.Language["exit"];
                //View
                miView.Text = Program.Language["View"];
                //    Add new group
                miAddGroup.Text = Program.Language["addgroup"];
                //    Add a contact
                miAddContact.Text = Program.Language["addcontact"];
                //    Show offline contact
                miShowOfflineContacts.Text = Program.Language["showOfflinecontacts"];
                //    Sort
                miSort.Text = Program.Language["sort"];
                //        By service
                miByService.Text = Program.Language["Byservice"];
                //        By status
                miByStatus.Text = Program.Language["ByStatus"];
                //        By group
                miByGroup.Text = Program.Language["ByGroup"];
                //        By name
                miByName.Text = Program.Language["Byname"];
                //Help
                miHelp.Text = Program.Language["help"];
                //   Help info
                miHelpInfo.Text = Program.Language["helpinfo"];
                //   About us
                miAboutUs.Text = Program.Language["AboutNorlefenMessenger"];
                // The status dropdown reuses the keys of the File menu's status items, and "Away"
                // and "away" resolve to the same entry.
                miStatusAvailable.Text = Program.Language["Available"];
                miStatusAvailableWithMessage.Text = Program.Language["availablewithmessage"];
                miStatusAway.Text = Program.Language["Away"];
                miStatusAwayWithMessage.Text = Program.Language["Awaywithmessage"];
                miStatusInvisible.Text = Program.Language["invisible"];
                btMail.Text = Program.Language["Mail"];
                btAddAContact.Text = Program.Language["addcontact"];

                // btStatus.Tag holds a language key, optionally followed by a parenthesised status
                // message, e.g. "Away(at lunch)". The key part is translated and the "(...)"
                // suffix is appended unchanged.
                if (btStatus.Tag.ToString().Contains("("))
                {
                    // Substring keeps the "(" itself. A Tag that starts with "(" leaves an empty
                    // key after the Remove below.
                    string message = btStatus.Tag.ToString().Substring(btStatus.Tag.ToString().IndexOf("("));
                    // The message suffix is cut off the Tag before translating, so from here on
                    // the Tag holds only the bare key, e.g. "Away".
                    btStatus.Tag = btStatus.Tag.ToString().Remove(btStatus.Tag.ToString().IndexOf("("));
                    // When the key is not in the dictionary the lookup returns null, and the label
                    // shows only the "(...)" part.
                    lbStatus.Text = Program.Language[btStatus.Tag.ToString()] + message;
                }
                else
                {
                    lbStatus.Text = Program.Language[btStatus.Tag.ToString()];
                }
                // btStatus copies the label text, so both show the same translated status.
                btStatus.Text = lbStatus.Text;
                // The button is kept 18 pixels wider than the label that measures the translated
                // text. A label 100 wide gives a button 118 wide.
                btStatus.Width = lbStatus.Width + 18;
                // The three child forms are relabelled after this form's controls. An exception
                // from any of them skips the caption refresh below, because they share this try
                // block.
                formConversation.ApplyLanguage();
                formAccountManager.ApplyLanguage();
                formSettingPreference.ApplyLanguage();
                // The group header captions are cached here because AddOffline reads onlineNode
                // and offlineNode when it creates the "Online" and "Offline" headers.
                onlineNode = Program.Language["Online"];
                offlineNode = Program.Language["Offline"];
                // Only the status view shows the "Online" and "Offline" headers. Their Name keys
                // stay fixed and only the Text is relabelled.
                if (SortType == (int)GARVAVIK.SortType.Status)
                {
                    // Headers are found by their fixed Name keys, so relabelling works whatever
                    // language their Text was in before.
                    if (tvContacts.Nodes.ContainsKey("Online"))
                        tvContacts.Nodes["Online"].Text = onlineNode;
                    if (tvContacts.Nodes.ContainsKey("Offline"))
                        tvContacts.Nodes["Offline"].Text = offlineNode;
                }
            }
            catch (Exception e)
            {
                Program.SaveExceptionError("ApplyLanguage", GetType().Name, e.ToString());
            }
        }
        #endregion

        #region miByService_CheckedChanged
        /// <summary>
        /// Handles a change to the by-service item's checked state. When the item becomes checked,
        /// the other sort items are unchecked and the tree is rebuilt.
        /// </summary>
        private void miByService_CheckedChanged(object sender, EventArgs e)
        {
            try
            {
                // DoEvents processes pending messages, such as the menu closing, before the tree
                // is rebuilt. Setting the other items' Checked raises their handlers again; those
                // handlers only act when their own item is checked.
                Application.DoEvents();
                // An uncheck, including one set by another sort item's handler, returns without
                // touching the tree.
                if (miByService.Checked)
                {
                    // The others are unchecked first, so SortType and the Checked tests inside
                    // SortContactList and AddOffline see only by-service.
                    miByStatus.Checked = false;
                    miByGroup.Checked = false;
                    miByName.Checked = false;
                    // Sort first, then apply the offline filter, because ShowOfflineContact works
                    // on the rebuilt tree.
                    SortContactList();
                    ShowOfflineContact();
                }
            }
            catch (Exception ex) { Program.SaveExceptionError("miByService_CheckedChanged", GetType().Name, ex.ToString()); }
        }
        #endregion

        #region miByGroup_CheckedChanged
        /// <summary>
        /// Works the same way as miByService_CheckedChanged, for the by-group item.
        /// </summary>
        private void miByGroup_CheckedChanged(object sender, EventArgs e)
        {
            try
            {
                // Pending interface messages are processed before the tree is touched, as in the
                // by-service handler.
                Application.DoEvents();
                if (miByGroup.Checked)
                {
                    // All three other sort items are unchecked before the rebuild, so AddOffline's
                    // status, group, service test order reaches the group branch.
                    miByStatus.Checked = false;
                    miByName.Checked = false;
                    miByService.Checked = false;
                    // SortContactList runs before ShowOfflineContact, the same order as in the
                    // by-service handler.
                    SortContactList();
                    ShowOfflineContact();
                }
            }
            catch (Exception ex) { Program.SaveExceptionError("miByGroup_CheckedChanged", GetType().Name, ex.ToString()); }
        }
        #endregion
    }
}
