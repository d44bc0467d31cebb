/*
 * Reflection and COM helpers shared across the engine: invoking methods by name on one object or a
 * list, a static keyed store, and release of COM objects recorded on a stack. Methods are looked
 * up by name alone among public and non-public instance methods, so an overloaded name makes
 * GetMethod throw AmbiguousMatchException, and a missing name leads to nothing being invoked.
 */
using System;
using System.Reflection;
using System.Runtime.InteropServices;
using System.Collections;

using MSAdomd = Microsoft.AnalysisServices.AdomdClient;
using AS = Microsoft.AnalysisServices;

using EltaTix;
using GalteTixType = EltaTix.GalteTixType;
using IAEngine.IAEngineRx;

namespace IAEngine
{
	#region IA* wrappers
	// This provides access to the C# reflection classes
	// to other IA assemblies.
	internal class __IA_
	{
		internal static void allPerform(string aMethod, ArrayList aList, object [] withParams)
		{
			if (aList.Count == 0)
				return;
			
			MethodInfo _m = null;

			// The method is looked up once on the first non-null element and then invoked on every
			// non-null element, so all elements must share that method's declaring type; a list
			// holding only nulls invokes nothing.
			foreach(object o in aList)
				if (o != null)
				{
					Type _t = o.GetType();
					// we allow for 0 parameters and a nul specification
					_m = _t.GetMethod(
						aMethod, 
						BindingFlags.Instance | BindingFlags.Public |  
						BindingFlags.NonPublic | BindingFlags.FlattenHierarchy);
					break;
				}

			if (_m != null)
				foreach(object o in aList)
					if (o != null)
						_m.Invoke(o, withParams);
		}

		/// <summary>
		/// Returns the invoked method's result, or null when anObj is null, the method is missing,
		/// or the method returns void.
		/// </summary>
		internal static object perform(string aMethod, object anObj, params object [] withParams)
		{
			if (anObj != null)
			{
				Type _t = anObj.GetType();

				// we allow for 0 parameters and a nul specification
				MethodInfo _m = _t.GetMethod(
					aMethod, 
					BindingFlags.Instance | BindingFlags.Public |  
					BindingFlags.NonPublic | BindingFlags.FlattenHierarchy);

				if (_m != null)
					return _m.Invoke(anObj, withParams);
			}

			return null;
		}

		/// <summary>
		/// Hands back the MethodInfo, or null if not found, so repeated calls can go through the
		/// perform overload below without a lookup each time.
		/// </summary>
		internal static object to_perform(string aMethod, object anObj)
		{
			if (anObj != null)
			{
				Type _t = anObj.GetType();

				// we allow for 0 parameters and a nul specification
				MethodInfo _m = _t.GetMethod(
					aMethod, 
					BindingFlags.Instance | BindingFlags.Public |  
					BindingFlags.NonPublic | BindingFlags.FlattenHierarchy);

				return _m;
			}

			return null;
		}

		internal static void perform(object _m, object anObj, object [] withParams)
		{
			((MethodInfo)_m).Invoke(anObj, withParams);
		}

		internal static bool canPerform(string aMethod, object byObject)
		{
			if (byObject != null)
			{
				Type _t = byObject.GetType();

				// we allow for 0 parameters and a nul specification
				MethodInfo _m = _t.GetMethod(
					aMethod, 
					BindingFlags.Instance | BindingFlags.Public |  
					BindingFlags.NonPublic | BindingFlags.FlattenHierarchy);

				return (_m != null);
			}

			return false;
		}
	}

	internal class __IA_h
	{
		/// <summary>
		/// One table for the whole process; the key is the sender's _keyname followed by its type
		/// name, so two objects of the same type with the same key name share a slot and _put
		/// overwrites it.
		/// </summary>
		static Hashtable h = new Hashtable();

		internal static void _put(IARoot sender, object thing)
		{
			string k = sender._keyname + sender.GetType().ToString();
			h[k] = thing;
		}

		internal static object _get(IARoot sender)
		{
			string k = sender._keyname + sender.GetType().ToString();
			return h[k];
		}
	}

	public class __IA_COM
	{
		/// <summary>
		/// Process-wide running totals of COM release attempts and of releases that threw.
		/// </summary>
		private static int _com_dispose_req;
		private static int _com_dispose_fail;

		public static void _dispose(object anObject)
		{
			try
			{
				if (anObject != null && Marshal.IsComObject(anObject))
				{
					_com_dispose_req++;
					Marshal.ReleaseComObject(anObject);
				}
			}
			catch
			{
				_com_dispose_fail++;
			}
		}

		public static Stack _sess_com()
		{
			return new Stack();
		}

		public static void _record(Stack into, object anObject)
		{
			if (into != null && anObject != null)
				into.Push(anObject);
		}

		/// <summary>
		/// Pops in reverse order of recording and releases each COM object; a failure on one object
		/// does not stop the rest, and a garbage collection is forced only when the stack was
		/// non-empty.
		/// </summary>
		public static void _release(Stack from)
		{
			if (from != null && from.Count > 0)
			{
				while (from.Count > 0)
				{
					try
					{
						System.Object o = from.Pop();
						__IA_COM._dispose(o);
					}
					catch
					{
					}
				}
				GC.Collect();
			}
		}
	}

	#endregion

}
