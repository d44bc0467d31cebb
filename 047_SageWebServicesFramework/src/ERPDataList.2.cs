/*
 * A list of ERPDataRow__ rows plus a Destinations dictionary, keyed by string, that no code here
 * ties to the rows; its setter accepts replacement.
 */
using System;
using System.Collections.Generic;
using System.Xml.Serialization;
using System.Xml.Schema;

namespace Sage.Web.Services.Framework
{
    [Serializable]
    public class ERPDataList : List<ERPDataRow__>
    {
        // the key is the destination path.
        private Dictionary<string, object> _destinationList = new Dictionary<string, object>();

        public Dictionary<string, object> Destinations
        {
            get { return _destinationList; }
            set { _destinationList = value; }
        }

    }
}
