/*
 * Contract for objects that check themselves and return the failures they find.
 */
using System.Collections.Generic;

namespace SolreTra.Tools.Validations
{
    public interface IValidatable
    {
        List<Failure> Validate();
    }
}
