namespace Evvedor.Ui.Model
{
    /// <summary>
    /// Grace status of a licence: 1 when a grace period can be started.
    /// </summary>
    public static class GraceStatusInfo
    {
        public const int NotStarted = 1;
    }
}
