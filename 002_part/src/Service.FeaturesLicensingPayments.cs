/*
 * These are SOAP web methods for feature groups, licensing and payment configurations. Most
 * methods call CheckLogonInfo and then hand off to a static data-layer call. The licensing methods
 * instead call SvnTools against ServerConfigHelper.LogonPath and never call CheckLogonInfo.
 * Incoming untyped DataSets are converted with NewMerged into typed schema datasets before use. No
 * method lets a caught exception escape as a fault: it is logged, turned into a ResultInfo in the
 * outbound ResultInfoHeader, and a fallback value (null, 0, false or empty) is returned, so
 * clients must read that header to tell failure from an empty result.
 */
using System;
using System.Web;
using System.Web.Services;
using System.Web.Services.Protocols;
using System.Collections.Generic;
using System.Data;

using Sage.MMSAdmin.AdminAPI;

public partial class Service : WebService
{
	#region Features
	/// <summary>
	/// Returns the whole feature tree as a DataSet, or null when the logon check or the query
	/// fails.
	/// </summary>
	[WebMethod, SoapHeader("LogonInfoHeader", Direction = SoapHeaderDirection.In), SoapHeader("ResultInfoHeader", Direction = SoapHeaderDirection.Out)]
	public DataSet FeatureGetFeatureTreeData()
	{
		try
		{
			// The logon check runs inside the try, so any ResultException it raises is caught
			// below and reported through ResultInfoHeader instead of as a SOAP fault.
			CheckLogonInfo();
			return Sage.MMSAdmin.DBLayer.Features.FeatureGetFeatureTreeData();
		}
		catch (ResultException ex)
		{
			// Expected failures carry their own ResultInfo, which is sent back unchanged; only the
			// message is logged.
			Sage.MMSAdmin.Util.Logging.Error(ex.Message);
			this.ResultInfoHeader = ex.ResultInfo;
		}
		catch (Exception ex)
		{
			// Any other exception is logged in full and wrapped in a new ResultInfo, so the client
			// still gets a header describing it.
			Sage.MMSAdmin.Util.Logging.UnhandledException(ex);
			this.ResultInfoHeader = new ResultInfo(ex);
		}
		return null;
	}

	/// <summary>
	/// Fetches one feature group by its id; null means failure, and the reason is in the header.
	/// </summary>
	[WebMethod, SoapHeader("LogonInfoHeader", Direction = SoapHeaderDirection.In), SoapHeader("ResultInfoHeader", Direction = SoapHeaderDirection.Out)]
	public DataSet FeatureGroupGetByID(int featureGroupID)
	{
		try
		{
			CheckLogonInfo();
			return Sage.MMSAdmin.DBLayer.Features.FeatureGroupGetByID(featureGroupID);
		}
		catch (ResultException ex)
		{
			Sage.MMSAdmin.Util.Logging.Error(ex.Message);
			this.ResultInfoHeader = ex.ResultInfo;
		}
		catch (Exception ex)
		{
			Sage.MMSAdmin.Util.Logging.UnhandledException(ex);
			this.ResultInfoHeader = new ResultInfo(ex);
		}
		return null;
	}

	/// <summary>
	/// Adds the feature group described by the DataSet and returns its new id, along with locking
	/// information through the out parameter.
	/// </summary>
	[WebMethod, SoapHeader("LogonInfoHeader", Direction = SoapHeaderDirection.In), SoapHeader("ResultInfoHeader", Direction = SoapHeaderDirection.Out)]
	public int FeatureGroupAdd(DataSet ds, out Sage.MMSAdmin.DBLayer.LockingInfo info)
	{
		try
		{
			CheckLogonInfo();
			// The client's untyped DataSet is merged into the typed FeatureGroupList schema before
			// the data layer sees it.
			Sage.MMSAdmin.DBSchema.Others.FeatureGroupList fgl = Sage.MMSAdmin.DBSchema.Others.FeatureGroupList.NewMerged(ds);
			return (Sage.MMSAdmin.DBLayer.Features.FeatureGroupAdd(fgl, out info));
		}
		catch (ResultException ex)
		{
			// C# requires the out parameter to be assigned on every path, so each catch sets it to
			// null before falling through.
			info = null;
			Sage.MMSAdmin.Util.Logging.Error(ex.Message);
			this.ResultInfoHeader = ex.ResultInfo;
		}
		catch (Exception ex)
		{
			info = null;
			Sage.MMSAdmin.Util.Logging.UnhandledException(ex);
			this.ResultInfoHeader = new ResultInfo(ex);
		}
		// A result of 0 together with a null info marks a failed add.
		return 0;
	}

