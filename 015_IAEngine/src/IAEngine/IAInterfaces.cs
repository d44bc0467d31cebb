using System.Runtime.InteropServices;

// The COM contracts of the engine objects that only the engine itself names: each one carries the common
// IIARoot/IIARootCollection surface, the way the existing IIA* interfaces do.
namespace IAEngine
{
	[ InterfaceType ( ComInterfaceType.InterfaceIsDual ) ]
	[ ComVisible ( true ) ]
	public interface IIASourceProperties : IIARootCollection { }
	[ InterfaceType ( ComInterfaceType.InterfaceIsDual ) ]
	[ ComVisible ( true ) ]
	public interface IIASourceProperty : IIARoot { }
}
namespace IAEngine.IAMetadata
{
	[ InterfaceType ( ComInterfaceType.InterfaceIsDual ) ]
	[ ComVisible ( true ) ]
	public interface IIACube : IIARoot { }
	[ InterfaceType ( ComInterfaceType.InterfaceIsDual ) ]
	[ ComVisible ( true ) ]
	public interface IIACubes : IIARootCollection { }
	[ InterfaceType ( ComInterfaceType.InterfaceIsDual ) ]
	[ ComVisible ( true ) ]
	public interface IIAProvider : IIARoot { }
	[ InterfaceType ( ComInterfaceType.InterfaceIsDual ) ]
	[ ComVisible ( true ) ]
	public interface IIAProviders : IIARootCollection { }
}
namespace IAEngine.IAUserSession
{
	[ InterfaceType ( ComInterfaceType.InterfaceIsDual ) ]
	[ ComVisible ( true ) ]
	public interface IIAHierarchy : IIARoot { }
	[ InterfaceType ( ComInterfaceType.InterfaceIsDual ) ]
	[ ComVisible ( true ) ]
	public interface IIAKpi : IIARoot { }
	[ InterfaceType ( ComInterfaceType.InterfaceIsDual ) ]
	[ ComVisible ( true ) ]
	public interface IIAKpis : IIARootCollection { }
	[ InterfaceType ( ComInterfaceType.InterfaceIsDual ) ]
	[ ComVisible ( true ) ]
	public interface IIALevel : IIARoot { }
	[ InterfaceType ( ComInterfaceType.InterfaceIsDual ) ]
	[ ComVisible ( true ) ]
	public interface IIAMeasure : IIARoot { }
	[ InterfaceType ( ComInterfaceType.InterfaceIsDual ) ]
	[ ComVisible ( true ) ]
	public interface IIAMeasures : IIARootCollection { }
	[ InterfaceType ( ComInterfaceType.InterfaceIsDual ) ]
	[ ComVisible ( true ) ]
	public interface IIAProperties : IIARootCollection { }
	[ InterfaceType ( ComInterfaceType.InterfaceIsDual ) ]
	[ ComVisible ( true ) ]
	public interface IIAProperty : IIARoot { }
	[ InterfaceType ( ComInterfaceType.InterfaceIsDual ) ]
	[ ComVisible ( true ) ]
	public interface IIAUserProperties : IIARootCollection { }
}
namespace IAEngine.IAUserCommand
{
	[ InterfaceType ( ComInterfaceType.InterfaceIsDual ) ]
	[ ComVisible ( true ) ]
	public interface IIAAxes : IIARootCollection { }
	[ InterfaceType ( ComInterfaceType.InterfaceIsDual ) ]
	[ ComVisible ( true ) ]
	public interface IIACellProperties : IIARootCollection { }
	[ InterfaceType ( ComInterfaceType.InterfaceIsDual ) ]
	[ ComVisible ( true ) ]
	public interface IIACellProperty : IIARoot { }
	[ InterfaceType ( ComInterfaceType.InterfaceIsDual ) ]
	[ ComVisible ( true ) ]
	public interface IIACommandDelegate : IIARoot { }
	[ InterfaceType ( ComInterfaceType.InterfaceIsDual ) ]
	[ ComVisible ( true ) ]
	public interface IIADimSelection : IIARoot { }
	[ InterfaceType ( ComInterfaceType.InterfaceIsDual ) ]
	[ ComVisible ( true ) ]
	public interface IIAFields : IIARootCollection { }
	[ InterfaceType ( ComInterfaceType.InterfaceIsDual ) ]
	[ ComVisible ( true ) ]
	public interface IIARecordSet : IIARootCollection { }
	[ InterfaceType ( ComInterfaceType.InterfaceIsDual ) ]
	[ ComVisible ( true ) ]
	public interface IIAResult : IIARoot { }
	[ InterfaceType ( ComInterfaceType.InterfaceIsDual ) ]
	[ ComVisible ( true ) ]
	public interface IIAResultAxes : IIARootCollection { }
	[ InterfaceType ( ComInterfaceType.InterfaceIsDual ) ]
	[ ComVisible ( true ) ]
	public interface IIAResultCoordinate : IIARoot { }
	[ InterfaceType ( ComInterfaceType.InterfaceIsDual ) ]
	[ ComVisible ( true ) ]
	public interface IIAResultCoordinates : IIARootCollection { }
}
namespace IAEngine
{
	// The schema loaders' contracts; each loader is a static class in practice.
	internal interface IABaseActionsInterface { }
	internal interface IABaseConnectionInterface { }
	internal interface IABaseKpisInterface { }
	internal interface IABaseMeasureGroupsInterface { }
	internal interface IABaseMeasuresInterface { }
	public interface IABaseMemberInterface { }
	internal interface IABaseMembersInterface { }
	internal interface IABaseSessionInterface { }
}
