/*
 * Wraps a single XML node, exposed as Instance.
 */
using System.Xml;

public class Transaction
{
    private XmlNode instanceField;

 	public XmlNode Instance
    {
        get
        {
            return this.instanceField;
        }
        set
        {
            this.instanceField = value;
        }
    }
} 
