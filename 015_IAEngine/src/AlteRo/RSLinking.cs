/*
 * Keeps a process-wide registry of links, each tying a catalog, cube and dimension to one named
 * parameter at a report path, and turns a member chosen on that dimension into a value for that
 * parameter. SliceChange walks every link for the dimension and calls ResolveToParameter on each.
 * That method takes the member's parsed name, caption or a user property, then maps it through the
 * link's pair table using LinkMatching: an exact key first, then each key tried as a wildcard,
 * close-match or regex pattern. Pair tables are filled from text, a file or a SQL query. The
 * registry is written to and read from XML, and a link's file or SQL source is read again on load.
 */
using System;
using System.Data;
using System.Data.SqlClient;
using System.Xml.XPath;
using System.IO;
using System.Collections;
using System.Text.RegularExpressions;
using System.Windows.Forms;

namespace AlteRo
{
	public class RSLinking
	{

		/// <summary>
		/// Registry shared by every RSLinking, keyed by FormKey over the five link values; stays
		/// null until a link is created or loaded, which is why every static reader checks it
		/// first.
		/// </summary>
		static Hashtable _rslinks = null;
		/// <summary>
		/// Per-link table mapping a source string or pattern to the parameter value it produces;
		/// null until the first pair is added or the link is loaded from XML.
		/// </summary>
		Hashtable _howToMatch = null;
		LinkMatching _matcher;

		string _catalog;
		string _cube;
		string _dim;
		string _rsPath;
		string _rsParam;

		/// <summary>
		/// The file path, or SQL connection and query, that the pair table came from; saved with
		/// the link so _xmlload can read the pairs again.
		/// </summary>
		string _fromFile = null;
		string _sqlConnection = null;
		string _sqlQuery = null;

		MemberMatchBy _matchMemberBy = MemberMatchBy.ByName;
		string _matchPropertyName = null;
		bool _convertFromCaption = false;

		/// <summary>
		/// Picks which part of the member ResolveToParameter matches against: the parsed unique
		/// name, the caption, or the user property named by MatchByPropertyName.
		/// </summary>
		public enum MemberMatchBy
		{
			ByName,
			ByCaption,
			ByProperty
		}


		public static void ReHashPath(string xPath, string toPath)
		{
			if (_rslinks == null) return;
			// The key contains the path, so renaming a path in place would leave its entry under
			// the old key; rebuilding the table re-keys every link. If two links end up with the
			// same key, the one enumerated later replaces the other.
			Hashtable temp = new Hashtable();
			RSLinking link;
			foreach (DictionaryEntry de in _rslinks)
			{
				link = (RSLinking)de.Value;
				if (link.Path == xPath)
				{
					link.Path = toPath;
				}
				temp[link.Key()] = link;
			}
			_rslinks = temp;
		}

		/// <summary>
		/// Get-or-create: the same five values return the existing instance with its matching
		/// settings and pairs unchanged, so callers can configure the returned link whether or not
		/// it is new.
		/// </summary>
		public static RSLinking CreateLinkToRS(String aCatName, String aCubeName, String aDimName, String anRsPath, String aParamName)
		{
			if (_rslinks == null) _rslinks = new Hashtable();
			String key = FormKey(aCatName, aCubeName, aDimName, anRsPath, aParamName);
			RSLinking link = (RSLinking)_rslinks[key];
			if (link == null)
			{
				link = new RSLinking(aCatName, aCubeName, aDimName, anRsPath, aParamName);
				_rslinks[key] = link;
			}
			return link;
		}

		public static void DeleteLinkToRS(RSLinking aLink)
		{
			if (_rslinks == null) return;
			RSLinking link;
			foreach (DictionaryEntry de in _rslinks)
			{
				link = (RSLinking)de.Value;
				if (link == aLink)
				{
					// Returning right after Remove keeps the loop from advancing an enumerator
					// over a table that has just changed, which would throw. The match is by
					// reference, not by key.
					_rslinks.Remove(de.Key);
					return;
				}
			}
		}

		public static RSLinking FindLinkToRS(String aCatName, String aCubeName, String aDimName, String anRsPath, String aParamName)
		{
			if (_rslinks == null) return null;
			String key = FormKey(aCatName, aCubeName, aDimName, anRsPath, aParamName);
			return (RSLinking)_rslinks[key];
		}

		/// <summary>
		/// Returns one path per matching link, so a path linked through several dimensions or
		/// parameters appears more than once; null, not an empty array, when nothing matches.
		/// </summary>
		public static String[] FindLinksToRS(String aCatName, String aCubeName)
		{
			if (_rslinks == null) return null;
			ArrayList paths = new ArrayList();
			RSLinking link;
			foreach (DictionaryEntry de in _rslinks)
			{
				link = (RSLinking)de.Value;
				if (link.CatalogName == aCatName && link.Cube == aCubeName)
				{
					paths.Add(link.Path);
				}
			}
			if (paths.Count > 0)
			{
				return (String[])paths.ToArray(typeof(String));
			}
			return null;
		}

