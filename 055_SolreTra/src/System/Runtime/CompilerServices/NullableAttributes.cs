/*
 * Declares two attributes that carry nullable-annotation flags as bytes. NullableAttribute holds
 * an array of flags, and NullableContextAttribute holds one flag.
 */
namespace System.Runtime.CompilerServices
{
    using global::System;

    [AttributeUsage(
        AttributeTargets.Class | AttributeTargets.Event | AttributeTargets.Field | AttributeTargets.GenericParameter | AttributeTargets.Parameter | AttributeTargets.Property | AttributeTargets.ReturnValue,
        AllowMultiple = false,
        Inherited = false)
    ]
    sealed class NullableAttribute : Attribute
    {
        public readonly byte[] NullableFlags;

        public NullableAttribute(byte x)
        {
            // A single byte is stored as a one-element array, so readers always get the same array
            // shape.
            this.NullableFlags = new[] { x };
        }

        public NullableAttribute(byte[] x)
        {
            // The caller's array is stored as given, not copied, so later changes to it show
            // through this field.
            this.NullableFlags = x;
        }
    }


    [AttributeUsage(
        AttributeTargets.Class | AttributeTargets.Struct | AttributeTargets.Delegate | AttributeTargets.Interface | AttributeTargets.Method,
        AllowMultiple = false,
        Inherited = false
    )]
    sealed class NullableContextAttribute : Attribute
    {
        public readonly byte Flag;

        public NullableContextAttribute(byte x)
        {
            this.Flag = x;
        }
    }
}
