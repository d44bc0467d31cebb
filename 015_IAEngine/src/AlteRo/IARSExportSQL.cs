/*
 * Builds a Reporting Services report definition (RDL) from a SQL Server query and publishes it.
 * The constructor parses the connection string, reads only the query's result schema through
 * SqlClient, and binds each result column to the style column at the same index, filling in its
 * source table and column. ToRDL then writes a fixed sequence: the report header, a body with the
 * title, nested paging lists and the table, the data sources, the width, the data sets and the
 * parameters. Output goes through IAXmlWriter, where one-name and name-attribute _node calls open
 * elements that a matching _end closes, and name-value calls write a complete element. While the
 * body is written, layout state (_atY, _topY, _atX, item counters) builds up and the referenced
 * fields are recorded, and the later sections read them, so the order of the steps matters.
 */
using System;
using System.IO;
using System.Text;
using System.Text.RegularExpressions;
using System.Globalization;
using Microsoft.Win32;

using System.Data;
using System.Data.SqlClient;
using System.Data.OleDb;
using System.Data.Odbc;
using System.Data.Common;

using System.Collections;
using System.Collections.Generic;
using IAEngine;

namespace AlteRo
{
    //
    // Create .NET DataSet from a SQL Query
    // Generate RDL version 2003/10/reportdefinition
    //
    // (only works with SQL Server, doesn't work with Access)
    //
    public class IARSExportSQL
    {
        /// <summary>
        /// Provider name written into the embedded ConnectionProperties. ParseConnectionString
        /// overwrites it when the connection string has a SQL, SQL SERVER, OLEDB, ODBC or ORACLE
        /// key, and that key is not passed on to SqlConnection.
        /// </summary>
        private string _sql_provider = "SQL";
        /// <summary>
        /// Query text. Datasets replaces it with the version that carries the parameter filters, so
        /// it changes on each ToRDL.
        /// </summary>
        private string _sql_query;
        /// <summary>
        /// Connection string rebuilt by ParseConnectionString from recognised keys only. It is used
        /// both to open the connection and as the embedded ConnectString.
        /// </summary>
        private string _sql_conn;

        /// <summary>
        /// Name of a shared data source on the report server. When non-null, DataSources emits a
        /// DataSourceReference to it instead of embedded connection properties.
        /// </summary>
        private string _dsname = null;
        /// <summary>
        /// Set from an Integrated Security or Trusted_Connection pair and written in lower case
        /// into the embedded connection properties.
        /// </summary>
        private bool _integrated_security=false;

        /// <summary>
        /// Schema-only table produced by execute. It stays null when FillSchema yields no table.
        /// </summary>
        private DataTable _dTable = null;

        /// <summary>
        /// Maps a raw column name to its compliant name for each header cell that is written.
        /// TableCell fills it.
        /// </summary>
        private Hashtable _fieldNameTitles=null;
        /// <summary>
        /// Maps a raw column name to its DataColumn for every column referenced by a =Fields!
        /// expression in the body. Datasets turns each entry into a Field, so it must be filled
        /// before Datasets runs.
        /// </summary>
        private Hashtable _fieldNames = null;
        /// <summary>
        /// Datasets fills it with an @-prefixed compliant name mapped to the DataColumn for each
        /// query parameter.
        /// </summary>
        private Hashtable _paramNames = null;

        private string _title;
        private string _description=null;
        /// <summary>
        /// Column, title, subtitle and cell styles. execute binds its columns to result columns by
        /// index.
        /// </summary>
        private IARSStyle _style;

        private string _linkToUrl = null;
        private string _linkToPath = null;
        
        /// <summary>
        /// Name of the main data set. The List and Table elements reference it, and Datasets
        /// declares it.
        /// </summary>
        private string __data_name = "IASQLData";
        /// <summary>
        /// Name of the DataSource element. It stays "a" unless the constructor gets a non-null
        /// dsource.
        /// </summary>
        private string __datasourcename = "a";

        /// <summary>
        /// Page margins in inches, written through AsInches.
        /// </summary>
        private double _marginT=1.0;
        private double _marginL=1.0;
        private double _marginR=1.0;
        private double _marginB=1.0;

        /// <summary>
        /// Holds saved (_atY, _atItem, _atLevel) triples. StartReportItems pushes one and
        /// EndReportItems pops it, so each ReportItems block lays out and names its items starting
        /// from zero.
        /// </summary>
        private Stack _yStack=null;
        /// <summary>
        /// Item counter within the current ReportItems block, used as the second part of generated
        /// names.
        /// </summary>
        private int _atItem = 0;
        /// <summary>
        /// Level number of the current block. _levelCount only grows, so every block gets a
        /// distinct level and generated names do not repeat across the report.
        /// </summary>
        private int _atLevel = 0;
        private int _levelCount = 0;
        /// <summary>
        /// Vertical position in inches inside the current ReportItems block. Title and subtitle
        /// heights and gaps advance it.
        /// </summary>
        private double _atY = 0.0;
        /// <summary>
        /// Sum of the final _atY of every ReportItems block closed so far. Body uses it for the
        /// body height.
        /// </summary>
        private double _topY = 0.0;
        /// <summary>
        /// Report width in inches, summed from the visible column widths in TableColumns. ToRDL
        /// writes it after Body.
        /// </summary>
        private double _atX = 0.0;

        /// <summary>
        /// The database work happens here. The connection string is parsed and execute runs before
        /// the constructor returns, so a failing connection or query throws from the constructor,
        /// and the style columns are bound before any RDL is written.
        /// </summary>
        public IARSExportSQL(string conn, string dsource, string sql, IARSStyle aStyle)
        {
            _sql_query = sql;
            _sql_conn = ParseConnectionString(conn);

            _dsname = dsource;
            __datasourcename = _dsname == null ? __datasourcename : _dsname;

            _fieldNames = new System.Collections.Hashtable();
            _fieldNameTitles = new System.Collections.Hashtable();
            _paramNames = new System.Collections.Hashtable();
            _yStack = new Stack();

            _style = aStyle;

            execute();
        }
        
