/*
 * Holds three fixed pack-name strings so callers share one spelling instead of literals.
 */
namespace Evvedor.Common.Dto.Common
{
    public static class StackableConstants
    {
        public const string StarterPack = "starterPack";
        public const string AcceptablePack = "acceptablePack";
        public const string ExpansionPack = "expansionPack";
    }
}
