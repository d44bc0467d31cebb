/*
 * Exposes SOAP web methods for payments, core component packages, targets, parameters, and
 * information management models and data sources. Every method except TargetAdd first calls
 * CheckLogonInfo inside its try block, then hands the request to a static business class. Incoming
 * DataSet arguments are usually converted to a typed dataset with NewMerged first. No exception
 * leaves these handlers: a ResultException forwards its own ResultInfo to the outgoing
 * ResultInfoHeader, and any other exception is wrapped in a new ResultInfo. Callers must therefore
 * read ResultInfoHeader, because failures come back as ordinary return values such as null, false,
 * 0 or LockingInfo(-1).
 */
using System;
using System.Collections.Generic;
using System.Data;
using System.Web.Services;
using System.Web.Services.Protocols;
using Sage.MMSAdmin.AdminAPI;
using Sage.MMSAdmin.AddOns;
using Sage.MMSAdmin.DBLayer;
using Sage.MMSAdmin.DBSchema.InformationManagement;
using Sage.MMSAdmin.DBSchema.Others;
using Sage.MMSAdmin.Packager;
using Sage.MMSAdmin.Util;
using ModelList = Sage.MMSAdmin.DBSchema.InformationManagement.ModelList;

public partial class Service : WebService
{
    //Payments
    [WebMethod]
    [SoapHeader("LogonInfoHeader", Direction = SoapHeaderDirection.In)]
    [SoapHeader("ResultInfoHeader", Direction = SoapHeaderDirection.Out)]
    public void PaymentsUpdateRoleReferences(List<int> paymentIds, int roleId)
    {
        try
        {
            // The logon check runs before the business call, so a rejected logon never reaches
            // Payments. Any exception it throws lands in the same catch handlers below.
            CheckLogonInfo();
            // This method is void, so ResultInfoHeader is the client's only sign that the update
            // failed.
            Payments.PaymentsUpdateRoleReferences(paymentIds, roleId);
        }
        catch (ResultException rex)
        {
            // A ResultException already carries a prepared ResultInfo. It is passed on unchanged
            // rather than rebuilt from the exception, so its result details reach the client
            // as-is.
            Logging.Error(rex.Message);
            ResultInfoHeader = rex.ResultInfo;
        }
        catch (Exception ex)
        {
            // Any other exception is logged as unhandled and converted to a ResultInfo. The client
            // gets a populated result header instead of a SOAP fault.
            Logging.UnhandledException(ex);
            ResultInfoHeader = new ResultInfo(ex);
        }
    }

    [WebMethod]
    [SoapHeader("LogonInfoHeader", Direction = SoapHeaderDirection.In)]
    [SoapHeader("ResultInfoHeader", Direction = SoapHeaderDirection.Out)]
    public DataSet PaymentsGetAssignedCompanies()
    {
        try
        {
            CheckLogonInfo();
            return Payments.PaymentsGetAssignedCompanies();
        }
        catch (ResultException rex)
        {
            Logging.Error(rex.Message);
            ResultInfoHeader = rex.ResultInfo;
        }
        catch (Exception ex)
        {
            Logging.UnhandledException(ex);
            ResultInfoHeader = new ResultInfo(ex);
        }
        // Reached only after one of the catch blocks has filled ResultInfoHeader. Null plus that
        // header is the failure signal for this call.
        return null;
    }

    //CoreComponents
    [WebMethod]
    [SoapHeader("LogonInfoHeader", Direction = SoapHeaderDirection.In)]
    [SoapHeader("ResultInfoHeader", Direction = SoapHeaderDirection.Out)]
    public List<CoreComponentItem> CoreComponentGetFullList()
    {
        try
        {
            CheckLogonInfo();
            return CoreComponents.CoreComponentGetFullList();
        }
        catch (ResultException rex)
        {
            Logging.Error(rex.Message);
            ResultInfoHeader = rex.ResultInfo;
        }
        catch (Exception ex)
        {
            Logging.UnhandledException(ex);
            ResultInfoHeader = new ResultInfo(ex);
        }
        // Null here means an exception was caught. A successful call returns whatever
        // CoreComponentGetFullList produced.
        return null;
    }

