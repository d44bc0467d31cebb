/*
 * Writes an exported report to a file, choosing the parser by content. Bytes that
 * RSParseBiff.IsBiffFormat accepts go to RSParseBiff, which also yields a list. Any other input is
 * read as UTF-8 multipart text and copied line by line. Base64 text parts are decoded, their
 * anchor hrefs are rewritten into =IADrillRS(...) formula strings, and the result is re-encoded.
 * The report reference is stored by parseToFile before the rewrite reads it, and the three regex
 * objects are static and shared by every instance.
 */
using System;
using System.Collections;
using IAEngine;

namespace AlteRo
{




	class RSParse
	{
		/// <summary>
		/// Returns the list filled by the BIFF parser, or null when the HTML path is taken.
		/// </summary>
		static internal System.Collections.ArrayList ParseToFile(  string afname , byte[] _a  , string _RSref )
		{

			if ( RSParseBiff.IsBiffFormat(_a) )
			{
				RSParseBiff p = new RSParseBiff();
				System.Collections.ArrayList alist = null;
				p.parseToFile(afname , _a, _RSref, out alist );
				return alist;
			}
			else
			{
				RSParseHTML p = new RSParseHTML();
				p.parseToFile(afname , _a, _RSref );
				return null;
			}
		}
	}


	class RSParseHTML
	{
		/// <summary>
		/// Any captured href parameter containing one of these fragments is dropped from the
		/// drill-down parameter string.
		/// </summary>
		static string[] _notInterestedParams = { "rc:" , "rs:" };

		/// <summary>
		/// Used in sequence: this one finds whole anchors, the next splits an anchor into groups 1
		/// to 3, and the last extracts parameters from group 2.
		/// </summary>
		static IAEngine.IAEngineRx.IAAHRefRx    _IAAHRefRx     = new IAEngine.IAEngineRx.IAAHRefRx();
		static IAEngine.IAEngineRx.IAHRefRx     _IAHRefRx      = new IAEngine.IAEngineRx.IAHRefRx(); 
		static IAEngine.IAEngineRx.IAHRefParamRx _IAHRefParamRx = new IAEngine.IAEngineRx.IAHRefParamRx();

		/// <summary>
		/// Set by parseToFile and read by ConvertHRefs as the first IADrillRS argument, so it must
		/// be set before _makeDrillDowns runs.
		/// </summary>
		private string RSRef;

		internal void parseToFile(  string afname , byte[] _a  , string _RSref )
		{
			RSRef = _RSref;
			System.IO.StreamWriter w =
				new System.IO.StreamWriter( afname );
			_makeDrillDowns(_a, w);	
			w.Flush();
			w.Close();
			return;
		}

		/// <summary>
		/// Scans every anchor in ss and replaces all copies of each anchor's text in the result
		/// with a formula. For example, with delimiter ",", RSRef R, group 3 A, group 1 U and
		/// params "p=1;", the anchor becomes =IADrillRS("R","A","U","p=1;").
		/// </summary>
		private string ConvertHRefs(string ss)
		{
			string xx = ss;

			string delimiter = ",";

			System.Globalization.CultureInfo cultureinfo = IAEngine.IAEngine.LocalCultureInfo;
			string version = IAEngine.IAEngine.ApplicationVersion;
			System.Globalization.TextInfo s = cultureinfo.TextInfo;
			string x = s.ListSeparator;
			System.Globalization.NumberFormatInfo v = cultureinfo.NumberFormat;
			string w = v.NumberDecimalSeparator;

			// Define the delimiter based on the Context of the .xls file

			if (version != "9.0" && version != "10.0")
				delimiter = ",";

			else if (x == w)
			{
				// When the list and decimal separators clash, both branches give ";". Otherwise,
				// for versions "9.0" and "10.0", the culture's list separator is used.
				if (w == ";")
					delimiter = ";";
				else
					delimiter = ";";
			}
			else
				delimiter = x;


			for (
				System.Text.RegularExpressions.Match mmm = _IAAHRefRx.Match( ss ) ;
				mmm.Success ;
				mmm = mmm.NextMatch()
				)
			{

				{
					string speNormal = mmm.Groups[0].Captures[0].Value;
					System.Text.RegularExpressions.Match m1 = _IAHRefRx.Match( speNormal );

					// Needs groups 1 to 3 to exist. An anchor that fails this is left unchanged.
					if ( m1.Success && m1.Groups != null && m1.Groups.Count > 3  )
					{
						string mu = m1.Groups[1].Captures[0].Value;
						string mbody = m1.Groups[2].Captures[0].Value;
						string ap = m1.Groups[3].Captures[0].Value;

						System.Text.RegularExpressions.Match m2 = _IAHRefParamRx.Match(mbody);

						string drParams = "";
						for (  ; m2.Success ; m2 = m2.NextMatch() )
						{
							// Every capture group of every parameter match is appended with a
							// trailing ";". For example, "a=1" and "rs:Format=X" give "a=1;".
							for ( int i = 1 ; i < m2.Groups.Count ; i++ )
							{
								string sValue = m2.Groups[i].Captures[0].Value;

								bool bAdd = true;
								foreach (string sRemove in _notInterestedParams)
								{
									if (sValue.IndexOf(sRemove) > -1)
									{
										bAdd = false;
										break;
									}
								}
								if (bAdd)
								{
									drParams = drParams + m2.Groups[i].Captures[0].Value + ";";
								}
							}
						}

						System.Text.StringBuilder sb = new System.Text.StringBuilder();

						sb.Append("=IADrillRS(");
						sb.Append("\"");
						sb.Append(RSRef);
						sb.Append("\"");
						sb.Append(delimiter);
						sb.Append("\"");
						sb.Append(ap);
						sb.Append("\"");
						sb.Append(delimiter);
						sb.Append("\"");
						sb.Append(mu);
						sb.Append("\"");
						sb.Append(delimiter);
						sb.Append("\"");
						sb.Append(drParams);
						sb.Append("\")");

						// Replace swaps every occurrence, so a later match of the same anchor text
						// finds nothing left to replace.
						xx = xx.Replace(speNormal , sb.ToString());
					}

				}
			}
			return xx;
		}

