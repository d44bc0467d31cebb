using System.Xml;

/// <summary>
/// Turns the entity configurations of the ERP (a SchemaRoot of Configuration elements, see
/// EntityFactory.GetEntityConfigurations) into the synchronisation schema sent to the CRM:
/// one Entity element a configuration, named as the entity, holding its configuration.
/// </summary>
public class ConfigurationConverter
{
    public XmlNode ConvertToConfigSchema(XmlNode node)
    {
        XmlDocument document = new XmlDocument();
        XmlElement root = document.CreateElement("SyncSchema");
        document.AppendChild(root);
        foreach (XmlNode configuration in node.SelectNodes("Configuration"))
        {
            XmlElement entity = document.CreateElement("Entity");
            entity.SetAttribute("Name", configuration.Attributes["Name"].Value);
            entity.InnerXml = configuration.InnerXml;
            root.AppendChild(entity);
        }
        return root;
    }
}
