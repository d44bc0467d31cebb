/*
 * Exposes a COM-visible class whose methods each forward a call to a lazily created
 * IABridge.IABridge instance, passing a by-ref object that the bridge fills, and turn that object
 * into a return value. Every call first creates the bridge if the shared field is still null, so
 * whichever method runs first creates the instance and all later calls reuse it. Most methods
 * return the response's text, or one of the fixed strings "IABridge returns null", "IABridge Not
 * Loaded" or "IABridge Library Not Loaded". The two cell-value methods also decode a one-letter
 * "I" or "S" prefix on the response. Static register and unregister hooks add and remove a
 * "Programmable" subkey under the class's CLSID key.
 */
using System;
using System.Collections.Generic;

using System.Runtime.InteropServices;
using Microsoft.Win32;      // for the Registry class

namespace VelviBex
{
    /// <summary>
    /// The Guid, ProgId and AutoDual class interface fix the COM identity and expose every public
    /// method by name through a dual interface, so callers can bind to these uppercase methods
    /// either early or late.
    /// </summary>
    [Guid("8BD80877-429B-4d61-A5DC-FF58223CC195")]
    [ClassInterface(ClassInterfaceType.AutoDual)]
    [ComVisible(true)]
    [ProgId("VelviBex.XLLFunctions")]
    public class XLLFunctions
    {
        /// <summary>
        /// COM activation needs a public parameterless constructor; the bridge is not created here
        /// but on the first method call.
        /// </summary>
        public XLLFunctions()
        {
        }

        /// <summary>
        /// The one bridge instance shared by all methods; it stays null until some method runs, and
        /// nothing shown sets it back to null, so the same instance serves every later call on this
        /// object.
        /// </summary>
        private IABridge.IABridge theFuncs;

        /// <summary>
        /// Runs when the assembly is registered for COM, after the standard CLSID entries have been
        /// written for the type.
        /// </summary>
        [ComRegisterFunctionAttribute]
        public static void RegisterFunction(Type type)
        {
            // CreateSubKey opens the key if it already exists, so registering twice leaves a
            // single subkey and does not throw.
            Registry.ClassesRoot.CreateSubKey(GetSubKeyName(type));
        }

        [ComUnregisterFunctionAttribute]
        public static void UnregisterFunction(Type type)
        {
            // Passing false means a missing subkey is ignored rather than raising an exception, so
            // unregistering twice is harmless; only the Programmable subkey is removed here.
            Registry.ClassesRoot.DeleteSubKey(GetSubKeyName(type), false);
        }

        /// <summary>
        /// Builds the path under HKEY_CLASSES_ROOT that both registration hooks use, so the key
        /// they add and the key they remove always match.
        /// </summary>
        private static string GetSubKeyName(Type type)
        {
            // Guid.ToString gives the hyphenated form without braces, so braces are added and the
            // text is upper-cased; for this class the result is
            // CLSID\{8BD80877-429B-4D61-A5DC-FF58223CC195}\Programmable.
            string s = @"CLSID\{" + type.GUID.ToString().ToUpper() + @"}\Programmable";

            return s;
        }


        /// <summary>
        /// Forwards a menu-click notification to the bridge; nothing is read back from it.
        /// </summary>
        public bool MENUCLICKED()
        {
            // The same lazy-creation step opens every method: whichever method is called first
            // creates the bridge, and later calls reuse that instance.
            if (theFuncs == null)
                theFuncs = new IABridge.IABridge();

            if (theFuncs != null)
                theFuncs.bmenuClicked();
            else
                System.Windows.Forms.MessageBox.Show("IABridge Library Not Loaded", "Error", System.Windows.Forms.MessageBoxButtons.OK, System.Windows.Forms.MessageBoxIcon.Warning);
            // Returns true after either branch, so the caller cannot learn from the result whether
            // the bridge handled the click.
            return true;
        }

