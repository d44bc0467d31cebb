/*
 * Applies an add-on package to the database and files, or removes it. Install unpacks the package
 * bytes and rejects it in three cases: users must be logged out but someone is active, the same
 * version is already stored, or the core-component flag differs from the stored copy. Otherwise it
 * builds add-on, feature and target rows and adds or updates them with the merged conflict tables.
 * Uninstall loads the stored add-on by ID, repeats the logout check from its stored manifest, and
 * deletes it with its feature GUIDs. Both then run file processing and information management;
 * ResultExceptions are rethrown and other failures are wrapped as AddOnInstallationError.
 */
namespace Sage.MMSAdmin.AddOns {
	using System;
	using System.Data;
	using System.Collections.Generic;

	using System.Data.SqlTypes;

	using MMSAdmin;
	using Util = Sage.MMSAdmin.Util;
	using AddOnPackager = Sage.MMSAdmin.AddOnPackager;
	using Addon = Sage.MMSAdmin.AddOnPackager.Addon;
	using DBSchema = Sage.MMSAdmin.DBSchema;
	using Conflicts = Sage.MMSAdmin.DBSchema.AddOns;
	using DBLayer = Sage.MMSAdmin.DBLayer;
	using AddOns = Sage.MMSAdmin.DBSchema.AddOns;
	using MMSAdmin.AddOnPackager.Addon;
	using ManifestSchema;
	using Sage.MMSAdmin.Licensing;

	internal sealed class AddOnInstallationInternal
	{
		#region Methods (4) 
		// Public Methods (4) 

