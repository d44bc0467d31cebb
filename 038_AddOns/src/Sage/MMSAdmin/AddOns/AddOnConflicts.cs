/*
 * Works out what would clash if one add-on is removed and/or another is installed, and returns
 * every clash as rows in one DataSet. CheckConficts loads the manifest of each registered add-on
 * and sets aside the outgoing one, matched by ID or by the incoming manifest's Guid. It keeps the
 * rest keyed by add-on ID, and SimplifyManifests then cancels out what the outgoing and incoming
 * manifests share. Separate checks then cover: version requirements of the incoming add-on,
 * add-ons that depend on the outgoing one, file clashes on disk and between add-ons, feature and
 * target definitions against the registered feature and target lists, and data source and data
 * model names. Each check fills its own typed DataSet, and these are merged into the result in a
 * fixed order. Version strings pass through PrepareRequiredVersion, which validates and normalises
 * them, before CompareRequiredVersion matches them exactly or by a trailing ".*" wildcard.
 */
using System;
using System.Collections.Generic;
using System.IO;
using System.Data;
using System.Diagnostics;
using Sage.MMSAdmin.AdminAPI;
using Sage.MMSAdmin.DBSchema.AddOns;
using Sage.MMSAdmin.AddOnPackager;
using Sage.MMSAdmin.ManifestSchema.Common;
using Sage.MMSAdmin.Util;
using Sage.MMSAdmin.ManifestSchema;
using Microsoft.Practices.EnterpriseLibrary.Data;
using System.Data.Common;
using Sage.MMSAdmin.DBLayer;
using Sage.MMSAdmin.DBSchema.Others;
using File = Sage.MMSAdmin.ManifestSchema.File;

namespace Sage.MMSAdmin.AddOns
{
    /// <summary>
    /// This class checks all conflicts to remove or add an addon
    /// </summary>
    public sealed class AddOnConflicts
    {
        /// <summary>
        /// Convenience overload that passes null for both the database and the transaction to the
        /// main overload, so AddOnGetList decides what those nulls mean.
        /// </summary>
        public static DataSet CheckConficts(int AddonRemovedID, Manifest manifestInstalled)
        {
            return CheckConficts(null, null, AddonRemovedID, manifestInstalled);
        }

        /// <summary>
        /// Check all conflicts to remove a addon or to add an addon
        /// </summary>
        /// <param name="AddonRemovedID">The addon ID to be removed, it is -1 to represent none</param>
        /// <param name="manifestInstalled">The manifest of the installed addon, it is null to represent none</param>
        /// <returns>Returns a dataset which contains all conflicts</returns>
        public static DataSet CheckConficts(Database db, DbTransaction tran, int AddonRemovedID, Manifest manifestInstalled)
        {
            // Starts empty and receives, by DataSet.Merge, the tables of each check in this order:
            // install requirements, uninstall dependents, file names, features and targets, then
            // data sources and models.
            DataSet conflicts = new DataSet();
            // Stays null when no registered add-on matches the removed ID or the incoming Guid,
            // and then every check for the removal side is skipped.
            Manifest manifestRemoved = null;

            // Loads every registered add-on row together with its stored manifest; all later
            // checks work from this one snapshot.
            Sage.MMSAdmin.DBSchema.AddOns.AddOn addons = Sage.MMSAdmin.DBLayer.AddOns.AddOnGetList(db, tran, false, true, true);
            Dictionary<int, Manifest> manifests = new Dictionary<int, Manifest>();
            for (int row = addons.tblAddOn.Rows.Count - 1; row >= 0; row--)
            {
                AddOn.tblAddOnRow addon = (AddOn.tblAddOnRow)addons.tblAddOn.Rows[row];
                // Deserialises the manifest stored in the add-on row, so each check compares
                // manifests rather than database columns.
                Manifest m = AddOnTools.GetManifestFromBinary(addon.AddOnManifest);
                // An upgrade is treated as remove-old plus install-new. For example, with
                // AddonRemovedID -1 and an incoming manifest whose Guid equals that of add-on 7,
                // add-on 7 becomes manifestRemoved and is left out of the comparison set. If two
                // rows match, the one visited later (the lower row index) wins.
                if (addon.AddOnID == AddonRemovedID)
                {
                    manifestRemoved = m;
                }
                else if (manifestInstalled != null && addon.AddOnGuid == manifestInstalled.Guid)
                {
                    manifestRemoved = m;
                }
                else
                {
                    // Only add-ons that stay installed go into this dictionary; Dictionary.Add
                    // throws if two rows share an AddOnID.
                    manifests.Add(addon.AddOnID, m);
                }
            }
            // Must run before the checks: it strips the files and features that the outgoing and
            // incoming manifests share, so an upgrade that re-ships the same file or target is not
            // reported against itself. It edits both manifest objects in place, including the one
            // the caller passed in.
            SimplifyManifests(manifestRemoved, manifestInstalled);

            // Tests the incoming manifest's required applications against the product version and
            // the versions of the remaining add-ons.
            RequirementConflicts rc = CheckRequirementConflicts(manifests, manifestInstalled);
            if (rc != null)
            {
                conflicts.Merge(rc);
            }

            // Finds remaining add-ons that declare a dependency on the outgoing add-on's Guid.
            rc = CheckUninstReqConflicts(manifests, manifestRemoved);
            if (rc != null)
            {
                conflicts.Merge(rc);
            }

            // Compares files of both manifests with the other add-ons and with what is already on
            // disk under the site root.
            FileNameConflicts fc = CheckFileNameConflicts(manifests, manifestRemoved, manifestInstalled);
            if (fc != null)
            {
                conflicts.Merge(fc);
            }

            // Compares defined and required features and targets with the registered feature and
            // target lists.
            FeatureConflicts fec = CheckFeatureConflicts(manifests, manifestRemoved, manifestInstalled);
            if (fec != null)
            {
                conflicts.Merge(fec);
            }

            // Only the incoming manifest's data source and data model names are checked here.
            IMConflicts imc = CheckIMConflicts(manifests, manifestRemoved, manifestInstalled);
            if (imc != null)
            {
                conflicts.Merge(imc);
            }
            return conflicts;
        }

