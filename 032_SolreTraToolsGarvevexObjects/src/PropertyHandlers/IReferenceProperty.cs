/*
 * Declares reading, updating and clearing to default of a reference value.
 */
namespace SolreTra.Tools.Garvevex.Objects.PropertyHandlers
{
    public interface IReferenceProperty
    {
        Reference GetReferenceValue();
        void UpdateReference(Reference value);
        void ClearToDefault();
    }
}