    [WebMethod]
    [SoapHeader("LogonInfoHeader", Direction = SoapHeaderDirection.In)]
    [SoapHeader("ResultInfoHeader", Direction = SoapHeaderDirection.Out)]
    public bool CoreComponentCheckForUpdate()
    {
        try
        {
            CheckLogonInfo();
            return CoreComponents.CoreComponentCheckForUpdates();
        }
        catch (ResultException rex)
        {
            Logging.Error(rex.Message);
            ResultInfoHeader = rex.ResultInfo;
        }
        catch (Exception ex)
        {
            Logging.UnhandledException(ex);
            ResultInfoHeader = new ResultInfo(ex);
        }
        // Failure also yields false, which a successful check can return too. Only
        // ResultInfoHeader distinguishes the two.
        return false;

    }

    [WebMethod]
    [SoapHeader("LogonInfoHeader", Direction = SoapHeaderDirection.In)]
    [SoapHeader("ResultInfoHeader", Direction = SoapHeaderDirection.Out)]
    public void CoreComponentInstall(string strTaskGuid, string filename)
    {
        try
        {
            CheckLogonInfo();
            // bArr stays null unless the filename passes validation and the package supplies an
            // add-on file. Install on the last line of the try runs in either case.
            byte[] bArr = null;

            // The filename is appended to the bin\CoreComponents folder under the application base
            // directory only when IsValidFilename returns true. Otherwise no package is opened.
            if (FileHelper.IsValidFilename(filename))
            {
                // The using block disposes the package after reading, so the file is closed before
                // AddOnInstallation.Install runs.
                using (PackageFile oPackageFile = PackageFile.Open(AppDomain.CurrentDomain.BaseDirectory + @"bin\CoreComponents\" + filename))
                {
                    string[] sCompNames = oPackageFile.GetComponents();
                    // Only the first component name is used. An empty component array throws
                    // IndexOutOfRangeException, which the general catch turns into a ResultInfo.
                    Dictionary<string, Sage.MMSAdmin.ManifestSchema.Manifest> ManifestDict = oPackageFile.GetAddOnFileList(sCompNames[0]);
                    // Each iteration replaces bArr, so after the loop it holds the bytes of the
                    // last key enumerated. An empty dictionary leaves it null.
                    foreach (string addOnFile in ManifestDict.Keys)
                        bArr = PackageAddOn.GetAddOnByteArray(AppDomain.CurrentDomain.BaseDirectory + @"bin\CoreComponents\" + filename, sCompNames[0], addOnFile);
                }
            }
            // new Guid throws FormatException for a malformed strTaskGuid. The general catch
            // handles that exception, so no installation starts.
            AddOnInstallation.Install(new Guid(strTaskGuid), true, bArr, null);
        }
        catch (ResultException rex)
        {
            Logging.Error(rex.Message);
            ResultInfoHeader = rex.ResultInfo;
        }
        catch (Exception ex)
        {
            Logging.UnhandledException(ex);
            ResultInfoHeader = new ResultInfo(ex);
        }
    }

    [WebMethod]
    [SoapHeader("LogonInfoHeader", Direction = SoapHeaderDirection.In)]
    [SoapHeader("ResultInfoHeader", Direction = SoapHeaderDirection.Out)]
    public byte[] CoreComponentDownloadFile(string filename)
    {
        try
        {
            CheckLogonInfo();
            // If the name fails validation, nothing is read, control falls through to return null,
            // and ResultInfoHeader is left unset.
            if (FileHelper.IsValidFilename(filename))
                return FileHelper.ReadFile(AppDomain.CurrentDomain.BaseDirectory + @"bin\CoreComponents\" + filename);
        }
        catch (ResultException rex)
        {
            Logging.Error(rex.Message);
            ResultInfoHeader = rex.ResultInfo;
        }
        catch (Exception ex)
        {
            Logging.UnhandledException(ex);
            ResultInfoHeader = new ResultInfo(ex);
        }
        // Shared exit for both the caught-exception case and the rejected-filename case.
        return null;
    }

    //Targets
    [WebMethod]
    [SoapHeader("LogonInfoHeader", Direction = SoapHeaderDirection.In)]
    [SoapHeader("ResultInfoHeader", Direction = SoapHeaderDirection.Out)]
    public int TargetAdd(DataSet ds, out LockingInfo info)
    {
        // This call sits outside the try block. An exception from the logon check is not converted
        // into ResultInfoHeader here and propagates to the caller.
        CheckLogonInfo();
        // Stays 0 on every failure path, because the assignment from Targets.TargetAdd never
        // completes when it throws.
        var newTargetGuid = 0;
        // An out parameter must be assigned on every path. Setting it to null before the try lets
        // the catch blocks return, and the client receives null.
        info = null;
        try
        {
            // Converts the untyped DataSet from the client into the typed TargetList the business
            // layer expects. A conversion failure is caught below like any other error.
            var data = TargetList.NewMerged(ds);
            newTargetGuid = Targets.TargetAdd(data, out info);
        }
        catch (ResultException rex)
        {
            Logging.Error(rex.Message);
            ResultInfoHeader = rex.ResultInfo;
            // Returns 0, since newTargetGuid was never overwritten. The value reaching the client
            // matches the fall-through return.
            return newTargetGuid;
        }
        catch (Exception ex)
        {
            Logging.UnhandledException(ex);
            ResultInfoHeader = new ResultInfo(ex);
            return newTargetGuid;
        }
        return newTargetGuid;
    }

    [WebMethod]
    [SoapHeader("LogonInfoHeader", Direction = SoapHeaderDirection.In)]
    [SoapHeader("ResultInfoHeader", Direction = SoapHeaderDirection.Out)]
    public void TargetDelete(string targetGuid)
    {
        try
        {
            CheckLogonInfo();
            Targets.TargetDelete(targetGuid);
        }
        catch (ResultException rex)
        {
            Logging.Error(rex.Message);
            ResultInfoHeader = rex.ResultInfo;
        }
        catch (Exception ex)
        {
            Logging.UnhandledException(ex);
            ResultInfoHeader = new ResultInfo(ex);
        }
    }

    [WebMethod]
    [SoapHeader("LogonInfoHeader", Direction = SoapHeaderDirection.In)]
    [SoapHeader("ResultInfoHeader", Direction = SoapHeaderDirection.Out)]
    public LockingInfo TargetUpdate(DataSet ds)
    {
        // Starts as null so that only a completed Targets.TargetUpdate call supplies a
        // LockingInfo.
        LockingInfo Info = null;
        try
        {
            CheckLogonInfo();
            var data = TargetList.NewMerged(ds);
            Info = Targets.TargetUpdate(data);
        }
        catch (ResultException rex)
        {
            Logging.Error(rex.Message);
            ResultInfoHeader = rex.ResultInfo;
            // A failed update returns null instead of a LockingInfo. The client must check
            // ResultInfoHeader before relying on the result.
            return null;
        }
        catch (Exception ex)
        {
            Logging.UnhandledException(ex);
            ResultInfoHeader = new ResultInfo(ex);
            return null;
        }
        return Info;
    }

    [WebMethod]
    [SoapHeader("LogonInfoHeader", Direction = SoapHeaderDirection.In)]
    [SoapHeader("ResultInfoHeader", Direction = SoapHeaderDirection.Out)]
    public DataSet TargetsByTypeActionAndLauncher(int type, string action, string launcher)
    {
        try
        {
            CheckLogonInfo();
            // Every path returns, either here or from a catch block, so no trailing return
            // follows.
            return Targets.TargetsByTypeActionAndLauncher(type, action, launcher);
        }
        catch (ResultException rex)
        {
            Logging.Error(rex.Message);
            ResultInfoHeader = rex.ResultInfo;
            return null;
        }
        catch (Exception ex)
        {
            Logging.UnhandledException(ex);
            ResultInfoHeader = new ResultInfo(ex);
            return null;
        }
    }

    [WebMethod]
    [SoapHeader("LogonInfoHeader", Direction = SoapHeaderDirection.In)]
    [SoapHeader("ResultInfoHeader", Direction = SoapHeaderDirection.Out)]
    public void AddMigratedMenuTarget(string roleName, string menuItemName, string featureGuid, string targetGuid, string targetAction, string targetLauncher, int featureSourceId, int targetFeatureSourceId,
        int targetType, bool createFeaturesAndTargets, bool authorizeFeatureForRole, string featureGroupName)
    {
        try
        {
            CheckLogonInfo();
            // All twelve arguments are forwarded unchanged in their declared order. Any validation
            // of the combination happens in Targets.AddMigratedMenuTarget.
            Targets.AddMigratedMenuTarget(roleName, menuItemName, featureGuid, targetGuid, targetAction, targetLauncher, featureSourceId, targetFeatureSourceId,
                targetType, createFeaturesAndTargets, authorizeFeatureForRole, featureGroupName);
        }
        catch (ResultException rex)
        {
            Logging.Error(rex.Message);
            ResultInfoHeader = rex.ResultInfo;
        }
        catch (Exception ex)
        {
            Logging.UnhandledException(ex);
            ResultInfoHeader = new ResultInfo(ex);
        }
    }

    [WebMethod]
    [SoapHeader("LogonInfoHeader", Direction = SoapHeaderDirection.In)]
    [SoapHeader("ResultInfoHeader", Direction = SoapHeaderDirection.Out)]
    public void AuthoriseFeatureForNamedRole(string roleName, int featureId)
    {
        try
        {
            CheckLogonInfo();
            // Void method, so success or failure of the authorisation is reported only through
            // ResultInfoHeader.
            Targets.AuthoriseFeatureForNamedRole(roleName, featureId);
        }
        catch (ResultException rex)
        {
            Logging.Error(rex.Message);
            ResultInfoHeader = rex.ResultInfo;
        }
        catch (Exception ex)
        {
            Logging.UnhandledException(ex);
            ResultInfoHeader = new ResultInfo(ex);
        }
    }

    [WebMethod]
    [SoapHeader("LogonInfoHeader", Direction = SoapHeaderDirection.In)]
    [SoapHeader("ResultInfoHeader", Direction = SoapHeaderDirection.Out)]
    public DataSet PasteTargets(DataSet ds, int featureId)
    {
        try
        {
            CheckLogonInfo();
            // The pasted rows are converted into the typed CutAndPasteTargets dataset before being
            // attached under featureId.
            var data = CutAndPasteTargets.NewMerged(ds);
            return Targets.PasteTargets(data, featureId);
        }
        catch (ResultException rex)
        {
            Logging.Error(rex.Message);
            ResultInfoHeader = rex.ResultInfo;
        }
        catch (Exception ex)
        {
            Logging.UnhandledException(ex);
            ResultInfoHeader = new ResultInfo(ex);
        }
        return null;
    }

    //Parameters
    [WebMethod]
    [SoapHeader("LogonInfoHeader", Direction = SoapHeaderDirection.In)]
    [SoapHeader("ResultInfoHeader", Direction = SoapHeaderDirection.Out)]
    public DataSet ParametersGetList()
    {
        try
        {
            CheckLogonInfo();
            // Returns the dataset as produced by the business layer, or null after a caught
            // exception.
            return Parameters.ParametersGetList();
        }
        catch (ResultException rex)
        {
            Logging.Error(rex.Message);
            ResultInfoHeader = rex.ResultInfo;
        }
        catch (Exception ex)
        {
            Logging.UnhandledException(ex);
            ResultInfoHeader = new ResultInfo(ex);
        }
        return null;
    }

    [WebMethod]
    [SoapHeader("LogonInfoHeader", Direction = SoapHeaderDirection.In)]
    [SoapHeader("ResultInfoHeader", Direction = SoapHeaderDirection.Out)]
    public void ParametersUpdate(DataSet ds)
    {
        try
        {
            CheckLogonInfo();
            // Converts the client DataSet into the typed ParametersList. The whole set is then
            // handed to ParametersUpdate.
            var data = ParametersList.NewMerged(ds);
            Parameters.ParametersUpdate(data);
        }
        catch (ResultException rex)
        {
            Logging.Error(rex.Message);
            ResultInfoHeader = rex.ResultInfo;
        }
        catch (Exception ex)
        {
            Logging.UnhandledException(ex);
            ResultInfoHeader = new ResultInfo(ex);
        }
    }

    [WebMethod]
    [SoapHeader("LogonInfoHeader", Direction = SoapHeaderDirection.In)]
    [SoapHeader("ResultInfoHeader", Direction = SoapHeaderDirection.Out)]
    public LockingInfo ParametersUpdateOnlinePaymentsAddress(DataSet ds)
    {
        try
        {
            CheckLogonInfo();
            var data = ParametersList.NewMerged(ds);
            // Only the first row of tblParameters is used and any further rows are ignored. An
            // empty table throws an index exception, which the general catch handles, so null is
            // returned.
            var dr = data.tblParameters[0];
            return Parameters.ParametersUpdateOnlinePaymentsAddress(dr);
        }
        catch (ResultException rex)
        {
            Logging.Error(rex.Message);
            ResultInfoHeader = rex.ResultInfo;
            return null;
        }
        catch (Exception ex)
        {
            Logging.UnhandledException(ex);
            ResultInfoHeader = new ResultInfo(ex);
            return null;
        }
    }

    //InformationManagement
    [WebMethod]
    [SoapHeader("LogonInfoHeader", Direction = SoapHeaderDirection.In)]
    [SoapHeader("ResultInfoHeader", Direction = SoapHeaderDirection.Out)]
    public DataSet IMGetListOfModels()
    {
        try
        {
            CheckLogonInfo();
            // Same delegate-and-catch pattern. Null is returned only when an exception was caught.
            return InformationManagement.IMGetListOfModels();
        }
        catch (ResultException rex)
        {
            Logging.Error(rex.Message);
            ResultInfoHeader = rex.ResultInfo;
        }
        catch (Exception ex)
        {
            Logging.UnhandledException(ex);
            ResultInfoHeader = new ResultInfo(ex);
        }
        return null;
    }

    [WebMethod]
    [SoapHeader("LogonInfoHeader", Direction = SoapHeaderDirection.In)]
    [SoapHeader("ResultInfoHeader", Direction = SoapHeaderDirection.Out)]
    public DataSet IMDataSourceGetList()
    {
        try
        {
            CheckLogonInfo();
            return InformationManagement.IMDataSourceGetList();
        }
        catch (ResultException rex)
        {
            Logging.Error(rex.Message);
            ResultInfoHeader = rex.ResultInfo;
        }
        catch (Exception ex)
        {
            Logging.UnhandledException(ex);
            ResultInfoHeader = new ResultInfo(ex);
        }
        return null;
    }

    [WebMethod]
    [SoapHeader("LogonInfoHeader", Direction = SoapHeaderDirection.In)]
    [SoapHeader("ResultInfoHeader", Direction = SoapHeaderDirection.Out)]
    public DataSet IMGetDataSourceForEdit(int dataSourceID)
    {
        try
        {
            CheckLogonInfo();
            // dataSourceID is passed straight through; no range check happens in this method.
            return InformationManagement.IMGetDataSourceForEdit(dataSourceID);
        }
        catch (ResultException rex)
        {
            Logging.Error(rex.Message);
            ResultInfoHeader = rex.ResultInfo;
        }
        catch (Exception ex)
        {
            Logging.UnhandledException(ex);
            ResultInfoHeader = new ResultInfo(ex);
        }
        return null;
    }

    [WebMethod]
    [SoapHeader("LogonInfoHeader", Direction = SoapHeaderDirection.In)]
    [SoapHeader("ResultInfoHeader", Direction = SoapHeaderDirection.Out)]
    public DataSet IMGetModelForEditById(int modelID)
    {
        try
        {
            CheckLogonInfo();
            return InformationManagement.IMGetModelForEditById(modelID);
        }
        catch (ResultException rex)
        {
            Logging.Error(rex.Message);
            ResultInfoHeader = rex.ResultInfo;
        }
        catch (Exception ex)
        {
            Logging.UnhandledException(ex);
            ResultInfoHeader = new ResultInfo(ex);
        }
        return null;
    }

    [WebMethod]
    [SoapHeader("LogonInfoHeader", Direction = SoapHeaderDirection.In)]
    [SoapHeader("ResultInfoHeader", Direction = SoapHeaderDirection.Out)]
    public LockingInfo IMAddModel(DataSet ds)
    {
        try
        {
            CheckLogonInfo();
            // ModelList resolves through the alias to the InformationManagement schema type. The
            // name is ambiguous between imported namespaces, so the alias fixes which type is
            // meant.
            var data = ModelList.NewMerged(ds);
            return InformationManagement.IMAddModel(data);
        }
        catch (ResultException rex)
        {
            Logging.Error(rex.Message);
            ResultInfoHeader = rex.ResultInfo;
        }
        catch (Exception ex)
        {
            Logging.UnhandledException(ex);
            ResultInfoHeader = new ResultInfo(ex);
        }
        // A failed add returns null.
        return null;
    }

    [WebMethod]
    [SoapHeader("LogonInfoHeader", Direction = SoapHeaderDirection.In)]
    [SoapHeader("ResultInfoHeader", Direction = SoapHeaderDirection.Out)]
    public LockingInfo IMUpdateModel(DataSet ds)
    {
        try
        {
            CheckLogonInfo();
            var data = ModelList.NewMerged(ds);
            return InformationManagement.IMUpdateModel(data);
        }
        catch (ResultException rex)
        {
            Logging.Error(rex.Message);
            ResultInfoHeader = rex.ResultInfo;
        }
        catch (Exception ex)
        {
            Logging.UnhandledException(ex);
            ResultInfoHeader = new ResultInfo(ex);
        }
        // Unlike IMAddModel, a failed update returns LockingInfo(-1) rather than null. A
        // successful update returns from inside the try block.
        return new LockingInfo(-1);
    }

    [WebMethod]
    [SoapHeader("LogonInfoHeader", Direction = SoapHeaderDirection.In)]
    [SoapHeader("ResultInfoHeader", Direction = SoapHeaderDirection.Out)]
    public void IMDeleteModel(int modelID, byte[] info)
    {
        try
        {
            CheckLogonInfo();
            // The byte array from the client is paired with modelID to rebuild the LockingInfo
            // token for the delete. The id is also passed separately.
            var data = new LockingInfo(modelID, info);
            InformationManagement.IMDeleteModel(modelID, data);
        }
        catch (ResultException rex)
        {
            Logging.Error(rex.Message);
            ResultInfoHeader = rex.ResultInfo;
        }
        catch (Exception ex)
        {
            Logging.UnhandledException(ex);
            ResultInfoHeader = new ResultInfo(ex);
        }
    }

    [WebMethod]
    [SoapHeader("LogonInfoHeader", Direction = SoapHeaderDirection.In)]
    [SoapHeader("ResultInfoHeader", Direction = SoapHeaderDirection.Out)]
    public LockingInfo IMAddDataSource(DataSet ds)
    {
        try
        {
            CheckLogonInfo();
            // Converts the client DataSet into the typed DataSourceForEdit before adding it. A
            // successful add returns the LockingInfo from the business layer.
            var data = DataSourceForEdit.NewMerged(ds);
            return InformationManagement.IMAddDataSource(data);
        }
        catch (ResultException rex)
        {
            Logging.Error(rex.Message);
            ResultInfoHeader = rex.ResultInfo;
        }
        catch (Exception ex)
        {
            Logging.UnhandledException(ex);
            ResultInfoHeader = new ResultInfo(ex);
        }
        return null;
    }

    [WebMethod]
    [SoapHeader("LogonInfoHeader", Direction = SoapHeaderDirection.In)]
    [SoapHeader("ResultInfoHeader", Direction = SoapHeaderDirection.Out)]
    public LockingInfo IMUpdateDataSource(DataSet ds)
    {
        try
        {
            CheckLogonInfo();
            var data = DataSourceForEdit.NewMerged(ds);
            // Failure returns null, unlike IMUpdateModel, which returns LockingInfo(-1).
            return InformationManagement.IMUpdateDataSource(data);
        }
        catch (ResultException rex)
        {
            Logging.Error(rex.Message);
            ResultInfoHeader = rex.ResultInfo;
        }
        catch (Exception ex)
        {
            Logging.UnhandledException(ex);
            ResultInfoHeader = new ResultInfo(ex);
        }
        return null;
    }

    [WebMethod]
    [SoapHeader("LogonInfoHeader", Direction = SoapHeaderDirection.In)]
    [SoapHeader("ResultInfoHeader", Direction = SoapHeaderDirection.Out)]
    public void IMDeleteDataSource(int dataSourceId, byte[] opLock)
    {
        try
        {
            CheckLogonInfo();
            // The lock token is rebuilt from dataSourceId and opLock. Only the LockingInfo is
            // passed on, so the id travels inside it.
            var data = new LockingInfo(dataSourceId, opLock);
            InformationManagement.IMDeleteDataSource(data);
        }
        catch (ResultException rex)
        {
            Logging.Error(rex.Message);
            ResultInfoHeader = rex.ResultInfo;
        }
        catch (Exception ex)
        {
            Logging.UnhandledException(ex);
            ResultInfoHeader = new ResultInfo(ex);
        }
    }
}