        /// <summary>
        /// Runs only when both an outgoing and an incoming manifest exist. It removes matching
        /// entries from both lists, so that later checks see only what actually changes. Files are
        /// paired by File.Equal, and features are paired by Guid and then by target Guid.
        /// </summary>
        static void SimplifyManifests(Manifest manifestRemoved, Manifest manifestInstalled)
        {
            if (manifestInstalled != null && manifestRemoved != null)
            {
                if (manifestRemoved.Files != null && manifestInstalled.Files != null)
                {
                    // Both loops run backwards so that RemoveAt does not shift entries that have
                    // not been visited yet. The break ensures that each outgoing file cancels at
                    // most one incoming file.
                    for (int indexr = manifestRemoved.Files.Count - 1; indexr >= 0; indexr--)
                    {
                        File fr = manifestRemoved.Files[indexr];
                        for (int indexi = manifestInstalled.Files.Count - 1; indexi >= 0; indexi--)
                        {
                            File fi = manifestInstalled.Files[indexi];
                            // Example: outgoing files [a, b] and incoming files [b, c] leave
                            // outgoing [a] and incoming [c], so b is neither restored nor reported
                            // as existing.
                            if (fr.Equal(fi))
                            {
                                manifestInstalled.Files.RemoveAt(indexi);
                                manifestRemoved.Files.RemoveAt(indexr);
                                break;
                            }
                        }
                    }
                }
                // The outgoing add-on's required features are dropped outright; only its defined
                // features and files take part in the later checks.
                if (manifestRemoved.RequiresFeatures != null)
                {
                    manifestRemoved.RequiresFeatures = null;
                }
                if (manifestRemoved.DefinesFeatures != null && manifestInstalled.DefinesFeatures != null)
                {
                    for (int indexr = manifestRemoved.DefinesFeatures.Count - 1; indexr >= 0; indexr--)
                    {
                        Feature fr = manifestRemoved.DefinesFeatures[indexr];
                        for (int indexi = manifestInstalled.DefinesFeatures.Count - 1; indexi >= 0; indexi--)
                        {
                            Feature fi = manifestInstalled.DefinesFeatures[indexi];
                            // Features are only paired when both carry a non-null target list; a
                            // matching Guid with a null list on either side leaves both features
                            // untouched.
                            if (fr.Guid == fi.Guid && fi.Targets != null && fr.Targets != null)
                            {
                                for (int indexri = fr.Targets.Count - 1; indexri >= 0; indexri--)
                                {
                                    Target tr = fr.Targets[indexri];
                                    for (int indexii = fi.Targets.Count - 1; indexii >= 0; indexii--)
                                    {
                                        Target ti = fi.Targets[indexii];
                                        if (tr.Guid == ti.Guid)
                                        {
                                            // Removes one shared target from each side per match,
                                            // paired by target Guid.
                                            fr.Targets.RemoveAt(indexri);
                                            fi.Targets.RemoveAt(indexii);
                                            break;
                                        }
                                    }
                                }
                                // The feature itself is removed only when both sides have no
                                // targets left. Example: outgoing F with {T1, T2} and incoming F
                                // with {T1} end as {T2} and {}, so F stays in both manifests,
                                // because the outgoing F still has T2.
                                if (fr.Targets.Count == 0 && fi.Targets.Count == 0)
                                {
                                    manifestInstalled.DefinesFeatures.RemoveAt(indexi);
                                    manifestRemoved.DefinesFeatures.RemoveAt(indexr);
                                }
                            }
                        }
                    }
                }
            }
        }

