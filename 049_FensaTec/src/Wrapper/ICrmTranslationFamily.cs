/*
 * Declares a family of translations keyed by code. It supports adding with an optional replace,
 * lookup, removal, and a count with an index accessor for walking the codes.
 */
using System;
using System.Runtime.InteropServices;
using FensaTec.Wrapper;

namespace FensaTec.Wrapper
{
	[System.Runtime.InteropServices.ComVisible(true)]
	[System.Runtime.InteropServices.InterfaceType(System.Runtime.InteropServices.ComInterfaceType.InterfaceIsIUnknown)]
	public interface ICrmTranslationFamily
	{
		void AddTranslation(string aCode, string aTranslation, bool aReplace);

		string GetTranslation(string aCode);

		void RemoveItem(string aCode);

		string GetCodeByIndex(int Index);
		int GetCount();

	}
}
