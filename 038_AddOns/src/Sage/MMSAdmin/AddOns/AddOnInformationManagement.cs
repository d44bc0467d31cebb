/*
 * Copies an add-on manifest's data sources and data models into the information management store
 * on install, and removes them on uninstall. Install handles every data source before any model,
 * so a model that names a source from the same manifest can find its ID. Uninstall reverses that
 * order and deletes models before data sources. Every record is looked up by name, and a returned
 * ID counts as found only when it is greater than zero. Updates and deletes send the OpLock read
 * from the stored record as their locking value.
 */
using Sage.MMSAdmin.ManifestSchema;
using Sage.MMSAdmin.ManifestSchema.Common;
using Sage.MMSAdmin.DBLayer;
using Sage.MMSAdmin.DBSchema;
using Sage.MMSAdmin.DBSchema.InformationManagement;

namespace Sage.MMSAdmin.AddOns
{
    internal sealed class AddOnInformationManagement
    {
        public static void InstallInformationManagement(Manifest m)
        {
            #region Build Data Source Definition

            if (m.DataSources != null)
            {
                foreach (DataSource objDataSource in m.DataSources)
                {
                    // An ID of zero or less means no source has this name. An existing source is
                    // skipped, so reinstalling leaves its stored connection settings as they are.
                    int iDataSourceID = InformationManagement.IMCheckIfDataSourceNameExist(objDataSource.Name);

                    if (iDataSourceID <= 0)
                    {
                        DataSourceForEdit objDataSourceForEdit = new DataSourceForEdit();
                        DataSourceForEdit.tblDataSourceRow objDataSourceRow = objDataSourceForEdit.tblDataSource.NewtblDataSourceRow();
                        DataSourceForEdit.tblConnectionInfoRow objConnectionInfoRow = objDataSourceForEdit.tblConnectionInfo.NewtblConnectionInfoRow();

                        // Only "SQL Server" is a valid connection info type for now.
                        objConnectionInfoRow.ConnectionInfoType = "SQL Server";

                        // The manifest's connection string is kept only when the source does not
                        // use the company connection and the string is non-empty. In every other
                        // case the parameters are stored as an empty string.
                        if (objDataSource.UseCompanyConnectionString == false && string.IsNullOrEmpty(objDataSource.ConnectionString) == false)
                        {
                            objConnectionInfoRow.ConnectionInfoParameters = objDataSource.ConnectionString;
                        }
                        else
                        {
                            objConnectionInfoRow.ConnectionInfoParameters = "";
                        }

                        // The connection row is added to its table first, and the source row then
                        // takes the ConnectionInfoID that the connection row holds at that point.
                        objDataSourceForEdit.tblConnectionInfo.AddtblConnectionInfoRow(objConnectionInfoRow);

                        objDataSourceRow.DataSourceDefaultConnectionInfoID = objConnectionInfoRow.ConnectionInfoID;
                        // The boolean is stored as a short, 1 for true and 0 for false.
                        objDataSourceRow.DataSourceUseCompanyConnectionString = (short)((objDataSource.UseCompanyConnectionString == true) ? 1 : 0);
                        objDataSourceRow.DataSourceName = objDataSource.Name;

                        objDataSourceForEdit.tblDataSource.AddtblDataSourceRow(objDataSourceRow);

                        InformationManagement.IMAddDataSource(objDataSourceForEdit);
                    }
                }
            }
            #endregion

            #region Build Data Model Definition

            if (m.DataModels != null)
            {
                foreach (DataModel objDataModel in m.DataModels)
                {
                    ModelList objModelList = new ModelList();

                    // The result decides later whether the model is updated (ID greater than zero)
                    // or added.
                    int iDataModelID = InformationManagement.IMCheckIfModelNameExist(objDataModel.Name);

                    ModelList.tblModelRow objModelRow = objModelList.tblModel.NewtblModelRow();

                    objModelRow.ModelName = objDataModel.Name;
                    objModelRow.ModelDescription = "";

                    objModelRow.ModelVersionNo = 1;

                    // Zero remains when the manifest gives no data source name or when the named
                    // source is not found.
                    objModelRow.ModelDataSourceID = 0;

                    if (iDataModelID > 0)
                    {
                        // Use existing model
                        objModelRow.ModelID = iDataModelID;
                        ModelForEdit objModelForEdit = new ModelForEdit();

                        // Only the lock from the first model row is taken from the stored model.
                        // The row sent for update still carries an empty description and version 1
                        // rather than the stored values.
                        objModelForEdit = InformationManagement.IMGetModelForEditById(iDataModelID);

                        // and get existing lock from model
                        objModelRow.OpLock = objModelForEdit.tblModel[0].OpLock;
                    }

                    objModelList.tblModel.AddtblModelRow(objModelRow);

                    int iDataSourceID = 0;

                    if (!string.IsNullOrEmpty(objDataModel.DataSourceName))
                    {
                        // By this point every data source in the manifest has already been
                        // installed, so the lookup can find one created by this same call.
                        iDataSourceID = InformationManagement.IMCheckIfDataSourceNameExist(objDataModel.DataSourceName);
                    }

                    if (iDataSourceID > 0)
                    {
                        objModelRow.ModelDataSourceID = iDataSourceID;
                    }


                    if (iDataModelID > 0)
                    {
                        InformationManagement.IMUpdateModel(objModelList);   // update it!
                    }
                    else
                    {
                        InformationManagement.IMAddModel(objModelList);     // add it!
                    }
                }
            }
			#endregion
		}

        /// <summary>
        /// Models are removed before data sources. Names that are not found are skipped, so a
        /// partly installed add-on can still be uninstalled.
        /// </summary>
        public static void UnInstallInformationManagement(Manifest m)
        {
            #region Remove a Data Model

            if (m.DataModels != null)
            {
                foreach (DataModel objDataModel in m.DataModels)
                {
                    int iDataModelID = InformationManagement.IMCheckIfModelNameExist(objDataModel.Name);
                    
                    if (iDataModelID > 0)
                    {
                        ModelForEdit objtModelForEdit = InformationManagement.IMGetModelForEditById(iDataModelID);
                        // The stored lock is paired with the model ID in LockingInfo so the delete
                        // is made against the record as it was just read.
                        byte[] byLock = objtModelForEdit.tblModel[0].OpLock;

                        InformationManagement.IMDeleteModel(iDataModelID, new LockingInfo(iDataModelID, byLock));
                    }
                }
			}
            #endregion

            #region Remove a Data Source

            if (m.DataSources != null)
            {
                foreach (DataSource objDataSource in m.DataSources)
                {
                    int iDataSourceID = InformationManagement.IMCheckIfDataSourceNameExist(objDataSource.Name);

                    if (iDataSourceID > 0)
                    {
                        DataSourceForEdit objtDataSourceForEdit = InformationManagement.IMGetDataSourceForEdit(iDataSourceID);

                        // The data source is deleted with only a LockingInfo built from its ID and
                        // the lock of its first stored row.
                        InformationManagement.IMDeleteDataSource(new LockingInfo(iDataSourceID, objtDataSourceForEdit.tblDataSource[0].OpLock));
                    }
                }
            }
            #endregion
        }
    }
}