	/// <summary>
	/// Renames a group and returns the LockingInfo produced by the data layer; the caller's opLock
	/// is passed through with the id and new name.
	/// </summary>
	[WebMethod, SoapHeader("LogonInfoHeader", Direction = SoapHeaderDirection.In), SoapHeader("ResultInfoHeader", Direction = SoapHeaderDirection.Out)]
	public Sage.MMSAdmin.DBLayer.LockingInfo FeatureGroupRename(int featureGroupID, string newName, byte[] opLock)
	{
		try
		{
			CheckLogonInfo();
			return (Sage.MMSAdmin.DBLayer.Features.FeatureGroupRename(featureGroupID, newName, opLock));
		}
		catch (ResultException ex)
		{
			Sage.MMSAdmin.Util.Logging.Error(ex.Message);
			this.ResultInfoHeader = ex.ResultInfo;
		}
		catch (Exception ex)
		{
			Sage.MMSAdmin.Util.Logging.UnhandledException(ex);
			this.ResultInfoHeader = new ResultInfo(ex);
		}
		return null;
	}

	/// <summary>
	/// Has no return value, so a populated ResultInfoHeader is the only sign to the client that the
	/// move failed.
	/// </summary>
	[WebMethod, SoapHeader("LogonInfoHeader", Direction = SoapHeaderDirection.In), SoapHeader("ResultInfoHeader", Direction = SoapHeaderDirection.Out)]
	public void FeatureGroupMoveToParent(int featureGroupID, byte[] opLock)
	{
		try
		{
			CheckLogonInfo();
			Sage.MMSAdmin.DBLayer.Features.FeatureGroupMoveToParent(featureGroupID, opLock);
		}
		catch (ResultException ex)
		{
			Sage.MMSAdmin.Util.Logging.Error(ex.Message);
			this.ResultInfoHeader = ex.ResultInfo;
		}
		catch (Exception ex)
		{
			Sage.MMSAdmin.Util.Logging.UnhandledException(ex);
			this.ResultInfoHeader = new ResultInfo(ex);
		}
	}

	/// <summary>
	/// Works like FeatureGroupMoveToParent but calls the root variant; failure is likewise visible
	/// only through the header.
	/// </summary>
	[WebMethod, SoapHeader("LogonInfoHeader", Direction = SoapHeaderDirection.In), SoapHeader("ResultInfoHeader", Direction = SoapHeaderDirection.Out)]
	public void FeatureGroupMoveToRoot(int featureGroupID, byte[] opLock)
	{
		try
		{
			CheckLogonInfo();
			Sage.MMSAdmin.DBLayer.Features.FeatureGroupMoveToRoot(featureGroupID, opLock);
		}
		catch (ResultException ex)
		{
			Sage.MMSAdmin.Util.Logging.Error(ex.Message);
			this.ResultInfoHeader = ex.ResultInfo;
		}
		catch (Exception ex)
		{
			Sage.MMSAdmin.Util.Logging.UnhandledException(ex);
			this.ResultInfoHeader = new ResultInfo(ex);
		}
	}

	/// <summary>
	/// Returns the launcher names from the data layer.
	/// </summary>
	[WebMethod, SoapHeader("LogonInfoHeader", Direction = SoapHeaderDirection.In), SoapHeader("ResultInfoHeader", Direction = SoapHeaderDirection.Out)]
	public List<String> FeatureLaunchersList()
	{
		try
		{
			CheckLogonInfo();
			return Sage.MMSAdmin.DBLayer.Features.FeatureLaunchersList();
		}
		catch (ResultException ex)
		{
			Sage.MMSAdmin.Util.Logging.Error(ex.Message);
			this.ResultInfoHeader = ex.ResultInfo;
		}
		catch (Exception ex)
		{
			Sage.MMSAdmin.Util.Logging.UnhandledException(ex);
			this.ResultInfoHeader = new ResultInfo(ex);
		}
		// On failure this returns an empty list rather than null, unlike PaymentsGetTypes below.
		return new List<string>();
	}
	#endregion