		/// <summary>
		/// Lists the parameter names linked from one dimension to one report path; null when there
		/// are none.
		/// </summary>
		public static String[] FindLinksToRS(String aCatName, String aCubeName, String aDimName, String anRsPath)
		{
			if (_rslinks == null) return null;
			ArrayList pnames = new ArrayList();
			RSLinking link;
			foreach (DictionaryEntry de in _rslinks)
			{
				link = (RSLinking)de.Value;
				if (link.CatalogName == aCatName && link.Cube == aCubeName && link.Dimension == aDimName && link.Path == anRsPath)
				{
					pnames.Add(link.ParameterName);
				}
			}
			if (pnames.Count > 0)
			{
				return (String[])pnames.ToArray(typeof(String));
			}
			return null;
		}

		/// <summary>
		/// Returns the link objects themselves for one report path, so callers can read or change
		/// their settings; null when there are none.
		/// </summary>
		public static RSLinking[] FindLinksToRS(String aCatName, String aCubeName, String anRsPath)
		{
			if (_rslinks == null) return null;
			ArrayList plinks = new ArrayList();
			RSLinking link;
			foreach (DictionaryEntry de in _rslinks)
			{
				link = (RSLinking)de.Value;
				if (link.CatalogName == aCatName && link.Cube == aCubeName && link.Path == anRsPath)
				{
					plinks.Add(link);
				}
			}
			if (plinks.Count > 0)
			{
				return (RSLinking[])plinks.ToArray(typeof(RSLinking));
			}
			return null;
		}

		/// <summary>
		/// The three out arrays are parallel by index: entry i names a report path, its parameter,
		/// and either a value starting with "~" that was not applied or null when the value was set
		/// through IASQLRS.
		/// </summary>
		public static bool SliceChange(string aCatName, string aCubeName, string aDimName, IAEngine.IAUserSession.IAMember aMember, out string[] reportsAffected, out string[] paramNamesAffected, out string[] cellsForParameter)
		{
			// The arrays stay null when no link exists for the dimension. They become empty arrays
			// when links exist but every one resolves to null.
			reportsAffected = cellsForParameter = paramNamesAffected = null;
			if (_rslinks == null) return false;
			ArrayList reports = new ArrayList();
			ArrayList cells = new ArrayList();
			ArrayList pnames = new ArrayList();
			bool found = false;
			RSLinking link;
			foreach (DictionaryEntry de in _rslinks)
			{
				link = (RSLinking)de.Value;
				if (link.CatalogName == aCatName && link.Cube == aCubeName && link.Dimension == aDimName)
				{
					found = true;
					String tempChange = link.ResolveToParameter(aMember);
					if (tempChange != null)
					{
						// A value beginning with "~" is passed back to the caller in cells and is
						// not set as a parameter. For example, links resolving to "~X" and "Q1"
						// give cells ["~X", null], and only the second link's parameter is set.
						if (tempChange.StartsWith(@"~"))
							cells.Add(tempChange);
						else
						{
							IASQLRS.SetParameterValueInAny(link.Path, link.ParameterName, tempChange);
							cells.Add(null);
						}

						reports.Add(link.Path);
						pnames.Add(link.ParameterName);
					}
				}
			}
			// found records that a link exists for the dimension even if none produced a value;
			// the return value still depends on whether any value was produced.
			if (!found) return false;

			reportsAffected = (String[])reports.ToArray(typeof(String));
			cellsForParameter = (String[])cells.ToArray(typeof(String));
			paramNamesAffected = (String[])pnames.ToArray(typeof(String));

			return (reports.Count > 0);
		}

		/// <summary>
		/// Chains to the parameterless constructor so the matcher exists before any property that
		/// forwards to it is used.
		/// </summary>
		public RSLinking(String aCatName, String aCubeName, String aDimName, String anRsPath, String aParamName)
			: this()
		{
			_catalog = aCatName;
			_cube = aCubeName;
			_dim = aDimName;
			_rsPath = anRsPath;
			_rsParam = aParamName;
		}

		public RSLinking()
		{
			_matcher = new LinkMatching();
		}

		/// <summary>
		/// The key is the five strings joined with no separator; Key, CreateLinkToRS, FindLinkToRS
		/// and the XML loader must all build it the same way.
		/// </summary>
		static String FormKey(String _k1, String _k2, String _k3, String _k4, String _k5)
		{
			return _k1 + _k2 + _k3 + _k4 + _k5;
		}

		String Key()
		{
			return FormKey(_catalog, _cube, _dim, _rsPath, _rsParam);
		}