        /// <summary>
        /// Asks the bridge for a column member's name by dimension and member position and returns
        /// the response's ToString text.
        /// </summary>
        public string COLMEMBERNAME(string queryName, int DimensionNumber, int MemberNumber)
        {
            // The bridge writes its answer into this by-ref object; it starts as null so a call
            // that writes nothing is reported as "IABridge returns null".
            object theResp = null;
            if (theFuncs == null)
                theFuncs = new IABridge.IABridge();

            if (theFuncs != null)
            {
                // The indexes are passed through unchanged; any range checking is left to the
                // bridge.
                theFuncs.bCOLMEMBERNAME(queryName, DimensionNumber, MemberNumber, ref theResp);
                // A null response yields the fixed text "IABridge returns null" rather than an
                // empty string, so callers can tell it apart from an empty answer.
                if (theResp != null)
                    return theResp.ToString();
                else
                    return "IABridge returns null";
            }
            else
                return "IABridge Not Loaded";
        }

        /// <summary>
        /// Same flow as COLMEMBERNAME, but for the row axis through bROWMEMBERNAME.
        /// </summary>
        public string ROWMEMBERNAME(string queryName, int DimensionNumber, int MemberNumber)
        {
            object theResp = null;
            if (theFuncs == null)
                theFuncs = new IABridge.IABridge();

            if (theFuncs != null)
            {
                theFuncs.bROWMEMBERNAME(queryName, DimensionNumber, MemberNumber, ref theResp);
                if (theResp != null)
                    return theResp.ToString();
                else
                    return "IABridge returns null";
            }
            else
                return "IABridge Not Loaded";
        }

        /// <summary>
        /// Passes a query name and a name to bDIMENSIONNAME and returns the response text, or a
        /// fixed message when the response is null.
        /// </summary>
        public string DIMENSIONNAME(string queryName, string Name)
        {
            object theResp = null;
            if (theFuncs == null)
                theFuncs = new IABridge.IABridge();

            if (theFuncs != null)
            {
                theFuncs.bDIMENSIONNAME(queryName, Name, ref theResp);
                if (theResp != null)
                    return theResp.ToString();
                else
                    return "IABridge returns null";
            }
            else
                return "IABridge Not Loaded";
        }

        /// <summary>
        /// Returns the bridge's answer for one dimension of the query via bPAGEVALUE; PAGEVALUENAME
        /// further down uses the same arguments with a different bridge call.
        /// </summary>
        public string PAGEVALUE(string queryName, string dimName)
        {
            object theResp = null;
            if (theFuncs == null)
                theFuncs = new IABridge.IABridge();

            if (theFuncs != null)
            {
                theFuncs.bPAGEVALUE(queryName, dimName, ref theResp);
                if (theResp != null)
                    return theResp.ToString();
                else
                    return "IABridge returns null";
            }
            else
                return "IABridge Not Loaded";
        }

        /// <summary>
        /// Takes only the query name; the result is the response's ToString text or "IABridge
        /// returns null".
        /// </summary>
        public string REPEMPTYSETTING(string queryName)
        {
            object theResp = null;
            if (theFuncs == null)
                theFuncs = new IABridge.IABridge();

            if (theFuncs != null)
            {
                theFuncs.bREPEMPTYSETTING(queryName, ref theResp);
                if (theResp != null)
                    return theResp.ToString();
                else
                    return "IABridge returns null";
            }
            else
                return "IABridge Not Loaded";
        }

        /// <summary>
        /// Unlike its neighbours, this method puts a single leading space before a non-null
        /// response, so an answer "X" comes back as " X"; the fixed error strings get no space.
        /// </summary>
        public string REPFILTERSETTING(string queryName, int filterSetNumber)
        {
            object theResp = null;
            if (theFuncs == null)
                theFuncs = new IABridge.IABridge();

            if (theFuncs != null)
            {
                theFuncs.bREPFILTERSETTING(queryName, filterSetNumber, ref theResp);
                if (theResp != null)
                    return " " + theResp.ToString();
                else
                    return "IABridge returns null";
            }
            else
                return "IABridge Not Loaded";
        }

