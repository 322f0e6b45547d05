using System;

namespace SolreTra.Tools.Garvevex.DataTypes
{
    /// <summary>
    /// The fields of an <see cref="ObjectReference"/> that hold a value.
    /// </summary>
    [Flags]
    public enum ObjectReferenceFields
    {
        None = 0,
        FullyQualifiedReference = 1,
        ObjectBACoid = 2,
        DeviceBACoid = 4,
        DeviceAddress = 8,
        NetworkAddress = 16,
        DeviceAndObjectBACoid = ObjectBACoid | DeviceBACoid
    }
}