	#region Licensing

	/// <summary>
	/// Reports whether the application is registered at the configured logon path; no logon check
	/// is made first.
	/// </summary>
	[WebMethod, SoapHeader("LogonInfoHeader", Direction = SoapHeaderDirection.In), SoapHeader("ResultInfoHeader", Direction = SoapHeaderDirection.Out)]
	public bool IsAppRegistered()
	{
		try
		{
			// A failure returns false, which looks the same as "not registered" unless the header
			// is read.
			return (Sage.MMSAdmin.Licensing.SvnTools.IsRegistered(ServerConfigHelper.LogonPath));
		}
		catch (ResultException ex)
		{
			Sage.MMSAdmin.Util.Logging.Error(ex.Message);
			this.ResultInfoHeader = ex.ResultInfo;
		}
		catch (Exception ex)
		{
			Sage.MMSAdmin.Util.Logging.UnhandledException(ex);
			this.ResultInfoHeader = new ResultInfo(ex);
		}
		return false;
	}

	/// <summary>
	/// Validates a licence key, applies it, then restores access for account 1: gives it an
	/// administrative role if it lacks one, enables it, clears its lockout and sets the new
	/// password. It returns true only when the password policy accepts the new password. No logon
	/// check is made, so the licence key is the only gate.
	/// </summary>
	[WebMethod, SoapHeader("LogonInfoHeader", Direction = SoapHeaderDirection.In), SoapHeader("ResultInfoHeader", Direction = SoapHeaderDirection.Out)]
	public bool ResetPasswordWithLicenceKey(string licenceKey, string newPassword, out string validationMsg, out Sage.MMSAdmin.Licensing.ValidationErrors verr, out Sage.MMSAdmin.DBLayer.PasswordPolicyResult ppr)
	{
		Sage.MMSAdmin.Licensing.UpdateErrors ue = Sage.MMSAdmin.Licensing.UpdateErrors.CheckSumNotValid;
		// ve starts as ValidCode and is copied to verr after the try. If ValidateCode itself
		// throws, the caller gets verr = ValidCode, false and a populated header.
		Sage.MMSAdmin.Licensing.ValidationErrors ve = Sage.MMSAdmin.Licensing.ValidationErrors.ValidCode;
		// The password change uses this login name, while the role, enable and lockout steps use
		// managerId. Both must denote the same account.
		string loginId = "Manager";
		int managerId = 1;
		bool result = false;
		int changedWhen = 0;
		// more receives the extra-lines count from SvnTools.Update but is not returned to the
		// caller.
		int more = 0;
		ppr = Sage.MMSAdmin.DBLayer.PasswordPolicyResult.Unknown;
		validationMsg = "";

		try
		{
			ve = Sage.MMSAdmin.Licensing.SvnTools.ValidateCode(licenceKey);
			if (ve == Sage.MMSAdmin.Licensing.ValidationErrors.ValidCode)
			{
				// The same logon path is passed as both of the first two arguments.
				ue = Sage.MMSAdmin.Licensing.SvnTools.Update(ServerConfigHelper.LogonPath, ServerConfigHelper.LogonPath, licenceKey, ref more);
				// CheckSumNotValidRefeshNecessary is treated as a success alongside Ok, so account
				// recovery still proceeds.
				if (ue == Sage.MMSAdmin.Licensing.UpdateErrors.Ok || ue == Sage.MMSAdmin.Licensing.UpdateErrors.CheckSumNotValidRefeshNecessary)
				{
					Sage.MMSAdmin.DBSchema.Roles.RoleList roles = Sage.MMSAdmin.DBLayer.Roles.RoleGetAdministrativeRoles();
					// The first administrative role is used. An empty role list makes this indexer
					// throw, which lands in the general catch.
					Sage.MMSAdmin.DBSchema.Roles.RoleList.tblRoleRow roleRow = roles.tblRole[0];
					// The role is assigned only when the check reports that user 1 has no
					// administrative role.
					if (!Sage.MMSAdmin.DBLayer.UserAccount.UserIsAdminRole(managerId))
					{
						Sage.MMSAdmin.DBLayer.Roles.RoleAssign(managerId, roleRow.RoleID);
					}

					// The user is re-read for edit here to get the current OpLock that UserEnable
					// requires.
					Sage.MMSAdmin.DBSchema.Users.UserForEdit ufe = Sage.MMSAdmin.DBSchema.Users.UserForEdit.NewMerged(Sage.MMSAdmin.DBLayer.Users.UserGetForEditById(managerId));
					Sage.MMSAdmin.DBSchema.Users.UserForEdit.tblUserRow ufer = ufe.tblUser[0];
					Sage.MMSAdmin.DBLayer.Users.UserEnable(managerId, ufer.OpLock);
					// The same id is passed as both the unlocked user and the acting user.
					Sage.MMSAdmin.DBLayer.UserAccount.ClearUserLockout(managerId, managerId);

					// ppr goes back to the caller, so a policy rejection is reported through it.
					// The changedWhen value is discarded.
					ppr = Sage.MMSAdmin.DBLayer.LoginTicket.UserPasswordChange(loginId, newPassword, out changedWhen);
					if (ppr == Sage.MMSAdmin.DBLayer.PasswordPolicyResult.ValidPassword)
					{
						result = true;
					}
					else
					{
						validationMsg = ""; //PassworrdPolicyValidation message could be encapsulated at Client side
					}
				}
				else
				{
					// The licence update failed, so the message describes the update error and no
					// account changes are made.
					validationMsg = Sage.MMSAdmin.Licensing.SvnTools.GetUpdateErrorMessage(ue);
				}
			}
			else
			{
				// The key did not validate; nothing is written and the validation error text is
				// returned.
				validationMsg = Sage.MMSAdmin.Licensing.SvnTools.GetValidationErrorMessage(ve);
			}
		}
		catch (ResultException ex)
		{
			Sage.MMSAdmin.Util.Logging.Error(ex.Message);
			this.ResultInfoHeader = ex.ResultInfo;
		}
		catch (Exception ex)
		{
			Sage.MMSAdmin.Util.Logging.UnhandledException(ex);
			this.ResultInfoHeader = new ResultInfo(ex);
		}

		// Assigned after the try so the out value is set even when an exception was caught.
		verr = ve;
		return result;
	}

