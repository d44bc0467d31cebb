using System;
using FensaTec.Wrapper;
using Sage;

namespace FensaTec.HTML
{

	/// <summary>
	/// HTMLBuilder provides a set of functions which generates both HTML and JavaScript.
	/// </summary>
	public class HTMLBuilder
	{
        /// <summary>
        /// Default Constructor for the HTMLBuilder object.
        /// Note: You can not create an instance of the HTMLBuilder class directly. You
        /// can get a copy of the HTMLBuilder class from the Drawer class.
        /// eg
        /// using FensaTec.HTML;
        /// HTMLBuilder html = Drawer.HTML;
        /// </summary>
        internal HTMLBuilder()
		{
		}
		#region Blank Elements.

		/// <summary>
		/// Blank row contains the html required to create a blank row that does slightly more than 
		/// span a page.
		/// </summary>
		/// <returns>String containing the HTML code</returns>
		public string BlankRow()
		{
			return CRMWrapper.ICrmWebPage.hBlankRow();
		}
		#endregion

		#region Boxes.

		/// <summary>
		/// Creates a box with the given header and content.
		/// </summary>
		/// <param name="header">Header text to place in box</param>
		/// <param name="content">HTML content for box</param>
		/// <returns>String containing HTML for the box</returns>
		public string Box(string header, string content)
		{
			string htmlString = this.StartTable();
			htmlString += this.BoxTitle(header);
			htmlString += this.BoxContent(content);
			htmlString += this.EndTable();
			return htmlString;
		}

		/// <summary>
		/// Start a box that will be filled with text specified, and appear as content type,
		/// with different borders.
		/// </summary>
		/// <param name="contentString">Text to show in box.</param>
		/// <returns>HTML for the box.</returns>
		public string BoxContent(string contentString)
		{
			// The defaults are 6 columns, the "CONTENT" class, a bottom border, no top border and
			// no id.
			return CRMWrapper.ICrmWebPage.hBoxContent(contentString, 6, "CONTENT", true, false, "");
		}

		/// <summary>
		/// Start a box that will be filled with text specified, and appear as content type,
		/// with custom borders.
		/// </summary>
		/// <param name="contentString">Text to show in box.</param>
		/// <param name="cols">Number of columns to span.</param>
		/// <param name="boxClass">Class type to use.</param>
		/// <param name="drawBottomBorder">Draw border at bottom of box.</param>
		/// <param name="drawTopBorder">Draw border at top of box.</param>
		/// <param name="id">ID for HTML element.</param>
		/// <returns>HTML for the box.</returns>
		public string BoxContent(string contentString, int cols, string boxClass, bool drawBottomBorder, bool drawTopBorder, string id)
		{
			return CRMWrapper.ICrmWebPage.hBoxContent(contentString, cols, boxClass, drawBottomBorder, drawTopBorder, id);
		}

		/// <summary>
		/// Start a box that will be filled with text specified, and appear as a title. 
		/// Should not draw a border at the bottom of the box (for usind as the header for an 
		/// editbar etc).
		/// </summary>
		/// <param name="title">Text to put in box.</param>
		/// <returns>HTML for the box.</returns>
		public string BoxTitle(string title)
		{
			// An empty title gives an empty string, so Box can be called with no header.
			if(title != "")
			{
				return this.BoxTitle(title, "");
			}
			else
			{
				return "";
			}
		}

		/// <summary>
		/// Start a box that will be filled with text specified, and appear as a title. 
		/// Should not draw a border at the bottom of the box (for usind as the header for an 
		/// editbar etc).
		/// </summary>
		/// <param name="title">Text to put in box.</param>
		/// <param name="url">Now depreciated.</param>
		/// <returns>HTML for the box.</returns>
		public string BoxTitle(string title, string url)
		{
			return this.BoxTitle(title, url, false, "");
		}


		/// <summary>
		/// Start a box that will be filled with text specified, and appear as a title. 
		/// Should not draw a border at the bottom of the box (for usind as the header for an 
		/// editbar etc).
		/// </summary>
		/// <param name="title">Text to put in box.</param>
		/// <param name="url">Now depreciated.</param>
		/// <param name="showWideCaption">Depreciated.</param>
		/// <param name="id">HTML ID for control.</param>
		/// <returns>HTML for the box.</returns>
		public string BoxTitle(string title, string url, bool showWideCaption, string id)
		{
			return this.BoxTitle(title, url, showWideCaption, id, "");
		}

