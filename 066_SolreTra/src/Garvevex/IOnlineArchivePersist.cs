using System.Collections.Generic;
using SolreTra.Garvevex.Navigation;
using SolreTra.Garvevex.Logging;
using SolreTra.GarvevexIII;

namespace SolreTra.Garvevex
{
    /// <summary>
    /// Keeps the online archive in step with changes to navigation trees, items and attributes.
    /// </summary>
    public interface IOnlineArchivePersist
    {
        /// <summary>
        /// Items are always addressed by a reference together with the tree that holds them.
        /// </summary>
        void AddItem(Navigation.Item item, string reference, TreeIdentifier treeIdentifier);
        void UpdateItem(Item.Attributes attribute, string reference, TreeIdentifier treeIdentifier);
        void UpdateTree(NavTree navigationTree);

        void DeleteItem(string reference, TreeIdentifier treeIdentifier);
        /// <summary>
        /// Deletes a whole tree by its reference, with no TreeIdentifier needed.
        /// </summary>
        void DeleteTree(string reference);

        /// <summary>
        /// Writes the object supplied to the onlineArchive attributes.xml. This is public to enable writing directly from Navigation Store in 
        /// scenarios when the NavigationTree is not available.
        /// </summary>
        /// <param name="objects">The object to be written to the online archive</param>
        void WriteAttributesXml(IList<SolreTra.GarvevexIII.CoreXmlDatatypes.@object> objects);

    }
}
