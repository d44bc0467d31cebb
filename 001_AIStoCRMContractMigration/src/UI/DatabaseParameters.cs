/*
 * Collects the server, credentials and database as one page of the upgrade wizard, and stores them
 * in the wizard's shared ApplicationParameters. The constructor fills the controls from those
 * parameters, and the two browse buttons fill the server list from SqlDataSourceEnumerator and the
 * database list from SQLHelper.GetDatabases. The test button saves the controls back to the
 * parameters, then runs the connection test and the integration version check through the wizard's
 * IntegrationCoordinator. It calls SetNextButtonStatus(true) only when both succeed. Back leads to
 * an Attention page and Next to a ReadyToUpgrade page, each built anew on every read.
 */
using System;
using System.Collections.Generic;
using System.Data;
using System.Data.Sql;
using System.Windows.Forms;

using AIStoCRMContractMigration.DataAccess;
using AIStoCRMContractMigration.Framework;

namespace AIStoCRMContractMigration.UI
{
    public partial class DatabaseParameters : WizardContent
    {
        /// <summary>
        /// Indicates whether the wizard's back button should be visible and
        /// enabled when this content is displayed.
        /// </summary>
        public override bool BackButtonEnabled
        {
            get
            {
                return true;
            }
        }

        /// <summary>
        /// Indicates whether the wizard's next button should be visible and
        /// enabled when this content is displayed.  This will normally be
        /// false as there are back and cancel buttons on this content.
        /// </summary>
        public override bool NextButtonEnabled
        {
            get
            {
                // Next is reported off when the page is shown; within this class only a successful
                // test in bt_test_Click turns it on.
                return false;
            }
        }

        /// <summary>
        /// Indicates whether the wizard's cancel button should be visible and
        /// enabled when this content is displayed.
        /// </summary>
        public override bool CancelButtonEnabled
        {
            get
            {
                return true;
            }
        }

        /// <summary>
        /// Gets the wizard content representing the previous screen.
        /// </summary>
        public override WizardContent BackWizardContent
        {
            get
            {
                return new Attention(_wizard);
            }
        }

        /// <summary>
        /// Gets the wizard content representing the next screen.
        /// </summary>
        public override WizardContent NextWizardContent
        {
            get
            {
                return new ReadyToUpgrade(_wizard);
            }
        }

        public DatabaseParameters(IWizard wizard)
            : base(wizard)
        {
            // The controls must exist before the prefill below writes to them. The integration
            // combo box is hidden in the designer, but it is still filled here and saved in
            // bt_test_Click.
            InitializeComponent();

            //Ini with database from MRU
            dp_server.Text = _wizard.ApplicationParameters.DatabaseServer;
            tx_username.Text = _wizard.ApplicationParameters.DatabaseUsername;
            tx_password.Text = _wizard.ApplicationParameters.DatabasePassword;
            dp_database.Text = _wizard.ApplicationParameters.Database;
            dp_integration.Text = _wizard.ApplicationParameters.IntegrationName;
        }

        private void bt_findServers_Click(object sender, EventArgs e)
        {
            SqlDataSourceEnumerator instance = SqlDataSourceEnumerator.Instance;
            // GetDataSources runs synchronously on the UI thread, so the form waits until the
            // network enumeration returns; each row has ServerName and InstanceName columns.
            DataTable dataSources = instance.GetDataSources();

            dp_server.Items.Clear();
            foreach (DataRow row in dataSources.Rows)
            {
                string serverName = row["ServerName"].ToString();
                string instanceName = row["InstanceName"].ToString();
         
                string serverInstanceName = serverName;

                // An empty instance name leaves just the server name, as for a default instance;
                // ServerName HOST with InstanceName SQL1 becomes HOST\SQL1.
                if (instanceName.Length > 0)
                {
                    serverInstanceName = serverInstanceName + "\\" + instanceName;
                }
                dp_server.Items.Add(serverInstanceName);
            }

            // The list was cleared first, so each browse replaces earlier results; opening the
            // drop-down lets the user pick one at once, which sets dp_server.Text.
            dp_server.DroppedDown = true;
        }