        /// <summary>
        /// Same one-argument pattern as REPEMPTYSETTING, using bREPORTTITLE.
        /// </summary>
        public string REPORTTITLE(string queryName)
        {
            object theResp = null;
            if (theFuncs == null)
                theFuncs = new IABridge.IABridge();

            if (theFuncs != null)
            {
                theFuncs.bREPORTTITLE(queryName, ref theResp);
                if (theResp != null)
                    return theResp.ToString();
                else
                    return "IABridge returns null";
            }
            else
                return "IABridge Not Loaded";
        }

        /// <summary>
        /// Same one-argument pattern, using bREPSORTSETTING.
        /// </summary>
        public string REPSORTSETTING(string queryName)
        {
            object theResp = null;
            if (theFuncs == null)
                theFuncs = new IABridge.IABridge();

            if (theFuncs != null)
            {
                theFuncs.bREPSORTSETTING(queryName, ref theResp);
                if (theResp != null)
                    return theResp.ToString();
                else
                    return "IABridge returns null";
            }
            else
                return "IABridge Not Loaded";
        }

        /// <summary>
        /// Same one-argument pattern, using bBLANKROWCELL.
        /// </summary>
        public string BLANKROWCELL(string queryName)
        {
            object theResp = null;
            if (theFuncs == null)
                theFuncs = new IABridge.IABridge();

            if (theFuncs != null)
            {
                theFuncs.bBLANKROWCELL(queryName, ref theResp);
                if (theResp != null)
                    return theResp.ToString();
                else
                    return "IABridge returns null";
            }
            else
                return "IABridge Not Loaded";
        }

        /// <summary>
        /// Same result as BLANKROWCELL but for bBLANKCOLCELL; the response object is declared
        /// inside the branch here.
        /// </summary>
        public string BLANKCOLCELL(string queryName)
        {
            if (theFuncs == null)
                theFuncs = new IABridge.IABridge();

            if (theFuncs != null)
            {
                object theResp = null;
                theFuncs.bBLANKCOLCELL(queryName, ref theResp);
                // Null maps to the same "IABridge returns null" text that the if/else form
                // produces in the other methods.
                return theResp != null ? theResp.ToString() : "IABridge returns null";
            }
            else
                return "IABridge Not Loaded";
        }

        /// <summary>
        /// Tags each member argument by type before calling the bridge and decodes a type-tagged
        /// response, so the caller gets back a decimal for numeric cells and a string otherwise.
        /// </summary>
        public object CELLVALUEXY(string queryName, 
                                    string rowMembers, string colMembers )
        {
            object theResp = null;
            if (theFuncs == null)
                theFuncs = new IABridge.IABridge();

            // These defaults are only returned to use if the bridge branch is skipped; inside it
            // both values are always overwritten.
            string RM = "I-1";
            string CM = "I-1";

            if (theFuncs != null)
            {
                try
                {
                    // int.Parse only decides the tag; the parsed number is discarded and the
                    // original text is kept, so "3" becomes "I3". Null input raises
                    // ArgumentNullException and a value such as "99999999999" raises
                    // OverflowException, and neither is caught here, so both reach the caller.
                    int temp = int.Parse(rowMembers);
                    RM = "I"+rowMembers;
                }
                catch (System.FormatException )
                {
                    // Text that is not an integer is tagged as a string, so "Total" becomes
                    // "STotal" and "1.5" becomes "S1.5".
                    RM = "S"+rowMembers;
                }

                try
                {
                    int temp = int.Parse(colMembers);
                    CM = "I" + colMembers;
                }
                catch (System.FormatException )
                {
                    CM = "S" + colMembers;
                }

                // The bridge receives the tagged values and answers in the same scheme: a leading
                // "I" for numbers and "S" for strings.
                theFuncs.bCELLVALUEXY(queryName, RM, CM, ref theResp);
                if (theResp != null)
                {
                    string theCellValue = theResp.ToString();
                    // For an "I" answer the prefix is removed and the rest is parsed with the
                    // current culture.
                    if (theCellValue.StartsWith("I"))
                    {
                        theCellValue = theCellValue.Remove(0, 1);
                        decimal outp;
                        // decimal.TryParse with its default style accepts signs, separators and a
                        // decimal point but not an exponent, so "I2.5" returns 2.5m directly.
                        if (!decimal.TryParse(theCellValue, out outp))
                        {
                            // Exponent forms fall back to float, so "1.5E-3" becomes 0.0015m; the
                            // float step keeps only about seven significant digits, float.Parse
                            // throws on text neither parser accepts, and Convert.ToDecimal throws
                            // OverflowException for values beyond the decimal range.
                            float tempF = float.Parse(theCellValue);
                            outp = Convert.ToDecimal(tempF);
                        }
                        return outp;
                    }
                    else if (theCellValue.StartsWith("S"))
                    {
                        // A string answer loses its "S" prefix, so "SNorth" is returned as
                        // "North".
                        return theCellValue.Remove(0, 1);
                    }
                    else
                    {
                        // An answer with neither prefix, including an empty string, is returned
                        // unchanged.
                        return theCellValue;
                    }
                }
                else
                    return "IABridge returns null";
            }
            else
                return "IABridge Not Loaded";
        }

