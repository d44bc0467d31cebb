/*
 * Runs a database upgrade from a fixed-size form that unlocks its steps in order. At start the
 * connection fields, the test button and the Upgrade button are all disabled, and ticking the
 * disclaimer check box enables the fields and the test button. The test button checks the
 * connection and then the integration version through the shared oIntegrationCoordinator, and it
 * enables Upgrade only when both succeed. Upgrade passes the same four text box values to the
 * coordinator and shows the message it returns.
 */
using System;
using System.Drawing;
using System.Windows.Forms;

using AIStoCRMContractMigration.BusinessLogic;
using AIStoCRMContractMigration.DataAccess;

namespace AIStoCRMContractMigration
{
    public partial class SQLUpgrade : Form
    {
        #region Private Fields

        // Business logic class.
        private IntegrationCoordinator oIntegrationCoordinator = new IntegrationCoordinator();

        #endregion
        #region UIInitialisation


        public SQLUpgrade()
        {
            InitializeComponent();
            // InitialiseForm must follow InitializeComponent, since it reads controls and the form
            // size that the designer code creates and sets.
            InitialiseForm();
        }

        /// <summary>
        /// Simply sets the enabled state of the RUN SQL button - set it to false.
        /// Then turn off resizebility by setting the minimum size to be the same
        /// as the maximum size.
        /// </summary>
        private void InitialiseForm()
        {
            runSQLButton.Enabled = false;
            SetUiControlsState(false);
            // Size here is the designer's size, a 320 by 419 client area plus the window frame, so
            // setting both limits to it stops the user resizing the window.
            this.MaximumSize = this.Size;
            this.MinimumSize = this.Size;
        }

        /// <summary>
        /// Switches the four connection text boxes and the test button as one group; the Upgrade
        /// button is left alone, so its state changes only in InitialiseForm and
        /// testConnectionButton_Click.
        /// </summary>
        private void SetUiControlsState(Boolean enabled)
        {
            serverTextBox.Enabled = enabled;
            databaseTextBox.Enabled = enabled;
            userNameTextBox.Enabled = enabled;
            passwordTextBox.Enabled = enabled;
            testConnectionButton.Enabled = enabled;
        }

        #endregion
        #region UIevents
        //////////////////////////////////////////////////////
        // UI Events.

        /// <summary>
        /// Checkbox for the statement. When checked it enables the other controls.
        /// </summary>
        private void disclaimerCheckBox_CheckedChanged(object sender, EventArgs e)
        {
             // Only CheckState.Checked enables the group; Unchecked and Indeterminate both disable
             // it.
             Boolean enabled = (sender as CheckBox).CheckState == CheckState.Checked;
             SetUiControlsState(enabled);
        }

        private void runSQLButton_Click(object sender, EventArgs e)
        {
            Framework.Result oResult = new Framework.Result();
            String strServer = serverTextBox.Text;
            String strDatabase = databaseTextBox.Text;
            String strUserName = userNameTextBox.Text;
            String strPassword = passwordTextBox.Text;

            oResult = oIntegrationCoordinator.Upgrade(strServer, strDatabase, strUserName, strPassword);

            if (!oResult.Succeeded)
            {
                MessageBox.Show(this, oResult.Message, "Error", MessageBoxButtons.OK, MessageBoxIcon.Exclamation);
                return;
            }
            else
            {
                MessageBox.Show(this, oResult.Message, "Database Upgrade Success", MessageBoxButtons.OK, MessageBoxIcon.Information);
            }
        }

        private void testConnectionButton_Click(object sender, EventArgs e)
        {
            Framework.Result oResult = new Framework.Result();
            String strServer = serverTextBox.Text;
            String strDatabase = databaseTextBox.Text;
            String strUserName = userNameTextBox.Text;
            String strPassword = passwordTextBox.Text;

            // The connection is tested first, so the version check below runs only after
            // TestDatabaseConnection reports success.
            oResult = oIntegrationCoordinator.TestDatabaseConnection(strServer, strDatabase, strUserName, strPassword);

            if (!oResult.Succeeded)
            {
                MessageBox.Show(this, oResult.Message, "Error", MessageBoxButtons.OK, MessageBoxIcon.Exclamation);
                // Because Upgrade is disabled on each failure, a later failed test turns it off
                // again after an earlier success.
                runSQLButton.Enabled = false;
                return;
            }

            oResult = oIntegrationCoordinator.DetermineAISItegrationVersion(strServer, strDatabase, strUserName, strPassword);

            if (!oResult.Succeeded)
            {
                MessageBox.Show(this, oResult.Message, "Error", MessageBoxButtons.OK, MessageBoxIcon.Exclamation);
                runSQLButton.Enabled = false;
                return;
            }
            MessageBox.Show(this, "Sage 200 CRM database parameters and integration verfied successfully.", "Database Connection OK", MessageBoxButtons.OK, MessageBoxIcon.Information);
            // This is the only line in the form that enables Upgrade.
            runSQLButton.Enabled = true;
        }

        #endregion
    }
}
