/*
 * Writes the engine's XML save stream through an XmlTextWriter into a StringWriter or a file. At
 * construction it sets indented formatting, writes the document declaration and adds a timestamp
 * comment. Callers build elements with the _node, _attr, _pair and _data helpers, close each
 * element opened by _node with _end, and finish with _close. IAXmlMacroWriter changes only how
 * _macro renders values.
 */
using System;
using System.Xml;
using System.IO;


namespace IAEngine
    {
    public class IAXmlWriter
        {

        private XmlTextWriter w;
        private IAXmlSave _saver;

        public IAXmlWriter(IAXmlSave aSaver, StringWriter outstream)
            : this(outstream)
            {
            _saver = aSaver;
            }

        /// <summary>
        /// A setup failure is reported through IAReport and then rethrown, so the caller never gets
        /// a half-built writer.
        /// </summary>
        public IAXmlWriter(StringWriter outstream)
            {
            try
                {
                w = new XmlTextWriter(outstream); // string output will be here
                w.Formatting = Formatting.Indented;
                w.WriteStartDocument();
                w.WriteComment("IAEngine xml stream out at " + DateTime.Now.ToString());
                }
            catch (Exception _e)
                {
                IAReport.__e(
                    _e,
                    this,
                    IAEngineEnum.IAExceptionCodes.IA_TXT_EX_XMLOUT,
                    "IA Xml Writer",
                    "Fails to begin stream out",
                    true);
                throw;
                }
            }

        /// <summary>
        /// The file is overwritten rather than appended, since the StreamWriter is opened with
        /// append false. _close closes it through the XmlTextWriter.
        /// </summary>
        public IAXmlWriter(string outFile)
            {
            IADebug.WriteLine("XML write to : {0}", outFile);
            try
                {
                StreamWriter strmWr = new StreamWriter(outFile, false);
                w = new XmlTextWriter(strmWr); // file informat will be here
                w.Formatting = Formatting.Indented;
                w.WriteStartDocument();
                w.WriteComment("IAEngine xml output at " + DateTime.Now.ToString());
                }
            catch (Exception _e)
                {
                IAReport.__e(
                    _e,
                    this,
                    IAEngineEnum.IAExceptionCodes.IA_TXT_EX_XMLOUT,
                    "IA Xml Writer",
                    "Fails in open out file",
                    true);
                throw;
                }
            }

        public void _flush()
            {
            w.Flush();
            }

        /// <summary>
        /// Call once at the end; WriteEndDocument closes any still-open elements before the writer
        /// shuts.
        /// </summary>
        public void _close()
            {
            w.WriteEndDocument();
            w.Flush();
            w.Close();
            }

        public void _node(string s)
            {
            w.WriteStartElement(s);
            }

        public void _node(string s, string v)
            {
            w.WriteStartElement(s);
            w.WriteString(v);
            w.WriteEndElement();
            }

        /// <summary>
        /// Writes the start tag and one attribute but leaves the element open, so _pair attributes
        /// or child content can follow before _end.
        /// </summary>
        public void _node(string el, string name, string val)
            {
            w.WriteStartElement(el);
            w.WriteAttributeString(name, val);
            }

        public void _end()
            {
            w.WriteEndElement();
            }

        /// <summary>
        /// Writes a complete empty element with one attribute. For example,
        /// _attr("Tuple","is","True") gives &lt;Tuple is="True" /&gt;, which is how IAMemberSet
        /// saves its flags.
        /// </summary>
        public void _attr(string el, string name, string val)
            {
            w.WriteStartElement(el);
            w.WriteAttributeString(name, val);
            w.WriteEndElement();
            }

        public void _attr(string el, string name1, string val1, string name2, string val2)
            {
            w.WriteStartElement(el);
            w.WriteAttributeString(name1, val1);
            w.WriteAttributeString(name2, val2);
            w.WriteEndElement();
            }

        /// <summary>
        /// Adds an attribute to the element currently open, so it is valid only right after a start
        /// tag and before any content.
        /// </summary>
        public void _pair(string name, string val)
            {
            w.WriteAttributeString(name, val);
            }

        public void _data(string s)
            {
            w.WriteString(s);
            }

        /// <summary>
        /// Writes the text without escaping, so it must already be well-formed XML.
        /// </summary>
        public void _raw(string s)
            {
            w.WriteRaw(s);
            }


        public IAXmlSave _xmlSaver()
            {
            return _saver;
            }

        /// <summary>
        /// The base writer returns the value unchanged and ignores mtype.
        /// </summary>
        internal virtual string _macro(string mtype, string mval)
            {
            return mval;
            }

        }

    public class IAXmlMacroWriter : IAXmlWriter
        {

        public IAXmlMacroWriter(IAXmlSave aSaver, StringWriter outstream) :
            base(aSaver, outstream)
            {
            }

        public IAXmlMacroWriter(StringWriter outstream) :
            base(outstream)
            {
            }

        public IAXmlMacroWriter(string outFile) :
            base(outFile)
            {
            }

        /// <summary>
        /// For example, type "mem" and value "X" give "%mem:X".
        /// </summary>
        internal override string _macro(string mtype, string mval)
            {
            return "%" + mtype + ":" + mval;
            }

        }

    }