	/// <summary>
	/// Returns the validation status of a code; msg stays null when the code is valid.
	/// </summary>
	[WebMethod, SoapHeader("LogonInfoHeader", Direction = SoapHeaderDirection.In), SoapHeader("ResultInfoHeader", Direction = SoapHeaderDirection.Out)]
	public Sage.MMSAdmin.Licensing.ValidationErrors ValidateCode(string code, out string msg)
	{
		Sage.MMSAdmin.Licensing.ValidationErrors ret = Sage.MMSAdmin.Licensing.ValidationErrors.ValidCode;
		msg = null;
		try
		{
			ret = Sage.MMSAdmin.Licensing.SvnTools.ValidateCode(code);
			if (ret != Sage.MMSAdmin.Licensing.ValidationErrors.ValidCode)
			{
				msg = Sage.MMSAdmin.Licensing.SvnTools.GetValidationErrorMessage(ret);
			}

			return ret;
		}
		catch (ResultException ex)
		{
			Sage.MMSAdmin.Util.Logging.Error(ex.Message);
			this.ResultInfoHeader = ex.ResultInfo;
		}
		catch (Exception ex)
		{
			Sage.MMSAdmin.Util.Logging.UnhandledException(ex);
			this.ResultInfoHeader = new ResultInfo(ex);
		}

		// After a caught exception the result is reported as NoCode, and msg keeps the null set at
		// the start.
		ret = Sage.MMSAdmin.Licensing.ValidationErrors.NoCode;
		Sage.MMSAdmin.Licensing.SvnTools.GetValidationErrorMessage(ret);

		return ret;
	}