		public String Path
		{
			get
			{
				return _rsPath;
			}
			set
			{
				_rsPath = value;
			}
		}

		public String ParameterName
		{
			get
			{
				return _rsParam;
			}
		}

		public String CatalogName
		{
			get
			{
				return _catalog;
			}
		}

		public String Cube
		{
			get
			{
				return _cube;
			}
		}

		public String Dimension
		{
			get
			{
				return _dim;
			}
		}

		/// <summary>
		/// The four match flags are held on the LinkMatching instance, not on this object; _xmlsave
		/// writes them from there under the Matcher node.
		/// </summary>
		public bool IgnoreCase
		{
			get
			{
				return _matcher.IgnoreCase;
			}
			set
			{
				_matcher.IgnoreCase = value;
			}
		}

		public bool UseCloseMatch
		{
			get
			{
				return _matcher.UseCloseMatch;
			}
			set
			{
				_matcher.UseCloseMatch = value;
			}
		}

		public bool UseRegEx
		{
			get
			{
				return _matcher.UseRegEx;
			}
			set
			{
				_matcher.UseRegEx = value;
			}
		}

		/// <summary>
		/// When set, _lookupParameter returns the member's source string unchanged and the pair
		/// table is ignored.
		/// </summary>
		public bool UseExactMatch
		{
			get
			{
				return _matcher.UseExactMatch;
			}
			set
			{
				_matcher.UseExactMatch = value;
			}
		}

		/// <summary>
		/// When set, the looked-up value is passed with this link's path and parameter to
		/// IASQLRS.ConvertCaptionToValue before it is returned.
		/// </summary>
		public bool ConvertFromCaption
		{
			get
			{
				return _convertFromCaption;
			}
			set
			{
				_convertFromCaption = value;
			}
		}

		public MemberMatchBy MatchBy
		{
			get
			{
				return _matchMemberBy;
			}
			set
			{
				_matchMemberBy = value;
			}
		}

		public String MatchByPropertyName
		{
			get
			{
				return _matchPropertyName;
			}
			set
			{
				_matchPropertyName = value;
			}
		}

		/// <summary>
		/// A later pair with the same source replaces the earlier one; the table is created on
		/// first use.
		/// </summary>
		public void LinkListPair(String from, String to)
		{
			if (_howToMatch == null)
				_howToMatch = new Hashtable();

			_howToMatch[from] = to;
		}

		public void ClearLinkListPairs()
		{
			if (_howToMatch != null)
			{
				_howToMatch.Clear();
			}
		}

		/// <summary>
		/// Row 0 holds sources and row 1 holds results, in Hashtable order. The result is null if
		/// no pair was ever added and a 2 by 0 array after ClearLinkListPairs.
		/// </summary>
		public String[,] LinkListPairs()
		{
			if (_howToMatch == null) return null;

			String[,] pairs = new String[2, _howToMatch.Count];
			int x = 0;
			foreach (DictionaryEntry de in _howToMatch)
			{
				pairs[0,x] = (String) de.Key;
				pairs[1,x] = (String) de.Value;
				x++;
			}
			return pairs;
		}

		/// <summary>
		/// Replaces the pair table with lines of two fields. The separator is chosen from the first
		/// line that splits into exactly two parts and is then used for every later line.
		/// </summary>
		void _linkListPairsFromReader(TextReader sr)
		{
			String line;
			char[] sep = { ',', ';', '\t' };
			char usingSep = '\0';
			
			if (_howToMatch != null)
				_howToMatch.Clear();
			
			while ((line = sr.ReadLine()) != null)
			{
				// Separators are tried in the order comma, semicolon, tab: "a;b,c" splits into two
				// parts on comma, so comma is chosen. Lines read before any separator is chosen
				// are skipped.
				if (usingSep == '\0')
				{
					for (int x = 0; x < sep.Length; x++)
					{
						String[] pair = line.Split(sep[x]);
						if (pair.Length == 2)
						{
							usingSep = sep[x];
							break;
						}
					}
				}
				// Lines with more or fewer than two fields are dropped, and fields are kept
				// untrimmed, so spaces around a separator become part of the key or value.
				if (usingSep > '\0')
				{
					String[] pair = line.Split(usingSep);
					if (pair.Length == 2)
						LinkListPair(pair[0], pair[1]);		
				}
			}			
		}
		
		public void LinkListPairFromText(String aText)
		{
			using (StringReader sr = new StringReader(aText))
			{
				_linkListPairsFromReader(sr);
			}
		}

		/// <summary>
		/// The path is recorded before reading so a saved link reloads its pairs from this file; a
		/// failure during reading leaves the path recorded.
		/// </summary>
		public void LinkListPairFromFile(String aFilePath)
		{
			using (StreamReader sr = new StreamReader(aFilePath))
			{
				_fromFile = aFilePath;
				_linkListPairsFromReader(sr);
			}
		}

