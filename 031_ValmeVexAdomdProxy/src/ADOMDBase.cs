/*
 * Root of the proxy layer. It holds the raw provider object and defines PopulateADOMDProperties,
 * an empty hook that derived proxies override to copy values from that object into their own
 * fields.
 */
namespace ValmeVex.AdomdProxy
{
    internal class ADOMDBase
    {
        private object _oADOMDObject;

        public  object ADOMDObject
        {
            get
            {
                return _oADOMDObject;
            }
            protected set
            {
                _oADOMDObject = value;
            }
        }

        internal ADOMDBase(object oADOMDObject)
        {
            _oADOMDObject = oADOMDObject;
        }

        internal virtual void PopulateADOMDProperties()
        { }

    }//end of class
}//end of namespace

//end of file
