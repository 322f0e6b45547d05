#region Using Directives

using System;
using System.Collections.Generic;
using SolreTra.Garvevex.Item;

using SolreTra.GarvevexIII.Constants;

using SolreTra.Garvevex;

#endregion // Using Directives

namespace SolreTra.Garvevex.ObjectInterface
{
    #region IObjectValueDataSource

    /// <summary>
    /// Defines a service for reading attribute/values from object's accessible via an IObjectInterface.
    /// </summary>
    public interface IObjectValueDataSource
    {
        /// <summary>
        /// Reads the requested attributes of one referenced object; End returns them as Attributes.
        /// </summary>
        IAsyncResult BeginReadAttributes(string reference, 
            ICollection<ClassAttr> attributeIds, AsyncCallback callersCallback, 
            object callersState);

        Attributes EndReadAttributes(IAsyncResult callersContext);
    }
    #endregion // IObjectValueDataSource
}
