/*
 * Finds validation methods on plugin types by reflection, files them by Garvevex class id and by
 * BACnet class id, and hands them out as delegates for a given class. Lookups cache one flattened
 * set per class and never rebuild it, so plugins added after a class has been looked up are not
 * seen for that class. Flattening merges the class's BACnet-class methods, then the superclass's
 * flattened set, then the class's own, and removes duplicates. Each delegate is bound to a new
 * instance of the method's declaring type built with its parameterless constructor.
 */
using System;
using System.Collections.Generic;
using System.Linq;
using System.Reflection;
using SolreTra.Tools.Garvevex.Classes;
using SolreTra.Tools.Garvevex.Constants;
using SolreTra.Tools.Garvevex.Objects.PropertyHandlers;
using SolreTra.Tools.Useful.Extensions;
using SolreTra.Tools.Validations;

namespace SolreTra.Tools.Garvevex.Plugins.Validations
{
    public class ValidationsManager
    {
        private Classes.Classes ClassData { get; set; }
        private Dictionary<ClassSet, ClassValidations> GarvevexClassValidations { get; set; } = new Dictionary<ClassSet, ClassValidations>();
        private Dictionary<ClassSet, ClassValidations> BACnetClassValidations { get; set; } = new Dictionary<ClassSet, ClassValidations>();
        /// <summary>
        /// Cache filled by GetMethods; entries are built once per class id.
        /// </summary>
        private Dictionary<ClassSet, ClassValidations> FlattenedClassValidations { get; set; } = new Dictionary<ClassSet, ClassValidations>();

        public ValidationsManager(Classes.Classes classData)
        {
            ClassData = classData;
        }

        public void AddValidation(Type validationPluginType)
        {
            // Ids on the plugin type apply to every qualifying method declared or inherited in it.
            var pluginGarvevexClasses = validationPluginType.GetCustomAttributes<GarvevexClassAttribute>().Select(attr => attr.Id);
            var pluginBACnetClasses = validationPluginType.GetCustomAttributes<BACnetClassAttribute>().Select(attr => attr.Id);

            // Only public methods are scanned, inherited ones included.
            foreach (var method in validationPluginType.GetMethods())
            {
                // The return type must be List<Failure> or a type derived from it.
                if (typeof(List<Failure>).IsAssignableFrom(method.ReturnType))
                {
                    var parameters = method.GetParameters();

                    // Only methods taking one or two parameters qualify.
                    if ((parameters.Length > 0 && parameters.Length < 3 && typeof(IValidatableObject).IsAssignableFrom(parameters[0].ParameterType))
                        && (parameters.Length != 2 || typeof(PropertyHandler).IsAssignableFrom(parameters[1].ParameterType)))
                    {
                        // Method-level ids are unioned with the type-level ones, so an id named on
                        // both counts once.
                        var classes = method.GetCustomAttributes<GarvevexClassAttribute>().Select(attr => attr.Id);
                        var bacnetClasses = method.GetCustomAttributes<BACnetClassAttribute>().Select(attr => attr.Id);

                        var ids = pluginGarvevexClasses.Union(classes);
                        var bacids = pluginBACnetClasses.Union(bacnetClasses);

                        // A method with no class id on itself or its type is skipped.
                        if (ids.Any() || bacids.Any())
                        {
                            // No AttributeAttribute makes the method an object check; otherwise it
                            // is a property check for each listed attribute id.
                            var attributes = method.GetCustomAttributes<AttributeAttribute>().Select(attr => attr.Id);

                            AddValidation(method, ids, bacids, attributes);
                        }
                    }
                }
            }
        }

        private void AddValidation(MethodInfo method, IEnumerable<ClassSet> garvevexClasses, IEnumerable<ClassSet> bacnetClasses,
                                   IEnumerable<AttributeSet> attributes)
        {
            // The same method is filed under every listed class; e.g. Garvevex ids {X} and BACnet
            // ids {Y} place it in both maps.
            garvevexClasses.ForEach(klass =>
                                   {
                                       if (!GarvevexClassValidations.ContainsKey(klass))
                                       {
                                           GarvevexClassValidations[klass] = new ClassValidations();
                                       }

                                       GarvevexClassValidations[klass].AddValidation(method, attributes);
                                   });

            bacnetClasses.ForEach(klass =>
                                  {
                                      if (!BACnetClassValidations.ContainsKey(klass))
                                      {
                                          BACnetClassValidations[klass] = new ClassValidations();
                                      }

                                      BACnetClassValidations[klass].AddValidation(method, attributes);
                                  });
        }


        public IEnumerable<ValidateObjectDelegate> GetValidations(ClassSet classId)
        {
            // The sequence is lazy: each enumeration builds new delegates and new plugin
            // instances.
            return GetMethods(classId).ComplexValidations.Select(CreateObjectDelegate);
        }

        public IEnumerable<ValidatePropertyDelegate> GetValidations(ClassSet classId, AttributeSet attributeId)
        {
            var methods = GetMethods(classId).AttributeValidations;
            // A missing attribute gets an empty list stored in the cached set, so later calls find
            // the key directly.
            if (!methods.TryGetValue(attributeId, out var list))
            {
                methods[attributeId] = list = new List<MethodInfo>(0);
            }

            return list.Select(CreatePropertyDelegate);
        }

        /// <summary>
        /// Recursive: a superclass is flattened and cached before its subclass merges it.
        /// </summary>
        private ClassValidations GetMethods(ClassSet classId)
        {
            if (!FlattenedClassValidations.ContainsKey(classId))
            {
                var flattenedClassValidations = new ClassValidations();
                var currentClass = ClassData.GetClass(classId);

                if (currentClass.BacNetClassId != null)
                {
                    if (BACnetClassValidations.ContainsKey(currentClass.BacNetClassId.Value))
                    {
                        flattenedClassValidations.AddValidations(BACnetClassValidations[currentClass.BacNetClassId.Value]);
                    }
                }

                // E.g. class C with superclass B, where B's BACnet class is Y: C's set holds C's
                // BACnet methods, then Y's and B's own methods, then C's own.
                if (currentClass.SuperClassId != null)
                {
                    var altValidations = GetMethods(currentClass.SuperClassId.Value);
                    flattenedClassValidations.AddValidations(altValidations);
                }

                if (GarvevexClassValidations.ContainsKey(classId))
                {
                    flattenedClassValidations.AddValidations(GarvevexClassValidations[classId]);
                }

                // Duplicates arise when one method is filed under several classes along the chain,
                // such as a BACnet class and a Garvevex class.
                FlattenedClassValidations[classId] = flattenedClassValidations.Distinct();
            }

            return FlattenedClassValidations[classId];
        }

        private ValidateObjectDelegate CreateObjectDelegate(MethodInfo method)
        {
            // Without a public parameterless constructor GetConstructor returns null and this line
            // throws.
            var obj = method.DeclaringType.GetConstructor(Type.EmptyTypes).Invoke(null);
            // The method's parameters must match ValidateObjectDelegate; otherwise CreateDelegate
            // throws an ArgumentException.
            return (ValidateObjectDelegate)method.CreateDelegate(typeof(ValidateObjectDelegate), obj);
        }

        private ValidatePropertyDelegate CreatePropertyDelegate(MethodInfo method)
        {
            var obj = method.DeclaringType.GetConstructor(Type.EmptyTypes).Invoke(null);
            // Same as the object case, but the method must accept the object and a
            // PropertyHandler.
            return (ValidatePropertyDelegate)method.CreateDelegate(typeof(ValidatePropertyDelegate), obj);
        }
    }
}