		internal static void Install(bool bCoreComponentMode, byte[] byAddOnFile, DataSet dsAll)
		{
			AddOnPackager.AddOnFile addonFile = new AddOnPackager.AddOnFile(byAddOnFile);

			if (addonFile.Manifest.RequireAllClientsToBeLoggedOutDuringInstallation)
			{
				if (IsAnyUserLoggedOn())
					AdminAPI.ResultException.Throw(AdminAPI.ResultCode.ExistSomeUsersDuringInstall);
			}

			DBSchema.AddOns.AddOn dbAddOn =
				DBLayer.AddOns.AddOnGetByGuid(addonFile.Manifest.Guid, true, true);

			// A missing or empty result means a fresh install, and iAddOnID then stays 0.
			// Otherwise the stored ID is reused and the rows are updated.
			bool bInstall = dbAddOn == null || dbAddOn.tblAddOn.Rows.Count == 0;

			int iAddOnID = 0;

			if (!bInstall)
			{
				DBSchema.AddOns.AddOn.tblAddOnRow adda = dbAddOn.tblAddOn[0];

				iAddOnID = adda.AddOnID;

				ManifestSchema.Manifest manifest = AddOnPackager.AddOnTools.GetManifestFromBinary(adda.AddOnManifest);

				// Only equality is checked, so any different version string passes, a lower one
				// included.
				if (manifest.Version == addonFile.Manifest.Version)
				{
					AdminAPI.ResultException.Throw(AdminAPI.ResultCode.AddonAlreadyInstalled);
				}

				if (manifest.IsCyraliaCoreComponent != addonFile.Manifest.IsCyraliaCoreComponent)
				{
					AdminAPI.ResultException.Throw(AdminAPI.ResultCode.AddOnIsCyraliaCoreComponentIncorrect);
				}
			}

			DBSchema.AddOns.RequirementConflicts reqConf = null;
			DBSchema.AddOns.FileNameConflicts fanaConf = null;
			DBSchema.AddOns.FeatureConflicts featConf = null;

			// Callers may pass precomputed conflicts. Otherwise they are computed from the
			// manifest inside the package, with ID 0 for a new add-on.
			if (dsAll == null)
			{
				ManifestSchema.Manifest manifest =
					AddOnPackager.AddOnTools.GetManifestFromBinary(
					addonFile.GetFile(AddOnFileBase.C_MANIFEST_NAME));

				dsAll = AddOnConflicts.CheckConficts(iAddOnID, manifest);
			}

			reqConf = DBSchema.AddOns.RequirementConflicts.NewMerged(dsAll);
			fanaConf = DBSchema.AddOns.FileNameConflicts.NewMerged(dsAll);
			featConf = DBSchema.AddOns.FeatureConflicts.NewMerged(dsAll);
			var addOnData = new AddOns.AddOn();

			AddOns.AddOn.tblAddOnRow dbrow = addOnData.tblAddOn.NewtblAddOnRow();

			dbrow.AddOnID = iAddOnID;
			dbrow.AddOnTitle = addonFile.Manifest.Name;
			dbrow.AddOnGuid = addonFile.Manifest.Guid;
			// This throws if the creation date is not a parseable date, and it does so before any
			// database write.
			dbrow.AddOnDateOfPackaging = DateTime.Parse(addonFile.Manifest.CreationDate);
			dbrow.AddOnAuthor = addonFile.Manifest.Author;
			dbrow.AddOnVersion = addonFile.Manifest.Version;
			dbrow.AddOnDescription = addonFile.Manifest.Description;
			dbrow.AddOnManifest = addonFile.GetFile(AddOnFileBase.C_MANIFEST_NAME);
			// The whole package is stored, next to its separately extracted manifest.
			dbrow.AddOnSDBX = byAddOnFile;
			dbrow.AddOnIsCyraliaCoreComponent = 
				(short)(addonFile.Manifest.IsCyraliaCoreComponent ? 1 : 0);

			addOnData.tblAddOn.AddtblAddOnRow(dbrow);


			var fts = new AddOns.AddOnFeatures();

			// A manifest without features yields an empty feature set.
			if (addonFile.Manifest.DefinesFeatures != null)
			foreach (Feature feature in addonFile.Manifest.DefinesFeatures)
			{
				AddOns.AddOnFeatures.tblFeatureRow dbFeat = fts.tblFeature.NewtblFeatureRow();

				if (addonFile.Manifest.IsCyraliaCoreComponent)
				{
					dbFeat.FeatureFeatureSourceID = 1;//CC
				}
				else
				{
					dbFeat.FeatureFeatureSourceID = 3;
				}

				dbFeat.FeatureFeatureGroupPath = feature.GroupPath;
				dbFeat.FeatureGUID = feature.Guid.ToLower();
				dbFeat.FeatureName = feature.Name;

				fts.tblFeature.AddtblFeatureRow(dbFeat);

				foreach (Target target in feature.Targets)
				{
					int iTargetTypeID = 0;
					iTargetTypeID = (int)target.Type;

					AddOns.AddOnFeatures.tblFeatureTargetRow dbTarget =
						fts.tblFeatureTarget.NewtblFeatureTargetRow();

					dbTarget.FeatureTargetFeatureTargetType = iTargetTypeID;
					// This is read after the feature row is added to its table, so each target
					// takes the ID that row holds at that point.
					dbTarget.FeatureTargetFeatureID = dbFeat.FeatureID;
					dbTarget.FeatureTargetGUID = target.Guid;
					dbTarget.FeatureTargetName = target.Name;
					dbTarget.FeatureTargetAction = target.Action;
					dbTarget.FeatureTargetLauncher
						= target.Launcher == null ? string.Empty : target.Launcher;
					dbTarget.FeatureTargetDescription
						= target.Description == null ? string.Empty : target.Description;

					fts.tblFeatureTarget.AddtblFeatureTargetRow(dbTarget);
				}
			}

			// Database changes happen before file processing. On update, the previously stored
			// add-on is passed so the data layer gets both versions.
			if (bInstall)
				DBLayer.AddOns.AddOnAdd(addOnData, fts, reqConf, fanaConf, featConf);
			else
				DBLayer.AddOns.AddOnUpdateAll(addOnData, dbAddOn, reqConf, fanaConf, fts, featConf);

			try
			{
				// On a fresh install dbAddOn may be null, so this receives the old add-on or null
				// plus the new one. Uninstall passes the stored add-on and null.
				Sage.MMSAdmin.AddOns.AddOnFileProcessing.AddOnProcessFiles(dbAddOn, addOnData);
			}
			catch (AdminAPI.ResultException)
			{
				throw;
			}
			catch (Exception e)
			{
				AdminAPI.ResultException.Throw(AdminAPI.ResultCode.AddOnInstallationError, e);
			}

			try
			{
				Sage.MMSAdmin.AddOns.AddOnInformationManagement.InstallInformationManagement(
					addonFile.Manifest);
			}
			catch (AdminAPI.ResultException)
			{
				throw;
			}
			catch (Exception e)
			{
				AdminAPI.ResultException.Throw(AdminAPI.ResultCode.AddOnInstallationError, e);
			}
		}