		/// <summary>
		/// The query must return exactly two string columns: source, then result. A DBNull or
		/// non-string cell makes the cast throw.
		/// </summary>
		public void LinkListPairFromTable(String s_cnn, String query)
		{
			SqlConnection cnn = new SqlConnection(s_cnn);
			cnn.Open();

			SqlCommand cmd = new SqlCommand();
			cmd.CommandText = query;
			cmd.Connection = cnn;
			SqlDataAdapter adp = new SqlDataAdapter(cmd);

			DataSet ds = new DataSet();
			adp.FillSchema(ds, SchemaType.Mapped);
			adp.Fill(ds);

			// With no table, or a column count other than two, the method returns before clearing,
			// so the existing pairs and the stored connection and query stay as they were.
			if (ds.Tables.Count == 0) return;
			if (ds.Tables[0].Columns.Count != 2) return;

			if (_howToMatch != null)
				_howToMatch.Clear();

			_sqlConnection = s_cnn;
			_sqlQuery = query;

			foreach (DataRow rec in ds.Tables[0].Rows)
			{
				LinkListPair((String)rec[0], (String)rec[1]);
			}

			cnn.Close();
		}

		/// <summary>
		/// The member aMember belongs to the dimension of this RSLinking.  Form the parameter
		/// value for the member by the configured member resolution.
		/// </summary>
		/// <param name="aMember"></param>
		/// <returns></returns>
		public String ResolveToParameter(IAEngine.IAUserSession.IAMember aMember)
		{
			String fromDd = null;
			String value = null;

			// For ByProperty, a missing property name, property set or property leaves fromDd
			// null, and _lookupParameter then yields null.
			switch (MatchBy)
			{
				case RSLinking.MemberMatchBy.ByName:
					fromDd = LinkMatching.ParseUniqueName(aMember.Name);
					break;
				case RSLinking.MemberMatchBy.ByCaption:
					fromDd = aMember.Caption;
					break;
				case RSLinking.MemberMatchBy.ByProperty:
					if (MatchByPropertyName != null)
					{
						IAEngine.IAUserSession.IAUserProperties userProperties = aMember.UserProperties;
						if (userProperties != null)
						{
							IAEngine.IAUserSession.IAUserProperty userProperty = userProperties[MatchByPropertyName];
							if (userProperty != null)
							{
								fromDd = userProperty.Value;
							}
						}
					}
					break;
			}
			
			value = _lookupParameter(fromDd);

			// The conversion runs on the looked-up value even when that value is null.
			if (ConvertFromCaption)
			{
				return IASQLRS.ConvertCaptionToValue(_rsPath, _rsParam, value);
			}
			return value;
		}


		/// <summary>
		/// Resolves a source string in three steps: exact mode returns it as is; otherwise a direct
		/// key lookup; otherwise the first pair whose key matches as a pattern.
		/// </summary>
		String _lookupParameter(String from)
		{
			if (_matcher.UseExactMatch)
			{
				return from;
			}

			// The null check comes after the exact-match test, so in exact mode a null source is
			// returned as null without consulting the table.
			if (_howToMatch == null || from == null) return null;

			String result;

			// This lookup uses the Hashtable's default comparer, so it is case-sensitive even when
			// IgnoreCase is set; case-insensitive sources are caught only by the pattern loop.
			if ((result = (String)_howToMatch[from]) != null)
			{
				return result;
			}

			// Every key is tried as a pattern through FormResult. Hashtable order is not defined,
			// so when several keys match, which result is returned is not fixed.
			foreach (DictionaryEntry de in _howToMatch)
			{
				if ((result = _matcher.FormResult((String)de.Key, from, (String)de.Value)) != null)
				{
					return result;
				}
			}

			return null;
		}

		public static void SaveXML(String toFile)
		{
			IAEngine.IAXmlWriter _xmlw = new IAEngine.IAXmlWriter(toFile);
			_SaveXML(_xmlw);
			_xmlw._close();
		}

		/// <summary>
		/// Returns null instead of an empty saver when there are no links, so callers can tell that
		/// nothing was written.
		/// </summary>
		public static IAEngine.IAXmlSave SaveXML()
		{
			if (_rslinks == null || _rslinks.Count == 0)
				return null;

			IAEngine.IAXmlSave saver = new IAEngine.IAXmlSave();
			RSLinking.SaveXML(saver);
			return saver;
		}

		public static void SaveXML(IAEngine.IAXmlSave saver)
		{
			IAEngine.IAXmlWriter _xmlw = saver._writer();
			_SaveXML(_xmlw);
		}

