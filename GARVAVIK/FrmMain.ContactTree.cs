using System;
using System.Collections;
using System.Collections.Generic;
using System.Drawing;
using System.Windows.Forms;
using System.Media;


namespace GARVAVIK
{
    public partial class FrmMain : Form
    {
        /// <summary>
        /// Restyles a contact's node as offline: display text, an offline icon per service and the
        /// pale colour. When offline contacts are hidden, it moves the node into tvTempContact. The
        /// by-name view works on top-level nodes; the other views work on the children of a header
        /// chosen by the active view. If the node does not exist yet, it is built through
        /// AddContactsShowGroup, using mode 3, 2 or 1 for the name, group and status views. In the
        /// service view no node is created here.
        /// </summary>
        public void OfflineContacts(ContactInfo ci)
        {
            try
            {
                // Starts as the user ID; the check below replaces it with the screen name when one
                // is set.
                string showUserName = ci.UserID;
                string filterUserNameOfLV = ci.UserID;
                string filterUserName = "";

                // A null or empty screen name falls back to the user ID, the same rule
                // OnlineContacts and AddContactsShowGroup apply with string.IsNullOrEmpty.
                if (ci.ScreenName == null || ci.ScreenName == string.Empty)
                    showUserName = ci.UserID;
                else
                    showUserName = ci.ScreenName;

                // spc is the text written into the node, passed through getUnicode as every node
                // text in this file is.
                string spc = getUnicode(showUserName);

                TreeNode roNode;

                filterUserName = filterUserNameOfLV + "@" + ci.AccountInfo.UserID + "." + ci.AccountInfo.Service;

                #region -- Group by Name --
                // By-name view: contact nodes sit directly under the tree root, with no header.
                if (this.miByName.Checked)
                {
                    // A node with this key exists only while the contact is shown; a parked
                    // contact lives in tvTempContact and takes the else branch.
                    if (tvContacts.Nodes.ContainsKey(filterUserName))
                    {
                        // Each service case stores the new ContactInfo in Tag, sets the text and
                        // picks that service's offline icon. A service not listed here keeps its
                        // old icon but still gets the offline colour below.
                        switch (ci.AccountInfo.Service)
                        {
                            case Service.AIM:
                                tvContacts.Nodes[filterUserName].Tag = ci;
                                tvContacts.Nodes[filterUserName].Text = spc;
                                tvContacts.Nodes[filterUserName].ImageKey = "AIM_offline";
                                tvContacts.Nodes[filterUserName].SelectedImageKey = "AIM_offline";
                                break;
                            case Service.ICQ:
                                tvContacts.Nodes[filterUserName].Tag = ci;
                                tvContacts.Nodes[filterUserName].Text = spc;
                                tvContacts.Nodes[filterUserName].ImageKey = "ICQ_offline";
                                tvContacts.Nodes[filterUserName].SelectedImageKey = "ICQ_offline";
                                break;
                            case Service.GTalk:
                                tvContacts.Nodes[filterUserName].Tag = ci;
                                tvContacts.Nodes[filterUserName].Text = spc;
                                tvContacts.Nodes[filterUserName].ImageKey = "GTalk_offline";
                                tvContacts.Nodes[filterUserName].SelectedImageKey = "GTalk_offline";
                                break;
                            case Service.MSN:
                                tvContacts.Nodes[filterUserName].Tag = ci;
                                tvContacts.Nodes[filterUserName].Text = spc;
                                // The node's Tag was just set to ci, so this reads ci.Tag as an
                                // MSNLibrary.Contact. A blocked contact gets the blocked-offline
                                // icon; a Tag of another type throws, and the catch at the end
                                // logs it.
                                if (((MSNLibrary.Contact)((ContactInfo)tvContacts.Nodes[filterUserName].Tag).Tag).Blocked)
                                {
                                    tvContacts.Nodes[filterUserName].ImageKey = "MSN_blockoffline";
                                    tvContacts.Nodes[filterUserName].SelectedImageKey = "MSN_blockoffline";
                                }
                                else
                                {
                                    tvContacts.Nodes[filterUserName].ImageKey = "msn_offline";
                                    tvContacts.Nodes[filterUserName].SelectedImageKey = "msn_offline";
                                }
                                break;
                            case Service.Skype:
                                tvContacts.Nodes[filterUserName].Tag = ci;
                                tvContacts.Nodes[filterUserName].Text = spc;
                                tvContacts.Nodes[filterUserName].ImageKey = "Skype_Offline";
                                tvContacts.Nodes[filterUserName].SelectedImageKey = "Skype_Offline";
                                break;
                            case Service.Yahoo:
                                tvContacts.Nodes[filterUserName].Tag = ci;
                                tvContacts.Nodes[filterUserName].Text = spc;
                                tvContacts.Nodes[filterUserName].ImageKey = "Yahoo_offline";
                                tvContacts.Nodes[filterUserName].SelectedImageKey = "Yahoo_offline";
                                break;
                            // YahooJapan contacts use the Yahoo image keys, matching the prefix
                            // rule in ContactImageKey.
                            case Service.YahooJapan:
                                tvContacts.Nodes[filterUserName].Tag = ci;
                                tvContacts.Nodes[filterUserName].Text = spc;
                                tvContacts.Nodes[filterUserName].ImageKey = "Yahoo_offline";
                                tvContacts.Nodes[filterUserName].SelectedImageKey = "Yahoo_offline";
                                break;
                        }
                        // Offline colour. The online colour used by OnlineContacts and
                        // AddContactsShowGroup is (153, 141, 72).
                        tvContacts.Nodes[filterUserName].ForeColor = Color.FromArgb(217, 210, 174);
                        // With offline contacts hidden, the node is detached rather than deleted,
                        // so ContactNode can still find it in tvTempContact and OnlineContacts can
                        // move it back.
                        if (!this.miShowOfflineContacts.Checked)
                        {
                            roNode = tvContacts.Nodes[filterUserName];
                            roNode.Remove();
                            // If tvTempContact already holds a node with this key, the detached
                            // node is not added anywhere and drops out of both trees.
                            if (!tvTempContact.Nodes.ContainsKey(filterUserName))
                            {
                                tvTempContact.Nodes.Add(roNode);
                            }
                        }
                    }
                    else
                    {
                        // No visible node: AddContactsShowGroup builds a fresh one at the top
                        // level. When the flag is false and the status text reads offline, it
                        // parks that node in tvTempContact instead.
                        if (miShowOfflineContacts.Checked)
                            AddContactsShowGroup(ci, 3, true);
                        else
                            AddContactsShowGroup(ci, 3, false);
                    }
                }
                #endregion

                #region -- Group by Service, Group --
                else
                {
                    // Name of the header whose children are searched for the contact; it stays
                    // empty if no view item matches.
                    string nodeName = "";

                    if (miByService.Checked)
                    {
                        // Service headers are keyed by the enum name, e.g. "MSN", the same key
                        // ContactParentNodes uses for mode 0.
                        nodeName = ci.AccountInfo.Service.ToString();
                    }
                    else if (miByGroup.Checked)
                    {
                        // Group view: the header is looked up by the raw group name.
                        nodeName = ci.Group;
                        // Makes sure every group in Program.GroupList has a top-level header.
                        // TreeNodeCollection key lookups ignore case, so the lowercased test
                        // matches the header added with its original casing.
                        foreach (string temGroupName in Program.GroupList)
                        {
                            if (!tvContacts.Nodes.ContainsKey(temGroupName.ToLower()))
                            {
                                TreeNode tem = new TreeNode();
                                tem.Name = temGroupName;
                                tem.Text = temGroupName;
                                this.tvContacts.Nodes.Add(tem);
                            }
                        }

                        // This indexes the group root by ci.Group directly, so it relies on a root
                        // named exactly like the group. If none exists, the contact is added
                        // through AddContactsShowGroup.
                        if (!tvContacts.Nodes.ContainsKey(nodeName) || !tvContacts.Nodes[nodeName].Nodes.ContainsKey(filterUserName))
                        {
                            // Mode 2 places the node under the header of its group, or under
                            // "Others" when the group is empty, creating that header if needed.
                            if (miShowOfflineContacts.Checked)
                                AddContactsShowGroup(ci, 2, true);
                            else
                                AddContactsShowGroup(ci, 2, false);
                        }
                    }
                    // Status view: the node must end up under "Offline". This path indexes the
                    // "Online" and "Offline" headers directly, which the status branch of
                    // CreatTreeNode creates.
                    if (miByStatus.Checked)
                    {
                        nodeName = "Offline";
                        // Drops any copy still listed under Online so the contact does not appear
                        // under both headers.
                        if (tvContacts.Nodes["Online"].Nodes.ContainsKey(filterUserName)) tvContacts.Nodes["Online"].Nodes[filterUserName].Remove();
                        // Mode 1 picks the Offline or Online header from the status text. A
                        // contact whose status still reads online would therefore land under
                        // Online.
                        if (!tvContacts.Nodes[nodeName].Nodes.ContainsKey(filterUserName))
                        {
                            if (miShowOfflineContacts.Checked)
                                AddContactsShowGroup(ci, 1, true);
                            else
                                AddContactsShowGroup(ci, 1, false);
                        }
                    }
                    #region Group
                    // Shared update for the group, service and status views once nodeName is
                    // known. It restyles the child node in place and, when offline contacts are
                    // hidden, parks it.
                    if (tvContacts.Nodes.ContainsKey(nodeName))
                    {
                        if (tvContacts.Nodes[nodeName].Nodes.ContainsKey(filterUserName))
                        {
                            // Same per-service icon choice as the by-name branch, except Skype,
                            // which uses the status name as the image key.
                            switch (ci.AccountInfo.Service)
                            {
                                case Service.AIM:
                                    tvContacts.Nodes[nodeName].Nodes[filterUserName].Tag = ci;
                                    tvContacts.Nodes[nodeName].Nodes[filterUserName].Text = spc;
                                    tvContacts.Nodes[nodeName].Nodes[filterUserName].ImageKey = "AIM_offline";
                                    tvContacts.Nodes[nodeName].Nodes[filterUserName].SelectedImageKey = "AIM_offline";
                                    break;
                                case Service.ICQ:
                                    tvContacts.Nodes[nodeName].Nodes[filterUserName].Tag = ci;
                                    tvContacts.Nodes[nodeName].Nodes[filterUserName].Text = spc;
                                    tvContacts.Nodes[nodeName].Nodes[filterUserName].ImageKey = "ICQ_offline";
                                    tvContacts.Nodes[nodeName].Nodes[filterUserName].SelectedImageKey = "ICQ_offline";
                                    break;
                                case Service.GTalk:
                                    tvContacts.Nodes[nodeName].Nodes[filterUserName].Tag = ci;
                                    tvContacts.Nodes[nodeName].Nodes[filterUserName].Text = spc;
                                    tvContacts.Nodes[nodeName].Nodes[filterUserName].ImageKey = "GTalk_offline";
                                    tvContacts.Nodes[nodeName].Nodes[filterUserName].SelectedImageKey = "GTalk_offline";
                                    break;
                                case Service.MSN:
                                    tvContacts.Nodes[nodeName].Nodes[filterUserName].Text = spc;
                                    tvContacts.Nodes[nodeName].Nodes[filterUserName].Tag = ci;
                                    if (((MSNLibrary.Contact)((ContactInfo)tvContacts.Nodes[nodeName].Nodes[filterUserName].Tag).Tag).Blocked)
                                    {
                                        tvContacts.Nodes[nodeName].Nodes[filterUserName].ImageKey = "MSN_blockoffline";
                                        tvContacts.Nodes[nodeName].Nodes[filterUserName].SelectedImageKey = "MSN_blockoffline";
                                    }
                                    else
                                    {
                                        tvContacts.Nodes[nodeName].Nodes[filterUserName].ImageKey = "msn_offline";
                                        tvContacts.Nodes[nodeName].Nodes[filterUserName].SelectedImageKey = "msn_offline";
                                    }
                                    break;
                                case Service.Skype:
                                    tvContacts.Nodes[nodeName].Nodes[filterUserName].Tag = ci;
                                    tvContacts.Nodes[nodeName].Nodes[filterUserName].Text = spc;
                                    // The Skype key here is the status enum name itself, e.g.
                                    // "Offline", not the "Skype_Offline" key the by-name branch
                                    // uses.
                                    tvContacts.Nodes[nodeName].Nodes[filterUserName].ImageKey = ci.Status.ToString();
                                    tvContacts.Nodes[nodeName].Nodes[filterUserName].SelectedImageKey = ci.Status.ToString();
                                    break;
                                case Service.Yahoo:
                                    tvContacts.Nodes[nodeName].Nodes[filterUserName].Tag = ci;
                                    tvContacts.Nodes[nodeName].Nodes[filterUserName].Text = spc;
                                    tvContacts.Nodes[nodeName].Nodes[filterUserName].ImageKey = "Yahoo_offline";
                                    tvContacts.Nodes[nodeName].Nodes[filterUserName].SelectedImageKey = "Yahoo_offline";
                                    break;
                                case Service.YahooJapan:
                                    tvContacts.Nodes[nodeName].Nodes[filterUserName].Tag = ci;
                                    tvContacts.Nodes[nodeName].Nodes[filterUserName].Text = spc;
                                    tvContacts.Nodes[nodeName].Nodes[filterUserName].ImageKey = "Yahoo_offline";
                                    tvContacts.Nodes[nodeName].Nodes[filterUserName].SelectedImageKey = "Yahoo_offline";
                                    break;
                            }
                            // Offline colour, applied after any service case including unlisted
                            // ones.
                            tvContacts.Nodes[nodeName].Nodes[filterUserName].ForeColor = Color.FromArgb(217, 210, 174);
                        }
                        // Hiding offline contacts: the node is detached from its header and
                        // parked, with Tag refreshed to the latest ContactInfo.
                        if (!this.miShowOfflineContacts.Checked)
                        {
                            if (tvContacts.Nodes.ContainsKey(nodeName))
                            {
                                if (tvContacts.Nodes[nodeName].Nodes.ContainsKey(filterUserName))
                                {
                                    roNode = tvContacts.Nodes[nodeName].Nodes[filterUserName];
                                    roNode.Remove();
                                    // As in the by-name branch, an existing parked node with the
                                    // same key wins and this one is discarded.
                                    if (!tvTempContact.Nodes.ContainsKey(filterUserName))
                                    {
                                        roNode.Tag = ci;
                                        tvTempContact.Nodes.Add(roNode);
                                    }
                                }
                            }
                        }
                    }
                    #endregion
                }
                #endregion
            }
            catch (Exception ex)
            {
                // Every failure in the method ends here and is logged under the name
                // "offlineContacts"; the tree keeps whatever changes were made before the
                // exception.
                Program.SaveExceptionError("offlineContacts", "FrmMain", ex.ToString());
            }
        }

