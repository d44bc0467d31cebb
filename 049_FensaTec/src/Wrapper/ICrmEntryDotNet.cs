/*
 * Extends a screen field with one readable and writable string, HtmlBody, on top of every
 * ICrmEntry member.
 */
using System.Runtime.InteropServices;
using FensaTec.Wrapper;

namespace FensaTec.Wrapper
{
	[System.Runtime.InteropServices.ComVisible(true)]
	[System.Runtime.InteropServices.InterfaceType(System.Runtime.InteropServices.ComInterfaceType.InterfaceIsIUnknown)]
	public interface ICrmEntryDotNet : ICrmEntry
	{
		string HtmlBody {get; set;}
	}
}
