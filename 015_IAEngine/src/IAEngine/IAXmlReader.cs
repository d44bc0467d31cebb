/*
 * Wraps an XmlTextReader as a forward-only cursor for parsers that walk an XML document element by
 * element. Each constructor opens the reader on a StringReader, a file or a literal string, turns
 * off external resolution and whitespace nodes, and positions it on the root element. The _match
 * family tests whether the cursor sits on an element with a given name, may pull attribute values,
 * and advances only on a match, so a caller can try several names in turn. _data reads an
 * element's text and _nextRead walks attributes one call at a time. Advancing goes through _next,
 * which skips end tags and comments and sets the end-of-file flag that Eof and _nextRead check.
 */
namespace IAEngine
{
    using System;
    using System.IO;
    using System.Runtime.InteropServices;
    using global::IAEngine.IAEngineEnum;
    using System.Xml;

    /// <summary>
    /// Exposed to COM with an automatically generated dual interface, so the public members can be
    /// called from COM clients as well as from .NET.
    /// </summary>
    [ComVisible(true), ClassInterface(ClassInterfaceType.AutoDual)]
    public class IAXmlReader
    {
        /// <summary> Xml Text Reader </summary>
        private XmlTextReader r;

        /// <summary> The xml restorer </summary>
        private IAXmlRestore _restorer;

        /// <summary> true, iff, _next() hits EOF. </summary>
        private bool _atEof;

        /// <summary> next index of attribute to return
        /// </summary>
        private int _attributeIndex;

        /// <summary>
        /// Runs the StringReader constructor first and then stores the restorer; only instances
        /// built this way return a non-null value from _xmlRestore.
        /// </summary>
        public IAXmlReader(IAXmlRestore aRestorer, StringReader instream)
            : this(instream)
        {
            _restorer = aRestorer;
        }

        public IAXmlReader(StringReader instream)
        {
            try
            {
                r = new XmlTextReader(instream);
                // With no resolver, external entities and DTDs are not fetched. Dropping
                // whitespace keeps _next from stopping on formatting text. MoveToContent skips the
                // declaration and leading comments so the cursor starts on the root element.
                r.XmlResolver = null;
                r.WhitespaceHandling = WhitespaceHandling.None;
                r.MoveToContent();
            }
            catch (Exception e)
            {
                // Opening errors go to IAReport with the exception, this instance, an error code
                // and two messages instead of being rethrown here, and r is left unassigned.
                IAReport.__e(
                    new object[6] {
                        e,
                        this,
                        IAExceptionCodes.IA_TXT_EX_XMLIN,
                        "IA Xml Reader",
                        "Fails in open string stream",
                        true
                    }
                );
            }
        }

        public IAXmlReader(
            string inFile
        ) {
            try
            {
                // The path is opened as a text stream and then goes through the same reader setup
                // as the other constructors.
                StreamReader instream = new StreamReader(inFile);
                r = new XmlTextReader(instream);
                r.XmlResolver = null;
                r.WhitespaceHandling = WhitespaceHandling.None;
                r.MoveToContent();
            }
            catch (Exception e)
            {
                IAReport.__e(
                    new object[6] {
                        e,
                        this,
                        IAExceptionCodes.IA_TXT_EX_XMLIN,
                        "IA Xml Reader",
                        "Fails in open input file",
                        true
                    }
                );
            }
        }

        public IAXmlReader(
            string aString,
            bool isLiteralString
        ) {
            try
            {
                // isLiteralString is never read; it only tells this overload, which parses aString
                // as XML text, apart from the one that treats a string as a file path.
                StringReader instream = new StringReader(aString);
                r = new XmlTextReader(instream);
                r.XmlResolver = null;
                r.WhitespaceHandling = WhitespaceHandling.None;
                r.MoveToContent();
            }
            catch (Exception e)
            {
                IAReport.__e(
                    new object[6] {
                        e,
                        this,
                        IAExceptionCodes.IA_TXT_EX_XMLIN,
                        "IA Xml Reader",
                        "Fails in reading a string reader",
                        true
                    }
                );
            }
        }

