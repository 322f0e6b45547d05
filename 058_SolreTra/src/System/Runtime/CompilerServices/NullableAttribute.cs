using System;

namespace System.Runtime.CompilerServices
{
    // This attribute is an internal compiler implementation detail. It is used to track
    // nullability in constructed types in metadata. It can appear on:
    // - Classes with a single byte argument.
    // - Fields, parameters, properties, and return values with a single byte or a byte[] argument.
    [AttributeUsageAttribute(AttributeTargets.Class | AttributeTargets.Field | AttributeTargets.Event | AttributeTargets.Property | AttributeTargets.Parameter | AttributeTargets.ReturnValue | AttributeTargets.GenericParameter, AllowMultiple = false, Inherited = false)]
    internal sealed class NullableAttribute : Attribute
    {
        public readonly byte[] NullableFlags;

        public NullableAttribute(byte flag)
        {
            NullableFlags = new byte[] { flag };
        }

        public NullableAttribute(byte[] flags)
        {
            NullableFlags = flags;
        }
    }

// This attribute is an internal compiler implementation detail. It is used to track
// nullability in constructed types in metadata. It can appear on classes, delegates,
// interfaces, methods, and structs with a single byte argument.
    [AttributeUsageAttribute(AttributeTargets.Class | AttributeTargets.Delegate | AttributeTargets.Interface | AttributeTargets.Method | AttributeTargets.Struct, AllowMultiple = false, Inherited = false)]
    internal sealed class NullableContextAttribute : Attribute
    {
        public readonly byte Flag;

        public NullableContextAttribute(byte flag)
        {
            Flag = flag;
        }
    }
}
