namespace Evvedor.Common.Dto.Services.DataContracts.CommonCompanionContracts
{
    /// <summary>
    /// Connection status that the licence service reports for the licensing portal (an HTTP status code).
    /// </summary>
    public enum ComponentConnectivity
    {
        Connected = 200
    }
}