	/// <summary>
	/// Maps SvnTools' boolean result onto only two statuses: ValidCode or InvalidCode.
	/// </summary>
	[WebMethod, SoapHeader("LogonInfoHeader", Direction = SoapHeaderDirection.In), SoapHeader("ResultInfoHeader", Direction = SoapHeaderDirection.Out)]
	public Sage.MMSAdmin.Licensing.ValidationErrors ValidateCodeBlock(string code, out string msg)
	{
		Sage.MMSAdmin.Licensing.ValidationErrors ret = Sage.MMSAdmin.Licensing.ValidationErrors.ValidCode;
		msg = null;
		try
		{
			bool valid = Sage.MMSAdmin.Licensing.SvnTools.ValidateCodeBlock(code);
			ret = valid ? Sage.MMSAdmin.Licensing.ValidationErrors.ValidCode : Sage.MMSAdmin.Licensing.ValidationErrors.InvalidCode;
			if (ret != Sage.MMSAdmin.Licensing.ValidationErrors.ValidCode)
			{
				msg = Sage.MMSAdmin.Licensing.SvnTools.GetValidationErrorMessage(ret);
			}

			return ret;
		}
		catch (ResultException ex)
		{
			Sage.MMSAdmin.Util.Logging.Error(ex.Message);
			this.ResultInfoHeader = ex.ResultInfo;
		}
		catch (Exception ex)
		{
			Sage.MMSAdmin.Util.Logging.UnhandledException(ex);
			this.ResultInfoHeader = new ResultInfo(ex);
		}

		// After a caught exception InvalidCode is returned and msg stays null.
		ret = Sage.MMSAdmin.Licensing.ValidationErrors.InvalidCode;
		Sage.MMSAdmin.Licensing.SvnTools.GetValidationErrorMessage(ret);

		return ret;
	}

	/// <summary>
	/// Applies an enable string at the logon path; more is both sent to and updated by
	/// SvnTools.Update, and is handed back to the client.
	/// </summary>
	[WebMethod, SoapHeader("LogonInfoHeader", Direction = SoapHeaderDirection.In), SoapHeader("ResultInfoHeader", Direction = SoapHeaderDirection.Out)]
	public Sage.MMSAdmin.Licensing.UpdateErrors Update(string enableString, ref int more, out string msg)
	{
		Sage.MMSAdmin.Licensing.UpdateErrors ret = Sage.MMSAdmin.Licensing.UpdateErrors.Ok;
		msg = null;

		try
		{
			ret = Sage.MMSAdmin.Licensing.SvnTools.Update(ServerConfigHelper.LogonPath, ServerConfigHelper.LogonPath, enableString, ref more);
			// msg is always set from the result first and is then possibly overridden below.
			msg = Sage.MMSAdmin.Licensing.SvnTools.GetUpdateErrorMessage(ret);
			// Example: when the result is Ok and more comes back as 2, the generic message is
			// replaced with the request for two more lines. With more = 0 the generic message
			// stays.
			if (more != 0 && ret == Sage.MMSAdmin.Licensing.UpdateErrors.Ok)
			{
				msg = "Entered code requires two additional lines of input.";
			}
			return ret;
		}
		catch (ResultException ex)
		{
			Sage.MMSAdmin.Util.Logging.Error(ex.Message);
			this.ResultInfoHeader = ex.ResultInfo;
		}
		catch (Exception ex)
		{
			Sage.MMSAdmin.Util.Logging.UnhandledException(ex);
			this.ResultInfoHeader = new ResultInfo(ex);
		}

		// If SvnTools.Update throws, ret still holds its initial Ok. The client then sees Ok with
		// a populated header, so the header must be checked.
		return ret;
	}

	/// <summary>
	/// Declares only the inbound logon header, unlike the other methods here. Its content comes
	/// entirely from the LicensingInfo constructor, and no logon check is made.
	/// </summary>
	[WebMethod, SoapHeader("LogonInfoHeader", Direction = SoapHeaderDirection.In)]
	public Sage.MMSAdmin.Licensing.LicensingInfo GetLicensingInfo()
	{
		try
		{
			Sage.MMSAdmin.Licensing.LicensingInfo lf = new Sage.MMSAdmin.Licensing.LicensingInfo();
			return lf;
		}
		catch (ResultException ex)
		{
			Sage.MMSAdmin.Util.Logging.Error(ex.Message);
			this.ResultInfoHeader = ex.ResultInfo;
			return null;
		}
		catch (Exception ex)
		{
			Sage.MMSAdmin.Util.Logging.UnhandledException(ex);
			this.ResultInfoHeader = new ResultInfo(ex);
			return null;
		}
	}

	#endregion

	#region Payments