		/// <summary>
		/// Writes an RSLinkingList node holding one RSLinking node per link and writes nothing when
		/// the registry is empty.
		/// </summary>
		static void _SaveXML(IAEngine.IAXmlWriter _xmlw)
		{
			if (_rslinks == null || _rslinks.Count == 0)
				return;

			_xmlw._node("RSLinkingList");
			RSLinking link;
			foreach (DictionaryEntry de in _rslinks)
			{
				link = (RSLinking)de.Value;
				_xmlw._node("RSLinking");
				link._xmlsave(_xmlw);
				_xmlw._end();
			}
			_xmlw._end();
		}

		/// <summary>
		/// Exceptions from _xmlload are passed to IAReport rather than rethrown; null is returned
		/// when the error block holds no entries.
		/// </summary>
		public IAEngine.IAErrorBlock LoadXML(IAEngine.IAXmlReader _xmlr)
		{
			IAEngine.IAErrorBlock errors = new IAEngine.IAErrorBlock(this);
			try
			{
				_xmlload(_xmlr, errors);
			}
			catch (Exception xe)
			{
				object[] reportThis =
					{ xe, 
						(Object)this, 
						IAEngine.IAEngineEnum.IAExceptionCodes.IA_TXT_EX_RSLXLML,
						"IARSParam - LoadXML",
						xe.Message, 
						true };
				IAEngine.IAReport.__e(reportThis);
			}
			if (errors.Count == 0) return null;
			return errors;
		}

		/// <summary>
		/// Loaded links are added to the current registry without clearing it, so a loaded link
		/// replaces any existing link with the same five key values.
		/// </summary>
		static IAEngine.IAErrorBlock _LoadXML(IAEngine.IAXmlReader _xmlr)
		{
			if (_rslinks == null) 
				_rslinks = new Hashtable();

			IAEngine.IAErrorBlock errors = null;

			if (_xmlr._match("RSLinkingList"))
			{
				while (_xmlr._match("RSLinking"))
				{
					RSLinking link = new RSLinking();
					errors = link.LoadXML(_xmlr);
					// The key is taken after LoadXML has filled the five fields, so the link is
					// stored under the values read from the XML.
					_rslinks[link.Key()] = link;
				}
			}

			return errors;
		}

		public static IAEngine.IAErrorBlock LoadXML(String inFile, bool checkAll)
		{
			IAEngine.IAXmlReader _xmlr = new IAEngine.IAXmlReader(inFile);
			IAEngine.IAErrorBlock errors = _LoadXML(_xmlr);
			_xmlr._close();

			return errors;
		}

		public static IAEngine.IAErrorBlock LoadXML(IAEngine.IAXmlRestore restorer)
		{
			IAEngine.IAXmlReader _xmlr = restorer._reader();
			return _LoadXML(_xmlr);
		}

		public static IAEngine.IAErrorBlock LoadXML(String aString)
		{
			IAEngine.IAXmlReader _xmlr = new IAEngine.IAXmlReader(aString, true);
			IAEngine.IAErrorBlock errors = _LoadXML(_xmlr);
			_xmlr._close();
			return errors;
		}

		/// <summary>
		/// _xmlload reads these nodes back in this same order, so a change to the order or names
		/// here must be matched there.
		/// </summary>
		internal void _xmlsave(IAEngine.IAXmlWriter _xmlw)
		{
			_xmlw._node("SQLRSParam");
			_xmlw._node("LinkFrom");
			_xmlw._pair("Cat", this._catalog);
			_xmlw._pair("Cube", this._cube);
			_xmlw._pair("Dim", this._dim);
			_xmlw._end();
			_xmlw._node("LinkTo");
			_xmlw._pair("Path", this._rsPath);
			_xmlw._pair("Param", this._rsParam);
			_xmlw._end();

			// The file and SQL sources are written even when empty; on load, a non-empty value
			// makes the pairs be read again from that source.
			_xmlw._attr("FromFile", "Name", this._fromFile);
			_xmlw._attr("UseSQL", "Connect", this._sqlConnection, "Query", this._sqlQuery);

			_xmlw._node("Matcher");
			_xmlw._pair("CaseIgnore", Convert.ToString(_matcher.IgnoreCase));
			_xmlw._pair("UseRegex", Convert.ToString(_matcher.UseRegEx));
			_xmlw._pair("CloseMatch", Convert.ToString(_matcher.UseCloseMatch));
			_xmlw._pair("ExactMatch", Convert.ToString(_matcher.UseExactMatch));
			_xmlw._end();

			_xmlw._node("MatchBy");
			_xmlw._pair("By", Convert.ToString(this.MatchBy));
			_xmlw._pair("PropName", this.MatchByPropertyName);
			_xmlw._pair("ConvertToCode", Convert.ToString(this.ConvertFromCaption));
			_xmlw._end();

			// Pairs are written even when they came from a file or query; on load, that source's
			// pairs then replace them.
			if (_howToMatch != null)
			{
				foreach (DictionaryEntry de in _howToMatch)
				{
					_xmlw._attr("HowTo", "k", (String) de.Key, "v", (String) de.Value);
				}
			}
			_xmlw._end();
		}