		/// <summary>
		/// The kind of the current multipart section, taken from its Content-Type line.
		/// </summary>
		private enum isa_blks
		{
			isa_none,
			isa_text,
			isa_bin
		}

		/// <summary>
		/// Every line read by the outer loop is echoed. The body is rewritten only for a section
		/// whose Content-Location line is followed by an empty line.
		/// </summary>
		private void _makeDrillDowns(  byte[] _stream, System.IO.StreamWriter sw)
		{
			string sLine;
			isa_blks eb = isa_blks.isa_none;
			System.Text.UTF8Encoding encoding = new System.Text.UTF8Encoding();

			string s = encoding.GetString(_stream);

			System.IO.StringReader sr = new System.IO.StringReader(s);

			// Read line by line
			while ( ( sLine = sr.ReadLine() ) != null )
			{
				sw.WriteLine( sLine );

				// Multipart Mark
				if ( sLine.StartsWith( "Content-Type" ) )
				{
					// Any Content-Type containing "text" counts as text, and every other type as
					// binary.
					eb = sLine.IndexOf( "text" ) > -1 ? isa_blks.isa_text : isa_blks.isa_bin;
				}
				// Multipart Mark
				else if ( sLine.StartsWith( "Content-Location" ) )
				{
					sLine = sr.ReadLine();

					sw.WriteLine( sLine );
					if ( sLine.Length == 0 )
					{
						switch ( eb )
						{
							case isa_blks.isa_text:
							{
								string sOrg = "";

								bool bLastLine = false;

								// Gathers base64 lines until a "---" boundary (flagged, not
								// added), an empty line, or a line ending in "=" (added).
								while ( ( sLine = sr.ReadLine() ) != null )
								{
									if (   bLastLine = sLine.StartsWith( "---" ) )
										break;
									else
										sOrg += sLine ;

									if ( sLine.Length == 0 || sLine[ sLine.Length- 1 ] == '=' )
										break;
								}

								if ( sOrg.Length > 0 )
								{
									// An invalid base64 body throws FormatException here, which is
									// not caught in this class.
									byte[] bytes = System.Convert.FromBase64String(sOrg);

									string sText = encoding.GetString(bytes);

									string sOrg1 = ConvertHRefs(sText);

									bytes = encoding.GetBytes( sOrg1 );

									sOrg = System.Convert.ToBase64String( bytes );


									// The new base64 is written in 512-character lines with the
									// remainder unterminated. For example, 1100 characters give
									// two full lines and then 76 characters.
									int l = sOrg.Length;
									int p = 0;

									while ( l > 512 )
									{
										sw.WriteLine( sOrg.Substring(p , 512) );
										p += 512;
										l -= 512;
									}
									if ( l > 0  )
										sw.Write( sOrg.Substring(p , l) );

									while ( (l & 3 ) != 0 )
									{
										sw.Write( "=" );
										l--;
									}						

									// Ends the body line. The boundary line was consumed by the
									// inner read, so it is written again here.
									sw.WriteLine( "" );
									if ( bLastLine )
										sw.WriteLine( sLine );
								}
							}
							break;

							// A binary body is copied unchanged until an empty line or a line
							// ending in "=".
							case isa_blks.isa_bin:
							{
								// Write them as they are. We'll need optimization 
								// to avoid lasting1 string which is a string like ======
								while ( ( sLine = sr.ReadLine() ) != null )
								{
									sw.WriteLine( sLine );
									if ( sLine.Length == 0 || sLine[ sLine.Length- 1 ] == '=' )
										break;
								}
							}
							break;
						}
					}
				}

			}
			sr.Close();
		}
	}

}