        /// <summary>
        /// Checks the incoming manifest's RequiresApplications. A dependency of the type tested
        /// against ProductVersion is compared with the running product version, and any other
        /// dependency is compared with the version of an installed add-on that has the same Guid. A
        /// row is added only when no listed version matches. An empty table comes back when m is
        /// null or has no requirements.
        /// </summary>
        static RequirementConflicts CheckRequirementConflicts(Dictionary<int, Manifest> manifests, Manifest m)
        {
            RequirementConflicts rc = new RequirementConflicts();
            if (m != null && m.RequiresApplications != null)
            {
                // Declared outside the loop, so once one product-type dependency is satisfied, any
                // later dependencies of that type are skipped.
                bool alloweds = false;
                foreach (Dependency d in m.RequiresApplications)
                {
                    if (d.Type == DependencyType.Cyralia)
                    {
                        //Check Cyralia version conflicts
                        if (!alloweds && d.Versions != null)
                        {
                            foreach (string iv in d.Versions)
                            {
                                // A malformed version string makes PrepareRequiredVersion throw.
                                // The exception is traced and counts as "no match" for that string
                                // only, and the loop moves on to the next version.
                                try
                                {
                                    alloweds = CompareRequiredVersion(iv, ProductVersion.ProductVersionLine100Compatible(false), true);
                                }
                                catch (Exception e)
                                {
                                    Trace.WriteLine(e.ToString());
                                }
                                if (alloweds)
                                {
                                    break;
                                }
                            }
                            if (!alloweds)
                            {
                                // Rewrites the dependency's version list in place into normalised
                                // form for display (for example "10.02.*" becomes "10.2.*"). This
                                // loop has no try, so a malformed entry throws out of
                                // CheckConficts here.
                                for (int i1 = 0; i1 < d.Versions.Count; i1++)
                                {
                                    d.Versions[i1] = PrepareRequiredVersion(d.Versions[i1], true);
                                }
                                // The row has no add-on columns because the conflict is with the
                                // product itself rather than with another add-on.
                                RequirementConflicts.RequiresRow dr = rc.Requires.NewRequiresRow();
                                dr.ReqConflictVersionFound = PrepareRequiredVersion(ProductVersion.ProductVersionLine100Compatible(false), true);
                                dr.ReqConflictVersions = string.Join("; ", d.Versions.ToArray());
                                rc.Requires.AddRequiresRow(dr);
                            }
                        }
                    }
                    else
                    {
                        // Looks only among add-ons that stay installed. If no add-on with that
                        // Guid is present, no row is added here.
                        foreach (int key in manifests.Keys)
                        {
                            Manifest mm = manifests[key];
                            if (mm.Guid == d.Guid)
                            {
                                // A dependency with no version list accepts any installed version.
                                bool allowed = d.Versions == null;
                                if (d.Versions != null)
                                {
                                    foreach (string s in d.Versions)
                                    {
                                        try
                                        {
                                            if (CompareRequiredVersion(s, mm.Version, true))
                                            {
                                                allowed = true;
                                                break;
                                            }
                                        }
                                        catch (Exception e)
                                        {
                                            Trace.WriteLine(e.ToString());
                                        }
                                    }
                                }
                                if (!allowed)
                                {
                                    RequirementConflicts.RequiresRow dr = rc.Requires.NewRequiresRow();
                                    dr.ReqConflictVersionFound = PrepareRequiredVersion(mm.Version, true);
                                    dr.ReqConflictAddOnGuid = mm.Guid;
                                    dr.ReqConflictAddOnTitle = mm.Name;
                                    dr.ReqConflictConflictedWith = key;
                                    // Versions is non-null here, because a null list would have
                                    // set allowed to true.
                                    dr.ReqConflictVersions = string.Join("; ", d.Versions.ToArray());
                                    rc.Requires.AddRequiresRow(dr);
                                }
                            }
                        }
                    }
                }
            }
            return rc;
        }

        /// <summary>
        /// Reports each remaining add-on with a non-product dependency on the outgoing add-on's
        /// Guid, as a row with ReqConflictAllowed 0. The versions of the outgoing add-on are not
        /// compared, so with an upgrade its dependents are still listed.
        /// </summary>
        static RequirementConflicts CheckUninstReqConflicts(Dictionary<int, Manifest> manifests, Manifest m)
        {
            RequirementConflicts rc = new RequirementConflicts();
            if (m != null)
            {
                foreach (int key in manifests.Keys)
                {
                    Manifest mm = manifests[key];
                    if (mm.RequiresApplications == null)
                    {
                        continue;
                    }
                    foreach (Dependency d in mm.RequiresApplications)
                    {
                        if (d.Type != DependencyType.Cyralia && d.Guid == m.Guid)
                        {
                            RequirementConflicts.RequiresRow dr = rc.Requires.NewRequiresRow();
                            dr.ReqConflictAddOnGuid = mm.Guid;
                            dr.ReqConflictAddOnTitle = mm.Name;
                            dr.ReqConflictAllowed = 0;
                            dr.ReqConflictConflictedWith = key;
                            // Both version columns hold the dependent's required versions joined
                            // by "; ", or an empty string when it lists none.
                            dr.ReqConflictVersionFound = d.Versions != null ? string.Join("; ", d.Versions.ToArray()) : string.Empty;
                            dr.ReqConflictVersions = d.Versions != null ? string.Join("; ", d.Versions.ToArray()) : string.Empty;
                            rc.Requires.AddRequiresRow(dr);
                        }
                    }
                }
            }
            return rc;
        }