        /// <summary>
        /// Counterpart of OfflineContacts: the contact's node is brought back from tvTempContact
        /// or moved to the header it now belongs to (Online in the status view), created when
        /// missing, and given the contact's text, icon and online colour. Services look the node
        /// up right after this call, so it is always left in tvContacts.
        /// </summary>
        public void OnlineContacts(ContactInfo ci)
        {
            try
            {
                // Looks in both trees, so a parked contact is found as well as a visible one.
                TreeNode node = ContactNode(ci);
                if (node == null)
                {
                    // A contact with no node at all is created in the active view. showOffline is
                    // true, so AddContactsShowGroup never parks it. SortType minus one is passed
                    // as the mode number that AddContactsShowGroup reads.
                    AddContactsShowGroup(ci, SortType - 1, true);
                    return;
                }
                // offline is false, so in the status view this resolves to the "Online" header,
                // creating it if absent; mode 3 returns the top-level collection.
                TreeNodeCollection parent = ContactParentNodes(ci, SortType - 1, false);
                // Remove detaches the node from wherever it sits, including tvTempContact or the
                // Offline header, before it is added to the target. A node already in place is
                // left where it is.
                if (!parent.Contains(node))
                {
                    node.Remove();
                    parent.Add(node);
                }
                // The Tag is replaced with the current ContactInfo, so later lookups through Tag
                // see the new status.
                node.Tag = ci;
                node.Text = getUnicode(string.IsNullOrEmpty(ci.ScreenName) ? ci.UserID : ci.ScreenName);
                node.ImageKey = ContactImageKey(ci);
                node.SelectedImageKey = node.ImageKey;
                // Online colour, the counterpart of (217, 210, 174) used for offline nodes.
                node.ForeColor = Color.FromArgb(153, 141, 72);
            }
            catch (Exception ex)
            {
                Program.SaveExceptionError("OnlineContacts", "FrmMain", ex.ToString());
            }
        }

