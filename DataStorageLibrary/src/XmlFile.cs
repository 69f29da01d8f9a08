using System;
using System.Collections.Generic;
using System.IO;
using System.Linq;
using System.Xml;

namespace DataStorageLibrary
{
    /// <summary>
    /// Path pieces of the XML stores.
    /// </summary>
    public static class XmlFileStorage
    {
        /// <summary>
        /// Appended to a dive's ID to form the folder that holds its revisions file.
        /// </summary>
        public static readonly string Extension = Path.DirectorySeparatorChar.ToString();

        /// <summary>
        /// The file extension of every store.
        /// </summary>
        public const string FileExtension = ".xml";
    }

    /// <summary>
    /// Base of the program's XML stores: one file of MainNode/SubNodes/NodeName elements, one
    /// element an item, matched by ID. The subclasses set the node names after this constructor
    /// runs, so the file is read on each call, never here.
    /// </summary>
    public abstract class XmlFile
    {
        private static readonly Dictionary<string, object> locks = new Dictionary<string, object>(StringComparer.OrdinalIgnoreCase);

        protected string FilePath { get; }

        protected XmlFile(string folderpath, string filename)
        {
            FilePath = Path.Combine(folderpath ?? string.Empty, filename + XmlFileStorage.FileExtension);
        }

        protected abstract string MainNode { get; set; }
        protected abstract string SubNodes { get; set; }
        protected abstract string NodeName { get; set; }

        protected abstract XmlElement CreateNode(XmlDocument doc, ISavableXml item);
        protected abstract ISavableXml GetNodeItem(XmlNode node);

        private object FileLock
        {
            get
            {
                string key = Path.GetFullPath(FilePath);
                lock (locks)
                {
                    if (!locks.TryGetValue(key, out object l)) locks[key] = l = new object();
                    return l;
                }
            }
        }

        private XmlDocument Load(out XmlNode list)
        {
            XmlDocument doc = new XmlDocument();
            if (File.Exists(FilePath)) doc.Load(FilePath);
            if (doc.DocumentElement == null) doc.AppendChild(doc.CreateElement(MainNode));
            list = doc.DocumentElement[SubNodes] ?? doc.DocumentElement.AppendChild(doc.CreateElement(SubNodes));
            return doc;
        }

        private void Save(XmlDocument doc)
        {
            string folder = Path.GetDirectoryName(Path.GetFullPath(FilePath));
            Directory.CreateDirectory(folder);
            doc.Save(FilePath);
        }

        private IEnumerable<XmlNode> Nodes(XmlNode list) => list.ChildNodes.OfType<XmlElement>().Where(n => n.Name == NodeName);

        private XmlNode FindNode(XmlNode list, string id) => Nodes(list).FirstOrDefault(n => GetNodeItem(n)?.ID == id);

        /// <summary>
        /// The items from index start, at most stop of them; unreadable nodes are skipped.
        /// </summary>
        protected List<ISavableXml> GetItems(uint start = 0, uint stop = int.MaxValue)
        {
            lock (FileLock)
            {
                Load(out XmlNode list);
                return Nodes(list).Select(GetNodeItem).Where(i => i != null).Skip((int)Math.Min(start, int.MaxValue)).Take((int)Math.Min(stop, int.MaxValue)).ToList();
            }
        }

        protected List<ItemReference> GetItemReferences(uint start = 0, uint stop = int.MaxValue)
        {
            return GetItems(start, stop).Select(i => new ItemReference
            {
                ID = i.ID,
                RefName = i.RefName,
                RefText1 = i.RefText1,
                RefText2 = i.RefText2,
                RefTimeStamp = i.RefTimeStamp
            }).ToList();
        }

        protected ISavableXml GetSingleItem(string id) => GetItems().FirstOrDefault(i => i.ID == id);

        protected ISavableXml GetFirstItem() => GetItems(0, 1).FirstOrDefault();

        /// <summary>
        /// Adds the item. An item with the same ID is replaced when updateifexists is True; else
        /// nothing changes and the result is False.
        /// </summary>
        protected bool AddItem(ISavableXml item, bool updateifexists)
        {
            lock (FileLock)
            {
                XmlDocument doc = Load(out XmlNode list);
                XmlNode existing = FindNode(list, item.ID);
                if (existing != null && !updateifexists) return false;
                XmlElement node = CreateNode(doc, item);
                if (existing != null) list.ReplaceChild(node, existing);
                else list.AppendChild(node);
                Save(doc);
                return true;
            }
        }

        protected bool UpdateItem(ISavableXml item)
        {
            lock (FileLock)
            {
                XmlDocument doc = Load(out XmlNode list);
                XmlNode existing = FindNode(list, item.ID);
                if (existing == null) return false;
                list.ReplaceChild(CreateNode(doc, item), existing);
                Save(doc);
                return true;
            }
        }

        protected bool DeleteItem(ISavableXml item)
        {
            lock (FileLock)
            {
                XmlDocument doc = Load(out XmlNode list);
                XmlNode existing = FindNode(list, item.ID);
                if (existing == null) return false;
                list.RemoveChild(existing);
                Save(doc);
                return true;
            }
        }
    }
}
