/*
 * Validates objects by running the ValidationAttribute checks found on their public properties and
 * collecting the failures in a ResponseModelBase. TryValidate checks only the top-level
 * properties. TryValidateNested walks into nested objects and collection items and records visited
 * objects to avoid loops. The IValidatable overloads also merge in the model's own IsValid
 * results.
 */
using System;
using System.Collections;
using System.Collections.Generic;
using System.ComponentModel.DataAnnotations;
using System.Linq;
using System.Reflection;

namespace JALBERIO.Setup.Stick.Validation
{
    public static class ValidatedModelExtensions
    {
        public static ResponseModelBase TryValidate(this IValidatable modelToValidate)
        {
            var response = TryValidate((object)modelToValidate);
            // UnionWith keeps the existing entry when keys clash, so an attribute failure for a
            // property wins over an IsValid result with the same key.
            response.Results.UnionWith(modelToValidate.IsValid().Results);

            return response;
        }

        public static ResponseModelBase TryValidate(this object modelToValidate)
        {
            ResponseModelBase response = new ResponseModelBase();

            foreach (PropertyInfo pi in modelToValidate.GetType().GetProperties())
            {
                foreach (var attr in
                    pi.GetCustomAttributes(true).OfType<ValidationAttribute>())
                {
                    if (!attr.IsValid(pi.GetValue(modelToValidate, null)))
                    {
                        // Keyed by the bare property name; the set drops a second failing
                        // attribute on the same property.
                        response.Results.Add(new FailedResult(pi.Name, attr.ErrorMessage));
                    }
                }
            }

            return response;
        }

        public static ResponseModelBase TryValidateNested(this object modelToValidate)
        {
            return TryValidateNested(modelToValidate, new List<object>());
        }

        public static ResponseModelBase TryValidateNested(this IValidatable modelToValidate)
        {
            var response = TryValidateNested((object)modelToValidate);
            response.Results.UnionWith(modelToValidate.IsValid().Results);

            return response;
        }

        /// <summary>
        /// A null yields an empty response. Collections are checked before the complex-type test,
        /// so a list is always iterated rather than walked as an object.
        /// </summary>
        private static ResponseModelBase TryValidateNested(this object modelToValidate, List<object> complexList,
            string prop = "")
        {
            ResponseModelBase response = new ResponseModelBase();

            if (modelToValidate != null)
            {
                if (modelToValidate.GetType().IsCollection())
                {
                    foreach (var item in (IEnumerable)modelToValidate)
                    {
                        // Items are visited without the current prefix, so their keys start at the
                        // item's own property names.
                        response.Results.UnionWith(item.TryValidateNested(complexList).Results);
                    }
                }
                else if (modelToValidate.GetType().IsComplexType() && !complexList.Contains(modelToValidate))
                {
                    // The object is recorded before its properties are walked, so a cycle back to
                    // it stops at the Contains check.
                    complexList.Add(modelToValidate);

                    if (modelToValidate.GetType().GetInterfaces().Contains(typeof(IValidatable)))
                    {
                        response.Results.UnionWith(((IValidatable)modelToValidate).IsValid().Results);
                    }

                    foreach (PropertyInfo pi in modelToValidate.GetType().GetProperties())
                    {
                        // Nested and collection properties are only walked into; attributes placed
                        // on those properties themselves are not checked.
                        if (pi.PropertyType.IsCollection() || pi.PropertyType.IsComplexType())
                        {
                            response.Results.UnionWith(
                            pi.GetValue(modelToValidate, null).TryValidateNested(complexList, (prop + "." + pi.Name).Trim('.')).Results);
                        }
                        else
                        {
                            foreach (var attr in
                              pi.GetCustomAttributes(true).OfType<ValidationAttribute>())
                            {
                                if (!attr.IsValid(pi.GetValue(modelToValidate, null)))
                                {
                                    response.Results.Add(new FailedResult((prop + "." + pi.Name).Trim('.'), attr.ErrorMessage));
                                }
                            }
                        }

                    }
                }
            }

            return response;
        }
    }
}