        /// <summary>
        /// Moves to the next node that is neither an end tag nor a comment, such as an element or
        /// text. Every successful match and _data call goes through here.
        /// </summary>
        internal void _next()
        {
            while (r.Read())
            {
                if (r.NodeType != XmlNodeType.EndElement && 
                    r.NodeType != XmlNodeType.Comment) {
                    return;
                }
            }
            // Reached only when the reader runs out of nodes. The flag is never cleared, so Eof
            // stays true for the rest of the instance's life.
            _atEof = true;
        }

        internal bool Eof
        {
            get { return _atEof; }
        }

        /// <summary>
        /// Delegates to the reader's Skip, which moves past the current element and all its
        /// children. Unlike _next it leaves _atEof alone and can stop on an end tag.
        /// </summary>
        internal void _skip()
        {
            r.Skip();
        }

        /// <summary>
        /// Discards everything up to the closing tag named endNode and then moves to the next
        /// meaningful node. If no such tag follows, the document is used up and Eof becomes true.
        /// </summary>
        internal void _skip(string endNode)
        {
            if (r.NodeType == XmlNodeType.EndElement &&
                r.Name == endNode)
            {
                _next();
                return;
            }
            while (r.Read())
            {
                if (r.NodeType == XmlNodeType.EndElement &&
                    r.Name == endNode) {
                    _next();
                    return;
                }
        }
            _atEof = true;
        }

        /// <summary>
        /// Returns one element/attribute pair per call, using _attributeIndex as the position in
        /// the current element's attribute list. For an element with two attributes, call one gives
        /// attribute 0 and stays put because 1 &lt; 2. Call two gives attribute 1, then advances
        /// and resets the index. An element with no attributes is reported once with null pair
        /// values.
        /// </summary>
        public bool _nextRead(
            out string node_name,
            out string node_value,
            out string pair_name,
            out string pair_value) {
            node_name = null;
            node_value = null;
            pair_name = null;
            pair_value = null;
            if (_atEof)
            {
                return false;
            }
            // On a node other than an element, such as text, the out values stay null and the
            // method returns true without moving the reader.
            if (r.NodeType == XmlNodeType.Element) {
                node_name = r.Name;
                node_value = r.Value;
                if (r.HasAttributes) {
                    r.MoveToAttribute(_attributeIndex++);
                    pair_name = r.Name;
                    pair_value = r.Value;
                    r.MoveToElement();
                    if (_attributeIndex < r.AttributeCount) {
                        return true;
                    }
                }
                _next();
                _attributeIndex = 0;
            }
            return true;
        }

        /// <summary>
        /// Consumes the element only when both node type and name match; otherwise the cursor stays
        /// put so another name can be tried.
        /// </summary>
        public bool _match(string node_name)
        {
            if (r.NodeType == XmlNodeType.Element &&
                r.Name == node_name)
            {
                _next();
                return true;
            }
            return false;
        }

        public bool _match(string node_name, out string node_val)
        {
            node_val = null;
            if (r.NodeType == XmlNodeType.Element && r.Name == node_name)
            {
                // For an element node the reader's Value is an empty string, so a match gives an
                // empty node_val, not null.
                node_val = r.Value;
                _next();
                return true;
            }
            return false;
        }