        /// <summary>
        /// Filename conflicts
        /// </summary>
        /// <param name="manifests">The installed manifests</param>
        /// <param name="manifestRemoved">The manifest of addon to be removed</param>
        /// <param name="manifestInstalled">The manifest of addon to be installed</param>
        static FileNameConflicts CheckFileNameConflicts(Dictionary<int, Manifest> manifests, Manifest manifestRemoved, Manifest manifestInstalled)
        {
            // Two passes. Files of the outgoing manifest are checked for what their removal would
            // restore or leave behind. Files of the incoming manifest are checked for what they
            // would overwrite. Because SimplifyManifests ran first, files shared by both manifests
            // appear in neither pass.
            FileNameConflicts fc = new FileNameConflicts();
            if (manifestRemoved != null && manifestRemoved.Files != null)
            {
                foreach (File f in manifestRemoved.Files)
                {
                    // Resolves the file's full path under the site root from its type, the
                    // core-component flag and the owning add-on's Guid; the outgoing add-on's Guid
                    // must parse as a System.Guid or this throws.
                    string fn = AddOnFilenames.GetFilePathByType(
                        ServerConfigHelper.CyraliaSite,
                        manifestRemoved.IsCyraliaCoreComponent, f, new System.Guid(manifestRemoved.Guid));
                    // Set when another remaining add-on ships an equal file; it also decides
                    // whether the on-disk checks below run at all.
                    bool OoopsAllowed = false;
                    foreach (int key in manifests.Keys)
                    {
                        Manifest m = manifests[key];
                        if (m.Files != null)
                        {
                            if (m.Files != null)
                            {
                                foreach (File mf in m.Files)
                                {
                                    if (f.Equal(mf))
                                    {
                                        OoopsAllowed = true;
                                        break;
                                    }
                                }
                            }
                        }
                        // The first remaining add-on that ships the same file is named in the row,
                        // and the search stops there, so a file shared by several add-ons yields
                        // one row.
                        if (OoopsAllowed)
                        {
                            FileNameConflicts.ConflictsRow dr = fc.Conflicts.NewConflictsRow();
                            dr.FileName = fn;
                            dr.AddOnGuid = m.Guid;
                            dr.AddOnId = key;
                            dr.AddOnTitle = m.Name;
                            dr.Allowed = 0;
                            dr.ConflictName = txtRes.FC_RESTOREFILENAMEADDON;
                            fc.Conflicts.AddConflictsRow(dr);
                            break;
                        }
                    }
                    if (!OoopsAllowed)
                    {
                        // A file with a ".core" copy beside it is reported as a core file to
                        // restore, under a fixed title; this takes precedence over the adaptor
                        // check.
                        if (System.IO.File.Exists(fn + ".core"))
                        {
                            FileNameConflicts.ConflictsRow dr = fc.Conflicts.NewConflictsRow();
                            dr.FileName = fn;
                            dr.Allowed = 0;
                            dr.AddOnTitle = "Sage 200";
                            dr.ConflictName = txtRes.FC_RESTOREFILENAMECORE;
                            fc.Conflicts.AddConflictsRow(dr);
                        }
                        else if (f.Type == FileType.Adaptor)
                        {
                            DirectoryInfo dii = new DirectoryInfo(ServerConfigHelper.CyraliaSite + "\\Customisations\\");
                            // Looks for per-role copies named after the file. For example, an
                            // adaptor with Path "SOPOrder.xml" searches the top Customisations
                            // folder for "SOPOrder_*.xml", and any hit adds one row.
                            FileInfo[] fis = dii.GetFiles(Path.GetFileNameWithoutExtension(f.Path) + "_*.xml", SearchOption.TopDirectoryOnly);
                            if (fis != null && fis.Length > 0)
                            {
                                FileNameConflicts.ConflictsRow dr = fc.Conflicts.NewConflictsRow();
                                dr.FileName = f.Path;
                                dr.Allowed = 0;
                                dr.ConflictName = txtRes.FC_FORMCUSTFILEEXISTS;
                                dr.AddOnTitle = "User role specific";
                                fc.Conflicts.AddConflictsRow(dr);
                            }
                        }
                    }
                }
            }
            // Incoming files: a file already on disk always produces exactly one row. A file that
            // is not on disk is reported only when another add-on ships it or when a form
            // customisation exists for it.
            if (manifestInstalled != null && manifestInstalled.Files != null)
            {
                foreach (File f in manifestInstalled.Files)
                {
                    string fn = AddOnFilenames.GetFilePathByType(
                        ServerConfigHelper.CyraliaSite,
                        manifestInstalled.IsCyraliaCoreComponent, f, new System.Guid(manifestInstalled.Guid));
                    // The row defaults to a clash with a core file under a fixed title. It is
                    // relabelled below when a remaining add-on ships an equal file.
                    if (System.IO.File.Exists(fn))
                    {
                        FileNameConflicts.ConflictsRow dr = fc.Conflicts.NewConflictsRow();
                        dr.FileName = fn;
                        dr.AddOnTitle = "Sage 200";
                        dr.Allowed = 0;
                        dr.ConflictName = txtRes.FC_FILEEXISTS;
                        bool OoopsOwn = false;
                        foreach (int key in manifests.Keys)
                        {
                            Manifest m = manifests[key];
                            if (m.Files != null)
                            {
                                if (m.Files != null)
                                {
                                    foreach (File mf in m.Files)
                                    {
                                        if (f.Equal(mf))
                                        {
                                            dr.AddOnGuid = m.Guid;
                                            dr.AddOnId = key;
                                            dr.AddOnTitle = m.Name;
                                            dr.ConflictName = txtRes.FC_FILEEXISTADDON;
                                            OoopsOwn = true;
                                            break;
                                        }
                                    }
                                }
                                if (OoopsOwn)
                                {
                                    break;
                                }
                            }
                        }
                        // Added whether or not an owning add-on was found; only the title, Guid,
                        // ID and conflict name differ.
                        fc.Conflicts.AddConflictsRow(dr);
                    }
                    else
                    {
                        // The file is not on disk yet but may still belong to another add-on's
                        // manifest; fileaddon keeps the first such add-on ID.
                        bool OoopsOwnGuid = false;
                        int fileaddon = 0;
                        foreach (int key in manifests.Keys)
                        {
                            Manifest m = manifests[key];
                            if (m.Files != null)
                            {
                                if (m.Files != null)
                                {
                                    foreach (File mf in m.Files)
                                    {
                                        if (f.Equal(mf))
                                        {
                                            OoopsOwnGuid = true;
                                            fileaddon = key;
                                            break;
                                        }
                                    }
                                }
                                if (OoopsOwnGuid)
                                {
                                    break;
                                }
                            }
                        }
                        if (OoopsOwnGuid)
                        {
                            // An add-on-owned file counts only for the Code, Adaptor and Report
                            // types; other types that are absent from disk produce no row.
                            if (f.Type == FileType.Code || f.Type == FileType.Adaptor || f.Type == FileType.Report)
                            {
                                FileNameConflicts.ConflictsRow dr = fc.Conflicts.NewConflictsRow();
                                dr.FileName = f.Path;
                                dr.Allowed = 0;
                                dr.AddOnGuid = manifests[fileaddon].Guid;
                                dr.AddOnId = fileaddon;
                                dr.AddOnTitle = manifests[fileaddon].Name;
                                dr.ConflictName = txtRes.FC_FILEEXISTADDON;
                                fc.Conflicts.AddConflictsRow(dr);
                            }
                        }
                        else
                        {
                            // For unowned adaptors and reports, three customisation locations are
                            // tried in order, and only the first hit is reported: the Common
                            // folder, then anywhere under Roles, then top-level "name_*.xml"
                            // files.
                            if (f.Type == FileType.Adaptor || f.Type == FileType.Report)
                            {
                                // f.Path is appended as given, so a relative path with subfolders
                                // resolves beneath Common.
                                string fileChange = ServerConfigHelper.CyraliaSite + "\\Customisations\\Common\\" + f.Path;
                                if (System.IO.File.Exists(fileChange))
                                {
                                    FileNameConflicts.ConflictsRow dr = fc.Conflicts.NewConflictsRow();
                                    dr.FileName = f.Path;
                                    dr.Allowed = 0;
                                    dr.ConflictName = txtRes.FC_FORMCUSTFILEEXISTS;
                                    dr.AddOnTitle = "Common customisation";
                                    fc.Conflicts.AddConflictsRow(dr);
                                }
                                else
                                {
                                    DirectoryInfo dii = new DirectoryInfo(ServerConfigHelper.CyraliaSite + "\\Customisations\\Roles\\");
                                    if (!dii.Exists)
                                    {
                                        // DirectoryInfo.GetFiles throws DirectoryNotFoundException
                                        // on a missing folder, so the Roles folder is created on
                                        // disk during the check.
                                        Directory.CreateDirectory(dii.FullName);
                                    }
                                    // f.Path is used as the search pattern across all subfolders,
                                    // so a role customisation with that name at any depth counts.
                                    FileInfo[] fis = dii.GetFiles(f.Path, System.IO.SearchOption.AllDirectories);
                                    if (fis != null && fis.Length > 0)
                                    {
                                        FileNameConflicts.ConflictsRow dr = fc.Conflicts.NewConflictsRow();
                                        dr.FileName = f.Path;
                                        dr.Allowed = 0;
                                        dr.ConflictName = txtRes.FC_FORMCUSTFILEEXISTS;
                                        dr.AddOnTitle = "Migrated role customisation";
                                        fc.Conflicts.AddConflictsRow(dr);
                                    }
                                    else
                                    {
                                        dii = new DirectoryInfo(ServerConfigHelper.CyraliaSite + "\\Customisations\\");
                                        // Same per-role pattern as in the removal pass: the file
                                        // name without its extension, followed by "_*.xml".
                                        fis = dii.GetFiles(Path.GetFileNameWithoutExtension(f.Path) + "_*.xml", System.IO.SearchOption.TopDirectoryOnly);
                                        if (fis != null && fis.Length > 0)
                                        {
                                            FileNameConflicts.ConflictsRow dr = fc.Conflicts.NewConflictsRow();
                                            dr.FileName = f.Path;
                                            dr.Allowed = 0;
                                            dr.ConflictName = txtRes.FC_FORMCUSTFILEEXISTS;
                                            dr.AddOnTitle = "User role specific";
                                            fc.Conflicts.AddConflictsRow(dr);
                                        }
                                    }
                                }
                            }
                        }
                    }
                }
            }
            return fc;
        }