		/// <summary>
		/// Start a box that will be filled with text specified, and appear as a title. 
		/// Should not draw a border at the bottom of the box (for usind as the header for an 
		/// editbar etc).
		/// </summary>
		/// <param name="title">Text to put in box.</param>
		/// <param name="url">Now depreciated.</param>
		/// <param name="showWideCaption">Depreciated.</param>
		/// <param name="id">HTML Id for the control.</param>
		/// <param name="addToTitle">Extra stuff to place in title.</param>
		/// <returns>HTML for the box.</returns>
		public string BoxTitle(string title, string url, bool showWideCaption, string id, string addToTitle)
		{
			// The box title is drawn only when there is a title or a url; with both empty it
			// returns an empty string.
			if(title != "" || url != "")
			{
				return CRMWrapper.ICrmWebPage.hBoxTitle(title, url, showWideCaption, id, addToTitle);
			}
			else
			{
				return "";
			}
		}

		#endregion

		#region DIV, SPAN and data elements.
		/// <summary>
		/// Create a div element.
		/// </summary>
		/// <param name="divId">ID of the div element.</param>
		/// <param name="divClass">Class of the div element.</param>
		/// <param name="divContent">Content of the div element.</param>
		/// <returns>HTML containing the div element.</returns>
		public string Div(string divId, string divClass, string divContent)
		{
			return CRMWrapper.ICrmWebPage.hDiv(divId, divClass, divContent, "");
		}

		/// <summary>
		/// Create a div element.
		/// </summary>
		/// <param name="divId">ID of the div element.</param>
		/// <param name="divClass">Class of the div element.</param>
		/// <param name="divContent">Content of the div element.</param>
		/// <param name="extraControl">Additional attributes for the div element.</param>
		/// <returns>HTML containing the div element.</returns>
		public string Div(string divId, string divClass, string divContent, string extraControl)
		{
			return CRMWrapper.ICrmWebPage.hDiv(divId, divClass, divContent, extraControl);
		}

		#endregion

		#region Tables and tabular structures.
		/// <summary>
		/// End a table definition
		/// </summary>
		/// <returns>HTML for element.</returns>
		public string EndTable()
		{
			return CRMWrapper.ICrmWebPage.hEndTable();
		}

		#endregion

		#region Body elements.
		#region Forms
		/// <summary>
		/// Start a form definition.
		/// </summary>
		/// <returns>HTML for form start.</returns>
		public string Form()
		{
			// Both arguments are 0 when no action or mode is given.
			return CRMWrapper.ICrmWebPage.hForm(0, 0);
		}

		/// <summary>
		/// Start a form definition.
		/// </summary>
		/// <param name="iAction">Now depreciated.</param>
		/// <param name="iMode">Now depreciated.</param>
		/// <returns>HTML for form start.</returns>
		public string Form(int iAction, int iMode)
		{
			return CRMWrapper.ICrmWebPage.hForm(iAction, iMode);
		}
		#endregion
		#region Inputs
		/// <summary>
		/// Create HTML to define a checkbox.
		/// </summary>
		/// <param name="fieldName">Name of the field</param>
		/// <param name="isChecked">Whether or not the field is checked.</param>
		/// <returns>HTML containing field.</returns>
		public string InputCheckBox(string fieldName, bool isChecked)
		{
			return CRMWrapper.ICrmWebPage.hInputCheckBox(fieldName, isChecked, "", "", false, "", "");
		}

		/// <summary>
		/// Create HTML to define a checkbox.
		/// </summary>
		/// <param name="fieldName">Name of the field</param>
		/// <param name="isChecked">Whether or not the field is checked.</param>
		/// <param name="onClick">Javascript code to run when the checkbox is clicked.</param>
		/// <param name="fieldValue">Value to set the field as when checked.</param>
		/// <param name="isDisabled">Whether the checkbox is disabled or not.</param>
		/// <param name="content">Extra HTML to put with the checkbox.</param>
		/// <param name="altValue">Value to set the field as when its unchecked.</param>
		/// <returns>HTML containing field.</returns>
		public string InputCheckBox(string fieldName, bool isChecked, string onClick, string fieldValue, bool isDisabled, string content, string altValue)
		{
			return CRMWrapper.ICrmWebPage.hInputCheckBox(fieldName, isChecked, onClick, fieldValue, isDisabled, content, altValue);
		}