        /// <summary>
        /// The node of a contact, named "contact@account.Service": at the top of tvContacts (by
        /// name), under a header, or parked in tvTempContact; null when there is none.
        /// </summary>
        private TreeNode ContactNode(ContactInfo ci)
        {
            // Same key format as the other methods; it must match exactly, or a visible node is
            // missed and a duplicate gets built.
            string filterUserName = ci.UserID + "@" + ci.AccountInfo.UserID + "." + ci.AccountInfo.Service;
            // Only the top level and one level below are searched, which covers all four views.
            foreach (TreeNode root in tvContacts.Nodes)
            {
                // Headers built in this file carry no Tag, so a top-level node with a Tag and this
                // name is a contact node from the by-name view, not a header.
                if (root.Tag != null && root.Name == filterUserName)
                    return root;
                // In the service, status and group views the contact is a child of a header.
                if (root.Nodes.ContainsKey(filterUserName))
                    return root.Nodes[filterUserName];
            }
            // The string indexer of TreeNodeCollection returns null when no node has the key,
            // which gives the null result for a contact not present anywhere.
            return tvTempContact.Nodes[filterUserName];
        }

        /// <summary>
        /// Creates the node of one contact under the header of the given mode (0 service, 1
        /// status, 2 group, 3 by name at the top), named "contact@account.Service". An offline,
        /// pending or blocked contact is parked in tvTempContact instead when showOffline is
        /// false.
        /// </summary>
        private void AddContactsShowGroup(ContactInfo ci, int mode, bool showOffline)
        {
            try
            {
                string filterUserName = ci.UserID + "@" + ci.AccountInfo.UserID + "." + ci.AccountInfo.Service;
                string status = ci.Status.ToString();
                // Offline is judged from the status name. For example, a status printing as
                // "Offline", "Pending…" or "…Block…" counts as offline. Unlike ContactImageKey, a
                // status named "Invisible" counts as online here, so it gets the online colour
                // with an offline icon.
                bool offline = status.Contains("Offline") || status.Contains("Pending") || status.Contains("Block");

                TreeNode node = new TreeNode();
                node.Name = filterUserName;
                // Display text follows the screen-name-then-user-ID rule used throughout.
                node.Text = getUnicode(string.IsNullOrEmpty(ci.ScreenName) ? ci.UserID : ci.ScreenName);
                node.Tag = ci;
                node.ImageKey = ContactImageKey(ci);
                node.SelectedImageKey = node.ImageKey;
                // Colour follows the offline test above: pale for offline, darker for online.
                node.ForeColor = offline ? Color.FromArgb(217, 210, 174) : Color.FromArgb(153, 141, 72);

                // A node left from an earlier build is replaced, wherever it is.
                tvTempContact.Nodes.RemoveByKey(filterUserName);
                // Clears a top-level copy from the by-name view.
                tvContacts.Nodes.RemoveByKey(filterUserName);
                // Clears copies one level down under any header, so switching views or rebuilding
                // never leaves two nodes with the same key.
                foreach (TreeNode root in tvContacts.Nodes)
                    root.Nodes.RemoveByKey(filterUserName);
                // Hidden offline contacts are parked in tvTempContact, not shown, and no header is
                // created for them.
                if (offline && !showOffline)
                {
                    tvTempContact.Nodes.Add(node);
                    return;
                }
                // ContactParentNodes creates the header if needed. In the status view the offline
                // flag chooses between Offline and Online.
                ContactParentNodes(ci, mode, offline).Add(node);
                // In mode 3 the node is top-level and has no Parent, so nothing is expanded;
                // otherwise its header is opened so the new contact is visible.
                if (node.Parent != null)
                    node.Parent.Expand();
            }
            catch (Exception ex)
            {
                // Any exception aborts this one contact and is logged; the callers' loops carry on
                // with the next contact.
                Program.SaveExceptionError("AddContactsShowGroup", "FrmMain", ex.ToString());
            }
        }

