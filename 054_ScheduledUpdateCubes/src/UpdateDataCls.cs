using System;
using System.Data;
using System.Data.SqlClient;
using System.Linq;
using BICubeUpdate;
using MMSAPI.Exceptions;

namespace LorriNo
{
    /// <summary>
    /// Refreshes one company's BI data: runs the warehouse's load procedure, rewrites the cube
    /// dimensions' analysis-code and search-category attributes from the company's settings, then
    /// processes every cube of the company's cube database. The company's server (its Server entry
    /// in the settings file) holds both its warehouse and its cube database.
    /// </summary>
    public class UpdateDataCls
    {
        private readonly clsDataTable companies;

        public UpdateDataCls(clsDataTable companies)
        {
            this.companies = companies;
        }

        public void updateAllCompaniesCubes(string companyName, string companyNumber, bool bFirstRun)
        {
            BISettings settings = new BISettings(companyName, companyNumber);
            if (!settings.LoadSettings())
                throw new InvalidOperationException(string.Format("There are no BI settings for company {0} ({1}).", companyName, companyNumber));

            string settingsFile = BISettings.NewSettingsFile;
            string server = new Settings().GetServerName(companyNumber, settingsFile);

            LoadWarehouse(server, settings, bFirstRun);

            settings.CyraliaConnectionString = "Provider=SQLOLEDB;Integrated Security=SSPI;Data Source=" + server + ";Initial Catalog=" + settings.CyraliaDatabaseName;
            CyraliaData data = new CyraliaData(settings.CyraliaConnectionString);
            data.GetData();
            Functions.UpdateAnalysisCodeNames(server, settings.CubeDatabaseName, data);
            Functions.UpdateAnalysisCodes(server, companyNumber, settingsFile);
            Functions.UpdateSearchCategories(server, companyNumber, settingsFile);

            Microsoft.AnalysisServices.Database cubeDatabase = ValmeVex.Server.AnalysisServices.GetDatabaseInstance(server, settings.CubeDatabaseName);
            if (cubeDatabase == null)
                throw new InvalidOperationException(string.Format("The cube database {0} was not found on {1}.", settings.CubeDatabaseName, server));
            string[] cubeNames = cubeDatabase.Cubes.Select(c => c.Name).ToArray();
            BIDatabase biDatabase = new BIDatabase(server, settings.CubeDatabaseName);
            biDatabase.Connect();
            foreach (string cubeName in cubeNames)
                biDatabase.UpdateCube(cubeName);
        }

        /// <summary>Runs the warehouse's load procedure (dbo.DWHLoad) for the period in the settings.</summary>
        private void LoadWarehouse(string server, BISettings settings, bool bFirstRun)
        {
            try
            {
                SqlConnectionStringBuilder connection = new SqlConnectionStringBuilder { DataSource = server, InitialCatalog = settings.DataWarehouseName, IntegratedSecurity = true };
                using (SqlConnection sqlConnection = new SqlConnection(connection.ConnectionString))
                using (SqlCommand command = sqlConnection.CreateCommand())
                {
                    sqlConnection.Open();
                    command.CommandType = CommandType.StoredProcedure;
                    command.CommandText = "dbo.DWHLoad";
                    command.CommandTimeout = 0;
                    command.Parameters.AddWithValue("@SourceDatabase", settings.CyraliaDatabaseName);
                    command.Parameters.AddWithValue("@RunType", settings.RunType);
                    command.Parameters.AddWithValue("@StartDate", settings.StartDate);
                    command.Parameters.AddWithValue("@EndDate", settings.EndDate);
                    command.Parameters.AddWithValue("@FirstRun", bFirstRun);
                    command.ExecuteNonQuery();
                }
            }
            catch (Exception ex)
            {
                throw new ETLSprocException(string.Format("The warehouse load of {0} failed.", settings.DataWarehouseName), ex);
            }
        }
    }
}