		/// <summary>
		/// Create HTML to define a hidden field.
		/// </summary>
		/// <param name="fieldName">Name of the field</param>
		/// <param name="fieldValue">Value to set the field to.</param>
		/// <returns>HTML to define a hidden field.</returns>
		public string InputHidden(string fieldName, string fieldValue)
		{
			return CRMWrapper.ICrmWebPage.hInputHidden(fieldName, fieldValue);
		}

		/// <summary>
		/// Multi line text area object.
		/// </summary>
		/// <param name="fieldName">Name of the field.</param>
		/// <param name="fieldValue">Value to set the field to.</param>
		/// <param name="fieldWidth">Width of the control, in characters, not pixels.</param>
		/// <param name="fieldHeight">Height of the control, in characters, not pixels.</param>
		/// <param name="onChange">Javascript to run when the entry is changed or the control loses focus.</param>
		/// <returns>HTML to draw control.</returns>
		public string InputMultiText(string fieldName, string fieldValue, int fieldWidth, int fieldHeight, string onChange)
		{
			return CRMWrapper.ICrmWebPage.hInputMultiText(fieldName, fieldValue, fieldWidth, fieldHeight, onChange);
		}

		/// <summary>
		/// Draw input field that masks its contents.
		/// </summary>
		/// <param name="fieldName">Name of the field.</param>
		/// <param name="fieldValue">Value to set the field to.</param>
		/// <param name="maxChars">Width of the control, in characters, not pixels.</param>
		/// <param name="fieldWidth">Width of the control, in characters, not pixels.</param>
		/// <returns>HTML to draw control.</returns>
		public string InputPassword(string fieldName, string fieldValue, int maxChars, int fieldWidth)
		{
			return CRMWrapper.ICrmWebPage.hInputPassword(fieldName, fieldValue, maxChars, fieldWidth);
		}

		/// <summary>
		/// Create HTML to define a radio button.
		/// </summary>
		/// <param name="fieldName">Name of the field</param>
		/// <param name="fieldValue">Value to set the field to.</param>
		/// <param name="isChecked">Whether or not the field is checked.</param>
		/// <param name="action">Javascript code to run when the checkbox is clicked.</param>
		/// <param name="isDisabled">Whether the checkbox is disabled or not.</param>
		/// <param name="extraContent">Extra HTML to put with the checkbox.</param>
		/// <returns></returns>
		public string InputRadioButton(string fieldName, string fieldValue, bool isChecked, string action, bool isDisabled, string extraContent)
		{
			return CRMWrapper.ICrmWebPage.hInputRadioButton(fieldName, fieldValue, isChecked, action, isDisabled, extraContent);
		}

		/// <summary>
		/// Create an input field that masks nothing.
		/// </summary>
		/// <param name="fieldName">Name of the field</param>
		/// <param name="fieldValue">Value to set the field to.</param>
		/// <param name="maxChars">Maximum number of characters that this field can contain</param>
		/// <param name="fieldWidth">Width of the control, in characters, not pixels.</param>
		/// <returns>HTML to draw control.</returns>
		public string InputText(string fieldName, string fieldValue, int maxChars, int fieldWidth)
		{
			return CRMWrapper.ICrmWebPage.hInputText(fieldName, fieldValue, maxChars, fieldWidth, "", "", false, "");
		}

		/// <summary>
		/// Create an input field that masks nothing.
		/// </summary>
		/// <param name="fieldName">Name of the field</param>
		/// <param name="fieldValue">Value to set the field to.</param>
		/// <param name="maxChars">Maximum number of characters that this field can contain</param>
		/// <param name="fieldWidth">Width of the control, in characters, not pixels.</param>
		/// <param name="onClick">Javascript to run when the entry is clicked.</param>
		/// <param name="onChange">Javascript to run when the entry is changed or the control loses focus.</param>
		/// <param name="isReadOnly">Control is read only?</param>
		/// <param name="extraContent">Extra HTML in the form to add on.</param>
		/// <returns>HTML to draw control.</returns>
		public string InputText(string fieldName, string fieldValue, int maxChars, int fieldWidth, string onClick, string onChange, bool isReadOnly, string extraContent)
		{
			return CRMWrapper.ICrmWebPage.hInputText(fieldName, fieldValue, maxChars, fieldWidth, onClick, onChange, isReadOnly, extraContent);
		}


		#endregion
		#endregion

