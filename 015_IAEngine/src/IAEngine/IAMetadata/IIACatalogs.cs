/*
 * Types the COM collection of catalogs with an indexer returning IACatalog.
 */
using System.Runtime.InteropServices;

namespace IAEngine.IAMetadata
{
	[InterfaceType(ComInterfaceType.InterfaceIsDual)]
	[ComVisible(true)]
	public interface IIACatalogs : IIARootCollection
	{
		IACatalog this[object index] { get; }
	}
}