		/// <summary>
		/// The reader is expected to be at an SQLRSParam node; LinkFrom and LinkTo fill the five
		/// key fields directly through the out arguments.
		/// </summary>
		internal void _xmlload(IAEngine.IAXmlReader _xmlr, IAEngine.IAErrorBlock _errors)
		{
			String x, y, z, q;
			_xmlr._match("SQLRSParam");
			_xmlr._match_multi("LinkFrom", "Cat", out this._catalog, "Cube", out this._cube, "Dim", out this._dim);
			_xmlr._match_multi("LinkTo", "Path", out this._rsPath, "Param", out this._rsParam);
			_xmlr._match("FromFile", "Name", out this._fromFile);
			_xmlr._match_multi("UseSQL", "Connect", out this._sqlConnection, "Query", out this._sqlQuery);
			_xmlr._match_multi("Matcher", "CaseIgnore", out x, "UseRegex", out y, "CloseMatch", out z, "ExactMatch", out q);
			// Convert.ToBoolean returns false for a null string, so a missing flag loads as false.
			this._matcher.IgnoreCase = Convert.ToBoolean(x);
			this._matcher.UseRegEx = Convert.ToBoolean(y);
			this._matcher.UseCloseMatch = Convert.ToBoolean(z);
			this._matcher.UseExactMatch = Convert.ToBoolean(q);

			String convertFromCaption;
			String matchBy;
			_xmlr._match_multi("MatchBy", "By", out matchBy, "PropName", out this._matchPropertyName, "ConvertToCode", out convertFromCaption);
			this.ConvertFromCaption = Convert.ToBoolean(convertFromCaption);
			// A missing or unknown MatchBy value makes Enum.Parse throw, and the link falls back
			// to ByName.
			try
			{
				this.MatchBy = (RSLinking.MemberMatchBy)Enum.Parse(typeof(RSLinking.MemberMatchBy), matchBy);
			}
			catch
			{
				this.MatchBy = RSLinking.MemberMatchBy.ByName;
			}


			this._howToMatch = new Hashtable();
			String key;
			String val;
			while (_xmlr._match_multi("HowTo", "k", out key, "v", out val))
			{
				this._howToMatch[key] = val;
			}

			// A file source is read in preference to SQL; either one clears and replaces the HowTo
			// pairs just read.
			if (this._fromFile != null && this._fromFile.Length > 0)
			{
				this.LinkListPairFromFile(this._fromFile);
			}
			else if (this._sqlConnection != null && this._sqlConnection.Length > 0)
			{
				this.LinkListPairFromTable(this._sqlConnection, this._sqlQuery);
			}
		}
	}

	/// <summary>
	/// Decides whether a pair's key matches a source string and builds the result from the pair's
	/// value, using wildcard, close or regex matching according to its flags.
	/// </summary>
	class LinkMatching
	{

		/// <summary>
		/// Wildcard matching is the default; both delegates are kept so UseCloseMatch can switch
		/// between them.
		/// </summary>
		internal LinkMatching()
		{
			this._willMatch = new MatchMethod(WillMatch);
			this._closeMatch = new MatchMethod(CloseMatch);
			this._matchMethod = this._willMatch;
		}

		/// <summary>
		/// A custom match method set here is replaced by one of the two built-in methods as soon as
		/// UseCloseMatch is set.
		/// </summary>
		internal LinkMatching(MatchMethod _m) : this()
		{
			this._matchMethod = _m;
		}

		bool _ignoreCase = false;
		bool _useCloseMatch = false;
		bool _useRegEx = false;
		bool _useExactMatch = false;

		internal bool IgnoreCase
		{
			get
			{
				return this._ignoreCase;
			}
			set
			{
				this._ignoreCase = value;
			}
		}

		internal bool UseCloseMatch
		{
			get
			{
				return this._useCloseMatch;
			}
			set
			{
				this._useCloseMatch = value;
				this._matchMethod = value ? this._closeMatch : this._willMatch;
			}
		}

		internal bool UseRegEx
		{
			get
			{
				return this._useRegEx;
			}
			set
			{
				this._useRegEx = value;
			}
		}

		internal bool UseExactMatch
		{
			get
			{
				return this._useExactMatch;
			}
			set
			{
				this._useExactMatch = value;
			}
		}

		/// <summary>
		/// Signature shared by WillMatch and CloseMatch; FormResult calls whichever one
		/// _matchMethod currently holds.
		/// </summary>
		internal delegate bool MatchMethod(String aPattern, String from);
		MatchMethod _willMatch;
		MatchMethod _closeMatch;
		MatchMethod _matchMethod;	   