        /// <summary>
        /// Reads only the result schema, with no rows fetched, and ties result column i to
        /// _style.Column(i).
        /// </summary>
        private void execute()
        {
            SqlConnection cnn = new SqlConnection(_sql_conn);
            cnn.Open();

            SqlCommand cmd = new SqlCommand();
            cmd.CommandText = _sql_query;
            cmd.Connection = cnn;

            SqlDataAdapter da = new SqlDataAdapter(cmd);
            da.MissingSchemaAction = MissingSchemaAction.AddWithKey;

            DataSet ds = new DataSet();
            // FillSchema with Mapped applies the adapter's table mappings and returns column
            // definitions without reading data.
            da.FillSchema(ds, SchemaType.Mapped);

            // A query that returns no result set leaves _dTable null, and no style columns are
            // bound.
            if (ds.Tables.Count==0)
                return;

            _dTable = ds.Tables[0];
            for (int i=0;i<_dTable.Columns.Count;i++)
            {
                // Style columns are matched by position, so the style must provide a column for
                // each index in the result.
                _style.Column(i).TableColumn = _dTable.Columns[i];
                // Source names come from adapter table mappings whose DataSetColumn equals this
                // column's name. The loop below can overwrite them.
                foreach (DataTableMapping dtm in da.TableMappings)
                {
                    DataColumnMappingCollection dcc = dtm.ColumnMappings;
                    foreach (DataColumnMapping dcm in dcc)
                        if (_dTable.Columns[i].ColumnName==dcm.DataSetColumn)
                        {
                            _style.Column(i).SourceColumn = dcm.SourceColumn;
                            _style.Column(i).SourceTable = dtm.SourceTable;
                        }
                }
            }

            // A "table.column" reference in the query text takes precedence. The alias found there
            // becomes SourceTable and the result column name becomes SourceColumn. Columns with no
            // such reference keep what the mapping loop set.
            for (int i=0;i<_dTable.Columns.Count;i++)
            {
                string tName, cName;
                if (this.ParseSQLForSourceNames(_sql_query, _style.Column(i).TableColumn.ColumnName, out tName, out cName))
                {
                    _style.Column(i).SourceColumn = cName;
                    _style.Column(i).SourceTable = tName;
                }
            }

            cnn.Close();
        }

        /// <summary>
        /// Writes the RDL into memory, encodes it with UnicodeEncoding's default of UTF-16
        /// little-endian (GetBytes adds no byte order mark), and uploads it with the report path,
        /// name and Description. IASQLRS.Remove is called after the upload.
        /// </summary>
        public void Publish(string url, string aPath, string aReportName)
        {
            string x;
            StringWriter w = new StringWriter();
            IAXmlWriter _x = new IAXmlWriter(w);
            ToRDL(_x);
            // Flushed before the StringWriter is read, so buffered output is included.
            _x._flush();
            x = w.ToString();
            _x._close();
            
            UnicodeEncoding _ue = new UnicodeEncoding();
            Byte[] d = _ue.GetBytes(x);

            IASQLRS _asrs = new IASQLRS(url);
            _asrs.Publish(aPath, aReportName, d, this.Description);
            _asrs.Remove();
        }

        /// <summary>
        /// Same upload, but the RDL is first written to aFilePath, then read back and sent as
        /// UTF-8. The file stays on disk.
        /// </summary>
        public void Publish(string aFilePath, string url, string aPath, string aReportName)
        {
            ToRDL(aFilePath);
            StreamReader s = new StreamReader(aFilePath);
            string x = s.ReadToEnd();
            s.Close();
            UTF8Encoding _ue = new UTF8Encoding();
            Byte[] d = _ue.GetBytes(x);

            IASQLRS _asrs = new IASQLRS(url);
            _asrs.Publish(aPath, aReportName, d, this.Description);
            _asrs.Remove();
        }

        /// <summary>
        /// Creates a shared data source named _dsname on the server at url, using the parsed
        /// connection string, and returns the result of that call. Without a name it returns false
        /// and contacts nothing.
        /// </summary>
        public bool MakeDataSource(string url)
        {
            bool c = false;
            if (_dsname!=null)
            {
                IASQLRS _asrs = new IASQLRS(url);
                c=_asrs.MakeDataSource(_dsname, null, _sql_conn);
                _asrs.Remove();
            }
            return c;
        }

        /// <summary>
        /// On failure the name is reset to null, so ToRDL embeds the connection instead of
        /// referencing a data source that was not created.
        /// </summary>
        public bool MakeDataSource(string aName, string url)
        {
            _dsname = aName;
            if (!MakeDataSource(url))
            {
                _dsname = null;
                return false;
            }
            return true;
        }

        /// <summary>
        /// A null title is replaced by "IASQLReport", which is then stored. Any non-null value,
        /// including an empty one, is returned as set.
        /// </summary>
        public string Title
        {
            get
            {
                if (_title!=null)
                    return _title;
                if (_title==null || _title.Length==0)
                    _title = "IASQLReport";
                return _title;
            }
            set
            {
                _title = value;
            }
        }

        /// <summary>
        /// Falls back to Title when no description is set. Both Publish overloads send this value.
        /// </summary>
        public string Description
        {
            get
            {
                return (_description == null) ? Title : _description;
            }
            set
            {
                _description = value;
            }
        }

        /// <summary>
        /// Sets both link parts. ReportTitle adds a hyperlink of the form url?file=path whenever
        /// the url is non-null, with the path appended as given.
        /// </summary>
        public void SetLinkTo(string url, string aPath)
        {
            _linkToUrl = url;
            _linkToPath = aPath;
        }

        public string LinkToUrl
        {
            get
            {
                return _linkToUrl;
            }
            set
            {
                _linkToUrl = value;
            }
        }
        
        public string LinkToPath
        {
            get
            {
                return _linkToPath;
            }
            set
            {
                _linkToPath = value;
            }
        }

        /// <summary>
        /// Writes the RDL to a file and closes the writer after the whole report is written.
        /// </summary>
        public void ToRDL(string aFilePath)
        {
            IAXmlWriter _x = new IAXmlWriter(aFilePath);

            ToRDL(_x);

            _x._close();
        }

        /// <summary>
        /// The order matters. Body lays out the table, which sums column widths into _atX and fills
        /// _fieldNames, so Width and Datasets must come after it. A second call on the same
        /// instance continues from the state the first call left: width, positions, item numbers,
        /// and the query already rewritten with parameter filters.
        /// </summary>
        public void ToRDL(IAXmlWriter _x)
        {
            StartToRDL(_x);
                Body(_x);
                DataSources(_x);
                _x._node("Width", AsInches(_atX));
                Datasets(_x);
            FinishToRDL(_x);
        }

        /// <summary>
        /// Opens the Report element with the RDL and designer namespaces. It stays open until the
        /// final _end in FinishToRDL.
        /// </summary>
        private void StartToRDL(IAXmlWriter _x)
        {
            _x._node("Report");
            _x._pair("xmlns", "http://schemas.microsoft.com/sqlserver/reporting/2003/10/reportdefinition");
            _x._pair("xmlns:rd", "http://schemas.microsoft.com/SQLServer/reporting/reportdesigner");
        }

