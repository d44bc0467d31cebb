/*
 * Exposes report-query functions to COM clients by forwarding each call to a single
 * IAReportFunctions instance created with the bridge. Every value-returning method hands its
 * result back through the ref object parameter instead of a return value, so a late-bound caller
 * receives it as a by-reference VARIANT. The MAX* methods are the only ones that reshape a result,
 * turning an int count into its string form. The bmenuClicked, bIASetMQ and bIAQuit methods pass
 * their call on and return nothing.
 */
using System.Runtime.InteropServices;
using IAReportClasses;

namespace IABridge
{
	/// <summary>
	/// AutoDual generates a class interface from this class's public members in declaration order,
	/// so moving or inserting methods changes that layout for early-bound clients; the ProgId is
	/// the name script clients pass to create the object.
	/// </summary>
	[ClassInterface(ClassInterfaceType.AutoDual), ComVisible(true), ProgId("IABridge.IABridge")]
	public class IABridge : IIABridge
	{
	    /// <summary>
	    /// Owned by this bridge alone; any state the report functions keep between calls lives here
	    /// for as long as the COM object is alive.
	    /// </summary>
	    private IAReportFunctions theFuncs;
		/// <summary>
		/// COM activation needs this public parameterless constructor; the functions object is
		/// created here so every method can use it without a null check.
		/// </summary>
		public IABridge()
		{
			theFuncs = new IAReportFunctions();
		}

	    /// <summary>
	    /// The row and column member strings reach CELLVALUEXY unchanged, and whatever object it
	    /// returns is placed in o.
	    /// </summary>
	    public void bCELLVALUEXY(string queryName, string rowMembers, string colMembers, ref object o)
		{
		    o = theFuncs.CELLVALUEXY(queryName, rowMembers, colMembers);
		}

		/// <summary>
		/// formatted stays an int, not a bool, so COM clients can pass a plain integer flag; it is
		/// handed to CELLVALUECUBE as is.
		/// </summary>
		public void bCELLVALUECUBE(string queryName, string members,  int formatted, ref object o)
		{
            o = theFuncs.CELLVALUECUBE(queryName, members, formatted);
		}

		public void bDIMENSIONNAME( string queryName, string name, ref object o )
		{
            o = theFuncs.DIMENSIONNAME(queryName, name);
		}

		public void bBLANKROWCELL( string queryName, ref object o )
		{
			o = theFuncs.BLANKROWCELL( queryName );
		}

		public void bBLANKCOLCELL( string queryName, ref object o )
		{
			o = theFuncs.BLANKCOLCELL(queryName);
		}

		public void bMEMBERNAME( string queryName, string name, ref object o )
		{
			o = theFuncs.MEMBERNAME( queryName, name );
		}

		/// <summary>
		/// Passes a menu event to the report functions; no result comes back to the caller.
		/// </summary>
		public void bmenuClicked( )
		{
			theFuncs.menuClicked();
		}

		/// <summary>
		/// dimensionNumber and memberNumber are passed through without range checks, so any bounds
		/// rules are those of ROWMEMBERNAME.
		/// </summary>
		public void bROWMEMBERNAME(string queryName, int dimensionNumber, int memberNumber, ref object o)
		{
            o = theFuncs.ROWMEMBERNAME(queryName, dimensionNumber, memberNumber );
		}

        public void bROWMEMBERCODE(string queryName, int dimensionNumber, int memberNumber, ref object o)
        {
            o = theFuncs.ROWMEMBERCODE(queryName, dimensionNumber, memberNumber);
        }

        public void bCOLMEMBERCODE(string queryName, int dimensionNumber, int memberNumber, ref object o)
        {
            o = theFuncs.COLMEMBERCODE(queryName, dimensionNumber, memberNumber);
        }

		public void bCOLMEMBERNAME(string queryName, int dimensionNumber, int memberNumber, ref object o)
		{
            o = theFuncs.COLMEMBERNAME(queryName, dimensionNumber, memberNumber );
		}

        /// <summary>
        /// Takes only a member number, with no dimension number, matching the signature of
        /// CONCATROWNAME.
        /// </summary>
        public void bCONCATROWNAME(string queryName, int memberNumber, ref object o)
        {
            o = theFuncs.CONCATROWNAME(queryName, memberNumber);
        }