        private void bt_findDatabase_Click(object sender, EventArgs e)
        {
            Result oResult = new Result();
            List<String> dbs = new List<String>();

            // The current control values are used, not the saved parameters, and no database name
            // is passed because the call lists the databases on the server.
            String strServer = dp_server.Text;
            String strUserName = tx_username.Text;
            String strPassword = tx_password.Text;

            SQLHelper oSQLHelper = new SQLHelper();

            oResult = oSQLHelper.GetDatabases(strServer, strUserName, strPassword);

            if (!oResult.Succeeded)
            {
                MessageBox.Show(this, oResult.Message, "Error", MessageBoxButtons.OK, MessageBoxIcon.Exclamation);
                return;
            }

            // On success ReturnValue carries the database names as a List<String>; they replace
            // any earlier list, and the drop-down is then opened for a choice.
            dbs = oResult.ReturnValue as List<String>;
            dp_database.Items.Clear();
            foreach (String db in dbs)
            {
                dp_database.Items.Add(db);
            }

            dp_database.DroppedDown = true;
        }

        private void bt_findIntegration_Click(object sender, EventArgs e)
        {

        }

        private void dp_server_TextUpdate(object sender, EventArgs e)
        {
            bt_findServers.Enabled = true;
        }

        private void bt_test_Click(object sender, EventArgs e)
        {
              // Save to property
            _wizard.ApplicationParameters.DatabaseServer = dp_server.Text;
            // Saving comes before the test, so the shared parameters keep the typed values whether
            // or not the test passes.
            _wizard.ApplicationParameters.DatabaseUsername = tx_username.Text;
            _wizard.ApplicationParameters.DatabasePassword = tx_password.Text;
            _wizard.ApplicationParameters.Database = dp_database.Text;
            _wizard.ApplicationParameters.IntegrationName = dp_integration.Text;

            Result oResult = new Result();
            // The test reads the values back from ApplicationParameters, so it checks exactly what
            // was just stored.
            String strServer = _wizard.ApplicationParameters.DatabaseServer;
            String strUserName = _wizard.ApplicationParameters.DatabaseUsername;
            String strPassword = _wizard.ApplicationParameters.DatabasePassword;
            String strDatabase = _wizard.ApplicationParameters.Database;

            oResult = _wizard.IntegrationCoordinator.TestDatabaseConnection(strServer, strDatabase, strUserName, strPassword);

            if (!oResult.Succeeded)
            {
                MessageBox.Show(this, oResult.Message, "Error", MessageBoxButtons.OK, MessageBoxIcon.Exclamation);
                // A failed connection turns Next off, even after an earlier successful test.
                _wizard.SetNextButtonStatus(false);
                return;
            }

            // The version check runs only after TestDatabaseConnection succeeds, and it uses the
            // same four values.
            oResult = _wizard.IntegrationCoordinator.DetermineAISItegrationVersion(strServer, strDatabase, strUserName, strPassword);

            if (!oResult.Succeeded)
            {
                MessageBox.Show(this, oResult.Message, "Error", MessageBoxButtons.OK, MessageBoxIcon.Exclamation);
                _wizard.SetNextButtonStatus(false);
                return;
            }

            MessageBox.Show(this, "Sage 200 CRM database parameters and integration verfied successfully.", "Database Connection OK", MessageBoxButtons.OK, MessageBoxIcon.Information);
            // Next is enabled only here, after both checks have passed.
            _wizard.SetNextButtonStatus(true);
        }

        private void tx_username_TextChanged(object sender, EventArgs e)
        {

        }

        private void tx_password_TextChanged(object sender, EventArgs e)
        {

        }

        private void dp_database_TextUpdate(object sender, EventArgs e)
        {

        }

        private void dp_integration_TextUpdate(object sender, EventArgs e)
        {

        }
    }
     
}
