using System;
using System.Xml;
using Sage.Accounting.OrderProcessing;
using Sage.Accounting.Stock;
using Sage.Web.Services.DataObjects;
using Sage.Web.Services.Framework;

namespace GalleLix
{
    /// <summary>
    /// The converter for <see cref="SOPOrderLine"/> 
    /// </summary>
    public class SOPOrderItemLineConverter : SOPOrderQuoteItemLineConverter
    {
		/// <summary>
		/// CRM Entity name
		/// </summary>
		public const string CRMENTITYNAME = "orderitems";

		/// <summary>
		/// See base clas descriptions
		/// </summary>
		protected override string CrmEntityName
		{
			// Order item lines go to the CRM "orderitems" entity; the base class getter throws, so
			// every subclass has to supply its own name.
			get { return CRMENTITYNAME; }
		}

		/// <summary>
		/// See base clas descriptions
		/// </summary>
		public SOPOrderItemLineConverter()
		{

		}

		/// <summary>
		/// This method is not supported in this subclass.
		/// </summary>
		/// <param name="erpData">ERP Data</param>
		/// <param name="document">XML document</param>
		/// <param name="element">XML element</param>
		protected override void ConvertChangeLogCreated(ERPData erpData, XmlDocument document, XmlElement element)
		{
			// Created changes for order item lines are not converted through this path and fail
			// with an exception.
			throw new Exception("The method or operation is not implemented.");
		}
	}
}
