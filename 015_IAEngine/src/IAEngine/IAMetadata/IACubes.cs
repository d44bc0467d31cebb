/*
 * Builds the list of cubes for a catalog. The sender constructor has IABaseCubes.Load call
 * __delegate_load once per row, and each row becomes an IACube added here.
 */
using System.Windows.Forms;
using System.Runtime.InteropServices;
using IAEngine;
using IAEngine.IAEngineEnum;
using IAEngine.IAEngineMDX;
using IAEngine.IAUserSession;

namespace IAEngine.IAMetadata
{
	[ComVisible(true)]
	[ClassInterface(ClassInterfaceType.AutoDual)]
	public class IACubes : IARootCollection, IIACubes
	{
		public IACubes() : base(null)
		{
		}

		public IACubes(IARoot sender) : base(sender)
		{
            IABaseCubes.Load((IABaseConnection)onConnection(), myCatalogName, __delegate_load);
		}

		/// <summary>
		/// The row array goes unchanged to IACube, which reads its fields by position.
		/// </summary>
		internal void __delegate_load(object[] a)
		{
            IACube xx = new IACube(this, a);
			Add(xx);
		}

        public IACube this[object index]
		{
			[System.Diagnostics.DebuggerNonUserCode()]
			get
			{
                return (IACube)_get_this(index);
			}
		}
	}
}