        /// <summary>
        /// Fetches one cell for a member list with a formatting flag and always returns text; it
        /// decodes the same "I"/"S" prefixes as CELLVALUEXY but keeps numbers as strings.
        /// </summary>
        public string CELLVALUECUBE(string queryName, string members, 
                                    int formatted)
        {
            // Starts as a single space; every path that reaches the final return overwrites it.
            string theResp = " ";
            object outResp = null;

            if (theFuncs == null)
                theFuncs = new IABridge.IABridge();

            if (theFuncs != null)
            {
                // The formatted flag is passed through as an int and has no effect on the decoding
                // below.
                theFuncs.bCELLVALUECUBE(queryName, members, formatted, 
                                                                ref outResp);
                if (outResp != null)
                {
                    theResp = outResp.ToString();
                    // An "I" answer is returned without its prefix, so "I42.5" gives "42.5".
                    if (theResp.StartsWith("I"))
                    {
                        theResp = theResp.Substring(1);
                        // The parse only checks the text; text that is not a number, such as
                        // "Iabc", makes double.Parse throw and the exception reaches the caller.
                        double tempD = double.Parse(theResp);
                    }
                    else if(theResp.StartsWith ("S"))
                    {
                        // A string answer keeps a leading space in place of its prefix, so
                        // "SNorth" gives " North".
                        theResp = " " + theResp.Substring(1);
                    }
                    else
                    {
                        // An answer with neither prefix becomes a single space, whatever its text
                        // was.
                        theResp = " ";
                    }
                }
                else
                    return "IABridge returns null";
            }
            else
                return "IABridge Library Not Loaded";
            return theResp;
        }

        /// <summary>
        /// From here on each method uses the same flow: lazily create the bridge, call one bridge
        /// method, and return the response text, with an empty string if ToString gives null,
        /// "IABridge returns null" for a null response, and "IABridge Library Not Loaded" in the
        /// other branch.
        /// </summary>
        public string MEMBERNAME(string queryName, string name)
        {
            string rString;
            object theResp = null;

            if (theFuncs == null)
                theFuncs = new IABridge.IABridge();

            if (theFuncs != null)
            {
                theFuncs.bMEMBERNAME(queryName, name, ref theResp);
                if (theResp != null)
                {
                    rString =  theResp.ToString();
                    // ToString may return null for some objects; this maps that case to an empty
                    // string so callers do not get null back.
                    return rString == null ? "" : rString;
                }
                else
                    return "IABridge returns null";
            }
            else
                return "IABridge Library Not Loaded";
        }

