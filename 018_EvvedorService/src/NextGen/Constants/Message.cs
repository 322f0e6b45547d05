/*
 * Message texts kept as constants. All but InvalidInput and LicenseStoreNotFound are composite
 * format strings, so callers fill their {0} and {1} placeholders through string.Format.
 */
namespace Evvedor.Service.NextGen.Constants;

public static class Message
{
    public const string InvalidInput = "Invalid Input";
    public const string EmptyString = "Value cannot be null. Parameter name: {0}";
    /// <summary>
    /// For example, string.Format(ExceedMaxChar, "name", 50) yields "Input parameter for name
    /// exceeds maximum characters (50).".
    /// </summary>
    public const string ExceedMaxChar = "Input parameter for {0} exceeds maximum characters ({1}).";
    public const string UnexpectedException = "UnexpectedException Exception: {0}";
    public const string FaatureNotFound = "Could not find the following feature in the license store: {0} {1}";
    public const string LicenseStoreNotFound = "License store not found.";
    public const string FeatureHasBeenRemoved = "Removed the following feature from the license store: {0} {1}";
    public const string FeatureDeregistered = "Deregistered the following feature from the license store: {0} {1}";

}