        /// <summary>
        /// Emits the right margin, then the body, then the top margin.
        /// </summary>
        private void Body(IAXmlWriter _x)
        {
            _x._node("RightMargin", AsInches(_marginR));
            _x._node("Body");
                ReportItems(_x);
                _x._node("Style"); _x._end();
                // Evaluated after ReportItems, when _atY has been restored to its value before the
                // block and _topY holds the summed heights of every closed ReportItems block.
                _x._node("Height", AsInches(_atY+_topY));
            _x._end();
            _x._node("TopMargin", AsInches(_marginT));
        }

        /// <summary>
        /// A single top-level block holds the title first, then the paging lists and the table.
        /// </summary>
        private void ReportItems(IAXmlWriter _x)
        {
            StartReportItems(_x);
            
                ReportTitle(_x);
                ListPaging(_x);

            EndReportItems(_x);
        }

        private void ReportTitle(IAXmlWriter _x)
        {
            _x._node("Textbox", "Name", AllocateItemName);

                _x._node("Value", Title);

                // Example: a top gap of 0.25, a height of 0.5 and a bottom gap of 0.1 inches put
                // Top at 0.25in and leave _atY at 0.85 for the next item.
                _atY += ( _style.TitleStyle.TopGapAsInches );

                _x._node("Top", AsInches(_atY));
                // Height is written in points from the title style's Height, while _atY advances
                // by the inch value.
                _x._node("Height", AsPoints(_style.TitleStyle.Height));

                _atY +=( _style.TitleStyle.HeightAsInches );
                _atY +=( _style.TitleStyle.BottomGapAsInches );

                _x._node("CanGrow", "true");

                ReportTitleStyle(_x, _style.TitleStyle);

                if (_linkToUrl != null)
                {
                    _x._node("Action");
                        _x._node("Hyperlink", _linkToUrl+ "?file=" + _linkToPath);
                    _x._end();
                }

            _x._end();
        }

        /// <summary>
        /// Each paging column opens a List over the main data set that holds a textbox with that
        /// column's value. Both the List and its ReportItems stay open, so the next List, and
        /// finally the Table, nest inside it. Example: paging columns A then B give List(A)
        /// containing List(B) containing the Table.
        /// </summary>
        private void ListPaging(IAXmlWriter _x)
        {
            IARSColumnStyle[] paging_columns = _style.PagingColumns;
            Stack groupingFields = new Stack();
            if (paging_columns != null)
                foreach (IARSColumnStyle c in paging_columns)
                {
                    _x._node("List", "Name", AllocateItemName);
                        _x._node("DataSetName", __data_name);
                        _x._node("Top", AsInches(_atY));

                        // The inner block resets _atY, so this List's subtitle and table are
                        // placed relative to the List.
                        StartReportItems(_x);
                            _x._node("Textbox", "Name", AllocateItemName);
                            _x._node("CanGrow", "true");

                            _atY += ( _style.SubTitleStyle.TopGapAsInches );

                            _x._node("Top", AsInches(_atY));

                            string pName = FormCompliantName(c.TableColumn.ColumnName);
                            _x._node("Value", "=Fields!" + pName + ".Value");
                            // Registered so that Datasets declares this field in the main data
                            // set.
                            _fieldNames[c.TableColumn.ColumnName] = c.TableColumn;

                            _x._node("Height", AsPoints(_style.SubTitleStyle.Height));

                            ReportSubTitleStyle(_x, c);

                            // RepeatWith names the item allocated next at this level, which is the
                            // following nested List or the Table, so the subtitle repeats with it.
                            // Example: textbox item_4_0 repeats with item_4_1.
                            _x._node("RepeatWith", NextItemName);

                            _atY +=( _style.SubTitleStyle.HeightAsInches );
                            _atY +=( _style.SubTitleStyle.BottomGapAsInches );

                        _x._end();

                    // Pushed so that the closing loop below runs innermost first, matching the
                    // nesting.
                    groupingFields.Push(pName);
                }

            // Placed inside the innermost List, or directly in the top-level block when there are
            // no paging columns.
            Table(_x);

            // Each pop closes one List: its ReportItems block, a Grouping on the field, a page
            // break at the end of each group, sorting by the same field, and then the List element
            // itself.
            while (groupingFields.Count>0)
            {
                string   g = (string)groupingFields.Pop();
                        
                EndReportItems(_x);
                // Allocated after EndReportItems, so the name comes from the enclosing level's
                // counter.
                _x._node("Grouping", "Name", AllocateItemName);
                    _x._node("GroupExpressions");
                    _x._node("GroupExpression", "=Fields!" + g + ".Value");
                    _x._end();
                _x._end();
                _x._node("PageBreakAtEnd", "true");
                _x._node("Sorting");
                    _x._node("SortBy");
                    _x._node("SortExpression", "=Fields!" + g + ".Value");
                    _x._end();
                _x._end();
                _x._end();
            }
        }

        /// <summary>
        /// The header, the detail row and the column widths all use the same column filter, so
        /// their cell counts agree. TableColumns is written after Header and Details.
        /// </summary>
        private void Table(IAXmlWriter _x)
        {
            _x._node("Table", "Name", AllocateItemName);

                _x._node("DataSetName", __data_name);
                _x._node("Top", AsInches(_atY));

                TableStyle(_x);

                Header(_x);
                Details(_x);
                TableColumns(_x);
                TableGroups(_x);

            _x._end();
        }

        /// <summary>
        /// Example: visible widths of 72pt and 144pt add 1 and 2 to _atX, and ToRDL later writes
        /// the report width as 3.00in.
        /// </summary>
        private void TableColumns(IAXmlWriter _x)
        {
            // output like order as group, order by together
            _x._node("TableColumns");
            foreach (IARSColumnStyle _cs in _style.Columns)
            {
                if (_cs.IsGroup && !_cs.IsPage && !_cs.IsParam)
                {
                   _x._node("TableColumn");
                    _x._node("Width", AsPoints(_cs.Width)); _atX += PointsToInches(_cs.Width);
                   _x._end();
                }
            }
            foreach (IARSColumnStyle _cs in _style.Columns)
            {
                if (!_cs.IsGroup && !_cs.IsPage && !_cs.IsParam)
                {
                   _x._node("TableColumn");
                    _x._node("Width", AsPoints(_cs.Width)); _atX += PointsToInches(_cs.Width);
                   _x._end();
                }
            }
            _x._end();
        }

        /// <summary>
        /// The header row repeats on each new page.
        /// </summary>
        private void Header(IAXmlWriter _x)
        {
            _x._node("Header");
                _x._node("RepeatOnNewPage", "true");
                TableRows(_x);
            _x._end();
        }

