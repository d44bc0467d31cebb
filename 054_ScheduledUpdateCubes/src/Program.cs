/*
 * Works out which company to process from the command line, opens a per-run log file as a trace
 * listener, and has an update helper rebuild cubes for that company or for every company in the
 * helper's list. Main matches either a "/n:" number or a space-joined name against the list
 * returned for "Manager", and fills in the missing value. UpdateCompanyCubes catches and logs
 * errors so that one failing company does not stop the loop. AppLogEx formats the message for the
 * sproc-specific exception.
 */
using System;
using System.Collections.Generic;
using CalbeLor.SAA.Client;
using System.IO;
using System.Diagnostics;
using LorriNo;
using LorriNo.Utility;
using MMSAPI.Exceptions;

namespace ScheduledUpdateCubes
{
    static class Program
    {
        private static void Main(string[] args)
        {
            string sCommand = "";
            string sCompanyNumber = "";
            string sCompanyName = "";
            
            if(args.Length > 0)
            {                                
                sCommand = args[0];
                // The length check requires at least one character after the prefix; a bare "/n:"
                // falls through and is treated as a company name. For example, "/n:12" gives the
                // number "12".
                if(sCommand.Length > 3 && sCommand.Substring(0, 3) == "/n:")
                {
                    //companyNo provided
                    sCompanyNumber = sCommand.Substring(3);
                    //find companyName for companyNo
                    List<Company> companies = SAAClientAPI.CompaniesGet("Manager");
                    foreach(Company company in companies)
                    {
                        // Both sides are compared as strings, so "/n:012" would not match company
                        // 12.
                        if(company.CompanyNo.ToString() == sCompanyNumber)
                        {
                            sCompanyName = company.CompanyName;
                            break;
                        }
                    }
                }
                else
                {
                    //assume command is a company name
                    sCompanyName = string.Join(" ", args);
                    //find companyNo for companyName
                    List<Company> companies = SAAClientAPI.CompaniesGet("Manager");                    
                    foreach(Company company in companies)
                    {
                        if(company.CompanyName == sCompanyName)
                        {
                            sCompanyNumber = company.CompanyNo.ToString();
                            break;
                        }
                    }                    
                }                
            }
            // This check runs before the file listener is added, so a failure here is not written
            // to this run's log file.
            System.Diagnostics.Trace.Assert(sCompanyName != "", "Could not locate the company name.");

            // The file time makes each run's log name unique; it is put in the documents folder.
            string sLogFile = string.Format(@"{0}_{1}_Log.txt", sCompanyName,
                                                    DateTime.Now.ToFileTime().ToString());
            string sLogFilePath = Path.Combine(System.Environment.GetFolderPath(System.Environment.SpecialFolder.Personal), sLogFile);
                                    
            StreamWriter sw = new StreamWriter(sLogFilePath);
            // AutoFlush pushes each trace line to disk as it is written, because the writer is
            // never closed.
            sw.AutoFlush = true;
            Trace.Listeners.Add(new TextWriterTraceListener(sw));

            MMSAPICls MMSAPI = new MMSAPICls();
            clsDataTable sqlHelper = new clsDataTable();
            UpdateDataCls updateHelper = new UpdateDataCls(sqlHelper);
                        

			// ToUpper lets "all" or "All" work too. This value comes straight from the arguments,
			// not from the company lookup.
			if (sCompanyName.ToUpper() == "ALL")
			{
			    //update all company cubes.                
			    for (int i = 0; i <= sqlHelper.sSageCompanyList.GetUpperBound(0); i++)
			    {
			        UpdateCompanyCubes(updateHelper, sqlHelper.sSageCompanyList[i, 0],
			            sqlHelper.sSageCompanyList[i, 1], false);
			    }
			}
			else
			{
			    //update cubes of the named company
			    if((sCompanyNumber.Length > 0) || (sCompanyName.Length > 0))
			    {
			        UpdateCompanyCubes(updateHelper, sCompanyName, sCompanyNumber, false);
			    }			   
			}
        }

        private static void UpdateCompanyCubes(UpdateDataCls updateHelper, string companyName, 
                                string companyNumber, bool bFirstRun)
        {
            try
            {	
                //=== UPDATE==                
                updateHelper.updateAllCompaniesCubes(companyName, companyNumber, false);

                string logMsg = string.Format("Company cube successfully updated for {0}.", companyName);
                LorriNo.Utility.Log.WriteEntry(logMsg, LogEntryType.Information, LogEntrySource.File);
            }
            catch (ETLSprocException ErrorEx)
            {
                // For ETLSprocException, the logged detail is the inner exception's message rather
                // than the outer one.
                AppLogEx(companyName, ErrorEx, LogEntrySource.File);                
            }
            catch (Exception sysEx)
            {
                string logMsg = string.Format("Task Scheduler Error:  Problem updating cube for " +
                                         "company {0}:\r\n\r\nDetail:\r\n {1}", 
                                        companyName, sysEx.Message);

                LorriNo.Utility.Log.WriteEntry(logMsg, LogEntryType.Error, LogEntrySource.File);                
            }
        }

        private static void AppLogEx(string companyName, Exception ex, 
                                    LogEntrySource sources)
        {
            // The doubled braces leave a literal {0} in msg. For company "Acme", msg becomes "…for
            // company 'Acme':" + newline + "{0}", which the next Format fills in.
            string msg = string.Format("Task Scheduler Error: Problem updating cube " +
                                             "for company \'{0}\':" +
                                             "{1}{{0}}", companyName, Environment.NewLine);

            string logMsg = string.Format(msg, Environment.NewLine + ex.InnerException.Message);

            Log.WriteEntry(logMsg, LogEntryType.Error, sources);
        }
    }
}