        /// <summary>
        /// Returns the key of the first add-on whose DefinesFeatures contains the Guid. When
        /// find_feature is true the Guid is matched against feature Guids; otherwise it is matched
        /// against the target Guids inside each feature. Returns -1 when nothing matches, and
        /// callers test for a value greater than zero.
        /// </summary>
        static int FindAddon(Dictionary<int, Manifest> manifests, string guid, bool find_feature)
        {
            foreach (int key in manifests.Keys)
            {
                Manifest m = manifests[key];
                if (m.DefinesFeatures != null)
                {
                    foreach (Feature f in m.DefinesFeatures)
                    {
                        if (find_feature)
                        {
                            if (f.Guid == guid)
                            {
                                return key;
                            }
                        }
                        else
                        {
                            if (f.Targets != null)
                            {
                                foreach (Target t in f.Targets)
                                {
                                    if (t.Guid == guid)
                                    {
                                        return key;
                                    }
                                }
                            }
                        }
                    }
                }
            }
            return -1;
        }

        static void CheckFeatureConflicts(
            FeatureConflicts fc,
            FeatureList featureList,
            TargetList targetList,
            Dictionary<int, Manifest> manifests,
            List<Feature> features,
            Sage.MMSAdmin.DBLayer.AddOns.FeatureSource operation,
            bool IsCyraliaCoreComponent)
        {
            if (features != null)
            {
                foreach (Feature f in features)
                {
                    // Stays -1 unless the feature is registered; the row then carries no add-on
                    // columns.
                    int iAddon = -1;

                    bool st = false;
                    // st records whether the feature Guid exists in the registered feature table.
                    // Only registered features are looked up among the add-ons' manifests.
                    FeatureList.tblFeatureRow dr = featureList.GetRowByGuid(f.Guid);
                    if (dr != null)
                    {
                        iAddon = FindAddon(manifests, f.Guid, true);
                        st = true;
                    }
                    switch (operation)
                    {
                        // Memory pass (outgoing manifest): a registered feature that another
                        // remaining add-on also defines is reported with that add-on's name
                        // appended to the message.
                        case Sage.MMSAdmin.DBLayer.AddOns.FeatureSource.Memory:
                            if (st && iAddon > 0)
                            {
                                Manifest m = manifests[iAddon];
                                FeatureConflicts.DefinesFeaturesRow f1 = fc.DefinesFeatures.NewDefinesFeaturesRow();
                                f1.FeatureGuid = f.Guid;
                                f1.FeatureName = f.Name;
                                f1.ConflictName = txtRes.FC_FEATUREEXISTSINOTHERADDON + ": " + m.Name;
                                f1.Core = IsCyraliaCoreComponent ? 1 : 0;
                                f1.AddOnGuid = m.Guid;
                                f1.AddOnId = iAddon;
                                f1.AddOnTitle = m.Name;
                                f1.AddOnVersion = m.Version;
                                fc.DefinesFeatures.AddDefinesFeaturesRow(f1);
                            }
                            break;
                        // Installed pass (incoming manifest): a registered feature is a conflict
                        // only when its name differs from the stored FeatureName; the same Guid
                        // and name is accepted.
                        case Sage.MMSAdmin.DBLayer.AddOns.FeatureSource.Installed:
                            if (st)
                            {
                                if (f.Name != dr.FeatureName)
                                {
                                    FeatureConflicts.DefinesFeaturesRow f1 = fc.DefinesFeatures.NewDefinesFeaturesRow();
                                    f1.FeatureGuid = f.Guid;
                                    f1.FeatureName = f.Name;
                                    f1.ConflictName = txtRes.FC_FEATUREEXISTSNAME;
                                    // Core is 1 when the stored row's source ID equals the numeric
                                    // value of FeatureSource.Installed, not from the manifest's
                                    // core flag.
                                    f1.Core = (dr.FeatureFeatureSourceID == (int)Sage.MMSAdmin.DBLayer.AddOns.FeatureSource.Installed) ? 1 : 0;
                                    if (iAddon > 0)
                                    {
                                        Manifest m = manifests[iAddon];
                                        f1.AddOnGuid = m.Guid;
                                        f1.AddOnId = iAddon;
                                        f1.AddOnTitle = m.Name;
                                        f1.AddOnVersion = m.Version;
                                    }
                                    fc.DefinesFeatures.AddDefinesFeaturesRow(f1);
                                }
                            }
                            break;
                        // Required pass: a required feature Guid that is absent from the
                        // registered table is reported as missing.
                        case Sage.MMSAdmin.DBLayer.AddOns.FeatureSource.Required:
                            if (!st)
                            {
                                FeatureConflicts.RequiresFeaturesRow rf = fc.RequiresFeatures.NewRequiresFeaturesRow();
                                rf.FeatureGuid = f.Guid;
                                rf.FeatureName = f.Name;
                                rf.ConflictName = txtRes.FC_FEATURENONEXISTS;
                                rf.Core = IsCyraliaCoreComponent ? 1 : 0;
                                fc.RequiresFeatures.AddRequiresFeaturesRow(rf);
                            }
                            break;
                    }

                    // Targets of each feature are checked with the same three rules, against the
                    // registered target table and the target Guids in the add-on manifests.
                    if (f.Targets != null && f.Targets.Count > 0)
                    {
                        foreach (Target t in f.Targets)
                        {
                            int iTargetAddon = -1;

                            bool st1 = false;

                            TargetList.tblFeatureTargetRow dr1 = targetList.GetRowByGuid(t.Guid);
                            if (dr1 != null)
                            {
                                iTargetAddon = FindAddon(manifests, t.Guid, false);
                                st1 = true;
                            }

                            switch (operation)
                            {
                                case Sage.MMSAdmin.DBLayer.AddOns.FeatureSource.Memory:
                                    if (st1 && iTargetAddon > 0)
                                    {
                                        Manifest m = manifests[iTargetAddon];
                                        FeatureConflicts.DefinesTargetsRow f1 = fc.DefinesTargets.NewDefinesTargetsRow();
                                        f1.TargetGuid = t.Guid;
                                        f1.TargetName = t.Name;
                                        f1.Core = IsCyraliaCoreComponent ? 1 : 0;
                                        f1.AddOnGuid = m.Guid;
                                        f1.AddOnId = iTargetAddon;
                                        f1.AddOnTitle = m.Name;
                                        f1.AddOnVersion = m.Version;
                                        f1.ConflictName = txtRes.FC_TARGETEXISTSINOTHERADDON + ": " + m.Name;
                                        fc.DefinesTargets.AddDefinesTargetsRow(f1);
                                    }
                                    break;
                                case Sage.MMSAdmin.DBLayer.AddOns.FeatureSource.Installed:
                                    if (st1)
                                    {
                                        FeatureConflicts.DefinesTargetsRow f1 = fc.DefinesTargets.NewDefinesTargetsRow();
                                        f1.TargetGuid = t.Guid;
                                        f1.TargetName = t.Name;
                                        f1.Core = (dr1.FeatureFeatureSourceID == (int)Sage.MMSAdmin.DBLayer.AddOns.FeatureSource.Installed) ? 1 : 0;
                                        // The row is built for every registered target but added
                                        // only when the stored name or action differs from the
                                        // manifest's, so a target that matches exactly is
                                        // accepted.
                                        if (dr1.FeatureTargetName != t.Name || dr1.FeatureTargetAction != t.Action)
                                        {
                                            f1.ConflictName = txtRes.FC_TARGETPARAMETERSDIFFER;
                                            if (iTargetAddon > 0)
                                            {
                                                Manifest m = manifests[iTargetAddon];
                                                f1.AddOnGuid = m.Guid;
                                                f1.AddOnId = iTargetAddon;
                                                f1.AddOnTitle = m.Name;
                                                f1.AddOnVersion = m.Version;
                                            }
                                            fc.DefinesTargets.AddDefinesTargetsRow(f1);
                                        }
                                    }
                                    break;
                                case Sage.MMSAdmin.DBLayer.AddOns.FeatureSource.Required:
                                    // A required target Guid absent from the registered target
                                    // table is reported as missing.
                                    if (!st1)
                                    {
                                        FeatureConflicts.RequiresTargetsRow rf = fc.RequiresTargets.NewRequiresTargetsRow();
                                        rf.TargetGuid = t.Guid;
                                        rf.TargetName = t.Name;
                                        rf.ConflictName = txtRes.FC_TARGETNONEXISTS;
                                        rf.Core = IsCyraliaCoreComponent ? 1 : 0;
                                        fc.RequiresTargets.AddRequiresTargetsRow(rf);
                                    }
                                    break;
                            }
                        }
                    }
                }
            }
        }