        private void TableRows(IAXmlWriter _x)
        {
            _x._node("TableRows");
                TableRow(_x);
            _x._end();
        }

        private void TableRow(IAXmlWriter _x)
        {
            _x._node("TableRow");

                _x._node("Height", AsPoints(_style.HeaderRowCell.Height));
                TableCells(_x);

            _x._end();
        }

        private void TableCells(IAXmlWriter _x)
        {
            _x._node("TableCells");

            // grouping columns
            foreach (IARSColumnStyle _cs in _style.Columns)
            {
                if (_cs.IsGroup && !_cs.IsPage && !_cs.IsParam)
                    TableCell(_cs, _x);
            }

            // ordering columns
            foreach (IARSColumnStyle _cs in _style.Columns)
            {
                if (!_cs.IsGroup && !_cs.IsPage && !_cs.IsParam)
                    TableCell(_cs, _x);
            }

            _x._end();
        }

        /// <summary>
        /// Writes a header cell: a textbox with the column's caption, in its own ReportItems block.
        /// </summary>
        private void TableCell(IARSColumnStyle c, IAXmlWriter _x)
        {
            _x._node("TableCell");

            StartReportItems(_x);
               _x._node("Textbox", "Name", AllocateItemName);
               _x._node("Value", c.TableColumn.Caption);

               this.ColumnHeaderTitleStyle(_x, c);

               // Records the compliant name under the raw column name.
               _fieldNameTitles[c.TableColumn.ColumnName]= FormCompliantName(c.TableColumn.ColumnName);

               _x._end();
            EndReportItems(_x);

            _x._end();
        }

        private void Details(IAXmlWriter _x)
        {
            _x._node("Details");
                DetailTableRows(_x);
            _x._end();
        }

        private void DetailTableRows(IAXmlWriter _x)
        {
            _x._node("TableRows");
                DetailTableRow(_x);
            _x._end();
        }

        private void DetailTableRow(IAXmlWriter _x)
        {
            _x._node("TableRow");

                _x._node("Height", AsPoints(_style.DetailCell.Height));
                DetailTableCells(_x);

            _x._end();
        }

        /// <summary>
        /// Group columns get blank cells in the detail row, because their values appear in the
        /// group header rows that TableGroups adds. The other visible columns show field values.
        /// </summary>
        private void DetailTableCells(IAXmlWriter _x)
        {
            _x._node("TableCells");

            // grouping columns
            foreach (IARSColumnStyle _cs in _style.Columns)
            {
                if (_cs.IsGroup && !_cs.IsPage && !_cs.IsParam)
                    DetailTableCellNull(_x);
            }

            // ordering columns
            foreach (IARSColumnStyle _cs in _style.Columns)
            {
                if (!_cs.IsGroup && !_cs.IsPage && !_cs.IsParam)
                    DetailTableCellValue(_cs.TableColumn, _x);
            }

            _x._end();
        }

        /// <summary>
        /// Writes the value cell as =Fields!&lt;compliant name&gt;.Value and registers the column
        /// under its raw name for the data set.
        /// </summary>
        private void DetailTableCellValue(DataColumn c, IAXmlWriter _x)
        {
            _x._node("TableCell");

            StartReportItems(_x);
               _x._node("Textbox", "Name", AllocateItemName);

               string fieldName = FormCompliantName(c.ColumnName);
               _x._node("Value", "=Fields!" + fieldName +".Value");
               _fieldNames[c.ColumnName]=c;

               _x._end();
            EndReportItems(_x);

            _x._end();
        }

        /// <summary>
        /// Writes an empty textbox, which keeps the cell count equal to the header row.
        /// </summary>
        private void DetailTableCellNull(IAXmlWriter _x)
        {
            _x._node("TableCell");

            StartReportItems(_x);
               _x._node("Textbox", "Name", AllocateItemName);
               _x._node("Value"); _x._end();
               _x._end();
            EndReportItems(_x);

            _x._end();
        }

        /// <summary>
        /// Writes one TableGroup per grouping column, in the style's order. Each group groups and
        /// sorts on that field and carries its own header row. The whole element is left out when
        /// GroupingColumns is null.
        /// </summary>
        private void TableGroups(IAXmlWriter _x)
        {
            IARSColumnStyle[] _paging_columns = _style.GroupingColumns;
            if (_paging_columns != null)
            {
                _x._node("TableGroups");
                foreach (IARSColumnStyle c in _paging_columns)
                {
                    _x._node("TableGroup");
                        _x._node("Grouping", "Name", AllocateItemName);

                        _x._node("GroupExpressions");
                        string fieldName = FormCompliantName(c.TableColumn.ColumnName);
                            _x._node("GroupExpression", "=Fields!" + fieldName + ".Value");
                        _x._end();

                        _x._end();

                        _x._node("Sorting");
                            _x._node("SortBy");
                            _x._node("SortExpression", "=Fields!" + fieldName + ".Value");
                            _x._end();
                        _x._end();

                        TableGroupsHeader(_x);

                    _x._end();
                }
                _x._end();
            }
        }

        private void TableGroupsHeader(IAXmlWriter _x)
        {
            _x._node("Header");
                _x._node("RepeatOnNewPage", "true");
                TableGroupsHeaderRows(_x);
            _x._end();
        }

        private void TableGroupsHeaderRows(IAXmlWriter _x)
        {
            _x._node("TableRows");
                TableGroupsHeaderRow(_x);
            _x._end();
        }

        private void TableGroupsHeaderRow(IAXmlWriter _x)
        {
            _x._node("TableRow");

                // Group header rows use the detail cell height.
                _x._node("Height", AsPoints(_style.DetailCell.Height));
                TableGroupsHeaderCells(_x);

            _x._end();
        }

        /// <summary>
        /// Unlike the header and detail rows, the value pass takes every group column without
        /// excluding paging or parameter columns. The blank pass uses the usual filter.
        /// </summary>
        private void TableGroupsHeaderCells(IAXmlWriter _x)
        {
            _x._node("TableCells");

            // grouping columns
            foreach (IARSColumnStyle _cs in _style.Columns)
            {
                if (_cs.IsGroup)
                    TableGroupsHeaderCellValue(_cs.TableColumn, _x);
            }

            // ordering columns
            foreach (IARSColumnStyle _cs in _style.Columns)
            {
                if (!_cs.IsGroup && !_cs.IsPage && !_cs.IsParam)
                    TableGroupsHeaderCellNull(_x);
            }

            _x._end();
        }

