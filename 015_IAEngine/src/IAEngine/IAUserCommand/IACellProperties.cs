using System.Runtime.InteropServices;
using IAEngine.IAMetadata;
using IAServiceCore;


/*
 * Summary:
 * 
 * IAEngine.IAUserCommand.IACellProperties
 * 
-------
*/
namespace IAEngine.IAUserCommand
{
	/// <summary>
		/// Class to keep track of cell properties.
		/// </summary>
	
		[ComVisible(true)]
		[ClassInterface(ClassInterfaceType.AutoDual)]
	public class IACellProperties : IARootCollection, IIACellProperties, IIARootCollection
	{
		#region (Constructors)

		public IACellProperties() : base()
		{
		}
		
		/// <summary>
		/// The grid properties load at construction. Each row returned calls __delegate_load, which
		/// adds one property. The parameterless constructor loads nothing.
		/// </summary>
		public IACellProperties(IARoot sender) : base(sender)
		{
			// Loading the grid properties at instantiation
			((IABaseCommand)this.baseCommand).GetGridProperties(new IABase.LoadDelegate(__delegate_load));
		}
		#endregion

		internal void __delegate_load(object[] a)
		{
			IACellProperty theQueryRecordCoordinate = new IACellProperty(this, a);
			this.Add(theQueryRecordCoordinate);
		}


		public IACellProperty this[object index]   // items need to be read back from their internal position
		{ 
			get 
			{
				return (IACellProperty)this._get_this(index); 
			} 
		}
	}
}