		/// <summary>
		/// Sets _wild to the text the wildcards covered, taken from the original value so case is
		/// kept. A pattern without '*' matches only a value equal to it and yields the whole value.
		/// </summary>
		internal bool WillMatch(String aPattern, String from)
		{
			// Case folding is applied to working copies only; the positions found in them are used
			// to cut captures from the original text.
			String ufrom;
			String upatt;
			if (this._ignoreCase)
			{
				ufrom = from.ToUpper();
				upatt = aPattern.ToUpper();
			}
			else
			{
				ufrom = from;
				upatt = aPattern;
			}

			this._wild = null;

			String[] parts = upatt.Split('*');
			ArrayList wilds = new ArrayList();

			// No '*' in the pattern: the whole value must equal the pattern, and the whole value
			// becomes the single capture.
			if (parts.Length == 1)
			{
				if (ufrom != upatt) return false;
				this._wild = new String[]{ from };
				return true;
			}

			else
			{
				// Each literal part is searched for anywhere after the previous one, not anchored.
				// Pattern "AB*CD" against "xxABfooCDyy" captures "xx", then "foo", and the
				// remainder "yy" is added below.
				int si = 0;
				foreach (String p in parts)
				{
					if ((si = ufrom.IndexOf(p)) > -1)
					{
						String wild = from.Substring(0, si);
						wilds.Add(wild);
						from = from.Substring(si + p.Length);
						ufrom = ufrom.Substring(si + p.Length);
					}
					else
						return false;
				}
				
				// Text left after the last part becomes a final capture only when it is non-empty.
				if (from.Length > 0)
				{
					wilds.Add(from);
				}
				this._wild = (String[]) wilds.ToArray(typeof(String));
				return true;
			}
		}

		/// <summary>
		/// Same ordered-part test as WillMatch without recording captures; a pattern with no '*'
		/// matches only a value equal to it.
		/// </summary>
		internal static bool WildMatch(String aPattern, String from, bool _not_cased)
		{
			
			String ufrom;
			String upatt;
			if (_not_cased)
			{
				ufrom = from.ToUpper();
				upatt = aPattern.ToUpper();
			}
			else
			{
				ufrom = from;
				upatt = aPattern;
			}

			// A leading or trailing '*' yields an empty part, which IndexOf finds at position 0,
			// so it never fails the match.
			String[] parts = upatt.Split('*');

			if (parts.Length == 1) return ufrom == upatt;
			else
			{
				int si = 0;
				foreach (String p in parts)
				{
					if ((si = ufrom.IndexOf(p)) > -1)
					{
						from = from.Substring(si + p.Length);
						ufrom = ufrom.Substring(si + p.Length);
					}
					else
						return false;
				}
				return true;
			}
		}

		/// <summary>
		/// Scores how many '*'-separated parts occur anywhere in the value, in any order, and
		/// ignores IgnoreCase by always comparing in upper case.
		/// </summary>
		internal bool CloseMatch(String aPattern, String from)
		{
			aPattern = aPattern.ToUpper();
			from = from.ToUpper();

			int matches = 0;
			if (aPattern == from) return true;

			String[] parts = aPattern.Split('*');

			foreach (String p in parts)
			{
				if (from.IndexOf(p) > -1)
				{
					matches++;
				}
			}

			// Integer score out of 10 must exceed 6: with 3 parts, 2 found gives 20/3 = 6, so no
			// match, while 3 found gives 10, a match. Without '*', any substring hit scores 10.
			return ((((10 * matches)/parts.Length) > _threashold)? true : false);
		}

		static IAEngine.IAEngineRx.IADigitSeqRx _IADigitSeqRx = new IAEngine.IAEngineRx.IADigitSeqRx();
		static IAEngine.IAEngineRx.IALetterSeqRx _IALetterSeqRx = new IAEngine.IAEngineRx.IALetterSeqRx();
		static IAEngine.IAEngineRx.IACharSeqRx _IACharSeqRx = new IAEngine.IAEngineRx.IACharSeqRx();

		/// <summary>
		/// Collects the full text of each successive match of r over the value, in order of
		/// position.
		/// </summary>
		internal static void ExtractRegex(Regex r, String from, out String[] captures)
		{
			ArrayList cp = new ArrayList();

			for (Match m = r.Match(from); m.Success; m = m.NextMatch())
			{
				cp.Add(m.Groups[0].Captures[0].Value);
			}

			captures = (String[])cp.ToArray(typeof(String));
		}

		internal void ExtractNumbers(String from) { ExtractRegex(_IADigitSeqRx, from, out this._numbers); }
		internal void ExtractItems(String from) { ExtractRegex(_IACharSeqRx, from, out this._items); }
		internal void ExtractNames(String from) { ExtractRegex(_IALetterSeqRx, from, out this._names); }

