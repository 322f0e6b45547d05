/*
 * Abstract base for references that declares a format and offers typed downcasts. Each As method
 * uses the as operator, so it returns null when the instance is not of the requested reference
 * type.
 */
namespace SolreTra.Tools.Garvevex.Objects
{
    public abstract class Reference
    {
        public abstract ReferenceFormat
            Format { get; }

        public FullyQualifiedReference
            AsFullyQualifiedReference
            ()
            =>
                this
                    as
                        FullyQualifiedReference;

        public ExternalBACoidReference
            AsExternalBACoidReference
            ()
            =>
                this
                    as
                        ExternalBACoidReference;

        public BACoidReference
            AsBACoidReference
            ()
            =>
                this
                    as
                        BACoidReference;
    }
}
