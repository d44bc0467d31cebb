using System;
using System.Collections.Generic;
using System.Collections;

namespace FensaTec.UI
{
    /// <summary>
    /// Abstract class that defines a user control rendered as an html element
    /// </summary>
    public abstract class UIObject
    {
        /// <summary>
        /// Keys are attribute names; a null value renders as a bare flag such as "selected".
        /// Hashtable order is not insertion order.
        /// </summary>
        private System.Collections.Hashtable _attributes;
        private string _htmlElement;

        protected abstract string HtmlBody();

        /// <summary>
        /// Will the element be closed with a "/" after the HTMLTag
        /// </summary>
        private bool _closeElement = true;

        //enter the type of element (ie table)
        public UIObject( string htmlType )
        {
            _htmlElement = htmlType;
            // Attributes are emitted with no escaping, so values must not contain a double quote.
            _attributes = new Hashtable( 4 );
        }

        public string HTMLId
        {
            get { return ReadAttribute( "id" ); }
            set { AddAttribute( "id", value ); }
        }
        public string StyleName
        {
            get { return ReadAttribute( "style" ); }
            set { AddAttribute( "style", value ); }
        }

        public string HtmlElement
        {
            get { return _htmlElement; }
        }

        public bool CloseElement
        {
            get { return _closeElement; }
            set { _closeElement = value; }
        }

        protected string ReadAllAttributes()
        {
            string AllAttributes = "";

            foreach( DictionaryEntry de in _attributes )
            {
                if( de.Value == null )
                {
                    //if the value is null we create a flag ie "selected"

                    AllAttributes += ( string ) de.Key + " ";
                }
                else
                    AllAttributes += ( string ) de.Key + "=\"" + ( string ) de.Value + "\" ";
            }

            return AllAttributes;
        }

        /// <summary>
        /// add an attribute to the html HTML tag. .i.e of input "onchange" "gettype" ..
        /// it overwrittes an already existing attribute value
        /// </summary>
        /// <param name="name">Atribute Name</param>
        /// <param name="value">Attribute Value</param>
        public void AddAttribute( string name, string value )
        {
            // An indexer set, unlike Hashtable.Add, replaces an existing attribute rather than
            // throwing on a duplicate.
            _attributes[name] = value;
        }

        /// <summary>
        /// removes the attribute from the html tag
        /// </summary>
        /// <param name="name">Atribute Name</param>
        public void RemoveAttribute( string name )
        {
            _attributes.Remove( name );
        }

        /// <summary>
        /// Returns the value of a specific attribute, since flags such as selected return null, if the value is null it resturn the name of the attrib
        /// </summary>
        /// <param name="name">Atribute Name</param>
        /// <returns>Attribute value</returns>
        public string ReadAttribute( string name )
        {
            // Returns null when the attribute is absent, and the name itself for a flag, so a
            // caller can tell the two apart.
            if( _attributes.ContainsKey( name ) )
            {
                if( _attributes[name] != null )
                    return ( string ) _attributes[name];
                else
                    return name;
            }
            else
                return null;
        }

        /// <summary>
        /// returns a string representation of the UIObject as an html element
        /// </summary>
        /// <returns>html string</returns>
        /// <remarks>This will render the UIObject as a html element enclosed with the userspecified attributes</remarks>
        public virtual string ToHtml()
        {
            // The body is rendered before the opening tag is built, so a subclass may still change
            // attributes inside HtmlBody.
            string bodyOfHtmlElement = HtmlBody();

            //set up the html goo

            bodyOfHtmlElement = "<" + HtmlElement + " " + ReadAllAttributes() + ">" + bodyOfHtmlElement ;

            //close the element
            if( _closeElement == true )
                bodyOfHtmlElement += "</" + HtmlElement + ">";

            return bodyOfHtmlElement;
        }

         
    }
}
