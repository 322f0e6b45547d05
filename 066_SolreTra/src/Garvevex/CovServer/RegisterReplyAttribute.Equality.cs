/*
 * Compares reply attributes by id, alias and status, and hashes by id alone, so equal attributes
 * always share a hash.
 */
namespace SolreTra.Garvevex.CovServer
{
    public partial class RegisterReplyAttribute
    {
        public bool Equals(RegisterReplyAttribute other)
        {
            return other != null
                && attributeId == other.attributeId
                && Equals(alias, other.alias)
                && Equals(status, other.status);
        }

        public override int GetHashCode()
        {
            return attributeId.GetHashCode();
        }
    }
}