		internal static void Uninstall(int iAddOnID, DataSet dsAll)
		{
			DBSchema.AddOns.AddOn addon =
				DBLayer.AddOns.AddOnGetById(iAddOnID, true, true);

			if (addon == null || addon.tblAddOn.Rows.Count == 0)
			{
				// An unknown ID stops here, before any other work.
				AdminAPI.ResultException.Throw(AdminAPI.ResultCode.AddonNotFound);
			}

			DBSchema.AddOns.AddOn.tblAddOnRow dbrow = addon.tblAddOn[0];

			ManifestSchema.Manifest manifest = AddOnPackager.AddOnTools.GetManifestFromBinary(dbrow.AddOnManifest);

			if (manifest.RequireAllClientsToBeLoggedOutDuringInstallation)
			{
				if (IsAnyUserLoggedOn())
					AdminAPI.ResultException.Throw(AdminAPI.ResultCode.ExistSomeUsersDuringInstall);
			}

			DBSchema.AddOns.RequirementConflicts reqConf = null;
			DBSchema.AddOns.FileNameConflicts fanaConf = null;
			DBSchema.AddOns.FeatureConflicts featConf = null;

			if (dsAll == null)
			{
				dsAll = AddOnConflicts.CheckConficts(iAddOnID, manifest);
			}

			reqConf = DBSchema.AddOns.RequirementConflicts.NewMerged(dsAll);
			fanaConf = DBSchema.AddOns.FileNameConflicts.NewMerged(dsAll);
			featConf = DBSchema.AddOns.FeatureConflicts.NewMerged(dsAll);

			// GUIDs are taken from the stored manifest as they are, while Install lowercases them.
			System.Collections.Generic.List<string> fguids = new System.Collections.Generic.List<string>();

			if (manifest.DefinesFeatures != null)
			{
				foreach (Feature feature in manifest.DefinesFeatures)
				{
					fguids.Add(feature.Guid);
				}
			}

			DBLayer.AddOns.AddOnDelete(addon, fguids, reqConf, fanaConf, featConf);

			try
			{
				Sage.MMSAdmin.AddOns.AddOnFileProcessing.AddOnProcessFiles(addon, null);
			}
			catch (AdminAPI.ResultException)
			{
				throw;
			}
			catch (Exception e)
			{
				AdminAPI.ResultException.Throw(AdminAPI.ResultCode.AddOnInstallationError, e);
			}

			try
			{
				Sage.MMSAdmin.AddOns.AddOnInformationManagement.UnInstallInformationManagement(
					manifest);
			}
			catch (AdminAPI.ResultException)
			{
				throw;
			}
			catch (Exception e)
			{
				AdminAPI.ResultException.Throw(AdminAPI.ResultCode.AddOnInstallationError, e);
			}
		}
		/// <summary>
		/// Returns true when the active-user check reports any user who is neither disabled nor
		/// locked.
		/// </summary>
		private static bool IsAnyUserLoggedOn()
		{
			try
			{
				var userList = DBLayer.Users.UserGetList(false);
				var userIds = new List<int>();
				foreach (DBSchema.Users.UserList.tblUserRow user in userList.tblUser)
				{
					// A null or non-positive value counts as enabled and unlocked. For example,
					// Disabled 0 with IsLocked null keeps the user, while Disabled 1 drops them.
					if (user.IsDisabledNull() || user.Disabled <= 0)
						if (user.IsIsLockedNull() || user.IsLocked <= 0)
							userIds.Add(user.UserID);
				}
				return SvnTools.IsAnyActiveUser(userIds);
			}
			catch (Exception e)
			{
				// Any error is traced and reported as no one logged on, so the logout requirement
				// then does not block the run.
				System.Diagnostics.Trace.WriteLine(e.ToString());
				return false;
			}
		}

		#endregion Methods 
	}
}