        /// <summary>
        /// Row-axis lookup by dimension and member position through bROWMEMBERCODE.
        /// </summary>
        public string ROWMEMBERCODE(string queryName, 
                            int dimensionNumber, int memberNumber)
        {
            string rString;
            object theResp = null;

            if (theFuncs == null)
                theFuncs = new IABridge.IABridge();

            if (theFuncs != null)
            {
                theFuncs.bROWMEMBERCODE(queryName, 
                                        dimensionNumber, memberNumber, 
                                        ref theResp);
                if (theResp != null)
                {
                    rString =  theResp.ToString();
                    return rString == null ? "" : rString;
                }
                else
                    return "IABridge returns null";
            }
            else
                return "IABridge Library Not Loaded";
        }

        /// <summary>
        /// Column-axis counterpart of ROWMEMBERCODE through bCOLMEMBERCODE.
        /// </summary>
        public string COLMEMBERCODE(string queryName, int dimensionNumber, 
                                    int memberNumber)
        {
            string rString;
            object theResp = null;

            if (theFuncs == null)
                theFuncs = new IABridge.IABridge();

            if (theFuncs != null)
            {
                theFuncs.bCOLMEMBERCODE(queryName, dimensionNumber, 
                                        memberNumber, ref theResp);
                if (theResp != null)
                {
                    rString =  theResp.ToString();
                    return rString == null ? "" : rString;
                }
                else
                    return "IABridge returns null";
            }
            else
                return "IABridge Library Not Loaded";
        }

        /// <summary>
        /// Takes only a member position and no dimension number, passing both arguments to
        /// bCONCATROWNAME.
        /// </summary>
        public string CONCATROWNAME(string queryName, int memberNumber)
        {
            string rString;
            object theResp = null;

            if (theFuncs == null)
                theFuncs = new IABridge.IABridge();

            if (theFuncs != null)
            {
                theFuncs.bCONCATROWNAME(queryName, memberNumber, ref theResp);
                if (theResp != null)
                {
                    rString =  theResp.ToString();
                    return rString == null ? "" : rString;
                }
                else
                    return "IABridge returns null";
            }
            else
                return "IABridge Library Not Loaded";
        }

        /// <summary>
        /// Passes a member string to bQUALIFIEDMEMBERNAME and returns whatever text the bridge
        /// sets.
        /// </summary>
        public string QUALIFIEDMEMBERNAME(string queryName, string member)
        {
            string rString;
            object theResp = null;

            if (theFuncs == null)
                theFuncs = new IABridge.IABridge();

            if (theFuncs != null)
            {

                theFuncs.bQUALIFIEDMEMBERNAME(queryName, member, ref theResp);

                if (theResp != null)
                {
                    rString =  theResp.ToString();
                    return rString == null ? "" : rString;
                }
                else
                    return "IABridge returns null";
            }
            else
                return "IABridge Library Not Loaded";
        }

        /// <summary>
        /// The count comes back as text, not as a number; callers must parse it themselves.
        /// </summary>
        public string MAXROWS(string queryName)
        {
            string rString;
            object theResp = null;

            if (theFuncs == null)
                theFuncs = new IABridge.IABridge();

            if (theFuncs != null)
            {
                theFuncs.bMAXROWS(queryName, ref theResp);
                if (theResp != null)
                {
                    rString =  theResp.ToString();
                    return rString == null ? "" : rString;
                }
                else
                    return "IABridge returns null";
            }
            else
                return "IABridge Library Not Loaded";
        }

        /// <summary>
        /// Same as MAXROWS for the column count, through bMAXCOLS.
        /// </summary>
        public string MAXCOLS(string queryName)
        {
            string rString;
            object theResp = null;

            if (theFuncs == null)
                theFuncs = new IABridge.IABridge();

            if (theFuncs != null)
            {
                theFuncs.bMAXCOLS(queryName, ref theResp);
                if (theResp != null)
                {
                    rString =  theResp.ToString();
                    return rString == null ? "" : rString;
                }
                else
                    return "IABridge returns null";
            }
            else
                return "IABridge Library Not Loaded";
        }

