using System;
using System.Collections.Generic;
using System.Xml;
using Sage.Web.Services.BusinessLogic;
using Sage.Web.Services.DataObjects;
using Sage.Web.Services.Framework;

/// <summary>
/// Converts between the real-time data views of the ERP and the CRM: the views' schemas and
/// customisations, the CRM's sort and search fields, and the view results as one page of rows.
/// The CRM sees each field under the view's prefix, except the fields the view excludes from it.
/// </summary>
public class SchemaConverter
{
    /// <summary>
    /// One View element a view schema (SchemaRoot/Schema/FieldList, see DataView.GetViewSchemas),
    /// each field under its CRM name with its type.
    /// </summary>
    public XmlNode ConvertToRTDVSchema(XmlNode viewSchemaNodes)
    {
        XmlDocument document = new XmlDocument();
        XmlElement root = document.CreateElement("RTDVSchema");
        document.AppendChild(root);
        foreach (XmlNode schema in viewSchemaNodes.SelectNodes("Schema"))
        {
            XmlElement view = document.CreateElement("View");
            view.SetAttribute("Name", schema.Attributes["Name"].Value);
            XmlNode fieldList = schema.FirstChild;
            string prefix = fieldList.Attributes["Prefix"] == null ? string.Empty : fieldList.Attributes["Prefix"].Value;
            foreach (XmlNode field in fieldList.SelectNodes("Field"))
            {
                XmlElement crmField = document.CreateElement("Field");
                crmField.SetAttribute("Name", prefix + field.Attributes["Name"].Value);
                crmField.SetAttribute("Type", field.Attributes["Type"].Value);
                view.AppendChild(crmField);
            }
            root.AppendChild(view);
        }
        return root;
    }

    /// <summary>
    /// Appends each view's customisation to the customisations document, its fields under their CRM names.
    /// </summary>
    public void ConvertRTDVCustomisations(List<DataViewCustomisation> viewCustomisations, XmlDocument customisations)
    {
        foreach (DataViewCustomisation viewCustomisation in viewCustomisations)
        {
            XmlNode node = customisations.ImportNode(viewCustomisation.Customisation, true);
            foreach (XmlElement field in node.SelectNodes("Field"))
            {
                field.SetAttribute("Name", ToCrmName(field.GetAttribute("Name"), viewCustomisation));
            }
            customisations.DocumentElement.AppendChild(node);
        }
    }

    /// <summary>
    /// The CRM's sort fields as the view's own fields; Descending is "true" or "1" for a descending sort.
    /// </summary>
    public List<OrderBy> ConvertOrderFields(OrderFields[] orderByFields, DataViewPrefix prefix)
    {
        List<OrderBy> result = new List<OrderBy>();
        foreach (OrderFields field in orderByFields ?? new OrderFields[0])
        {
            bool descending = field.Descending == "1" || string.Equals(field.Descending, "true", StringComparison.OrdinalIgnoreCase);
            result.Add(new OrderBy(ToErpName(field.Name, prefix), !descending));
        }
        return result;
    }

    /// <summary>
    /// The CRM's search fields as filters on the view's own fields; Begins and Contains become Like.
    /// </summary>
    public List<FilterBy> ConvertSearchFields(SearchField[] searchFields, DataViewPrefix prefix, string entityName, DataView realtimeDataView)
    {
        List<FilterBy> result = new List<FilterBy>();
        foreach (SearchField field in searchFields ?? new SearchField[0])
        {
            FilterBy filter = new FilterBy();
            filter.Name = ToErpName(field.Name, prefix);
            filter.Value = field.Value;
            switch (field.Operator)
            {
                case OperatorValue.Equals: filter.Operator = FilterOperator.Equal; break;
                case OperatorValue.NotEquals: filter.Operator = FilterOperator.NotEqual; break;
                case OperatorValue.GreaterThanEquals: filter.Operator = FilterOperator.GreaterThanOrEqual; break;
                case OperatorValue.LessThanEquals: filter.Operator = FilterOperator.LessThanOrEqual; break;
                case OperatorValue.Begins: filter.Operator = FilterOperator.Like; filter.Value = field.Value + "%"; break;
                case OperatorValue.Contains: filter.Operator = FilterOperator.Like; filter.Value = "%" + field.Value + "%"; break;
                case OperatorValue.Relative: filter.Operator = FilterOperator.Relative; break;
                default: throw new ArgumentOutOfRangeException("searchFields", "Unsupported search operator " + field.Operator + " on " + entityName);
            }
            result.Add(filter);
        }
        return result;
    }

    /// <summary>
    /// One page of the results (pages count from 1; rowsPerPage below 1 gives all rows on one page):
    /// RealTimeData with the total row and page counts, one Row a record, one element a field.
    /// </summary>
    public ViewRealTimeDataResult ConvertDataResults(string entityName, ERPDataList dataView, int rowsPerPage, int pageNumber, DataViewPrefix prefix)
    {
        List<ERPData> rows = dataView.DataList;
        int perPage = rowsPerPage < 1 ? Math.Max(rows.Count, 1) : rowsPerPage;
        int page = Math.Max(pageNumber, 1);

        XmlDocument document = new XmlDocument();
        XmlElement root = document.CreateElement("RealTimeData");
        document.AppendChild(root);
        root.SetAttribute("Name", entityName);
        root.SetAttribute("TotalRows", rows.Count.ToString());
        root.SetAttribute("TotalPages", ((rows.Count + perPage - 1) / perPage).ToString());
        root.SetAttribute("PageNumber", page.ToString());
        for (int i = (page - 1) * perPage; i < rows.Count && i < page * perPage; i++)
        {
            XmlElement row = document.CreateElement("Row");
            foreach (KeyValuePair<string, object> field in rows[i].DataList)
            {
                XmlElement value = document.CreateElement(XmlConvert.EncodeLocalName(ToCrmName(field.Key, prefix)));
                value.InnerText = field.Value is DateTime ? XmlConvert.ToString((DateTime)field.Value, XmlDateTimeSerializationMode.Unspecified) : Convert.ToString(field.Value);
                row.AppendChild(value);
            }
            root.AppendChild(row);
        }

        ViewRealTimeDataResult result = new ViewRealTimeDataResult();
        result.RealTimeData = root;
        return result;
    }

    private static bool Excluded(string name, DataViewPrefix prefix)
    {
        return prefix.ExcludePrefix != null && prefix.ExcludePrefix.ContainsKey(name);
    }

    private static string ToCrmName(string name, DataViewPrefix prefix)
    {
        return Excluded(name, prefix) || string.IsNullOrEmpty(prefix.Prefix) ? name : prefix.Prefix + name;
    }

    private static string ToErpName(string name, DataViewPrefix prefix)
    {
        return !string.IsNullOrEmpty(prefix.Prefix) && name.StartsWith(prefix.Prefix) && !Excluded(name, prefix) ? name.Substring(prefix.Prefix.Length) : name;
    }
}
