/*
 * Type tests that steer nested validation between walking into objects, iterating collections and
 * checking plain values.
 */
using System;
using System.Collections;

namespace JALBERIO.Setup.Stick.Validation
{
    public static class ReflectionExtensions
    {
        public static bool IsComplexType(this Type type)
        {
            // Strings are classes but are counted here as plain values.
            return type.IsClass && !type.IsValueType && !type.IsPrimitive && type.FullName != "System.String";
        }

        public static bool IsCollection(this Type type)
        {
            // Interfaces are looked up by name, so arrays and List<T> count as collections and
            // string does not.
            return type.GetInterface(typeof(ICollection).Name) != null ||
                   type.GetInterface(typeof(System.Collections.Generic.ICollection<>).Name) != null;
        }
    }

}
