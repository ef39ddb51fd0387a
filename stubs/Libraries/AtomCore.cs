// Stand-in for the Atom feed library (namespaces Atom.Core, Atom.Core.Collections): reads a feed such as the Gmail inbox feed with System.Xml.
using System;
using System.Collections.Generic;
using System.IO;
using System.Xml;
using Atom.Core.Collections;

namespace Atom.Core
{
    public class AtomDate
    {
        public DateTime DateTime;
    }

    public class AtomPerson
    {
        public string Name;
    }

    public class AtomEntry
    {
        public AtomPerson Author = new AtomPerson();
    }

    public class AtomFeed
    {
        public AtomDate Modified = new AtomDate();
        public AtomEntryCollection Entries = new AtomEntryCollection();
        /// <summary>Gmail's &lt;fullcount&gt;: the number of unread mails.</summary>
        public short FullCount;

        /// <summary>Reads an Atom feed (0.3 "modified" or 1.0 "updated"), matching elements by local name.</summary>
        public static AtomFeed Load(Stream stream)
        {
            XmlDocument doc = new XmlDocument();
            doc.Load(stream);
            AtomFeed feed = new AtomFeed();
            foreach (XmlNode n in doc.DocumentElement.ChildNodes)
            {
                switch (n.LocalName)
                {
                    case "modified":
                    case "updated":
                        feed.Modified.DateTime = XmlConvert.ToDateTime(n.InnerText.Trim(), XmlDateTimeSerializationMode.Local);
                        break;
                    case "fullcount":
                        feed.FullCount = short.Parse(n.InnerText.Trim());
                        break;
                    case "entry":
                        AtomEntry entry = new AtomEntry();
                        foreach (XmlNode a in n.ChildNodes)
                            if (a.LocalName == "author")
                                foreach (XmlNode p in a.ChildNodes)
                                    if (p.LocalName == "name") entry.Author.Name = p.InnerText;
                        feed.Entries.Add(entry);
                        break;
                }
            }
            return feed;
        }
    }
}

namespace Atom.Core.Collections
{
    /// <summary>The entries of a feed in document order.</summary>
    public class AtomEntryCollection : List<Atom.Core.AtomEntry> { }
}