        /// <summary>
        /// Writes the group's field value and registers the column for the main data set.
        /// </summary>
        private void TableGroupsHeaderCellValue(DataColumn c, IAXmlWriter _x)
        {
            _x._node("TableCell");
            StartReportItems(_x);
               _x._node("Textbox", "Name", AllocateItemName);

               string fieldName = FormCompliantName(c.ColumnName);
               _x._node("Value", "=Fields!" + fieldName + ".Value");
               _fieldNames[c.ColumnName]=c;

               _x._end();
            EndReportItems(_x);

            _x._end();
        }

        private void TableGroupsHeaderCellNull(IAXmlWriter _x)
        {
            _x._node("TableCell");
            StartReportItems(_x);
               _x._node("Textbox", "Name", AllocateItemName);
               _x._node("Value"); _x._end();
               _x._end();
            EndReportItems(_x);

            _x._end();
        }

        /// <summary>
        /// Must run after Body, because the main data set declares one Field per entry in
        /// _fieldNames, and the cell writers fill it.
        /// </summary>
        private void Datasets(IAXmlWriter _x)
        {
            IARSColumnStyle[] paramCols = _style.ParameterColumns;
            _x._node("DataSets");

            // parameters with dataset values
            if (paramCols != null && paramCols.Length > 0)
                foreach (IARSColumnStyle cs in paramCols)
                    if (cs.IsParamValuesFromQuery)
                    {
                        _x._node("DataSet", "Name", "Get_" + cs.TableColumn.ColumnName);
                        _x._node("Fields");
                        _x._node("Field", "Name", "Field_" + cs.TableColumn.ColumnName);
                        _x._node("DataField", cs.TableColumn.ColumnName);
                        _x._node("rd:TypeName", cs.TableColumn.DataType.ToString());
                        _x._end();
                        _x._end();
                        _x._node("Query");
                        _x._node("DataSourceName", __datasourcename);
                        _x._node("CommandType", "Text");
                        _x._node("CommandText", cs.ParamValuesQuery);
                        _x._node("Timeout", "30");
                        _x._end();
                        _x._end();
                    }
            
            _x._node("DataSet", "Name", __data_name);

                _x._node("Fields");

                // Hashtable enumeration order is not defined, so the Field order need not follow
                // the column order.
                foreach (DictionaryEntry _fld in _fieldNames)
                {
                    _x._node("Field", "Name", FormCompliantName((string)_fld.Key));
                        _x._node("DataField", (string)_fld.Key);
                        _x._node("rd:DataSetName", __data_name);
                        DataColumn c = (DataColumn)_fld.Value;
                        _x._node("rd:TypeName", c.DataType.ToString());
                    _x._end();
                }

                _x._end();

                _x._node("Query");
                _x._node("DataSourceName", __datasourcename);
                // Rewrites and stores the query with one WHERE filter per parameter column.
                _sql_query = this.ParseSQLForParameters(_sql_query, paramCols);
                _x._node("CommandType", "Text");
                _x._node("CommandText", _sql_query);
                _x._node("Timeout", "30");

                if (paramCols != null && paramCols.Length > 0)
                {
                    _x._node("QueryParameters");
                    foreach (IARSColumnStyle cs in paramCols)
                    {
                        // Query parameter names are @ plus the compliant name. Each is bound to
                        // the report parameter named with the raw column name, which FinishToRDL
                        // declares.
                        string _param_name = FormCompliantName("@", cs.TableColumn.ColumnName);
                        _paramNames[_param_name]=cs.TableColumn;
                        _x._node("QueryParameter", "Name", _param_name);
                        _x._node("Value", "=Parameters!" + cs.TableColumn.ColumnName + ".Value");
                        _x._end();
                    }
                    _x._end();
                }
                // These three ends close the Query, the main DataSet and DataSets.
                _x._end();
            _x._end();
            _x._end();
        }

        /// <summary>
        /// Emits the single data source that every data set names. It holds a reference when a
        /// shared source name is set, and otherwise the provider, the rebuilt connection string and
        /// the security flag.
        /// </summary>
        private void DataSources(IAXmlWriter _x)
        {
            _x._node("DataSources");
            _x._node("DataSource", "Name", __datasourcename);
            if (_dsname==null)
            {
                _x._node("ConnectionProperties");
                _x._node("DataProvider", _sql_provider);
                _x._node("ConnectString", _sql_conn);
                // Convert.ToString gives True or False, which is lower-cased for the XML.
                _x._node("IntegratedSecurity", Convert.ToString(_integrated_security).ToLower());
                _x._end();
            }
            else
            {
                _x._node("DataSourceReference", _dsname);
            }
            _x._end();
            _x._end();
        }

        /// <summary>
        /// Declares the report parameters, writes the remaining report properties and closes the
        /// Report element opened in StartToRDL.
        /// </summary>
        private void FinishToRDL(IAXmlWriter _x)
        {
            IARSColumnStyle[] paramCols = _style.ParameterColumns;
            if (paramCols!=null && paramCols.Length>0)
            {
                _x._node("ReportParameters");

                foreach (IARSColumnStyle cs in paramCols)
                {
                    DataColumn c = cs.TableColumn;
                    _x._node("ReportParameter", "Name", c.ColumnName);
                    if (cs.IsParamValuesFromQuery)
                    {
                        _x._node("ValidValues");
                        _x._node("DataSetReference");
                        _x._node("DataSetName", "Get_"+c.ColumnName);
                        _x._node("ValueField", "Field_"+c.ColumnName);
                        _x._node("LabelField", "Field_"+c.ColumnName);
                        _x._end();
                        _x._end();
                    }
                    else
                    {
                        // A parameter without a values query allows blank input and defaults to
                        // the first entry of ValidValuesList, or to an empty string when there is
                        // none. A non-empty list also becomes the fixed valid values, each value
                        // serving as its own label. Example: {"East","West"} defaults to East and
                        // offers East and West.
                        _x._node("AllowBlank", "true");
                        _x._node("DefaultValue");
                            _x._node("Values");
                            string[] _valids = cs.ValidValuesList;
                            if (_valids!=null && _valids.Length>0)
                                _x._node("Value", _valids[0]);
                            else
                                _x._node("Value", "");
                            _x._end();
                        _x._end();
                        if (_valids!=null && _valids.Length>0)
                        {
                            _x._node("ValidValues");
                            _x._node("ParameterValues");
                            foreach (String _n in _valids)
                            {
                                _x._node("ParameterValue");
                                _x._node("Value", _n);
                                _x._node("Label", _n);
                                _x._end();
                            }
                            _x._end();
                            _x._end();
                        }
                    }
                    // The data type comes from the column's CLR type and the prompt from its
                    // caption.
                    _x._node("DataType", FormDataType(c.DataType));
                    _x._node("Prompt", c.Caption);
                    _x._end();
                }

                _x._end();
            }

            _x._node("LeftMargin", AsInches(_marginL));
            _x._node("rd:SnapToGrid", "true");
            _x._node("rd:DrawGrid", "true");
            _x._node("Description", "IA Exported");
            // A new GUID is generated on every call, so each written report gets a different ID.
            _x._node("rd:ReportID", Guid.NewGuid().ToString());
            _x._node("BottomMargin", AsInches(_marginB));
            _x._end();
        }

