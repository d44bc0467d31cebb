// Stand-in for the admin framework's menu libraries (Sage.MMSAdmin.Menus and the menu schema
// Sage.MMSAdmin.Schema.Menu.V5_1): the menu template document, recorded menu changes that add-ons ship
// (Add under a parent path, Remove a path; paths are MenuItem Name attributes joined by '/'), and the
// menu definition the template must deserialize to. Called members only.
using System.Collections.Generic;
using System.IO;
using System.Xml;
using System.Xml.Serialization;

namespace Sage.MMSAdmin.Menus
{
    public static class MenuThings
    {
        /// <summary>An empty menu definition, the base every add-on's changes are applied to.</summary>
        public static XmlDocument GetMenuBaseDocument()
        {
            var doc = new XmlDocument();
            doc.LoadXml("<UserMenuDefinition />");
            return doc;
        }

        /// <summary>Where the menu template of the site is kept (its folder is created).</summary>
        public static string GetTemplateMenuFilePath(string logonPath)
        {
            string dir = Path.Combine(logonPath, "Menus");
            Directory.CreateDirectory(dir);
            return Path.Combine(dir, "MenuTemplate.xml");
        }
    }

    public class MenuDesignModeRecorder
    {
        public enum RecorderMode
        {
            LocationDependent,
            LocationIndependent,
        }

        private XmlDocument _changes;

        public void Load(string fileName)
        {
            _changes = new XmlDocument { XmlResolver = null };
            _changes.Load(fileName);
        }

        /// <summary>Applies the recorded changes to work; orig is the document they were recorded against.</summary>
        public void ApplyChanges(XmlDocument work, XmlDocument orig, RecorderMode mode)
        {
            foreach (XmlNode change in _changes.DocumentElement.ChildNodes)
            {
                var element = change as XmlElement;
                if (element == null)
                    continue;
                if (element.Name == "Add")
                {
                    XmlElement parent = Find(work, element.GetAttribute("Parent"), mode);
                    if (parent == null)
                        throw new XmlException("Menu parent not found: " + element.GetAttribute("Parent"));
                    foreach (XmlNode item in element.ChildNodes)
                        if (item is XmlElement)
                            parent.AppendChild(work.ImportNode(item, true));
                }
                else if (element.Name == "Remove")
                {
                    XmlElement target = Find(work, element.GetAttribute("Path"), mode);
                    if (target != null && target != work.DocumentElement)
                        target.ParentNode.RemoveChild(target);
                }
                else
                    throw new XmlException("Unknown menu change: " + element.Name);
            }
        }

        static XmlElement Find(XmlDocument doc, string path, RecorderMode mode)
        {
            XmlElement current = doc.DocumentElement;
            if (string.IsNullOrEmpty(path))
                return current;
            string[] names = path.Split('/');
            if (mode == RecorderMode.LocationIndependent)
                return FindAnywhere(current, names[names.Length - 1]);
            foreach (string name in names)
            {
                XmlElement next = null;
                foreach (XmlNode child in current.ChildNodes)
                    if (child is XmlElement && ((XmlElement)child).GetAttribute("Name") == name)
                        next = (XmlElement)child;
                if (next == null)
                    return null;
                current = next;
            }
            return current;
        }

        static XmlElement FindAnywhere(XmlElement root, string name)
        {
            foreach (XmlNode child in root.ChildNodes)
            {
                var e = child as XmlElement;
                if (e == null)
                    continue;
                if (e.GetAttribute("Name") == name)
                    return e;
                XmlElement found = FindAnywhere(e, name);
                if (found != null)
                    return found;
            }
            return null;
        }
    }
}

namespace Sage.MMSAdmin.Schema.Menu.V5_1
{
    [XmlRoot("UserMenuDefinition")]
    public class UserMenuDefinition
    {
        [XmlElement("MenuItem")]
        public List<MenuItem> MenuItems { get; set; }
    }

    public class MenuItem
    {
        [XmlAttribute]
        public string Name { get; set; }

        [XmlAttribute]
        public string Target { get; set; }

        [XmlElement("MenuItem")]
        public List<MenuItem> MenuItems { get; set; }
    }
}
