/*
 * Declares the dual COM interface that IABridge implements, listing every bridge method a COM
 * client can call. Early-bound clients reach these methods by their position in the vtable, and
 * late-bound clients reach them by name through IDispatch. Each value-returning method declares a
 * final ref object parameter, and that parameter is how results reach the caller.
 */
using System.Runtime.InteropServices;

namespace IABridge
{
	/// <summary>
	/// InterfaceIsDual exposes both IDispatch and vtable binding; vtable slots follow declaration
	/// order here, so reordering, inserting or removing members breaks compiled clients.
	/// </summary>
	[ComVisible(true), InterfaceType(ComInterfaceType.InterfaceIsDual)]
	public interface IIABridge
	{
		/// <summary>
		/// ref object marshals as a VARIANT by reference, which lets script callers receive strings
		/// or other result types through one parameter.
		/// </summary>
		void bCELLVALUEXY(string queryName, string rowMembers, string colMembers, ref object o);
        void bCELLVALUECUBE(string queryName, string members, int formatted, ref object o);
        void bDIMENSIONNAME(string queryName, string name, ref object o);
        void bBLANKROWCELL(string queryName, ref object o);
        void bBLANKCOLCELL(string queryName, ref object o);
        void bMEMBERNAME(string queryName, string name, ref object o);
		/// <summary>
		/// One of only three members without an output parameter; the others are bIASetMQ and
		/// bIAQuit.
		/// </summary>
		void bmenuClicked();
        void bROWMEMBERNAME(string queryName, int dimensionNumber, int memberNumber, ref object o);
        void bROWMEMBERCODE(string queryName, int dimensionNumber, int memberNumber, ref object o);
        void bCOLMEMBERCODE(string queryName, int dimensionNumber, int memberNumber, ref object o);
        void bCOLMEMBERNAME(string queryName, int dimensionNumber, int memberNumber, ref object o);
        void bCONCATROWNAME(string queryName, int memberNumber, ref object o);
        void bQUALIFIEDMEMBERNAME(string queryName, string member, ref object o);
        void bPAGEVALUE(string queryName, string dimName, ref object o );
		void bMAXROWS(string queryName, ref object o);
		void bMAXCOLS(string queryName, ref object o);
		void bMAXCOLLEVELS(string queryName, ref object o);
		void bMAXROWLEVELS(string queryName, ref object o);
		void bPAGEVALUENAME(string queryName, string dimName, ref object o);
		void bMEMBERPROPERTY(string queryName, string member, string propertyName, ref object o);
		void bROWMEMBERPROPERTY(string queryName, int dimensionNumber, int memberNumber, string propertyName, ref object o);
		void bCOLMEMBERPROPERTY(string queryName, int dimensionNumber, int memberNumber, string propertyName, ref object o);
		void bQUERYERROR(string queryName, string theError, ref object o);
		void bREPORTTITLE(string queryName, ref object o);
		void bREPFILTERSETTING(string queryName, int filterSetNumber, ref object o);
		void bREPSORTSETTING(string queryName, ref object o);
		void bREPEMPTYSETTING(string queryName, ref object o);
		void bIADRILLRS(string repName, string display, string report, string drill, ref object o);
		void bIASetMQ(string queueName);
		/// <summary>
		/// Declared before the two formula methods, although the class defines them in the reverse
		/// order; this interface's order, not the class's, sets the vtable slots.
		/// </summary>
		void bIAQuit( );
        void bROWMEMBERFORMULA(string queryName, int dimensionNumber, int memberNumber, ref object o);
        void bCOLMEMBERFORMULA(string queryName, int dimensionNumber, int memberNumber, ref object o);
	}
}
