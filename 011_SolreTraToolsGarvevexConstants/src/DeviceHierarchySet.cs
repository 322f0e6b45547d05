/*
 * Codes device hierarchy levels as ushort values, RootDevice 0 through DisplayDevice 3.
 */
using SolreTra.Tools.Garvevex.Constants.Common;

namespace SolreTra.Tools.Garvevex.Constants
{
    public enum DeviceHierarchySet : ushort
    {
        RootDevice = 0,
        ParentDevice = 1,
        ChildDevice = 2,
        DisplayDevice = 3
    }
}