        /// <summary>
        /// Opens a ReportItems element and starts a new layout scope. The current position, item
        /// counter and level are saved, the position and counter reset to zero, and a new level
        /// number is taken. Every call must be paired with EndReportItems.
        /// </summary>
        private void StartReportItems(IAXmlWriter _x)
        {
            _x._node("ReportItems");
                _yStack.Push(new _rep_item(_atY, _atItem, _atLevel));
                _atY=0.0;
                _atItem=0;
                _atLevel=(++_levelCount);
        }

        /// <summary>
        /// Saved layout state of an enclosing block: the vertical position, the item counter and
        /// the level.
        /// </summary>
        internal class _rep_item
        {
            internal double _y;
            internal int _n, _r;
            internal _rep_item(double y, int n, int r) { _y=y; _n=n; _r=r; }
        }

        /// <summary>
        /// Closes the ReportItems element, adds the block's final height to _topY, and restores the
        /// enclosing block's position, counter and level. Example: a block that reached _atY 0.85
        /// adds 0.85 to _topY.
        /// </summary>
        private void EndReportItems(IAXmlWriter _x)
        {
            _x._end();
            _topY += _atY;
            _rep_item _r = (_rep_item)_yStack.Pop();
            _atY=_r._y;            
            _atItem=_r._n;
            _atLevel=_r._r;
        }

        /// <summary>
        /// Builds a name from the current level and item counter, then advances the counter.
        /// Example: at level 3 with counter 2 it returns item_3_2, and the next call returns
        /// item_3_3.
        /// </summary>
        private string AllocateItemName
        {
            get
            {
                return string.Format("item_{0}_{1}", _atLevel, _atItem++);
            }
        }

        /// <summary>
        /// Returns the name the next AllocateItemName call at this level will produce, without
        /// advancing the counter.
        /// </summary>
        private string NextItemName
        {
            get
            {
                return string.Format("item_{0}_{1}", _atLevel, _atItem);
            }
        }

        /// <summary>
        /// Replaces each non-word character with an underscore, so a column name can be used in a
        /// Fields! or Parameters! expression. Example: "Order Date" becomes Order_Date and
        /// "Price($)" becomes Price___.
        /// </summary>
        private string FormCompliantName(string aName)
        {
            Regex _r = new Regex("[\\W]");
            string s = _r.Replace(aName, "_");
            return s;
        }

        private string FormCompliantName(string _first, string aName)
        {
            string s = _first + FormCompliantName(aName);
            return s;
        }

        private string FormLabelName(string _head, string aName)
        {
            return FormCompliantName(_head, aName);
        }

        /// <summary>
        /// Maps a CLR type to an RDL parameter data type by its full name. Decimal and Double
        /// become Float; the integer types and any type not listed, such as Single or Byte, fall to
        /// the default and become Integer.
        /// </summary>
        private string FormDataType(Type aType)
        {
            switch (aType.ToString())
            {
                case "System.String":
                    return "String";
                case "System.DateTime":
                    return "DateTime";
                case "System.Boolean":
                    return "Boolean";
                case "System.Decimal":
                case "System.Double":
                    return "Float";
                case "System.Int16":
                case "System.Int32":
                case "System.Int64":
                default:
                    return "Integer";
            }
        }

        /// <summary>
        /// Item kinds passed to BorderStyle. Only the subtitle kind changes its output.
        /// </summary>
        private enum _Item_Types { _cell_type=1, _column_type=2, _row_type=3, _table_type=4, _subtitle_type=5, _title_type=6 };

        /// <summary>
        /// Writes a table style with a solid black default border.
        /// </summary>
        private void TableStyle(IAXmlWriter _x)
        {
            _x._node("Style");
                this.BorderStyle(_x, _Item_Types._table_type);
            _x._end();
        }

        /// <summary>
        /// Writes a style with a solid black default border. The row and column variants below
        /// produce the same output.
        /// </summary>
        private void TableCellStyle(IAXmlWriter _x)
        {
            _x._node("Style");
                this.BorderStyle(_x, _Item_Types._cell_type);
            _x._end();
        }

        private void RowHeaderStyle(IAXmlWriter _x)
        {
            _x._node("Style");
                this.BorderStyle(_x, _Item_Types._row_type);
            _x._end();
        }

        private void ColumnHeaderStyle(IAXmlWriter _x)
        {
            _x._node("Style");
                this.BorderStyle(_x, _Item_Types._column_type);
            _x._end();
        }

        /// <summary>
        /// Writes dark blue text with a solid black default border.
        /// </summary>
        private void RowHeaderTitleStyle(IAXmlWriter _x)
        {
            _x._node("Style");
                _x._node("Color", "darkblue");
                this.BorderStyle(_x, _Item_Types._row_type);
            _x._end();
        }

        /// <summary>
        /// Styles a header cell from its column style. With a null style the text is centred and
        /// black and no font elements are written. The background is always white.
        /// </summary>
        private void ColumnHeaderTitleStyle(IAXmlWriter _x, IARSColumnStyle colStyle)
        {
            _x._node("Style");
                _x._node("TextAlign", colStyle != null ? colStyle.XMLAlign : "Center");
                _x._node("BackgroundColor", "white");
                _x._node("Color", colStyle != null ? colStyle.XMLColor : "black");
                this.BorderStyle(_x, _Item_Types._column_type);
                if (colStyle != null)
                {
                    _x._node("FontFamily", colStyle.XMLFontFamily);
                    _x._node("FontSize", colStyle.XMLFontSize);
                    _x._node("FontWeight", colStyle.XMLFontWeight);
                }
            _x._end();
        }

