/*
 * Declares a counted set of integer keys, each read and written through an index.
 */
using System.Runtime.InteropServices;
using FensaTec.Wrapper;

namespace FensaTec.Wrapper
{
	[System.Runtime.InteropServices.ComVisible(true)]
	[System.Runtime.InteropServices.InterfaceType(System.Runtime.InteropServices.ComInterfaceType.InterfaceIsIUnknown)]
	public interface ICrmKeys
	{
		int Count {get;}

		/// <summary>
		/// KeyIndex is typed object, which COM interop marshals as a VARIANT.
		/// </summary>
		int GetKey(object KeyIndex);

		void SetKey(object KeyIndex, int KeyValue);
	}
}