		#region Start tables

		/// <summary>
		/// Start a table that has a border on the top and sides.
		/// </summary>
		/// <returns>HTML for the start of a table.</returns>
		public string StartTable()
		{
			return CRMWrapper.ICrmWebPage.hStartTable();
		}

		#endregion

		#region Other HTML methods.
		/// <summary>
		/// Create a span object.
		/// </summary>
		/// <param name="spanId">ID of the contol.</param>
		/// <param name="spanContent">HTML Contents of the span.</param>
		/// <returns>HTML containing the span element.</returns>
		public string Span(string spanId, string spanContent)
		{
			return CRMWrapper.ICrmWebPage.hSpan(spanId, spanContent, "");
		}


		/// <summary>
		/// Create a span object.
		/// </summary>
		/// <param name="spanId">ID of the contol.</param>
		/// <param name="spanContent">HTML Contents of the span.</param>
		/// <param name="extraControl">Extra attributes for the span.</param>
		/// <returns>HTML containing the span element.</returns>
		public string Span(string spanId, string spanContent, string extraControl)
		{
			return CRMWrapper.ICrmWebPage.hSpan(spanId, spanContent, extraControl);
		}

		/// <summary>
		/// Create a table object.
		/// </summary>
		/// <param name="contentString">Content of the span.</param>
		/// <returns>HTML containing the span element.</returns>
		public string Table(string contentString)
		{
			return CRMWrapper.ICrmWebPage.hTable(contentString, "");
		}

		/// <summary>
		/// Create a table object.
		/// </summary>
		/// <param name="contentString">Content of the span.</param>
		/// <param name="tableClass">Class of the table.</param>
		/// <returns>HTML containing the span element.</returns>
		public string Table(string contentString, string tableClass)
		{
			return CRMWrapper.ICrmWebPage.hTable(contentString, tableClass);
		}

		/// <summary>
		/// Create a table data element.
		/// </summary>
		/// <param name="contentString">Content of the table data element.</param>
		/// <returns>HTML containing the table data element.</returns>
		public string TableData(string contentString)
		{

			
			// Defaults to the Content style, which EnumToConst turns into its class name.
			return TableData(contentString, Styles.Content);
		}

		/// <summary>
		/// Create a table data element.
		/// </summary>
		/// <param name="contentString">Content of the table data element.</param>
		/// <param name="tdClass">Table Data class.</param>
		/// <returns>HTML containing the table data element.</returns>
		public string TableData(string contentString, Styles tdClass)
		{
			return TableData(contentString, CRMWrapper.EnumToConst(tdClass), "");
		}

		/// <summary>
		/// Create a table data element.
		/// </summary>
		/// <param name="contentString">Content of the table data element.</param>
		/// <param name="tdClass">Table Data class.</param>
		/// <returns>HTML containing the table data element.</returns>
		public string TableData(string contentString, string tdClass)
		{
			return TableData(contentString, tdClass, "");
		}

		/// <summary>
		/// Create a table data element.
		/// </summary>
		/// <param name="contentString">Content of the table data element.</param>
		/// <param name="tdClass">Table Data class.</param>
		/// <param name="extraControl">Extra attributes for the element.</param>
		/// <returns>HTML containing the table data element.</returns>
		public string TableData(string contentString, string tdClass, string extraControl)
		{
			return CRMWrapper.ICrmWebPage.hTd(contentString, tdClass, extraControl);
		}



		/// <summary>
		/// Create a table row that contains the content contained in contentString.
		/// </summary>
		/// <param name="contentString">Content of the row.</param>
		/// <returns>HTML containing the table row element.</returns>
		public string TableRow(string contentString)
		{
			return CRMWrapper.ICrmWebPage.hTr(contentString, "");
		}

		/// <summary>
		/// Create a table row that contains the content contained in contentString.
		/// </summary>
		/// <param name="contentString">Content of the row.</param>
		/// <param name="trClass">Class to use for the table row.</param>
		/// <returns>HTML containing the table row element.</returns>
		public string TableRow(string contentString, Styles trClass)
		{
			return CRMWrapper.ICrmWebPage.hTr(contentString, CRMWrapper.EnumToConst(trClass));
		}