	/// <summary>
	/// Returns all payment configurations as a DataSet, or null on failure.
	/// </summary>
	[WebMethod(), SoapHeader("LogonInfoHeader", Direction = SoapHeaderDirection.In), SoapHeader("ResultInfoHeader", Direction = SoapHeaderDirection.Out)]
	public DataSet PaymentsGetList()
	{
		try
		{
			CheckLogonInfo();
			return Sage.MMSAdmin.DBLayer.Payments.PaymentsGetList();
		}
		catch (ResultException ex)
		{
			Sage.MMSAdmin.Util.Logging.Error(ex.Message);
			this.ResultInfoHeader = ex.ResultInfo;
		}
		catch (Exception ex)
		{
			Sage.MMSAdmin.Util.Logging.UnhandledException(ex);
			this.ResultInfoHeader = new ResultInfo(ex);
		}

		return null;
	}

	/// <summary>
	/// Lists payment configurations with the one selected for the given company.
	/// </summary>
	[WebMethod, SoapHeader("LogonInfoHeader", Direction = SoapHeaderDirection.In), SoapHeader("ResultInfoHeader", Direction = SoapHeaderDirection.Out)]
	public DataSet PaymentsGetListWithSelectedConfiguration(int companyID)
	{
		try
		{
			CheckLogonInfo();
			return Sage.MMSAdmin.DBLayer.Payments.PaymentsGetListWithSelectedConfiguration(companyID);
		}
		catch (ResultException ex)
		{
			Sage.MMSAdmin.Util.Logging.Error(ex.Message);
			this.ResultInfoHeader = ex.ResultInfo;
		}
		catch (Exception ex)
		{
			Sage.MMSAdmin.Util.Logging.UnhandledException(ex);
			this.ResultInfoHeader = new ResultInfo(ex);
		}

		return null;
	}

	/// <summary>
	/// Records which payment configuration a company uses; failure is visible only through the
	/// header.
	/// </summary>
	[WebMethod, SoapHeader("LogonInfoHeader", Direction = SoapHeaderDirection.In), SoapHeader("ResultInfoHeader", Direction = SoapHeaderDirection.Out)]
	public void PaymentsCompanyAssignmentUpdate(int paymentConfigurationID, int companyID)
	{
		try
		{
			CheckLogonInfo();
			Sage.MMSAdmin.DBLayer.Payments.PaymentsCompanyAssignmentUpdate(paymentConfigurationID, companyID);
		}
		catch (ResultException ex)
		{
			Sage.MMSAdmin.Util.Logging.Error(ex.Message);
			this.ResultInfoHeader = ex.ResultInfo;
		}
		catch (Exception ex)
		{
			Sage.MMSAdmin.Util.Logging.UnhandledException(ex);
			this.ResultInfoHeader = new ResultInfo(ex);
		}
	}

	/// <summary>
	/// Creates a payment configuration from the client DataSet and returns the new LockingInfo, or
	/// null on failure.
	/// </summary>
	[WebMethod, SoapHeader("LogonInfoHeader", Direction = SoapHeaderDirection.In), SoapHeader("ResultInfoHeader", Direction = SoapHeaderDirection.Out)]
	public Sage.MMSAdmin.DBLayer.LockingInfo PaymentsAdd(DataSet ds)
	{
		try
		{
			CheckLogonInfo();
			// The untyped DataSet is merged into the typed PaymentConfiguration schema first.
			Sage.MMSAdmin.DBSchema.Payments.PaymentConfiguration pay = Sage.MMSAdmin.DBSchema.Payments.PaymentConfiguration.NewMerged(ds);
			return Sage.MMSAdmin.DBLayer.Payments.PaymentsAdd(pay);
		}
		catch (ResultException ex)
		{
			Sage.MMSAdmin.Util.Logging.Error(ex.Message);
			this.ResultInfoHeader = ex.ResultInfo;
		}
		catch (Exception ex)
		{
			Sage.MMSAdmin.Util.Logging.UnhandledException(ex);
			this.ResultInfoHeader = new ResultInfo(ex);
		}

		return null;
	}