        /// <summary>
        /// Loads the registered features and targets once and runs up to three passes over them,
        /// with the operation choosing the rule. The outgoing add-on's defined features use Memory,
        /// the incoming add-on's defined features use Installed, and its required features use
        /// Required. All rows go into one FeatureConflicts set.
        /// </summary>
        static FeatureConflicts CheckFeatureConflicts(Dictionary<int, Manifest> manifests, Manifest manifestRemoved, Manifest manifestInstalled)
        {
            FeatureList featureList = Sage.MMSAdmin.DBLayer.Features.FeatureGetList();
            TargetList targetList = Sage.MMSAdmin.DBLayer.Targets.TargetGetList();
            FeatureConflicts fc = new FeatureConflicts();
            if (manifestRemoved != null && manifestRemoved.DefinesFeatures != null)
            {
                CheckFeatureConflicts(
                    fc, featureList, targetList, manifests, manifestRemoved.DefinesFeatures,
                    Sage.MMSAdmin.DBLayer.AddOns.FeatureSource.Memory,
                    manifestRemoved.IsCyraliaCoreComponent);
            }
            if (manifestInstalled != null)
            {
                if (manifestInstalled.DefinesFeatures != null)
                {
                    CheckFeatureConflicts(
                        fc, featureList, targetList, manifests, manifestInstalled.DefinesFeatures,
                        Sage.MMSAdmin.DBLayer.AddOns.FeatureSource.Installed,
                        manifestInstalled.IsCyraliaCoreComponent);
                }
                if (manifestInstalled.RequiresFeatures != null)
                {
                    CheckFeatureConflicts(
                        fc, featureList, targetList, manifests, manifestInstalled.RequiresFeatures,
                        Sage.MMSAdmin.DBLayer.AddOns.FeatureSource.Required,
                        manifestInstalled.IsCyraliaCoreComponent);
                }
            }
            return fc;
        }