        /// <summary>
        /// Same text-returning pattern through bMAXCOLLEVELS.
        /// </summary>
        public string MAXCOLLEVELS(string queryName)
        {
            string rString;
            object theResp = null;

            if (theFuncs == null)
                theFuncs = new IABridge.IABridge();

            if (theFuncs != null)
            {
                theFuncs.bMAXCOLLEVELS(queryName, ref theResp);
                if (theResp != null)
                {
                    rString =  theResp.ToString();
                    return rString == null ? "" : rString;
                }
                else
                    return "IABridge returns null";
            }
            else
                return "IABridge Library Not Loaded";
        }

        /// <summary>
        /// Same text-returning pattern through bMAXROWLEVELS.
        /// </summary>
        public string MAXROWLEVELS(string queryName)
        {
            string rString;
            object theResp = null;

            if (theFuncs == null)
                theFuncs = new IABridge.IABridge();

            if (theFuncs != null)
            {
                theFuncs.bMAXROWLEVELS(queryName, ref theResp);
                if (theResp != null)
                {
                    rString =  theResp.ToString();
                    return rString == null ? "" : rString;
                }
                else
                    return "IABridge returns null";
            }
            else
                return "IABridge Library Not Loaded";
        }

        /// <summary>
        /// Same arguments as PAGEVALUE, but it calls bPAGEVALUENAME and maps a null ToString result
        /// to an empty string.
        /// </summary>
        public string PAGEVALUENAME(string queryName, string dimName)
        {
            string rString;
            object theResp = null;

            if (theFuncs == null)
                theFuncs = new IABridge.IABridge();

            if (theFuncs != null)
            {
                theFuncs.bPAGEVALUENAME(queryName, dimName, ref theResp);
                if (theResp != null)
                {
                    rString =  theResp.ToString();
                    return rString == null ? "" : rString;
                }
                else
                    return "IABridge returns null";
            }
            else
                return "IABridge Library Not Loaded";
        }

        /// <summary>
        /// Looks up a named property of a member given as a string through bMEMBERPROPERTY.
        /// </summary>
        public string MEMBERPROPERTY(string queryName, string member, 
                                    string propertyName)
        {
            string rString;
            object theResp = null;

            if (theFuncs == null)
                theFuncs = new IABridge.IABridge();

            if (theFuncs != null)
            {
                theFuncs.bMEMBERPROPERTY(queryName, member, propertyName, 
                                                        ref theResp);
                if (theResp != null)
                {
                    rString =  theResp.ToString();
                    return rString == null ? "" : rString;
                }
                else
                    return "IABridge returns null";
            }
            else
                return "IABridge Library Not Loaded";
        }

        /// <summary>
        /// Property lookup for a row member chosen by dimension and member position.
        /// </summary>
        public string ROWMEMBERPROPERTY(string queryName, int dimensionNumber, 
                                    int memberNumber, string propertyName)
        {
            string rString;
            object theResp = null;

            if (theFuncs == null)
                theFuncs = new IABridge.IABridge();

            if (theFuncs != null)
            {
                theFuncs.bROWMEMBERPROPERTY(queryName, dimensionNumber, 
                                memberNumber, propertyName, ref theResp);
                if (theResp != null)
                {
                    rString =  theResp.ToString();
                    return rString == null ? "" : rString;
                }
                else
                    return "IABridge returns null";
            }
            else
                return "IABridge Library Not Loaded";
        }

        /// <summary>
        /// Column-axis counterpart of ROWMEMBERPROPERTY.
        /// </summary>
        public string COLMEMBERPROPERTY(string queryName, int dimensionNumber, 
                                    int memberNumber, string propertyName)
        {
            string rString;
            object theResp = null;

            if (theFuncs == null)
                theFuncs = new IABridge.IABridge();

            if (theFuncs != null)
            {
                theFuncs.bCOLMEMBERPROPERTY(queryName, dimensionNumber, 
                memberNumber, propertyName, ref theResp);
                if (theResp != null)
                {
                    rString =  theResp.ToString();
                    return rString == null ? "" : rString;
                }
                else
                    return "IABridge returns null";
            }
            else
                return "IABridge Library Not Loaded";
        }

