using AIStoCRMContractMigration.BusinessLogic;
using AIStoCRMContractMigration.Framework;

namespace AIStoCRMContractMigration.UI
{
    /// <summary>
    /// An interface for the main UI.
    /// </summary>
    public interface IWizard
    {
        #region Properties

        /// <summary>
        /// Gets the application parameters.
        /// </summary>
        ApplicationParameters ApplicationParameters { get; }

        /// <summary>
        /// Gets the integration coordinator.
        /// </summary>
        IntegrationCoordinator IntegrationCoordinator { get; }
        #endregion

        #region Methods

        /// <summary>
        /// Sets the next status.
        /// </summary>
        /// <param name="enabled">if set to <c>true</c> [enabled].</param>
        void SetNextButtonStatus(bool enabled);

        /// <summary>
        /// Navigates to the next page.
        /// </summary>
        void NavigateNext();
        #endregion
    }
}