        /// <summary>
        /// Checks each incoming data source and data model name with the InformationManagement
        /// lookups. A returned ID greater than zero means the name is taken, and a row is added
        /// with the localised message formatted with that name.
        /// </summary>
        static IMConflicts CheckIMConflicts(Dictionary<int, Manifest> manifests, Manifest manifestRemoved, Manifest manifestInstalled)
        {
            IMConflicts imc = new IMConflicts();
            if (manifestInstalled != null)
            {
                if (manifestInstalled.DataSources != null)
                {
                    foreach (DataSource ds in manifestInstalled.DataSources)
                    {
                        int id = InformationManagement.IMCheckIfDataSourceNameExist(ds.Name);
                        if (id > 0)
                        {
                            IMConflicts.DataSourcesRow dr = imc.DataSources.NewDataSourcesRow();
                            dr.Name = ds.Name;
                            dr.Description = string.Format(txtRes.DS_EXISTS, ds.Name);
                            imc.DataSources.AddDataSourcesRow(dr);
                        }
                    }
                }
                if (manifestInstalled.DataModels != null)
                {
                    foreach (DataModel dm in manifestInstalled.DataModels)
                    {
                        int id = InformationManagement.IMCheckIfModelNameExist(dm.Name);
                        if (id > 0)
                        {
                            IMConflicts.DataModelsRow dr = imc.DataModels.NewDataModelsRow();
                            dr.Name = dm.Name;
                            dr.Description = string.Format(txtRes.DM_EXISTS, dm.Name);
                            imc.DataModels.AddDataModelsRow(dr);
                        }
                    }
                }
            }
            return imc;
        }

