/*
 * Writes a text dump of an object graph, found by reflection and marked up with HTML-like tags,
 * and returns it as UTF-8 bytes; it also exposes the SOAP client's Url through an explicitly
 * implemented interface. __dump starts a depth-0 walk with a table of visited hash codes.
 * __default_dump writes each field's name, value text and type, queues non-primitive values whose
 * types are not filtered out, and recurses into them once the current block is closed.
 * __dump_decode turns the bytes back into text.
 */
namespace DrameVo {
    /// <summary>
    /// The interface's Url reads and writes the base client's Url, so both names point at one
    /// endpoint.
    /// </summary>
    public class EltaTixServer: EltaTix.EltaTixService, global::EltaTixServer.IEltaTixService {
	#pragma warning disable 1591
    string global::EltaTixServer.IEltaTixService.Url { 
        get {
        return base.Url;
        }
        set {
        base.Url = value;
        }
    }
    }

	public class _PrideDex {

		/// <summary>
		/// The check is a substring search, so a type is skipped when its full name appears
		/// anywhere here; System.Byte also matches through System.Byte[].
		/// </summary>
		public const string _t_filter_out = "System.String System.DateTime System.TimeSpan System.Object[] System.Byte[]";
		/// <summary>
		/// The root is level 0, so levels 0 to 10 are written and level 11 returns at once.
		/// </summary>
		public const int    _limit_level = 10;

		public static byte[] __dump(object here)  {
			System.IO.StringWriter S = new System.IO.StringWriter();
			System.Collections.Hashtable done = new System.Collections.Hashtable();
			__default_dump(here,0,done,S);
			S.Flush();
			string s = S.ToString();
			S.Close();
			System.Text.Encoding _enc = new System.Text.UTF8Encoding();
			byte[] b = _enc.GetBytes(s);
			return b;
		}

		public static string __dump_decode(byte[] b) {
			System.Text.Encoding _enc = new System.Text.UTF8Encoding();
			return _enc.GetString(b);
		}

		public static void __default_dump(object here, int lev, System.Collections.Hashtable h,System.IO.StringWriter sr) {
			// _t_filter_out is list of type not to bother about
			if ((here == null) || (lev > _limit_level) || (h.Contains(here.GetHashCode()))) 
				return;

			// Registered before the fields are read, so a cycle back here stops; any later object
			// with an equal hash code is skipped as already done.
			h.Add(here.GetHashCode(),here);
			sr.WriteLine("<b>{0}  (--DUMP--{1}--)</b><p3>",here.GetType().ToString(),here.GetHashCode());
			System.Collections.Hashtable todo = null;

			try {

				System.Type here_t = here.GetType();
				System.Reflection.FieldInfo[] fs = here_t.GetFields(System.Reflection.BindingFlags.Public | 
					System.Reflection.BindingFlags.Instance | 
					System.Reflection.BindingFlags.NonPublic | 
					System.Reflection.BindingFlags.FlattenHierarchy);


				foreach (System.Reflection.FieldInfo f in fs) {

					string n = "", ts;
					object cs = null;

					try {

						cs = f.GetValue(here); 
					}
					catch(System.Exception e) {

						n = e.Message;
					}

					try {

						// A null value throws here and leaves n empty; a failed read keeps the
						// exception message set above.
						n = f.GetValue(here).ToString();

					}
					catch { }


					try { ts = f.FieldType.ToString(); }
					catch { ts = "type unknown";  }

					try {
						sr.Write("{0} : ({2}): {1}",f.Name, n, ts);


						// We add to the 'todo' list this field
						// if f is a class and if its type is not forbidden to do so
						if ( (_t_filter_out.IndexOf(ts) == -1) && (cs != null) &&
							!(f.FieldType.IsPrimitive) &&
							(lev <= _limit_level)
							){

							if (todo == null)
								todo = new System.Collections.Hashtable();
							if (!todo.Contains(cs.GetHashCode()))
								todo.Add(cs.GetHashCode(),cs);
							sr.Write("  (--CODE--{0}--)",cs.GetHashCode());
						}
						sr.WriteLine();

					}
					catch { }

				}


			}
			catch (System.Exception ex1) {
				sr.WriteLine("Fails to dump current instance : {0}",ex1.Message);
			}
			finally {
				// Written even when reflection fails, so each block is closed.
				sr.WriteLine("</p3>End dump of current instance of {0}",here.GetType().ToString());
			}
			try {


			// Children are dumped only after this block's closing line, so each instance's lines
			// stay together.
			if (todo != null) {
				foreach (System.Collections.DictionaryEntry d in todo) {
					__default_dump(d.Value,lev+1,h,sr);
				}
			}

			}
			catch { sr.WriteLine("Terminates dump"); }


		}

	}

    
}
