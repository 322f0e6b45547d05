/*
 * Three fixed pack identifiers in camel case; being const, they can serve as switch labels.
 */
namespace Evvedor.Service.NextGen.Constants.Enum;

public static class StackableConstants
{
    public const string StarterPack = "starterPack";
    public const string AcceptablePack = "acceptablePack";
    public const string ExpansionPack = "expansionPack";
}
