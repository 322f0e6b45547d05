/*
 * Holds the validation methods gathered for one class, split into whole-object checks and checks
 * keyed by attribute id. A method registered with no attribute ids goes to the object list;
 * otherwise it is listed once under each of its ids. Merging appends lists without dropping
 * repeats, so Distinct builds a separate copy with duplicates removed and leaves the original as
 * it was.
 */
using System.Collections.Generic;
using System.Linq;
using System.Reflection;
using SolreTra.Tools.Garvevex.Constants;
using SolreTra.Tools.Useful.Extensions;

namespace SolreTra.Tools.Garvevex.Plugins.Validations
{
    internal class ClassValidations
    {
        public List<MethodInfo> ComplexValidations { get; private set; } = new List<MethodInfo>();
        public Dictionary<AttributeSet, List<MethodInfo>> AttributeValidations { get; private set; } = new Dictionary<AttributeSet, List<MethodInfo>>();

        public void AddValidation(MethodInfo method, IEnumerable<AttributeSet> attributes)
        {
            if (attributes.Any())
            {
                // E.g. ids {A, B} put the method in both A's and B's lists and not in
                // ComplexValidations.
                attributes.ForEach(attr =>
                                   {
                                       if (!AttributeValidations.ContainsKey(attr))
                                       {
                                           AttributeValidations[attr] = new List<MethodInfo>();
                                       }

                                       AttributeValidations[attr].Add(method);
                                   });
            }
            else
            {
                ComplexValidations.Add(method);
            }
        }

        public void AddValidations(ClassValidations validations)
        {
            // Appends rather than replaces, so the same method can appear twice until Distinct is
            // called.
            ComplexValidations.AddRange(validations.ComplexValidations);

            foreach (var validation in validations.AttributeValidations)
            {
                if (!AttributeValidations.ContainsKey(validation.Key))
                {
                    AttributeValidations[validation.Key] = new List<MethodInfo>();
                }

                // The incoming list is copied element by element, so later changes to the source
                // list do not reach this one.
                AttributeValidations[validation.Key].AddRange(validation.Value);
            }
        }

        public ClassValidations Distinct()
        {
            var result = new ClassValidations();
            result.ComplexValidations.AddRange(ComplexValidations.Distinct().ToList());

            foreach (var pair in AttributeValidations)
            {
                // Every key is carried over, including keys whose list is empty.
                result.AttributeValidations[pair.Key] = pair.Value.Distinct().ToList();
            }

            return result;
        }
    }
}
