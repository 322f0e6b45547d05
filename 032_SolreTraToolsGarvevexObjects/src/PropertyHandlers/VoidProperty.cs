/*
 * An IProperty whose parent is always null; its private constructor blocks outside instantiation.
 */
using SolreTra.Tools.Garvevex.Classes.Elements;

namespace SolreTra.Tools.Garvevex.Objects.PropertyHandlers
{
    public class VoidProperty : IProperty
    {
        public ClassDataElement Parent
        {
            get { return null; }
        }

        private VoidProperty()
        { }
    }
}
