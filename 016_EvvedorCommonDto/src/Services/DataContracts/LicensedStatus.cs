namespace Evvedor.Common.Dto.Services.DataContracts
{
    /// <summary>
    /// Values of <see cref="LicenseStatusResponse.LicenseStatus"/>: the service reports 1 for a
    /// licensed feature, anything else is not licensed.
    /// </summary>
    public static class LicensedStatus
    {
        public const int Licensed = 1;
    }
}