        /// <summary>
        /// Writes a full style from a cell style, including the style, colour and width of each
        /// border side. A null style falls back to left-aligned bold text.
        /// </summary>
        private void SubTitleStyle(IAXmlWriter _x, IARSCellStyle _ts)
        {
            _x._node("Style");
            if (_ts != null)
            {
                _x._node("BackgroundColor", _ts.XMLBackColor);
                _x._node("FontFamily", _ts.XMLFontFamily);
                _x._node("FontSize", _ts.XMLFontSize);
                _x._node("Color", _ts.XMLColor);
                _x._node("FontWeight", _ts.XMLFontWeight);
                _x._node("TextAlign", _ts.XMLAlign);
                _x._node("BorderStyle");
                    _x._node("Top", _ts.XMLTopBorderStyle);
                    _x._node("Bottom", _ts.XMLBottomBorderStyle);
                    _x._node("Left", _ts.XMLLeftBorderStyle);
                    _x._node("Right", _ts.XMLRightBorderStyle);
                _x._end();
                _x._node("BorderColor");
                    _x._node("Top", _ts.XMLTopBorderColor);
                    _x._node("Bottom", _ts.XMLBottomBorderColor);
                    _x._node("Left", _ts.XMLLeftBorderColor);
                    _x._node("Right", _ts.XMLRightBorderColor);
                _x._end();
                _x._node("BorderWidth");
                    _x._node("Top", _ts.XMLTopBorderWidth);
                    _x._node("Bottom", _ts.XMLBottomBorderWidth);
                    _x._node("Left", _ts.XMLLeftBorderWidth);
                    _x._node("Right", _ts.XMLRightBorderWidth);
                _x._end();
            }
            else
            {
                _x._node("TextAlign", "Left");
                _x._node("FontWeight", "Bold");
            }
            _x._end();
        }

        /// <summary>
        /// Writes the default border style and colour for an item kind: None for subtitles and
        /// Solid for all others, with black as the colour in both branches.
        /// </summary>
        private void BorderStyle(IAXmlWriter _x, _Item_Types onItem)
        {
            _x._node("BorderStyle");
                switch (onItem)
                {
                    case _Item_Types._subtitle_type:
                        _x._node("Default", "None");
                        break;
                    default:
                        _x._node("Default", "Solid");
                        break;
                }
            _x._end();
            _x._node("BorderColor");
                switch (onItem)
                {
                    case _Item_Types._column_type:
                        _x._node("Default", "black");
                        break;
                    default:
                        _x._node("Default", "black");
                        break;
                }
            _x._end();
        }

        /// <summary>
        /// Same element layout as SubTitleStyle, taken from a title style. A null style gives
        /// left-aligned bold text.
        /// </summary>
        private void ReportTitleStyle(IAXmlWriter _x, IARSTitleStyle _ts)
        {
            _x._node("Style");
            if (_ts != null)
            {
                _x._node("BackgroundColor", _ts.XMLBackColor);
                _x._node("FontFamily", _ts.XMLFontFamily);
                _x._node("FontSize", _ts.XMLFontSize);
                _x._node("Color", _ts.XMLColor);
                _x._node("FontWeight", _ts.XMLFontWeight);
                _x._node("TextAlign", _ts.XMLAlign);
                _x._node("BorderStyle");
                    _x._node("Top", _ts.XMLTopBorderStyle);
                    _x._node("Bottom", _ts.XMLBottomBorderStyle);
                    _x._node("Left", _ts.XMLLeftBorderStyle);
                    _x._node("Right", _ts.XMLRightBorderStyle);
                _x._end();
                _x._node("BorderColor");
                    _x._node("Top", _ts.XMLTopBorderColor);
                    _x._node("Bottom", _ts.XMLBottomBorderColor);
                    _x._node("Left", _ts.XMLLeftBorderColor);
                    _x._node("Right", _ts.XMLRightBorderColor);
                _x._end();
                _x._node("BorderWidth");
                    _x._node("Top", _ts.XMLTopBorderWidth);
                    _x._node("Bottom", _ts.XMLBottomBorderWidth);
                    _x._node("Left", _ts.XMLLeftBorderWidth);
                    _x._node("Right", _ts.XMLRightBorderWidth);
                _x._end();
            }
            else
            {
                _x._node("TextAlign", "Left");
                _x._node("FontWeight", "Bold");
            }
            _x._end();
        }

        /// <summary>
        /// Uses the shared subtitle style when one is set. Otherwise it clones the paging column's
        /// style and sets left and bottom alignment on the clone.
        /// </summary>
        private void ReportSubTitleStyle(IAXmlWriter _x, IARSColumnStyle c)
        {
            IARSCellStyle _ts;
            if (_style.SubTitleStyle!=null)
                _ts = _style.SubTitleStyle;
            else
            {
                _ts = c.Clone();
                _ts.Align = IARSStyle.IARSTextAlignment.Left;
                _ts.VAlign = IARSStyle.IARSTextVerticalAlign.Bottom;
            }
            this.SubTitleStyle(_x, _ts);
        }

        private string AsInches(double _d)
        {
            // "F" gives two decimals, formatted with the invariant culture so the decimal
            // separator is always a dot, as in "1.50in".
            return string.Format(CultureInfo.InvariantCulture, "{0:F}in", _d);
        }

        /// <summary>
        /// Same invariant format in points. Example: 12 becomes 12.00pt.
        /// </summary>
        private string AsPoints(double _d)
        {
            return string.Format(CultureInfo.InvariantCulture, "{0:F}pt", _d);
        }

        /// <summary>
        /// Converts at 72 points per inch. Example: 144 points gives 2.0.
        /// </summary>
        private double PointsToInches(double _d)
        {
            return (_d / 72.0);
        }

        /// <summary>
        /// Adds an equality filter for each parameter column to the WHERE clause. Any existing
        /// condition is kept in parentheses, and a trailing GROUP BY or ORDER BY clause is kept at
        /// the end. With no parameters the query is returned unchanged.
        /// </summary>
        private string ParseSQLForParameters(string q, IARSColumnStyle[] _ps)
        {
            if (_ps == null || _ps.Length==0) return q;

            // Group 1 lazily takes everything before the first WHERE that follows whitespace,
            // group 2 takes the condition up to a GROUP BY or ORDER BY, and group 3 takes that
            // clause, with its leading whitespace, to the end. Singleline lets . cross line
            // breaks.
            string reString = @"^(.*?)(?:\s+WHERE\s+(.*?))?(\s+(?:GROUP\s+BY|ORDER\s+BY)\s+.*)?\z";
            RegexOptions reOpts = RegexOptions.Singleline | RegexOptions.IgnoreCase;
            Regex re = new Regex(reString, reOpts);

            Match m = re.Match(q);
            string s;

            try
            {
                // When the query has no WHERE clause, group 2 is empty and the parameter filters
                // form the whole condition. Group 3 holds a trailing GROUP BY or ORDER BY clause,
                // which is kept after the condition.
                string f = m.Groups[1].Captures[0].Value;
                string t = m.Groups[2].Value;

                StringBuilder sb = new StringBuilder(f);
                sb.Append(" WHERE ");
                
                // Each filter is SourceTable.SourceColumn=@ColumnName followed by AND. Example:
                // SELECT * FROM Orders o WHERE o.Qty > 5 ORDER BY o.Id, with parameter Region on
                // table o, becomes SELECT * FROM Orders o WHERE o.Region=@Region AND (o.Qty > 5)
                // ORDER BY o.Id.
                foreach (IARSColumnStyle cs in _ps)
                {
                    sb.Append(cs.SourceTable);
                    sb.Append(".");
                    sb.Append(cs.SourceColumn);
                    sb.Append("=@");
                    sb.Append(cs.TableColumn.ColumnName);
                    sb.Append(" AND ");
                }
                // With an existing condition, the last AND joins it. Without one, the trailing AND
                // is cut off, so FROM T with parameter Region on table T gives FROM T WHERE
                // T.Region=@Region.
                if (m.Groups[2].Success)
                {
                    sb.Append("(");
                    sb.Append(t);
                    sb.Append(")");
                }
                else
                    sb.Length -= " AND ".Length;
                sb.Append(m.Groups[3].Value);

                s = sb.ToString();
            }
            catch
            {
                // Any exception while building the query returns it unchanged.
                s = q;
            }

            return s;
        }