	/// <summary>
	/// Fetches one payment configuration by id; null signals failure.
	/// </summary>
	[WebMethod, SoapHeader("LogonInfoHeader", Direction = SoapHeaderDirection.In), SoapHeader("ResultInfoHeader", Direction = SoapHeaderDirection.Out)]
	public DataSet PaymentsGetByID(int paymentID)
	{
		try
		{
			CheckLogonInfo();
			return Sage.MMSAdmin.DBLayer.Payments.PaymentsGetByID(paymentID);
		}
		catch (ResultException ex)
		{
			Sage.MMSAdmin.Util.Logging.Error(ex.Message);
			this.ResultInfoHeader = ex.ResultInfo;
		}
		catch (Exception ex)
		{
			Sage.MMSAdmin.Util.Logging.UnhandledException(ex);
			this.ResultInfoHeader = new ResultInfo(ex);
		}

		return null;
	}

	/// <summary>
	/// Returns the available payment type names.
	/// </summary>
	[WebMethod, SoapHeader("LogonInfoHeader", Direction = SoapHeaderDirection.In), SoapHeader("ResultInfoHeader", Direction = SoapHeaderDirection.Out)]
	public List<string> PaymentsGetTypes()
	{
		try
		{
			CheckLogonInfo();
			return Sage.MMSAdmin.DBLayer.Payments.PaymentsGetTypes();
		}
		catch (ResultException ex)
		{
			Sage.MMSAdmin.Util.Logging.Error(ex.Message);
			this.ResultInfoHeader = ex.ResultInfo;
		}
		catch (Exception ex)
		{
			Sage.MMSAdmin.Util.Logging.UnhandledException(ex);
			this.ResultInfoHeader = new ResultInfo(ex);
		}

		// Returns null on failure, whereas FeatureLaunchersList returns an empty list.
		return null;
	}

	/// <summary>
	/// Same flow as PaymentsAdd but passes the merged configuration to the update call.
	/// </summary>
	[WebMethod, SoapHeader("LogonInfoHeader", Direction = SoapHeaderDirection.In), SoapHeader("ResultInfoHeader", Direction = SoapHeaderDirection.Out)]
	public Sage.MMSAdmin.DBLayer.LockingInfo PaymentsUpdate(DataSet ds)
	{
		try
		{
			CheckLogonInfo();
			Sage.MMSAdmin.DBSchema.Payments.PaymentConfiguration pay = Sage.MMSAdmin.DBSchema.Payments.PaymentConfiguration.NewMerged(ds);
			return Sage.MMSAdmin.DBLayer.Payments.PaymentsUpdate(pay);
		}
		catch (ResultException ex)
		{
			Sage.MMSAdmin.Util.Logging.Error(ex.Message);
			this.ResultInfoHeader = ex.ResultInfo;
		}
		catch (Exception ex)
		{
			Sage.MMSAdmin.Util.Logging.UnhandledException(ex);
			this.ResultInfoHeader = new ResultInfo(ex);
		}

		return null;
	}

	[WebMethod, SoapHeader("LogonInfoHeader", Direction = SoapHeaderDirection.In), SoapHeader("ResultInfoHeader", Direction = SoapHeaderDirection.Out)]
	public void PaymentsDelete(int paymentId, byte[] opLock)
	{
		try
		{
			CheckLogonInfo();
			// The data layer's delete takes a LockingInfo, so one is built here from the id and
			// the caller's opLock.
			Sage.MMSAdmin.DBLayer.LockingInfo info = new Sage.MMSAdmin.DBLayer.LockingInfo(paymentId, opLock);
			Sage.MMSAdmin.DBLayer.Payments.PaymentsDelete(info);
		}
		catch (ResultException ex)
		{
			Sage.MMSAdmin.Util.Logging.Error(ex.Message);
			this.ResultInfoHeader = ex.ResultInfo;
		}
		catch (Exception ex)
		{
			Sage.MMSAdmin.Util.Logging.UnhandledException(ex);
			this.ResultInfoHeader = new ResultInfo(ex);
		}
	}

