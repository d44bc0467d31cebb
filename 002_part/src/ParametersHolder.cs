/*
 * Loads named parameters from the database into the dictionary shared through ParametersHolderBase
 * and writes changed ones back. Current builds one instance on first use and reloads it before
 * storing it in phInstance. Reload replaces the dictionary wholesale, and Save sends only items
 * flagged Modified, in a single update.
 */
using System.Collections.Generic;
using Sage.MMSAdmin.Extensibility;

public class ParametersHolder : Sage.MMSAdmin.Extensibility.ParametersHolderBase
{
    /// <summary>
    /// Protected, so outside code gets the holder through Current instead of constructing one.
    /// </summary>
    protected ParametersHolder() { }

    public override void Save()
    {
        Sage.MMSAdmin.DBSchema.Others.ParametersList ds = new Sage.MMSAdmin.DBSchema.Others.ParametersList();

        foreach (ParameterItem item in parameters.Values)
        {
            // add item to the list
            if (item.Modified)
            {
                Sage.MMSAdmin.DBSchema.Others.ParametersList.tblParametersRow dr;
                dr = ds.tblParameters.NewtblParametersRow();
                dr.ParameterName = item.ParameterName;
                dr.ParameterValue = item.ParameterValue;
                ds.tblParameters.AddtblParametersRow(dr);
            }
        }
        // save if necessary
        if (ds.tblParameters.Rows.Count > 0)
            Sage.MMSAdmin.DBLayer.Parameters.ParametersUpdate(ds);
    }

    public override void Reload()
    {
        Sage.MMSAdmin.DBSchema.Others.ParametersList ds = Sage.MMSAdmin.DBLayer.Parameters.ParametersGetList();
        // A fresh dictionary is built even when the table is null or empty, so no stale entries
        // remain.
        parameters = new Dictionary<string, ParameterItem>();
        if (ds.tblParameters != null && ds.tblParameters.Rows.Count > 0)
        {
            ParameterItem item;
            foreach (Sage.MMSAdmin.DBSchema.Others.ParametersList.tblParametersRow row in ds.tblParameters)
            {
                item = new ParameterItem();
                item.ParameterName = row.ParameterName;
                item.ParameterValue = row.ParameterValue;
                // Add throws if two rows share a ParameterName, so duplicate names in the table
                // make Reload fail.
                parameters.Add(row.ParameterName, item);
            }
        }
    }

    #region Accessor methods
    public static ParametersHolderBase Current
    {
        get
        {
            if (ParametersHolderBase.phInstance == null)
            {
                ParametersHolderBase loaded = new ParametersHolder();
                // Reload runs before the instance is published, so every caller always sees
                // loaded values.
                loaded.Reload();
                ParametersHolderBase.phInstance = loaded;
            }
            return ParametersHolderBase.phInstance;
        }
    }
    #endregion
}
