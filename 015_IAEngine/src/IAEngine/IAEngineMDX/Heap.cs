/*
 * Interns strings as numbered heap entries, so that each distinct string gets one integer address
 * and can be reached both by that address and by its text. The class is itself a Hashtable and
 * serves as the address table, mapping address to HeapEntry, while a second Hashtable maps each
 * string to its address. ToHeap and ToConstantHeap hand out addresses from a counter that starts
 * at 1, which leaves 0 free to mean "absent". The Lookup methods resolve an address or a HeapEntry
 * back to the entry, its text, member, double value or tag, and return null or NaN instead of
 * throwing. Reset empties both tables, while ResetValues only clears each entry's updated value.
 */
using System;
using System.Collections;
using System.Data.SqlTypes;

using IAEngine.IAUserSession;
using IAEngine.IAUserCommand;

namespace IAEngine.IAEngineMDX
{
    /// <summary>
    /// implements a string heap index by both address and string value
    /// </summary>
    public class Heap :Hashtable
    {
        /// <summary>
        /// Always the same object as this, so entries stored through itable are the Hashtable's own
        /// contents.
        /// </summary>
        private Heap	itable;			//  address table
        private	Hashtable	i2table;		// variable table
        /// <summary>
        /// Next address to hand out; it only grows, so an address removed by RemoveEntry is never
        /// handed out again.
        /// </summary>
        private	int		iax;		// current iax

        internal Heap()
        {
            itable	= this;
            i2table	= new Hashtable();
            iax=1;

        }

        internal Heap GetHeap()
        {
            return this;
        }
        internal void RemoveEntry(HeapEntry x)
        {
            itable.Remove(x._a);
            i2table.Remove(x._s);
        }

        //  return the heap entry for a heap entry or a heap address
        internal HeapEntry Lookup(object _iax)
        {
            try
            {
                HeapEntry e;
                // A HeapEntry is returned as it is, and anything else is treated as an address; a
                // null argument or a value that cannot convert to int lands in the catch and
                // yields null.
                if(_iax.GetType() == typeof(HeapEntry))
                {
                    e=(HeapEntry)_iax;
                }
                else
                {
                    int ax = Convert.ToInt32(_iax);
                    e= (HeapEntry)itable[ax];
                }
                return e;
            }
            catch
            {
                return null;
            }
        }

        internal HeapEntry Lookup(string s)
        {
            // For a missing string the indexer yields null, which Convert.ToInt32 turns into 0,
            // and since addresses start at 1 a 0 means the string is not on the heap.
            int ax = Convert.ToInt32(i2table[s]);

            if(ax==0)
                return null;

            return Lookup(ax);
        }

        internal string LookupValue(object _iax)
        {
            try 
            {
                HeapEntry e;
                if(_iax.GetType() == typeof(HeapEntry))
                {
                    e=(HeapEntry)_iax;
                }
                else
                {
                    int ax = Convert.ToInt32(_iax);
                    e= (HeapEntry)itable[ax];
                }
                return (e !=null ? e._s:null);
            }
            catch
            {
                return null;
            }
        }

        internal global::IAEngine.IAUserSession.IAMember LookupValueAsMember(object _iax)
        {
            try 
            {
                HeapEntry e;
                if(_iax.GetType() == typeof(HeapEntry))
                {
                    e=(HeapEntry)_iax;
                }
                else
                {
                    int ax = Convert.ToInt32(_iax);
                    e= (HeapEntry)itable[ax];
                }
                if(e!=null)
                    return e.BaseMember;
            }
            catch
            {
                return null;
            }

            return null;
        }

        internal string LookupValueAsString(object _iax)
        {
            try 
            {
                HeapEntry e;
                if(_iax.GetType() == typeof(HeapEntry))
                {
                    e=(HeapEntry)_iax;
                }
                else
                {
                    int ax = Convert.ToInt32(_iax);
                    e= (HeapEntry)itable[ax];
                }
                // Only string tokens are quoted: an entry with text abc and type Token_String
                // gives abc wrapped in double quotes, and any other type gives plain abc.
                if(e !=null)
                    return (e.isa==TokenEnum.Token_String ? "\""+e._s+"\"":e._s);
                else
                    return null;
            }
            catch
            {
                return null;
            }
        }

        internal double LookupValueAsDouble(object _iax)
        {
            try 
            {
                HeapEntry e;
                if(_iax.GetType() == typeof(HeapEntry))
                {
                    e=(HeapEntry)_iax;
                }
                else
                {
                    int ax = Convert.ToInt32(_iax);
                    e= (HeapEntry)itable[ax];
                }
                // SetValue prefers an updated value over the stored one; a missing entry or a
                // failed conversion gives NaN rather than an exception.
                return (e !=null ? e.SetValue:double.NaN);
            }
            catch
            {
                return double.NaN;
            }
        }

        internal object LookupTag(object _iax)
        {
            try
            {
                // Unlike the other lookups, this one takes only an address: a HeapEntry argument
                // fails the int conversion and yields null.
                int ax = Convert.ToInt32(_iax);
                HeapEntry e= (HeapEntry)itable[ax];
                return (e !=null ? e.Tag:null);
            }
            catch
            {
                return null;
            }
        }

        //  assign a heap position to the token's string value if it has none yet, and increment the heap pointer
        //	return the heap iax for the definition
        internal int ToHeap(Token t, bool inCExp)
        {
            int ax = Convert.ToInt32(i2table[t.Value]);

            // The same string reuses its address: on an empty heap "X" gets 1 and iax becomes 2,
            // and a second "X" returns 1 again without adding an entry.
            if(ax==0)
            {
                i2table[t.Value]= (ax = iax);
                itable[ax] = new HeapEntry (iax,t.Value,t.isa);
                iax++;
            }
            t.iax = (HeapEntry) itable[ax];
            // DependentValue only ORs in the new flag, so a single call made outside a constant
            // expression marks the shared entry dependent for good.
            t.iax.DependentValue=!inCExp;
            return ax;
        }

        internal int ToConstantHeap(Token t, bool inCExp)
        {
            // Always makes a new entry, even for a string that is already present; the string
            // index is pointed at the newest address, and the older entry stays reachable by its
            // own address.
            i2table[t.Value]= iax;
            itable[iax] = (t.iax= new HeapEntry (iax,t.Value,t.isa));
            t.iax.DependentValue = !inCExp;

            return iax++;
        }
        internal int ToHeap(string s)
        {
            int ax = Convert.ToInt32(i2table[s]);
            if(ax==0)
            {
                i2table[s]= (ax = iax);
                itable[iax] = new HeapEntry (iax,s,TokenEnum.Token_String);
                iax++;
            }
            return ax;
        }

        internal int ToHeap(string s, object tag)
        {
            int ax = Convert.ToInt32(i2table[s]);
            // If the string is already present, the existing entry's address is returned and the
            // given tag is not stored.
            if(ax==0)
            {
                i2table[s]= (ax = iax);
                itable[iax] = new HeapEntry (iax,s,TokenEnum.Token_String,tag);
                iax++;
            }
            return ax;
        }

        internal void Reset()
        {
            // After this both tables are empty and addresses start again at 1.
            itable	= this;
            itable.Clear();
            i2table	= new Hashtable();
            iax=1;
        }

        internal void ResetValues()
        {
            if(itable==null)
                return;
            // Clears each entry's updated flag, so SetValue and SetObject fall back to the stored
            // object value.
            foreach(DictionaryEntry e in itable)
            {
                ((HeapEntry)e.Value).Reset();
            }
        }
    }
}