        /// <summary>
        /// Looks up four attributes of the named element by name, in any order. It returns true
        /// only if all four were found.
        /// </summary>
        public bool _match_multi(
            string node_name,
            string a1_name, out string n1_val,
            string a2_name, out string n2_val,
            string a3_name, out string n3_val,
            string a4_name, out string n4_val)
        {
            n1_val = n2_val = n3_val = n4_val = null;
            if (r.HasAttributes &&
                r.NodeType == XmlNodeType.Element &&
                r.Name == node_name) {
                // Next, retrieve all attribute values
                for (int i = 0; i < 4 && i < r.AttributeCount; i++) {
                    // Only the first four attribute positions are examined; a requested attribute
                    // in fifth place or later stays null.
                    r.MoveToAttribute(i);
                    if (r.Name == a1_name) {
                        n1_val = r.Value;
                    }
                    if (r.Name == a2_name) {
                        n2_val = r.Value;
                    }
                    if (r.Name == a3_name) {
                        n3_val = r.Value;
                    }
                    if (r.Name == a4_name) {
                        n4_val = r.Value;
                    }
                }
                // move back to element
                r.MoveToElement();
                // The element is consumed once its name matches, even when some values are
                // missing. An element with no attributes is not consumed.
                _next();
            }
            return (n1_val != null &&
                    n2_val != null &&
                    n3_val != null &&
                    n4_val != null);
        }

        /// <summary>
        /// Three-attribute form of the lookup above; it examines only the first three attribute
        /// positions.
        /// </summary>
        public bool _match_multi(
            string node_name,
            string a1_name, out string n1_val,
            string a2_name, out string n2_val,
            string a3_name, out string n3_val)
        {
            n1_val = n2_val = n3_val = null;
            if (r.HasAttributes &&
                r.NodeType == XmlNodeType.Element &&
                r.Name == node_name)
            {
                // Next, retrieve all attribute values
                for (int i = 0; i < 3 && i < r.AttributeCount; i++)
                {
                    r.MoveToAttribute(i);
                    if (r.Name == a1_name) {
                        n1_val = r.Value;
                    }
                    if (r.Name == a2_name) {
                        n2_val = r.Value;
                    }
                    if (r.Name == a3_name) {
                        n3_val = r.Value;
                    }
                }
                // move back to element
                r.MoveToElement();
                _next();
            }
            return (n1_val != null &&
                    n2_val != null &&
                    n3_val != null);
        }

        /// <summary>
        /// Two-attribute form; it looks only at attribute positions 0 and 1.
        /// </summary>
        public bool _match_multi(
            string node_name,
            string a1_name, out string n1_val,
            string a2_name, out string n2_val)
        {
            n1_val = n2_val = null;
            if (r.HasAttributes &&
                r.NodeType == XmlNodeType.Element &&
                r.Name == node_name)
            {
                // Next, retrieve all attribute values
                for (int i = 0; i < 2 && i < r.AttributeCount; i++)
                {
                    r.MoveToAttribute(i);
                    if (r.Name == a1_name) {
                        n1_val = r.Value;
                    }
                    if (r.Name == a2_name) {
                        n2_val = r.Value;
                    }
                }
                // move back to element
                r.MoveToElement();
                _next();
            }
            return (n1_val != null && n2_val != null);
        }

        /// <summary>
        /// Reads only the element's first attribute. If attr_name is in a later position, the
        /// element is still consumed but the method returns false.
        /// </summary>
        public bool _match(
            string node_name,
            string attr_name,
            out string node_val)
        {
            node_val = null;
            if (r.HasAttributes &&
                r.NodeType == XmlNodeType.Element &&
                r.Name == node_name)
            {
                // first, position at first attribute if any
                r.MoveToAttribute(0);
                if (r.Name == attr_name) {
                    node_val = r.Value;
                }
                r.MoveToElement();
                _next();
            }
            return (node_val != null);
        }

        /// <summary>
        /// ReadString gathers the current element's text up to the next markup. _next then moves
        /// past the closing tag, so the cursor ends on the following element.
        /// </summary>
        public string _data() {
            string retval = r.ReadString();
            _next();
            return retval;
        }

        /// <summary>
        /// Closes the underlying reader; no other method should be called after this.
        /// </summary>
        public void _close() {
            r.Close();
        }

        /// <summary>
        /// Returns the restorer passed to the two-argument constructor, or null for instances built
        /// any other way.
        /// </summary>
        public IAXmlRestore _xmlRestore()
        {
            return (_restorer);
        }
    }
}
