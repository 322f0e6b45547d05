namespace Evvedor.Ui.Model
{
    /// <summary>
    /// Represents the possible action for having license
    /// </summary>
    public enum ActionType
    {
        /// <summary>
        /// License file is for activating new license
        /// </summary>
        ActivateNew,

        /// <summary>
        /// License file is for deactivating a license
        /// </summary>
        Deactivate,

        /// <summary>
        /// License file is for starting a grace period
        /// </summary>
        StartGracePeriod,

        /// <summary>
        /// License file is for viewing details of a license
        /// </summary>
        ViewDetails,

        /// <summary>
        /// License file is for viewing history of a license
        /// </summary>
        ViewHistory,

        /// <summary>
        /// License file is for viewing details of an expired license
        /// </summary>
        ViewGraceDetails,
    }
}