        public void bQUALIFIEDMEMBERNAME(string queryName, string member, ref object o)
        {
            o = theFuncs.QUALIFIEDMEMBERNAME(queryName, member);
        }

		public void bPAGEVALUE( string queryName, string dimName, ref object o )
		{
            o = theFuncs.PAGEVALUE(queryName, dimName );
		}
		
		/// <summary>
		/// The count comes back as a string, so a client that wants a number must convert it; a
		/// count of 12 reaches o as "12".
		/// </summary>
		public void bMAXROWS( string queryName, ref object o)
		{
			int num = theFuncs.MAXROWS( queryName );
			
			string numS = num.ToString();

			o = numS;
		}

		/// <summary>
		/// Same int-to-string conversion as bMAXROWS, applied to the column count.
		/// </summary>
		public void bMAXCOLS( string queryName, ref object o )
		{
		    int num = theFuncs.MAXCOLS(queryName);
			
            string numS = num.ToString();

			o = numS;
		}
		
		/// <summary>
		/// The level count is converted to its string form before it is stored in o.
		/// </summary>
		public void bMAXCOLLEVELS( string queryName, ref object o )
		{
            int num = theFuncs.MAXCOLLEVELS(queryName);
			
			string numS = num.ToString();

			o = numS;
		}

		/// <summary>
		/// Row levels are returned in the same string form as the other MAX* counts.
		/// </summary>
		public void bMAXROWLEVELS( string queryName, ref object o )
		{
            int num = theFuncs.MAXROWLEVELS(queryName);
			
			string numS = num.ToString();

			o = numS;
		}
		
		public void bPAGEVALUENAME( string queryName, string dimName, ref object o )
		{
            o = theFuncs.PAGEVALUENAME(queryName, dimName );
		}

		public void bMEMBERPROPERTY(string queryName, string member, string propertyName, ref object o)
		{
            o = theFuncs.MEMBERPROPERTY(queryName, member, propertyName );
		}

		public void bROWMEMBERPROPERTY(string queryName, int dimensionNumber, int memberNumber, string propertyName, ref object o)
		{
            o = theFuncs.ROWMEMBERPROPERTY(queryName, dimensionNumber, memberNumber, propertyName );
		}

		public void bCOLMEMBERPROPERTY(string queryName, int dimensionNumber, int memberNumber, string propertyName, ref object o)
		{
            o = theFuncs.COLMEMBERPROPERTY(queryName, dimensionNumber, memberNumber, propertyName );
		}

		public void bQUERYERROR(string queryName, string theError, ref object o)
		{
			o = theFuncs.QUERYERROR(queryName, theError );
		}

		public void bREPORTTITLE(string queryName, ref object o)
		{
			o = theFuncs.REPORTTITLE( queryName );
		}

		public void bREPFILTERSETTING(string queryName, int filterSetNumber, ref object o)
		{
            o = theFuncs.REPFILTERSETTING(queryName, filterSetNumber );
		}

		public void bREPSORTSETTING(string queryName, ref object o)
		{
            o = theFuncs.REPSORTSETTING(queryName);
		}

		public void bREPEMPTYSETTING(string queryName, ref object o)
		{
			o = theFuncs.REPEMPTYSETTING( queryName );
		}

		public void bIADRILLRS(string repName, string display, string report, string drill, ref object o)
		{
            o = theFuncs.IADRILLRS( repName, display, report, drill );
		}

		/// <summary>
		/// Only passes the queue name to IASetMQ; nothing is returned.
		/// </summary>
		public void bIASetMQ( string queueName )
		{
            theFuncs.IASetMQ( queueName );
		}

		public void bROWMEMBERFORMULA(string queryName, int dimensionNumber, int memberNumber, ref object o)
		{
            o = theFuncs.ROWMEMBERFORMULA(queryName, dimensionNumber, memberNumber);
		}

		public void bCOLMEMBERFORMULA(string queryName, int dimensionNumber, int memberNumber, ref object o)
		{
            o = theFuncs.COLMEMBERFORMULA(queryName, dimensionNumber, memberNumber);
		}

		/// <summary>
		/// Forwards the quit request and returns nothing; this class does not release theFuncs
		/// afterwards.
		/// </summary>
		public void bIAQuit( )
		{
		    theFuncs.IAQuit();
		}

	}



}