        /// <summary>
        /// Normalises both strings first, so "10.02" matches "10.2". A required value ending in
        /// ".*" is a prefix match on whole segments; anything else must be equal after
        /// normalisation. Either string being malformed throws.
        /// </summary>
        static bool CompareRequiredVersion(string required, string delivered, bool formatString)
        {
            required = PrepareRequiredVersion(required, formatString);
            delivered = PrepareRequiredVersion(delivered, formatString);

            // Example: required "10.2.*" becomes the prefix "10.2.", which "10.2.5" starts with,
            // so the result is true. "10.20.1" does not start with it, because the trailing dot
            // stops partial-segment matches.
            if (required.EndsWith(".*"))
            {
                required = required.Substring(0, required.Length - 1);
                if (delivered.StartsWith(required))
                {
                    return true;
                }
                // After the prefix test fails, the dot is dropped too, so "10.2.*" also accepts
                // exactly "10.2".
                required = required.Substring(0, required.Length - 1);
            }

            return delivered == required;
        }

        /// <summary>
        /// Validates a version made of dot-separated non-negative integers with an optional final
        /// "*" segment. It returns the trimmed input, or, when formatString is true, the segments
        /// rejoined in canonical integer form. Null throws ArgumentNullException, and every other
        /// malformed input throws ArgumentException.
        /// </summary>
        static string PrepareRequiredVersion(string version, bool formatString)
        {
            if (version == null)
            {
                throw new System.ArgumentNullException("version", txtRes.VersionNull);
            }

            string v = version.Trim();

            // At most one "*" is allowed, and it must be the last character and not the first: "*"
            // alone and "1.*.2" are rejected.
            int index = v.IndexOf("*");
            if (index != -1)
            {
                if (index == 0)
                {
                    throw new System.ArgumentException("version", txtRes.IncorrectVersion1);
                }

                int lastIndex = v.LastIndexOf("*");

                if (index != lastIndex || lastIndex != (v.Length - 1))
                {
                    throw new System.ArgumentException("version", txtRes.IncorrectVersion2);
                }
            }

            // The star must also stand alone as a segment, so "1*" is rejected while "1.*" is
            // accepted.
            if (v.EndsWith("*"))
            {
                if (v.Length < 2 || v.Substring(v.Length - 2, 1) != ".")
                {
                    throw new System.ArgumentException("version", txtRes.IncorrectVersion3);
                }
            }

            // An empty segment (as in "10..2") or a non-numeric one (as in "10.x") makes int.Parse
            // throw inside the try.
            string[] vv = v.Split('.');
            try
            {
                List<string> sv = new List<string>();
                foreach (string s in vv)
                {
                    int i = 0;
                    if (s != "*")
                    {
                        i = int.Parse(s);
                    }
                    // A negative segment such as "-1" parses and is thrown here; the catch below
                    // turns it into the same ArgumentException as any other bad segment.
                    if (i < 0)
                    {
                        throw new ArgumentOutOfRangeException();
                    }

                    if (s == "*")
                    {
                        sv.Add("*");
                    }
                    else
                    {
                        sv.Add(i.ToString());
                    }
                }
                // Rejoining drops leading zeros, for example "010.02.*" becomes "10.2.*". Without
                // formatString the trimmed original is returned after validation only.
                if (formatString)
                {
                    v = string.Join(".", sv.ToArray());
                }
            }
            catch
            {
                // Any failure inside the try, whether from parsing or from the range check, is
                // reported as this single ArgumentException.
                throw new System.ArgumentException("Version", txtRes.IncorrectVersion4);
            }
            return v;
        }
    }

}