		/// <summary>
		/// Create a table row that contains the content contained in contentString.
		/// </summary>
		/// <param name="contentString">Content of the row.</param>
		/// <param name="trClass">Class to use for the table row.</param>
		/// <returns>HTML containing the table row element.</returns>
		public string TableRow(string contentString, string trClass)
		{
			return CRMWrapper.ICrmWebPage.hTr(contentString, trClass);
		}
		#endregion

		#region Grid Building Code

		/// <summary>
		/// Returns starting gridding for boxed data that allows grid columns to span rows.
		/// The table is closed at this point as well.
		/// </summary>
		/// <param name="title">The title for the grid</param>
		/// <returns>The starting HTML for the grid that should be placed before the
		/// grid rows are written out</returns>
		public string GridStart(string title) 
		{
			// Opens an outer table and a nested inner table that stay open; GridEnd must be called
			// afterwards to close both, or the page markup is broken.
			string retVal = "<TABLE WIDTH=100% BORDER=0  CELLPADDING=0 CELLSPACING=0 RULES=NONE>" +
				"<TR>" +
				"<TD COLSPAN=2>" +
					"<TABLE BORDER=0 CELLPADDING=0 CELLSPACING=0>" +
					  "<TR>"+
						"<TD VALIGN=BOTTOM>"+
							"<IMG SRC=\"" + UrlRoot() + "img/backgrounds/paneleftcorner.jpg\" HSPACE=0 BORDER=0 ALIGN=TOP>" +
						"</TD>"+
						"<TD NOWRAP=TRUE WIDTH=10% CLASS=PANEREPEAT>" + title + "</TD>"+
						"<TD VALIGN=BOTTOM>"+
							"<IMG SRC=\"" + UrlRoot() + "img/backgrounds/panerightcorner.gif\" HSPACE=0 BORDER=0 ALIGN=TOP>" +
						"</TD>"+
						"<TD VALIGN=BOTTOM CLASS=TABLETOPBORDER>&nbsp;</TD>" +
						"<TD VALIGN=BOTTOM CLASS=TABLETOPBORDER >&nbsp;</TD>" +
						"<TD VALIGN=MIDDLE WIDTH=90% CLASS=TABLETOPBORDER>&nbsp;</TD>" +
					  "</TR>" +
					"</TABLE>" +
				"</TD>" +
				"</TR>" +
				"<TR CLASS=CONTENT>" +
              	"<TD WIDTH=1px CLASS=TABLEBORDERLEFT><IMG SRC=\"" + UrlRoot() + "img/backgrounds/tabletopborder.gif\" HSPACE=0 BORDER=0 ALIGN=TOP></TD>" +
              	"<TD HEIGHT=100% WIDTH=100% CLASS=VIEWBOXCAPTION><TABLE CLASS=CONTENT border=1px cellspacing=0 cellpadding=1 bordercolordark=#ffffff bordercolorlight=#ffffff width=100% >";

			return retVal;
		}

		public string GridBlank(int rows, int cols, string class1, string class2) 
		{
			string returnVal ="";
			string alternate = class1;

			// The class switches between class1 and class2 after each row, giving striped rows;
			// with rows of 0 or less the result is an empty string.
			for (int j=0; j<rows; j++) 
			{
			returnVal += "<TR>";
				// Counts from 1 to cols inclusive, so cols gives exactly that many cells per row.
				for (int i = 1; i <= cols; i++) 
				{
					returnVal += GridData("&nbsp;", alternate);
				}
				returnVal += "</TR>";

				if (alternate == class1) 
				{
				alternate = class2;
				}
				else 
				{
				alternate = class1;
				}
			}
			return returnVal;
		}

		/// <summary>
		/// Returns end of gridding for boxed data.  This will close off all open tables
		/// </summary>
		/// <returns>The HTML that should be written out after the table is complete.</returns>
		public string GridEnd() 
		{
			// Closes the same nesting that GridStart opened, in reverse order: the inner table,
			// the pane cell, the row, then the outer box table.
			string retVal = "</TABLE>"+//inner table ended
			"</TD>" +//pane cell
			"<TD WIDTH=1px CLASS=TABLEBORDERRIGHT>" +
			"<IMG SRC=\"" + UrlRoot() + "img/backgrounds/tabletopborder.gif\" HSPACE=0 BORDER=0 ALIGN=TOP>" +
			"</TD>" +//end pane cellborder cell
			"</TR>" +//end pane cell
		       	"<TR HEIGHT=1>" +//continue box
		       	"<TD COLSPAN=3 WIDTH=1px CLASS=TABLEBORDERBOTTOM></TD>" +
		       	"</TR>" +
		       	"</TABLE>";
			return retVal;
		}