        /// <summary>
        /// The node collection a contact belongs in for a sort mode (0 service, 1 status, 2
        /// group, 3 by name); a missing header is created.
        /// </summary>
        private TreeNodeCollection ContactParentNodes(ContactInfo ci, int mode, bool offline)
        {
            // key is the header's Name used for lookups; text is what the user sees. They differ
            // only in the status view.
            string key, text;
            switch (mode)
            {
                case 0:
                    // Service view: one header per service, keyed and labelled with the enum name,
                    // e.g. "GTalk".
                    key = text = ci.AccountInfo.Service.ToString();
                    break;
                case 1:
                    // Status view keys are always "Online" or "Offline", so lookups elsewhere work
                    // whatever label the onlineNode and offlineNode fields supply.
                    key = offline ? "Offline" : "Online";
                    text = offline ? offlineNode : onlineNode;
                    break;
                case 2:
                    // Group view: a null or empty group goes to "Others". Both the key and the
                    // label pass through getUnicode.
                    key = text = getUnicode(string.IsNullOrEmpty(ci.Group) ? "Others" : ci.Group);
                    break;
                default:
                    // Mode 3, and any number outside 0 to 2, means no header: the contact goes
                    // straight into the top-level collection.
                    return tvContacts.Nodes;
            }
            // A missing header is appended at the end of the tree with no Tag, which keeps
            // ContactNode from treating it as a contact.
            if (!tvContacts.Nodes.ContainsKey(key))
            {
                TreeNode root = new TreeNode(text);
                root.Name = key;
                tvContacts.Nodes.Add(root);
            }
            return tvContacts.Nodes[key].Nodes;
        }

        /// <summary>
        /// Image key of a contact's node: Skype keeps its key in the contact's Tag, MSN marks
        /// blocked contacts, the others use "Service_online/_busy/_offline/_block".
        /// </summary>
        private string ContactImageKey(ContactInfo ci)
        {
            // For icons, Offline, Invisible and Pending all count as offline; Block is handled
            // separately below.
            bool offline = ci.Status == ContactStatus.Offline || ci.Status == ContactStatus.Invisible || ci.Status == ContactStatus.Pending;
            switch (ci.AccountInfo.Service)
            {
                case Service.Skype:
                    // A string held in a Skype contact's Tag is used verbatim as the image key,
                    // ahead of any status test.
                    if (ci.Tag is string)
                        return (string)ci.Tag;
                    return offline ? "Skype_Offline" : "Skype_Online";
                case Service.MSN:
                    // Only an MSNLibrary.Contact in Tag can mark the contact blocked; any other
                    // Tag, including null, means not blocked.
                    bool blocked = ci.Tag is MSNLibrary.Contact && ((MSNLibrary.Contact)ci.Tag).Blocked;
                    // MSN key casing differs by case, e.g. an offline blocked contact gives
                    // "MSN_blockoffline" and an offline unblocked one "msn_offline". These strings
                    // must match the image list keys exactly.
                    if (offline)
                        return blocked ? "MSN_blockoffline" : "msn_offline";
                    if (blocked)
                        return "msn_blockonline";
                    // For MSN, any online status other than Online shows as busy, e.g. FreeForChat
                    // gives "msn_busy".
                    return ci.Status == ContactStatus.Online ? "msn_online" : "msn_busy";
            }
            // Other services build the key from the service name. YahooJapan borrows the Yahoo
            // images, so YahooJapan with status Online gives "Yahoo_online".
            string prefix = ci.AccountInfo.Service == Service.YahooJapan ? "Yahoo" : ci.AccountInfo.Service.ToString();
            // Block is tested before offline, so a blocked ICQ contact gives "ICQ_block" whatever
            // else holds.
            if (ci.Status == ContactStatus.Block)
                return prefix + "_block";
            if (offline)
                return prefix + "_offline";
            // Online and FreeForChat share the online icon. Every remaining status falls to
            // "_busy"; for example, AIM with any other status gives "AIM_busy".
            if (ci.Status == ContactStatus.Online || ci.Status == ContactStatus.FreeForChat)
                return prefix + "_online";
            return prefix + "_busy";
        }