	/// <summary>
	/// Forwards the payments service account credentials to the data layer.
	/// </summary>
	[WebMethod, SoapHeader("LogonInfoHeader", Direction = SoapHeaderDirection.In), SoapHeader("ResultInfoHeader", Direction = SoapHeaderDirection.Out)]
	public void PaymentsServiceAccountUpdate(string userName, string userPassword)
	{
		try
		{
			CheckLogonInfo();
			Sage.MMSAdmin.DBLayer.Payments.PaymentsServiceAccountUpdate(userName, userPassword);
		}
		catch (ResultException ex)
		{
			Sage.MMSAdmin.Util.Logging.Error(ex.Message);
			this.ResultInfoHeader = ex.ResultInfo;
		}
		catch (Exception ex)
		{
			Sage.MMSAdmin.Util.Logging.UnhandledException(ex);
			this.ResultInfoHeader = new ResultInfo(ex);
		}
	}

	/// <summary>
	/// Returns the DataSet from PaymentsGetServiceAccount.
	/// </summary>
	[WebMethod, SoapHeader("LogonInfoHeader", Direction = SoapHeaderDirection.In), SoapHeader("ResultInfoHeader", Direction = SoapHeaderDirection.Out)]
	public DataSet PaymentsGetServiceAccountName()
	{
		try
		{
			CheckLogonInfo();
			return Sage.MMSAdmin.DBLayer.Payments.PaymentsGetServiceAccount();
		}
		catch (ResultException ex)
		{
			Sage.MMSAdmin.Util.Logging.Error(ex.Message);
			this.ResultInfoHeader = ex.ResultInfo;
		}
		catch (Exception ex)
		{
			Sage.MMSAdmin.Util.Logging.UnhandledException(ex);
			this.ResultInfoHeader = new ResultInfo(ex);
		}

		return null;
	}

	/// <summary>
	/// Tests a service account: a real login with its credentials decides the final
	/// name-and-password entry, and the data layer's checks supply the entries before it.
	/// </summary>
	[WebMethod, SoapHeader("LogonInfoHeader", Direction = SoapHeaderDirection.In), SoapHeader("ResultInfoHeader", Direction = SoapHeaderDirection.Out)]
	public List<Sage.MMSAdmin.DBLayer.ServiceAccountTestResult> PaymentsTestServiceAccount(DataSet ds)
	{
		List<Sage.MMSAdmin.DBLayer.ServiceAccountTestResult> result = new List<Sage.MMSAdmin.DBLayer.ServiceAccountTestResult>();
		// The merge runs before the try, so exceptions from it are not handled by the catches
		// below.
		Sage.MMSAdmin.DBSchema.Payments.PaymentServiceAccountInfo saiForTest = Sage.MMSAdmin.DBSchema.Payments.PaymentServiceAccountInfo.NewMerged(ds);

		try
		{
			CheckLogonInfo();
			// Only the first service account row's name and password are used for the login.
			Sage.MMSAdmin.DBLayer.LoginTicket.Login(saiForTest.tblServiceAccount[0].UserLoginName, saiForTest.tblServiceAccount[0].UserPassword);

			// The out parameter replaces the empty list created above with the data layer's
			// results.
			Sage.MMSAdmin.DBLayer.Payments.PaymentsTestServiceAccount(saiForTest, out result);
			result.Add(new Sage.MMSAdmin.DBLayer.ServiceAccountTestResult("User Valid Name And Password", true));

			return result; 
		}
		catch (ResultException ex)
		{
			Sage.MMSAdmin.Util.Logging.Error(ex.Message);
			// Login and test failures are split by result code to decide whether a partial result
			// is still reported.
			switch (ex.ResultID)
			{
				// A wrong password still runs the account tests, and records the credential check
				// as failed rather than raising an error.
				case ResultCode.InvalidPassword:
					{
						Sage.MMSAdmin.DBLayer.Payments.PaymentsTestServiceAccount(saiForTest, out result);
						result.Add(new Sage.MMSAdmin.DBLayer.ServiceAccountTestResult("User Valid Name And Password", false));
						break;
					}
				// For a lockout raised by the login, result is still the empty list from the start
				// and no header is set.
				case ResultCode.UserLockout:
					return result;
				default:
					// Every other result code is passed to the client through the header, and the
					// current list is returned.
					this.ResultInfoHeader = ex.ResultInfo;
					break;
			}

			return result;
		}
		catch (Exception ex)
		{
			Sage.MMSAdmin.Util.Logging.UnhandledException(ex);
			this.ResultInfoHeader = new ResultInfo(ex);
		}
		// Reached only after a non-ResultException, so null here means an unexpected failure.
		return null;
	}


	#endregion
}