        /// <summary>
        /// Sends the query name and error text to bQUERYERROR and returns whatever text the bridge
        /// sets.
        /// </summary>
        public string QUERYERROR(string queryName, string theError)
        {
            string rString;
            object theResp = null;

            if (theFuncs == null)
                theFuncs = new IABridge.IABridge();

            if (theFuncs != null)
            {
                theFuncs.bQUERYERROR(queryName, theError, ref theResp);
                if (theResp != null)
                {
                    rString =  theResp.ToString();
                    return rString == null ? "" : rString;
                }
                else
                    return "IABridge returns null";
            }
            else
                return "IABridge Library Not Loaded";
        }

        /// <summary>
        /// The four strings go to bIADRILLRS in the order received; the first is a report name
        /// rather than a query name.
        /// </summary>
        public string IADRILLRS(string repName, string display, 
                                string report, string drill)
        {
            string rString;
            object theResp = null;

            if (theFuncs == null)
                theFuncs = new IABridge.IABridge();

            if (theFuncs != null)
            {
                theFuncs.bIADRILLRS(repName, display, report, drill, ref theResp);
                if (theResp != null)
                {
                    rString = theResp.ToString();
                    return rString == null ? "" : rString;
                }
                else
                    return "IABridge returns null";
            }
            else
                return "IABridge Library Not Loaded";
        }

        /// <summary>
        /// The bridge call here has no response argument, so nothing is read back from it.
        /// </summary>
        public string IASetMQ(string queueName)
        {
            if (theFuncs == null)
                theFuncs = new IABridge.IABridge();

            if (theFuncs != null)
            {
                theFuncs.bIASetMQ(queueName);
                // An empty string signals that the call was made; it does not reflect any result
                // from the bridge.
                return "";
            }
            else
                return "IABridge Library Not Loaded";
        }

        /// <summary>
        /// Column member formula lookup by dimension and member position through bCOLMEMBERFORMULA.
        /// </summary>
        public string COLMEMBERFORMULA(string queryName, 
                                            int dimensionNumber, 
                                            int memberNumber)
        {
            string rString;
            object theResp = null;

            if (theFuncs == null)
                theFuncs = new IABridge.IABridge();

            if (theFuncs != null)
            {
                theFuncs.bCOLMEMBERFORMULA(queryName, dimensionNumber, 
                                        memberNumber, ref theResp);
                if (theResp != null)
                {
                    rString = theResp.ToString();
                    return rString == null ? "" : rString;
                }
                else
                    return "IABridge returns null";
            }
            else
                return "IABridge Library Not Loaded";
        }

        /// <summary>
        /// Row-axis counterpart of COLMEMBERFORMULA through bROWMEMBERFORMULA.
        /// </summary>
        public string ROWMEMBERFORMULA(string queryName, 
                                            int dimensionNumber, 
                                            int memberNumber)
        {
            string rString;
            object theResp = null;

            if (theFuncs == null)
                theFuncs = new IABridge.IABridge();

            if (theFuncs != null)
            {
                theFuncs.bROWMEMBERFORMULA(queryName, dimensionNumber, 
                                        memberNumber, ref theResp);
                if (theResp != null)
                {
                    rString = theResp.ToString();
                    return rString == null ? "" : rString;
                }
                else
                    return "IABridge returns null";
            }
            else
                return "IABridge Library Not Loaded";
        }

        /// <summary>
        /// Creates the bridge if it does not exist yet, even though the only thing done with it is
        /// the quit call.
        /// </summary>
        public void IAQuit()
        {
            if (theFuncs == null)
                theFuncs = new IABridge.IABridge();

            // The field keeps its reference after the quit call, so a later method on this object
            // reuses the same bridge instance instead of creating a new one.
            if (theFuncs != null)
               theFuncs.bIAQuit();
        }

    }

}
