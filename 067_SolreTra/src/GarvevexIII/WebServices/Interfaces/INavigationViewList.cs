/*
 * Returns an array of navigation views for a reference, given a wrapped input object.
 */
using SolreTra.GarvevexIII.WebServices;

namespace SolreTra.GarvevexIII.WebServices.Interfaces
{
    public interface INavigationViewList
    {
        NavigationView[] GetNavViewList(string reference, GetNavViewListInputWrapper inputWrapper);
    }
}
