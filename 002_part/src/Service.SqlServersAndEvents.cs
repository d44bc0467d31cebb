/*
 * Adds web methods to the partial Service class for toggling audit flags, listing SQL Server
 * instances and their databases, and reading or clearing events. The audit-flag and event methods
 * validate LogonInfoHeader through CheckLogonInfo first; the server and database listings take no
 * logon header. On an error, a ResultException hands over its ResultInfo, and any other exception
 * is wrapped in a new ResultInfo. Either way the result goes out in the ResultInfoHeader SOAP
 * header, and the method returns a fallback value instead of throwing.
 */
using System;
using System.Collections;
using System.Collections.Generic;
using System.Data;
using System.Data.Common;
using System.Data.SqlClient;
using System.Web;
using System.Web.Services;
using System.Web.Services.Protocols;
using Sage.MMSAdmin.DBLayer;
using Sage.MMSAdmin.AdminAPI;
using Sage.MMSAdmin.Packager;
using Sage.MMSAdmin.Util;
using System.Security.Principal;

public partial class Service : System.Web.Services.WebService
{
    /// <summary>
    /// The user id returned by CheckLogonInfo is passed on to the enable or disable call; enabled
    /// chooses which one, and any failure yields false.
    /// </summary>
    [WebMethod]
    [SoapHeaderAttribute("LogonInfoHeader", Direction = SoapHeaderDirection.In)]
    [SoapHeaderAttribute("ResultInfoHeader", Direction = SoapHeaderDirection.Out)]
    public bool AuditFlagSet(int PolicyId, int AuditFlagId, bool enabled)
    {
        try
        {
            int userId = CheckLogonInfo();

            if (enabled)
                return AuditFlagsRef.AuditFlagsEnable(PolicyId, AuditFlagId, userId);
            else
                return AuditFlagsRef.AuditFlagsDisable(PolicyId, AuditFlagId, userId);
        }
        catch (ResultException resultEx)
        {
            //It's an AdminApi error
            Logging.Error(resultEx.Message);
            this.ResultInfoHeader = resultEx.ResultInfo;

            return false;
        }
        catch (Exception ex)
        {
            Logging.UnhandledException(ex);

            this.ResultInfoHeader = new ResultInfo(ex);
            return false;
        }
    }

    /// <summary>
    /// Builds a de-duplicated list of "server" or "server\instance" names from the data-source
    /// enumerator, and returns null rather than an empty list when anything fails.
    /// </summary>
    [WebMethod]
    [SoapHeaderAttribute("ResultInfoHeader", Direction = SoapHeaderDirection.Out)]
    public ArrayList GetSqlServerList()
    {
        ArrayList strLst = new ArrayList();
        try
        {
            DataRowCollection rowCollection = this.GetServerList();
            String serverName;

            foreach (DataRow each in rowCollection)
            {
                // Column 0 is the server name and column 1 the instance name. A row with "DBHOST"
                // and "SQLEXPRESS" gives "DBHOST\SQLEXPRESS"; an empty or DBNull instance name
                // fails the string test and leaves just "DBHOST".
                serverName = each[0].ToString();
                if (each[1] != null && each[1] is string && (each[1] as string) != String.Empty)
                    serverName += "\\" + each[1];

                // Contains keeps only the first occurrence of each composed name.
                if (!strLst.Contains(serverName))
                    strLst.Add(serverName);
            }
        }
        catch (ResultException resultEx)
        {
            //It's an AdminApi error
            Logging.Error(resultEx.Message);
            ResultInfoHeader = resultEx.ResultInfo;

            strLst = null;
        }
        catch (Exception ex)
        {
            Logging.UnhandledException(ex);
            ResultInfoHeader = new ResultInfo(ex);

            strLst = null;
        }

        return strLst;
    }

    private DataRowCollection GetServerList()
    {
        // Uses the registered SqlClient provider factory; the data-source table is read only when
        // the factory offers an enumerator.
        DbProviderFactory factory = DbProviderFactories.GetFactory("System.Data.SqlClient");
        DataTable sources = null;

        if (factory.CanCreateDataSourceEnumerator)
        {
            DbDataSourceEnumerator enumerator = factory.CreateDataSourceEnumerator();
            if (enumerator != null)
                sources = enumerator.GetDataSources();
        }

        return sources.Rows;
    }

    [WebMethod]
    [SoapHeaderAttribute("ResultInfoHeader", Direction = SoapHeaderDirection.Out)]
    public string[] GetSqlDatabasesIntegratedSecurity(string server, DBKind dbkind)
    {
        try
        {
            // Passes true for integrated security with empty credentials; unlike GetSqlServerList,
            // failure returns an empty array, not null.
            return SqlDatabase.GetSqlDatabases(server, dbkind, true, string.Empty, string.Empty);
        }
        catch (ResultException resultEx)
        {
            //It's an AdminApi error
            Logging.Error(resultEx.Message);
            this.ResultInfoHeader = resultEx.ResultInfo;
        }
        catch (Exception ex)
        {
            Logging.UnhandledException(ex);
            this.ResultInfoHeader = new ResultInfo(ex);
        }

        return new string[0];
    }

    [WebMethod]
    [SoapHeaderAttribute("ResultInfoHeader", Direction = SoapHeaderDirection.Out)]
    public string[] GetSqlDatabases(string server, DBKind dbkind, string AdminName, string AdminPwd)
    {
        try
        {
            // Same call as above but with false and the supplied admin name and password.
            return SqlDatabase.GetSqlDatabases(server, dbkind, false, AdminName, AdminPwd);
        }
        catch (ResultException resultEx)
        {
            //It's an AdminApi error
            Logging.Error(resultEx.Message);
            this.ResultInfoHeader = resultEx.ResultInfo;
        }
        catch (Exception ex)
        {
            Logging.UnhandledException(ex);
            this.ResultInfoHeader = new ResultInfo(ex);
        }

        return new string[0];
    }

    [WebMethod]
    [SoapHeaderAttribute("ResultInfoHeader", Direction = SoapHeaderDirection.Out)]
    [SoapHeaderAttribute("LogonInfoHeader", Direction = SoapHeaderDirection.In)]
    public DataSet EventGetList(int[] ids)
    {
        try
        {
            this.CheckLogonInfo();
            // The array is copied into a List<int>. A null ids makes the List constructor throw
            // ArgumentNullException, which the general catch turns into a ResultInfo and a null
            // result.
            return EventsAu.EventGetList(new List<int>(ids));
        }
        catch (ResultException resultEx)
        {
            //It's an AdminApi error
            Logging.Error(resultEx.Message);
            ResultInfoHeader = resultEx.ResultInfo;

            return null;
        }
        catch (Exception ex)
        {
            Logging.UnhandledException(ex);

            ResultInfoHeader = new ResultInfo(ex);
        }
        return null;
    }

    [WebMethod]
    [SoapHeaderAttribute("ResultInfoHeader", Direction = SoapHeaderDirection.Out)]
    [SoapHeaderAttribute("LogonInfoHeader", Direction = SoapHeaderDirection.In)]
    public void EventClear()
    {
        try
        {
            this.CheckLogonInfo();
            // Returns nothing, so a caller learns of a failure only through ResultInfoHeader.
            Sage.MMSAdmin.DBLayer.EventsAu.EventClear();
        }
        catch (ResultException resultEx)
        {
            //It's an AdminApi error
            Logging.Error(resultEx.Message);
            ResultInfoHeader = resultEx.ResultInfo;
        }
        catch (Exception ex)
        {
            Logging.UnhandledException(ex);

            ResultInfoHeader = new ResultInfo(ex);
        }
    }
}