        /// <summary>
        /// Builds or refreshes the tree for the contacts of account ai in the active view. It first
        /// removes headers and nodes left over from other views, then routes each contact through
        /// AddContactsShowGroup with the view's mode. Offline contacts are parked when
        /// miShowOfflineContacts is unchecked. finishCall is not read here.
        /// </summary>
        public void CreatTreeNode(int finishCall, AccountInfo ai)
        {
            try
            {
                // Skin decoration of the tree is switched off while nodes are rebuilt and switched
                // back on by DoDecorate at the end of the try block.
                Program.skinCrafter.DoNotDecorate((int)tvContacts.Handle);
                // The whole tree is emptied only when Program.contact holds no contacts; otherwise
                // nodes of other accounts are kept.
                if (Program.contact.Count == 0)
                    tvContacts.Nodes.Clear();

                Program.contact.CleanContact(ai);
                #region -- Group By Service --
                if (this.miByService.Checked)
                {
                    TreeNode RootService = new TreeNode();
                    // The header is drawn bold in 8.25pt Microsoft Sans Serif.
                    RootService.NodeFont = new Font("Microsoft Sans Serif", 8.25F, FontStyle.Bold);
                    // Maps each service header already in the tree to its index. The insert
                    // positions below use it to keep service headers in a fixed relative order.
                    Hashtable tableIndexService = new Hashtable();
                    if (tvContacts.Nodes.Count > 0)
                    {
                        foreach (TreeNode rot in tvContacts.Nodes)
                        {
                            // Only the seven service names are recorded; group, status or contact
                            // nodes at the top level are ignored.
                            switch (rot.Name)
                            {
                                case "AIM": tableIndexService.Add("AIM", rot.Index); break;
                                case "ICQ": tableIndexService.Add("ICQ", rot.Index); break;
                                case "Yahoo": tableIndexService.Add("Yahoo", rot.Index); break;
                                case "YahooJapan": tableIndexService.Add("YahooJapan", rot.Index); break;
                                case "Skype": tableIndexService.Add("Skype", rot.Index); break;
                                case "GTalk": tableIndexService.Add("GTalk", rot.Index); break;
                                case "MSN": tableIndexService.Add("MSN", rot.Index); break;
                            }
                        }
                    }
                    // Insert positions for a new header, traced from the cases below: Yahoo always
                    // goes first (index 0), YahooJapan after Yahoo, MSN after the Yahoo headers,
                    // and Skype after those and MSN. ICQ goes before AIM, AIM after ICQ or before
                    // GTalk, and GTalk is appended last.
                    switch (ai.Service)
                    {
                        case Service.AIM:
                            RootService.Text = "AIM";
                            RootService.Name = "AIM";
                            if (!tvContacts.Nodes.ContainsKey("AIM"))
                            {
                                if (tableIndexService.ContainsKey("ICQ"))
                                {
                                    // The table holds boxed ints, read back through ToString and
                                    // int.Parse. AIM goes one past ICQ's index, e.g. ICQ at 3 puts
                                    // AIM at 4.
                                    tvContacts.Nodes.Insert(int.Parse(tableIndexService["ICQ"].ToString()) + 1, RootService);
                                }
                                else if (tableIndexService.ContainsKey("GTalk"))
                                {
                                    tvContacts.Nodes.Insert(int.Parse(tableIndexService["GTalk"].ToString()), RootService);
                                }
                                else
                                {
                                    tvContacts.Nodes.Add(RootService);
                                }
                            }
                            break;
                        case Service.ICQ:
                            RootService.Text = "ICQ";
                            RootService.Name = "ICQ";
                            if (!tvContacts.Nodes.ContainsKey("ICQ"))
                            {
                                if (tableIndexService.ContainsKey("AIM"))
                                {
                                    tvContacts.Nodes.Insert(int.Parse(tableIndexService["AIM"].ToString()), RootService);
                                }
                                else if (tableIndexService.ContainsKey("GTalk"))
                                {
                                    tvContacts.Nodes.Insert(int.Parse(tableIndexService["GTalk"].ToString()), RootService);
                                }
                                else
                                {
                                    tvContacts.Nodes.Add(RootService);
                                }
                            }
                            break;
                        case Service.GTalk:
                            RootService.Text = "GTalk";
                            RootService.Name = "GTalk";
                            if (!tvContacts.Nodes.ContainsKey("GTalk"))
                            {
                                tvContacts.Nodes.Add(RootService);
                            }
                            break;
                        case Service.MSN:
                            RootService.Text = "MSN";
                            RootService.Name = "MSN";
                            if (!tvContacts.Nodes.ContainsKey("MSN"))
                            {
                                if (tableIndexService.ContainsKey("Yahoo") && tableIndexService.ContainsKey("YahooJapan"))
                                {
                                    // Fixed index: with both Yahoo headers present, they occupy 0
                                    // and 1, so MSN goes to 2. With only one of them it goes to 1,
                                    // otherwise to 0.
                                    tvContacts.Nodes.Insert(2, RootService);
                                }
                                else if (tableIndexService.ContainsKey("Yahoo") || tableIndexService.ContainsKey("YahooJapan"))
                                {
                                    tvContacts.Nodes.Insert(1, RootService);
                                }
                                else
                                {
                                    tvContacts.Nodes.Insert(0, RootService);
                                }
                            }
                            break;
                        case Service.Skype:
                            RootService.Text = "Skype";
                            RootService.Name = "Skype";
                            if (!tvContacts.Nodes.ContainsKey("Skype"))
                            {
                                if (tableIndexService.ContainsKey("Yahoo") && tableIndexService.ContainsKey("YahooJapan") && tableIndexService.ContainsKey("MSN"))
                                {
                                    // Skype counts the headers ahead of it. For example, Yahoo,
                                    // YahooJapan and MSN all present put it at 3; one Yahoo header
                                    // plus MSN puts it at 2.
                                    tvContacts.Nodes.Insert(3, RootService);
                                }
                                else if ((tableIndexService.ContainsKey("Yahoo") || tableIndexService.ContainsKey("YahooJapan")) && tableIndexService.ContainsKey("MSN"))
                                {
                                    tvContacts.Nodes.Insert(2, RootService);
                                }
                                else if ((tableIndexService.ContainsKey("Yahoo") || tableIndexService.ContainsKey("YahooJapan")) && !tableIndexService.ContainsKey("MSN"))
                                {
                                    tvContacts.Nodes.Insert(1, RootService);
                                }
                                else
                                {
                                    tvContacts.Nodes.Insert(0, RootService);
                                }
                            }
                            break;
                        case Service.YahooJapan:
                            RootService.Text = "YahooJapan";
                            RootService.Name = "YahooJapan";
                            if (!tvContacts.Nodes.ContainsKey("YahooJapan"))
                            {
                                if (tableIndexService.ContainsKey("Yahoo"))
                                {
                                    tvContacts.Nodes.Insert(1, RootService);
                                }
                                else
                                {
                                    tvContacts.Nodes.Insert(0, RootService);
                                }
                            }
                            break;
                        case Service.Yahoo:
                            RootService.Text = "Yahoo";
                            RootService.Name = "Yahoo";
                            if (!tvContacts.Nodes.ContainsKey("Yahoo"))
                            {
                                tvContacts.Nodes.Insert(0, RootService);
                            }
                            break;
                    }
                    // Showing offline contacts: every contact of the account is shown under its
                    // service header.
                    if (this.miShowOfflineContacts.Checked)
                    {
                        foreach (Object temp in Program.contact.ContactOfAccount(ai))
                        {
                            // The collection yields objects, so each item is cast to ContactInfo.
                            ContactInfo contact = (ContactInfo)temp;
                            string showUserName = contact.UserID;
                            string filterUserNameOfLV = contact.UserID;
                            string filterUserName = "";
                            if (contact.ScreenName == null || contact.ScreenName == string.Empty)
                                showUserName = contact.UserID;
                            else
                                showUserName = contact.ScreenName;
                            string spc = getUnicode(showUserName);
                            //Loại bỏ tài khoản tồn tại trước đó
                            filterUserName = contact.UserID + "@" + contact.AccountInfo.UserID + "." + contact.AccountInfo.Service;
                            // Removes a top-level node of this contact left from the by-name view.
                            if (tvContacts.Nodes.ContainsKey(filterUserName))
                            {
                                tvContacts.Nodes[filterUserName].Remove();
                            }
                            // Removes a group header left from the group view, together with all
                            // the contact nodes under it.
                            string name = getUnicode(contact.Group);
                            if (tvContacts.Nodes.ContainsKey(name))
                            {
                                tvContacts.Nodes[name].Remove();
                            }
                            // Removes the status headers left from the status view, with their
                            // children.
                            if (tvContacts.Nodes.ContainsKey("Offline"))
                                tvContacts.Nodes["Offline"].Remove();
                            if (tvContacts.Nodes.ContainsKey("Online"))
                                tvContacts.Nodes["Online"].Remove();
                            // Skips a contact already under its service header. The header must
                            // exist, as the indexer returns null otherwise.
                            if (tvContacts.Nodes[contact.AccountInfo.Service.ToString()].Nodes.ContainsKey(filterUserName))
                                continue;
                            // Mode 0 with showOffline true: the contact always goes under its
                            // service header.
                            AddContactsShowGroup(contact, 0, true);
                        }
                    }
                    else
                    {
                        foreach (Object temp in Program.contact.ContactOfAccount(ai))
                        {
                            ContactInfo contact = (ContactInfo)temp;
                            string showUserName = contact.UserID;
                            string filterUserNameOfLV = contact.UserID;
                            string filterUserName = "";
                            if (contact.ScreenName == null || contact.ScreenName == string.Empty)
                                showUserName = contact.UserID;
                            else
                                showUserName = contact.ScreenName;
                            string spc = getUnicode(showUserName);
                            //Loại bỏ tài khoản tồn tại trước đó
                            filterUserName = contact.UserID + "@" + contact.AccountInfo.UserID + "." + contact.AccountInfo.Service;
                            if (!tvContacts.Nodes.ContainsKey(contact.AccountInfo.Service.ToString()))
                            {
                                // When the contact's service has no header yet, the same
                                // RootService node is renamed to that service and appended.
                                RootService.Name = contact.AccountInfo.Service.ToString();
                                RootService.Text = contact.AccountInfo.Service.ToString();
                                tvContacts.Nodes.Add(RootService);
                            }
                            if (tvContacts.Nodes.ContainsKey(filterUserName))
                            {
                                tvContacts.Nodes[filterUserName].Remove();
                            }
                            string name = getUnicode(contact.Group);
                            if (tvContacts.Nodes.ContainsKey(name))
                            {
                                tvContacts.Nodes[name].Remove();
                            }
                            if (tvContacts.Nodes.ContainsKey("Offline"))
                                tvContacts.Nodes["Offline"].Remove();
                            if (tvContacts.Nodes.ContainsKey("Online"))
                                tvContacts.Nodes["Online"].Remove();
                            // Already under its service header: nothing to do for this contact.
                            if (tvContacts.Nodes[contact.AccountInfo.Service.ToString()].Nodes.ContainsKey(filterUserName))
                                continue;
                            // Mode 0 with showOffline false: a contact whose status reads offline,
                            // pending or blocked is parked in tvTempContact.
                            AddContactsShowGroup(contact, 0, false);
                        }
                    }
                }
                #endregion
                #region -- Group By Status --
                else if (this.miByStatus.Checked)
                {
                    // Status view: headers at indent 10, then the two fixed headers, keyed
                    // "Online" and "Offline" and labelled from the onlineNode and offlineNode
                    // fields.
                    this.tvContacts.Indent = 10;
                    if (!tvContacts.Nodes.ContainsKey("Online"))
                    {
                        TreeNode OnlineNode = new TreeNode();
                        OnlineNode.Name = "Online";
                        OnlineNode.Text = onlineNode;
                        this.tvContacts.Nodes.Add(OnlineNode);
                    }
                    if (!tvContacts.Nodes.ContainsKey("Offline"))
                    {
                        TreeNode OfflineNode = new TreeNode();
                        OfflineNode.Name = "Offline";
                        OfflineNode.Text = offlineNode;
                        this.tvContacts.Nodes.Add(OfflineNode);
                    }
                    if (this.miShowOfflineContacts.Checked)
                    {
                        foreach (Object temp in Program.contact.ContactOfAccount(ai))
                        {
                            ContactInfo contact = (ContactInfo)temp;
                            string showUserName = contact.UserID;
                            string filterUserNameOfLV = contact.UserID;
                            string filterUserName = "";
                            if (contact.ScreenName == null || contact.ScreenName == string.Empty)
                                showUserName = contact.UserID;
                            else
                                showUserName = contact.ScreenName;
                            string spc = getUnicode(showUserName);
                            //Loại bỏ tài khoản tồn tại trước đó
                            filterUserName = contact.UserID + "@" + contact.AccountInfo.UserID + "." + contact.AccountInfo.Service;
                            // Removes a service header left from the service view, with its
                            // children.
                            if (tvContacts.Nodes.ContainsKey(contact.AccountInfo.Service.ToString()))
                                tvContacts.Nodes[contact.AccountInfo.Service.ToString()].Remove();

                            if (tvContacts.Nodes.ContainsKey(filterUserName))
                            {
                                tvContacts.Nodes[filterUserName].Remove();
                            }
                            string name = getUnicode(contact.Group);
                            if (tvContacts.Nodes.ContainsKey(name))
                            {
                                tvContacts.Nodes[name].Remove();
                            }
                            // No duplicate check is needed: AddContactsShowGroup itself clears
                            // older copies of the key, then places the node by the offline test.
                            AddContactsShowGroup(contact, 1, true);
                        }
                    }
                    else
                    {
                        foreach (Object temp in Program.contact.ContactOfAccount(ai))
                        {
                            ContactInfo contact = (ContactInfo)temp;
                            string showUserName = contact.UserID;
                            string filterUserNameOfLV = contact.UserID;
                            string filterUserName = "";
                            if (contact.ScreenName == null || contact.ScreenName == string.Empty)
                                showUserName = contact.UserID;
                            else
                                showUserName = contact.ScreenName;
                            string spc = getUnicode(showUserName);
                            //Loại bỏ tài khoản tồn tại trước đó
                            filterUserName = contact.UserID + "@" + contact.AccountInfo.UserID + "." + contact.AccountInfo.Service;
                            if (tvContacts.Nodes.ContainsKey(contact.AccountInfo.Service.ToString()))
                                tvContacts.Nodes[contact.AccountInfo.Service.ToString()].Remove();
                            if (tvContacts.Nodes.ContainsKey(filterUserName))
                            {
                                tvContacts.Nodes[filterUserName].Remove();
                            }
                            string name = getUnicode(contact.Group);
                            if (tvContacts.Nodes.ContainsKey(name))
                            {
                                tvContacts.Nodes[name].Remove();
                            }
                            AddContactsShowGroup(contact, 1, false);
                        }
                    }
                }
                #endregion
                #region -- Group by Group(User define) --
                else if (this.miByGroup.Checked)
                {
                    // Group view: one header per entry of Program.GroupList, with "Others" added
                    // after them.
                    this.tvContacts.Indent = 10;
                    foreach (String item in Program.GroupList)
                    {
                        String name = getUnicode(item);
                        // The key test ignores case, so an existing header is kept and not
                        // duplicated.
                        if (!tvContacts.Nodes.ContainsKey(name.ToLower()))
                        {
                            TreeNode roNode = new TreeNode();
                            roNode.Name = name;
                            roNode.Text = name;
                            // "Others", in any casing, is skipped here and created by the block
                            // below, so on a first build it ends up after the listed groups.
                            if (!item.ToLower().Equals("Others".ToLower()))
                                this.tvContacts.Nodes.Add(roNode);

                        }
                    }
                    if (!tvContacts.Nodes.ContainsKey("Others".ToLower()))
                    {
                        TreeNode roNode = new TreeNode();
                        roNode.Name = "Others";
                        roNode.Text = "Others";
                        this.tvContacts.Nodes.Add(roNode);
                    }
                    if (this.miShowOfflineContacts.Checked)
                    {
                        foreach (Object temp in Program.contact.ContactOfAccount(ai))
                        {
                            ContactInfo contact = (ContactInfo)temp;
                            string showUserName = contact.UserID;
                            string filterUserNameOfLV = contact.UserID;
                            string filterUserName = "";
                            if (contact.ScreenName == null || contact.ScreenName == string.Empty)
                                showUserName = contact.UserID;
                            else
                                showUserName = contact.ScreenName;
                            string spc = getUnicode(showUserName);
                            //Loại bỏ tài khoản tồn tại trước đó
                            filterUserName = contact.UserID + "@" + contact.AccountInfo.UserID + "." + contact.AccountInfo.Service;
                            if (tvContacts.Nodes.ContainsKey(contact.AccountInfo.Service.ToString()))
                                tvContacts.Nodes[contact.AccountInfo.Service.ToString()].Remove();

                            if (tvContacts.Nodes.ContainsKey(filterUserName))
                            {
                                tvContacts.Nodes[filterUserName].Remove();
                            }
                            if (tvContacts.Nodes.ContainsKey("Offline"))
                                tvContacts.Nodes["Offline"].Remove();
                            if (tvContacts.Nodes.ContainsKey("Online"))
                                tvContacts.Nodes["Online"].Remove();
                            // A contact with an empty group shows the CouldNotFoundGroupToDisplay
                            // message, once for each such contact. It is then placed at the top
                            // level with mode 3, unless a top-level node with its key already
                            // exists.
                            if (contact.Group.Equals(""))
                            {
                                OMMessageBox frmMsn = new OMMessageBox();
                                frmMsn.Show(Program.Language["CouldNotFoundGroupToDisplay"]);
                                if (!tvContacts.Nodes.ContainsKey(filterUserName))
                                    AddContactsShowGroup(contact, 3, true);
                            }
                            else
                            {
                                // Creates a header for a group that is not in Program.GroupList.
                                String name = getUnicode(contact.Group);
                                if (!tvContacts.Nodes.ContainsKey(name))
                                {
                                    TreeNode roNode = new TreeNode();
                                    roNode.Name = name;
                                    roNode.Text = name;
                                    this.tvContacts.Nodes.Add(roNode);
                                }
                                // Skips a contact already under its group header. This lookup uses
                                // the raw group name, while the header was named through
                                // getUnicode.
                                if (tvContacts.Nodes[contact.Group].Nodes.ContainsKey(filterUserName)) continue;
                                // Mode 2 with showOffline true: ContactParentNodes finds the
                                // header by the getUnicode name and the node is added there.
                                AddContactsShowGroup(contact, 2, true);
                            }
                        }

                    }
                    else
                    {
                        foreach (Object temp in Program.contact.ContactOfAccount(ai))
                        {
                            ContactInfo contact = (ContactInfo)temp;
                            string showUserName = contact.UserID;
                            string filterUserNameOfLV = contact.UserID;
                            string filterUserName = "";
                            if (contact.ScreenName == null || contact.ScreenName == string.Empty)
                                showUserName = contact.UserID;
                            else
                                showUserName = contact.ScreenName;
                            string spc = getUnicode(showUserName);
                            //Loại bỏ tài khoản tồn tại trước đó
                            filterUserName = contact.UserID + "@" + contact.AccountInfo.UserID + "." + contact.AccountInfo.Service;
                            if (tvContacts.Nodes.ContainsKey(contact.AccountInfo.Service.ToString()))
                                tvContacts.Nodes[contact.AccountInfo.Service.ToString()].Remove();
                            if (tvContacts.Nodes.ContainsKey(filterUserName))
                            {
                                tvContacts.Nodes[filterUserName].Remove();
                            }
                            if (tvContacts.Nodes.ContainsKey("Offline"))
                                tvContacts.Nodes["Offline"].Remove();
                            if (tvContacts.Nodes.ContainsKey("Online"))
                                tvContacts.Nodes["Online"].Remove();
                            if (contact.Group.Equals(""))
                            {
                                OMMessageBox frmMsn = new OMMessageBox();
                                frmMsn.Show(Program.Language["CouldNotFoundGroupToDisplay"]);
                                if (!tvContacts.Nodes.ContainsKey(filterUserName))
                                    AddContactsShowGroup(contact, 3, true);
                            }
                            else
                            {
                                // With offline contacts hidden, any current copy is removed first.
                                // AddContactsShowGroup then decides between the group header and
                                // tvTempContact.
                                if (tvContacts.Nodes.ContainsKey(contact.Group) && tvContacts.Nodes[contact.Group].Nodes.ContainsKey(filterUserName))
                                    tvContacts.Nodes[contact.Group].Nodes[filterUserName].Remove();
                                String name = getUnicode(contact.Group);
                                if (!tvContacts.Nodes.ContainsKey(name))
                                {
                                    TreeNode roNode = new TreeNode();
                                    roNode.Name = name;
                                    roNode.Text = name;
                                    this.tvContacts.Nodes.Add(roNode);
                                }
                                AddContactsShowGroup(contact, 2, false);
                            }
                        }
                    }
                }
                #endregion
                #region -- Default --
                else
                {
                    // By-name view: service and group headers are cleared and every contact is
                    // placed at the top level with mode 3.
                    if (this.miShowOfflineContacts.Checked)
                    {
                        foreach (Object temp in Program.contact.ContactOfAccount(ai))
                        {
                            ContactInfo contact = (ContactInfo)temp;
                            string showUserName = contact.UserID;
                            string filterUserNameOfLV = contact.UserID;
                            string filterUserName = "";
                            if (contact.ScreenName == null || contact.ScreenName == string.Empty)
                                showUserName = contact.UserID;
                            else
                                showUserName = contact.ScreenName;
                            string spc = getUnicode(showUserName);
                            //Loại bỏ tài khoản tồn tại trước đó
                            filterUserName = contact.UserID + "@" + contact.AccountInfo.UserID + "." + contact.AccountInfo.Service;

                            // Removes the service header of this contact's service, left from the
                            // service view.
                            if (tvContacts.Nodes.ContainsKey(contact.AccountInfo.Service.ToString()))
                                tvContacts.Nodes[contact.AccountInfo.Service.ToString()].Remove();
                            string name = getUnicode(contact.Group);
                            if (tvContacts.Nodes.ContainsKey(name))
                            {
                                tvContacts.Nodes[name].Remove();
                            }
                            AddContactsShowGroup(contact, 3, true);
                        }
                    }
                    else
                    {
                        foreach (Object temp in Program.contact.ContactOfAccount(ai))
                        {
                            ContactInfo contact = (ContactInfo)temp;
                            string showUserName = contact.UserID;
                            string filterUserNameOfLV = contact.UserID;
                            string filterUserName = "";
                            if (contact.ScreenName == null || contact.ScreenName == string.Empty)
                                showUserName = contact.UserID;
                            else
                                showUserName = contact.ScreenName;
                            string spc = getUnicode(showUserName);
                            //Loại bỏ tài khoản tồn tại trước đó
                            filterUserName = contact.UserID + "@" + contact.AccountInfo.UserID + "." + contact.AccountInfo.Service;

                            if (tvContacts.Nodes.ContainsKey(contact.AccountInfo.Service.ToString()))
                                tvContacts.Nodes[contact.AccountInfo.Service.ToString()].Remove();
                            string name = getUnicode(contact.Group);
                            if (tvContacts.Nodes.ContainsKey(name))
                            {
                                tvContacts.Nodes[name].Remove();
                            }
                            // With offline contacts hidden, a contact whose status reads offline,
                            // pending or blocked is parked in tvTempContact instead of the top
                            // level.
                            AddContactsShowGroup(contact, 3, false);
                        }
                    }
                }
                #endregion
                //skype
                if (ai.Service == Service.Skype)
                {
                    // For a Skype account, loading is flagged as finished once its contacts are in
                    // the tree. The SET SILENT_MODE ON command is sent over the Skype connection
                    // and the Skype status image is switched to online.
                    chattingSkypeAccount.loadContactIsFinish = true;
                    chattingSkypeAccount.skypeConnection.SendCommand("SET SILENT_MODE ON");
                    pbSkype.Image = GARVAVIK.Properties.Resources.Skype_Online;
                }
                // Restores skin decoration switched off at the start. If an exception was thrown
                // earlier in the try block, this line is not reached.
                Program.skinCrafter.DoDecorate((int)tvContacts.Handle);
            }
            catch (Exception ex)
            {
                // Errors are logged; the tree keeps whatever nodes were built before the failure.
                Program.SaveExceptionError("CreatTreeNode", "FrmMain", ex.ToString());
            }
        }

