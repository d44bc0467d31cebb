// Stand-in for the ERP object-store builder's add-in file tools (Sage.ObjectStore.Builder): an object
// store add-in file held as XML, loaded, saved, and merged (the second file's top-level entries are
// added to the first unless an entry of the same element name and "Name" attribute is already there).
using System.Xml;

namespace Sage.ObjectStore.Builder
{
    public class ObjectStore
    {
        public XmlDocument Document { get; private set; }

        public ObjectStore(XmlDocument document)
        {
            Document = document;
        }
    }

    public static class ObjectStoreSerialize
    {
        public static ObjectStore Load(string fileName)
        {
            var doc = new XmlDocument { XmlResolver = null };
            doc.Load(fileName);
            return new ObjectStore(doc);
        }

        public static void Save(string fileName, ObjectStore store)
        {
            store.Document.Save(fileName);
        }
    }

    public class ObjectStoreMerge
    {
        public static ObjectStoreMerge CreateNew() { return new ObjectStoreMerge(); }

        public ObjectStore Merge(ObjectStore target, ObjectStore source)
        {
            XmlElement root = target.Document.DocumentElement;
            foreach (XmlNode node in source.Document.DocumentElement.ChildNodes)
            {
                if (node.NodeType != XmlNodeType.Element)
                    continue;
                string name = ((XmlElement)node).GetAttribute("Name");
                bool present = false;
                foreach (XmlNode existing in root.ChildNodes)
                    if (existing.Name == node.Name && existing is XmlElement && ((XmlElement)existing).GetAttribute("Name") == name && name.Length > 0)
                        present = true;
                if (!present)
                    root.AppendChild(target.Document.ImportNode(node, true));
            }
            return target;
        }
    }
}
