/*
 * Declares the COM dual contract for reading result cells by row and column as formatted text, a
 * number or a raw object. Each read reports a status through an out parameter, and drill-through
 * returns a record set for one cell.
 */
using System.Runtime.InteropServices;
using IAEngine.IAEngineEnum;
namespace IAEngine.IAUserCommand
{
	[ InterfaceType ( ComInterfaceType.InterfaceIsDual ) ]
	[ ComVisible ( true ) ]
	public interface IIAResultGrid : IIARoot
	{
		string GetFormattedValue ( int onRow, int onCol, out IADataStatusConstants aStatus );
		double GetValue ( int onRow, int onCol, out IADataStatusConstants aStatus );
		object GetObject ( int onRow, int onCol, out IADataStatusConstants aStatus );
		int CoordinateCount ( int anAxis );
		IARecordSet GetDrillThrough(int onRow, int onCol, int maxRows);
		
	}
}