		String[] _wild;
		String[] _items;
		String[] _numbers;
		String[] _names;
		String _from;
		//these values are used in the evaluator functions which
		//can only take a match as an argument.  These values make
		//the results of match extraction avaliable to the evaluator.

		String _insert_items(Match m) { if (this._items == null) this.ExtractItems(this._from); return this._insert_thing(m, this._items); }
		String _insert_numbers(Match m) { if (this._numbers == null) this.ExtractNumbers(this._from); return this._insert_thing(m, this._numbers); }
		String _insert_names(Match m) { if (this._names == null) this.ExtractNames(this._from); return this._insert_thing(m, this._names); }

		/// <summary>
		/// Returns the braced name only if it equals one of the extracted items, otherwise an empty
		/// string, so it tests for presence rather than looking anything up.
		/// </summary>
		String _insert_strings(Match m)
		{
			if (this._items == null) this.ExtractItems(this._from);

			String key = m.Value.Trim('{', '}');
			foreach (String item in this._items)
			{
				if (item == key) return item;
			}
			return "";
		}

		/// <summary>
		/// Reads the third character of the placeholder as a 1-based index, so both 0 and 1 select
		/// the first element; a value outside the list yields "??". A non-digit there makes
		/// Convert.ToInt32 throw.
		/// </summary>
		String _insert_thing(Match m, String[] _listOf)
		{
			String valnum = m.Value.Substring(2, 1);
			int iValNum = Convert.ToInt32(valnum);

			if (iValNum > 0) iValNum--;
			if (iValNum < _listOf.Length) return _listOf[iValNum];
			return "??";
		}

		static internal IAEngine.IAEngineRx.IAInsertItemRx _r_item = new IAEngine.IAEngineRx.IAInsertItemRx();
		static internal IAEngine.IAEngineRx.IAInsertNumRx _r_num = new IAEngine.IAEngineRx.IAInsertNumRx();
		static internal IAEngine.IAEngineRx.IAInsertNameRx _r_name = new IAEngine.IAEngineRx.IAInsertNameRx();
		static internal IAEngine.IAEngineRx.IAInsertStringRx _r_string = new IAEngine.IAEngineRx.IAInsertStringRx();

		/// <summary>
		/// Returns the result text for a source that matches the pattern, or null. In regex mode
		/// the wildcard and close-match methods are skipped and case is not ignored.
		/// </summary>
		internal String FormResult(String aPattern, String from, String result)
		{
			if (_useRegEx)
			{
				try
				{
					// Match.Result expands standard .NET substitutions such as $1 in the result
					// text; an invalid pattern or substitution ends in the catch and returns null.
					Match m = Regex.Match(from, aPattern);
					if (m != null && m.Success)
						return m.Result(result);
				}
				catch
				{
					return null;
				}
						
			}
			else if (this._matchMethod(aPattern, from))
			{
				// The source and cleared caches are stored on the instance because the evaluators
				// receive only a Match; each list is then extracted at most once per call.
				this._from = from;
				this._items = this._numbers = this._names = null;
				String x;
				// The passes run in order items, numbers, names, strings, each over the output of
				// the one before, so text inserted by an earlier pass is scanned by the later
				// ones.
				x = _r_item.Replace(result, new MatchEvaluator(_insert_items));
				x = _r_num.Replace(x, new MatchEvaluator(_insert_numbers));
				x = _r_name.Replace(x, new MatchEvaluator(_insert_names));
				return _r_string.Replace(x, new MatchEvaluator(_insert_strings));
			}
			return null;
		}

		static internal IAEngine.IAEngineRx.IAParseNameRx _IAParseNameRx = new IAEngine.IAEngineRx.IAParseNameRx();

		/// <summary>
		/// Keeps group 1 of the last match in the value; with no match, or if matching throws, the
		/// input is returned unchanged.
		/// </summary>
		internal static String ParseUniqueName(String from)
		{
			try
			{
				MatchCollection m = _IAParseNameRx.Matches(from);
				foreach (Match match in m)
				{
					from = match.Groups[1].Captures[0].Value;
				}
			}
			catch
			{
			}
			return from;
		}

		internal static String ParseKey(String from)
		{
			try
			{
				Match m = _IAParseNameRx.Match(from);
				// Uses only the first match; when it fails, reading its first capture throws, the
				// catch swallows that, and the input is returned unchanged.
				from = m.Groups[1].Captures[0].Value;
			}
			catch
			{
			}
			return from;
		}

		/// <summary>
		/// Pass mark for CloseMatch on its 0 to 10 score; a score must be strictly greater than
		/// this value.
		/// </summary>
		int _threashold = 6;

	}
}