        /// <summary>
        /// Applies the miShowOfflineContacts setting to the tree of the active view. When unchecked
        /// it hands each relevant header to RemoveOffline; when checked it calls AddOffline. It
        /// does nothing while no account is connected.
        /// </summary>
        private void ShowOfflineContact()
        {
            try
            {
                if (Program.account.NumberAccountConnected > 0)
                {
                    if (!miShowOfflineContacts.Checked)
                    {
                        if (this.miByService.Checked)
                        {
                            // Service view: RemoveOffline is called only for service headers that
                            // exist, one call each.
                            if (tvContacts.Nodes.ContainsKey("AIM"))
                                RemoveOffline("AIM", false);
                            if (tvContacts.Nodes.ContainsKey("ICQ"))
                                RemoveOffline("ICQ", false);
                            if (tvContacts.Nodes.ContainsKey("GTalk"))
                                RemoveOffline("GTalk", false);
                            if (tvContacts.Nodes.ContainsKey("MSN"))
                                RemoveOffline("MSN", false);
                            if (tvContacts.Nodes.ContainsKey("Skype"))
                                RemoveOffline("Skype", false);
                            if (tvContacts.Nodes.ContainsKey("Yahoo"))
                                RemoveOffline("Yahoo", false);
                            if (tvContacts.Nodes.ContainsKey("YahooJapan"))
                                RemoveOffline("YahooJapan", false);
                        }
                        else if (this.miByGroup.Checked)
                        {
                            // Group view: every top-level node is passed by its Text, not its
                            // Name. A header's key therefore has to match its label for this to
                            // find it.
                            foreach (TreeNode root in tvContacts.Nodes)
                            {
                                RemoveOffline(root.Text, false);
                            }
                        }
                        else if (this.miByName.Checked)
                        {
                            // By-name view has no headers, so an empty header name is passed with
                            // the flag set to true.
                            RemoveOffline("", true);
                        }
                        else if (this.miByStatus.Checked)
                        {
                            // Status view: only the Offline header holds offline contacts.
                            RemoveOffline("Offline", false);
                        }
                    }
                    else
                    {
                        if (this.miByService.Checked)
                        {
                            // The service, group and status views pass the same arguments to
                            // AddOffline; only the by-name view sets the second argument to true.
                            AddOffline("", false, true, false);
                        }
                        else if (this.miByGroup.Checked)
                        {
                            AddOffline("", false, true, false);
                        }
                        else if (this.miByName.Checked)
                        {
                            AddOffline("", true, true, false);
                        }
                        else if (this.miByStatus.Checked)
                        {
                            AddOffline("", false, true, false);
                        }
                    }
                }
            }
            catch (Exception ex)
            {
                // Failures while showing or hiding offline contacts are logged, not thrown.
                Program.SaveExceptionError("ShowOfflineContact", "FrmMain", ex.ToString());
            }
        }
    }
}