        /// <summary>
        /// Finds the first alias.column reference to column cn and returns the alias in tName;
        /// cName is always cn. The reference must follow whitespace and be followed by a non-word
        /// character. Example: for SELECT o.Qty, c.Name FROM t with cn Name, tName is c. A
        /// ",c.Name" with no space before it, or c.Name at the very end of the query, does not
        /// match.
        /// </summary>
        private bool ParseSQLForSourceNames(string q, string cn, out string tName, out string cName)
        {
            tName = null;
            cName = cn;
            string reString = @".*?\s+(\w+)\." + Regex.Escape(cn) + @"\W";
            RegexOptions reOpts = RegexOptions.Singleline | RegexOptions.IgnoreCase;
            Regex re = new Regex(reString, reOpts);

            Match m = re.Match(q);

            // The match fails for a query with no "table.column" reference to this column, and
            // false is then returned.
            if (m.Success)
            {
                tName = m.Groups[1].Captures[0].Value;
                return true;
            }
            return false;
        }

        /// <summary>
        /// Splits on semicolons and keeps only pairs whose key, trimmed and in any case, is a
        /// listed SqlClient keyword, appending each pair as written plus a semicolon. Provider keys
        /// only set _sql_provider, and unknown keys are dropped. Returns null if nothing is kept.
        /// Example: SQL=1;Server=h;Database=Sales;Integrated Security=SSPI gives
        /// Server=h;Database=Sales;Integrated Security=SSPI; with provider SQL and integrated
        /// security true.
        /// </summary>
        private string ParseConnectionString(string _conn)
        {
            string orig_conn = _conn;
            string [] conns = orig_conn.Split(';');

            string toServerConn = null;
            string[] lr;
            // Reset before the scan, so the flag reflects only this connection string.
            this._integrated_security = false;

            foreach (string _c in conns)
            {
                // The split on = only yields the key, and the whole pair is what gets appended, so
                // a value containing = stays intact. An empty segment, such as one after a
                // trailing semicolon, has an empty key and matches no case.
                lr = _c.Split('=');
                switch (lr[0].ToUpper().Trim())
                {
                    case "SQL SERVER":
                    case "SQL":
                        _sql_provider = "SQL";
                        break;
                    case "OLEDB":
                        _sql_provider = "OLEDB";
                        break;
                    case "ODBC":
                        _sql_provider = "ODBC";
                        break;
                    case "ORACLE":
                        _sql_provider = "ORACLE";
                        break;

                    case "APPLICATION NAME":
                    case "APP":
                        toServerConn = toServerConn + _c + ";";
                        break;
                    case "ATTACHDBFILENAME":
                    case "EXTENDED PROPERTIES":
                    case "INITIAL FILE NAME":
                        toServerConn = toServerConn + _c + ";";
                        break;
                    case "CONNECT TIMEOUT":
                    case "CONNECTION TIMEOUT":
                        toServerConn = toServerConn + _c + ";";
                        break;
                    case "CURRENT LANGUAGE":
                        toServerConn = toServerConn + _c + ";";
                        break;
                    case "DATA SOURCE":
                    case "SERVER":
                    case "ADDRESS":
                    case "NETWORK ADDRESS":
                    case "ADDR":
                        toServerConn = toServerConn + _c + ";";
                        break;
                    case "ENCRYPT":
                        toServerConn = toServerConn + _c + ";";
                        break;
                    case "INITIAL CATALOG":
                    case "DATABASE":
                        toServerConn = toServerConn + _c + ";";
                        break;
                    case "INTEGRATED SECURITY":
                    case "TRUSTED_CONNECTION":
                        // A value of "SSPI" is treated as true, like yes; the pair itself is
                        // passed through to the connection.
                        this._integrated_security = _ParseToBoolean(lr[1]);
                        toServerConn = toServerConn + _c + ";";
                        break;
                    case "NETWORK LIBRARY":
                    case "NET":
                        toServerConn = toServerConn + _c + ";";
                        break;
                    case "PACKET SIZE":
                        toServerConn = toServerConn + _c + ";";
                        break;
                    case "PASSWORD":
                    case "PWD":
                        toServerConn = toServerConn + _c + ";";
                        break;
                    case "PERSIST SECURITY INFO":
                        toServerConn = toServerConn + _c + ";";
                        break;
                    case "USER ID":
                    case "UID":
                        toServerConn = toServerConn + _c + ";";
                        break;
                    case "WORKSTATION ID":
                    case "WSID":
                        toServerConn = toServerConn + _c + ";";
                        break;
                }
            }

            return toServerConn;
        }

        /// <summary>
        /// Any value the catch switch does not list gives false. The NO case gives the same result
        /// as the default.
        /// </summary>
        private static bool _ParseToBoolean(string s)
        {
            bool tf = false;
            try
            {
                tf = Convert.ToBoolean(s);
            }
            catch
            {
                // Convert.ToBoolean accepts only "true" or "false" in any case and with
                // surrounding whitespace; "yes" and "sspi" are the other values treated as true. A null
                // input returns false without throwing, because Convert.ToBoolean of null returns
                // false.
                switch (s.Trim().ToUpper())
                {
                    case "YES":             tf=true;break;
                    case "SSPI":            tf=true;break;
                    case "NO":              tf=false;break;
                    default: tf=false; break;
                }
            }
            return tf;
        }
    }
}