		/// <summary>
		/// This will return the root of the web server. .e.g http://localhost:8800/Sage/CRM/
		/// </summary>
		/// <returns>A string similar to http://localhost:8800/Sage/CRM/.</returns>
		public string UrlRoot() 
		{
			// Asks the wrapper for the url of a page name and keeps everything before
			// "custompages". The result is lower case, and if "custompages" is missing IndexOf
			// returns -1 and Substring throws.
			string returnVal = CRMWrapper.ICrmWebPage.Url("dummy.asp");
			string lowerCaseString = returnVal.ToLower();
			int topLevel = lowerCaseString.IndexOf("custompages");
			return lowerCaseString.Substring(0, topLevel);
		}

		/// <summary>
		/// Returns a grid column header
		/// </summary>
		/// <param name="header">The name to put in the column header</param>
		/// <returns>String HTML</returns>
		public string GridHeader(string header)
        {
			return GridHeader(header, false);
		}

		/// <summary>
		/// Returns a grid column header
		/// </summary>
		/// <param name="header">The name to put in the column header</param>
		/// <param name="orderBy">Whether the column can be filtered or not</param>
		/// <returns>String HTML</returns>
		public string GridHeader(string header, bool orderBy)
		{
			return GridHeader(header, orderBy, "");
		}

		/// <summary>
		/// Returns a grid column header
		/// </summary>
		/// <param name="header">The name to put in the column header</param>
		/// <param name="orderBy">Whether the column can be filtered or not</param>
		/// <param name="width">Width of the column</param>
		/// <returns>String HTML</returns>
		public string GridHeader(string header, bool orderBy, string width)
		{
			string colhead = "<TD CLASS=GRIDHEAD";
			if (width != "")
			{
				colhead = colhead + " WIDTH=" + width;
			}
			colhead = colhead + ">";
			if (orderBy)
			{
				// When the column is sortable, the header becomes a link that writes '_Rev' into
				// HIDDENORDERBY and submits the form.
				colhead = colhead + "<A CLASS=GRIDHEAD href=\"javascript:document.forms[0].HIDDENORDERBY.Value='_Rev';document.EntryForm.submit();\" onclick=\"document.forms[0].HIDDENORDERBY.value = '_Rev%'\";>";
			}
			colhead = colhead + header;
			if (orderBy)
			{
				colhead = colhead + "</A>&nbsp<IMG SRC=\"" + UrlRoot() + "img/Buttons/up.gif\" BORDER=0 ALIGN=MIDDLE>";
			}
			colhead = colhead + "</TD>";
			return colhead;
		}

		/// <summary>
		/// Function to add the proper HTML for a grid column with the proper class
		/// </summary>
		/// <param name="value">The value to put in the column and the text to be displayed</param>
		/// <returns>HTML string for table data</returns>
		public string GridData(string value)
		{
			return GridData(value, CRMWrapper.EnumToConst(Styles.Row1));
		}

		/// <summary>
		/// Function to add the proper HTML for a grid column with the proper class
		/// </summary>
		/// <param name="value">The value to put in the column and the text to be displayed</param>
		/// <param name="useclass">The class of the column</param>
		/// <returns>HTML string for table data</returns>
		public string GridData(string value, string useclass)
		{
			return GridData(value, useclass, "", "");
		}

		/// <summary>
		/// Function to add the proper HTML for a grid column with the proper class
		/// </summary>
		/// <param name="value">The value to put in the column and the text to be displayed</param>
		/// <param name="useclass">The class of the column</param>
		/// <param name="jump">A destination URL. If this is not "" then the data will be in a hyperlink </param>
		/// <param name="width">The width of the column</param>
		/// <returns>HTML string for table data</returns>
		public string GridData(string value, string useclass, string jump, string width)
		{
			// Neither the value nor the class is HTML-encoded; both are written into the markup
			// exactly as given.
			string content = "<TD CLASS=" + useclass;
			if (width != "")
			{
				content = content + " WIDTH=" + width;
			}
			content = content + ">";
			// A non-empty jump opens an anchor before the value; no closing anchor tag is written
			// before the cell ends.
			if (jump != "")
			{
				content = content + "<A HREF=\"" + jump + "\">";
			}
			content = content + value + "</TD>";
			return content;
		}
        #endregion

    }
}
