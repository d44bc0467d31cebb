/*
 * Provides two XML helpers that buffer text in memory for COM clients. IAXmlRestore collects XML
 * text through Write; a null write parses everything collected so far and passes each element to a
 * callback object by method name, and every Write then calls the finalize method on that object
 * and returns its result. IAXmlSave wraps an IAXmlWriter over an in-memory buffer and tracks open
 * section names on a stack, and ToString returns the written text. IASession reaches the
 * underlying reader and writer through _reader and _writer.
 */
using System;
using System.IO;
using System.Xml;
using System.Runtime.InteropServices;
using IAEngine.IAEngineEnum;

namespace IAEngine
{
    [ClassInterface(ClassInterfaceType.AutoDual)]
    [ComVisible(true)]
    public class IAXmlRestore
    {
        IAXmlReader r;
        StringWriter s_w;
        StringReader s_r;
        Object callback;
        /// <summary>
        /// Names of the methods invoked by name on callback; both can be replaced through
        /// properties.
        /// </summary>
        string callbackMethod = "XmlLoad";  // will be called 
        string callbackfinalize = "XmlLoadFinalize";  // will be called 

        public IAXmlRestore()
        {
            try
            {
                s_w = new StringWriter();
            }
            catch (Exception e)
            {
                object[] e_args = new object[] 
                    {e, this,
                     IAExceptionCodes.IA_TXT_EX_XMLIN,
                     "IA Xml Restore",
                     "Fails to create an XML Reader on a stream",
                     true
                    };
                // CHANNEL 0. REPORT
                IAReport.__e(e_args);
            }
        }

        /// <summary>
        /// A null argument parses all text written so far, and writing null to the buffer
        /// afterwards adds nothing. The finalize callback runs after every call, not only the last
        /// one.
        /// </summary>
        public object Write(string s)
        {
            if (s == null)
            {
                _startRead();
            }
            s_w.Write(s);
            return __IA_.perform(callbackfinalize, callback, new object[0]);
        }

        internal void _startRead()
        {
            // The reader is created only here, so _reader returns null until a null Write has
            // happened.
            s_r = new StringReader(s_w.GetStringBuilder().ToString());
            r = new IAXmlReader(this, s_r);

            while (_sendElement())
            { }
            ;
        }


        public Object Callback
        {
            get { return callback; }
            set { callback = value; }
        }

        public string CallbackMethod
        {
            get { return callbackMethod; }
            set { callbackMethod = value; }
        }

        public string CallbackFinalize
        {
            get { return callbackfinalize; }
            set { callbackfinalize = value; }
        }

        /// <summary>
        /// Sends what, value and extra2 to the callback; extra is read but not sent. Returns false
        /// at end of input, which stops the loop in _startRead.
        /// </summary>
        internal bool _sendElement()
        {
            string what, extra, value, extra2;
            // what, extra, value
            // ATTRIB / NODENAME / value=value
            // PAIR / NODENAME (not empty)
            // SECTION / NODENAME
            // SECTION-END 
            if (r._nextRead(out what, out extra, out value, out extra2))
            {
                object[] p_args = new Object[] { what, value, extra2 };
                __IA_.perform(callbackMethod, callback, p_args);
            }
            return !r.Eof;
        }


        internal IAXmlReader _reader()
        {
            return r;
        }
    }

    public class IAXmlSave
    {
        IAXmlWriter w;
        StringWriter s_w;
        /// <summary>
        /// Open section names; only BeginSection pushes, so nodes written directly through _writer
        /// are not tracked.
        /// </summary>
        System.Collections.Stack _s;

        public IAXmlSave()
        {
            try
            {
                s_w = new StringWriter();
                w = new IAXmlWriter(this, s_w);
                _s = new System.Collections.Stack();
            }
            catch (Exception e)
            {
                object[] e_args = new object[] 
                    {e, this,
                     IAExceptionCodes.IA_TXT_EX_XMLOUT,
                     "IA Xml Save",
                     "Fails to begin an IAXmlWriter",
                     true
                    };
                // CHANNEL 0. REPORT
                IAReport.__e(e_args);
                // Rethrows after reporting, so a writer that failed to start is never handed out.
                throw;
            }
        }
        /*
         * Section opens a Tag, also pushes section on stack for 
         * EndSection () used by the some LoadXML routines
         */

        public void BeginSection(string aName)
        {
            w._node(aName);
            _s.Push(aName);
        }

        /// <summary>
        /// The end tag is written before the pop, so with no open section Pop throws after the tag
        /// is already out.
        /// </summary>
        public void EndSection()
        {
            w._end();
            _s.Pop();
        }

        public void WriteValueNamePair(string aName, string aValue)
        {
            w._pair(aName, aValue);
        }

        public void WriteAttributePair(string attr, string aName, string aValue)
        {
            w._attr(attr, aName, aValue);
        }

        public string CurrentSection
        {
            get
            {
                // Peek throws when no section is open.
                return (string)_s.Peek();
            }
        }

        public bool AtEnd
        {
            get
            {
                return _s.Count == 0;
            }
        }

        public void Close()
        {
            // Ends open sections innermost first before closing the writer.
            while (_s.Count > 0)
            { EndSection(); }
            ;
            w._close();
        }

        public override string ToString()
        {
            return s_w.ToString();
        }

        internal IAXmlWriter _writer()
        {
            return w;
        }
    }
}
