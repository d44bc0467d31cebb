// Stand-in for Outlook as the host of the CRM add-in: it builds an Outlook session (stand-in object
// model) with a mailbox, loads the add-in as Outlook's add-in loader does (ThisAddIn through the
// runtime's IStartup calls), lets a user select items and press the add-in's buttons, and ends it.
// The add-in's settings (registry, CRM plugin properties) point it at the CRM endpoint on 127.0.0.1.
using System;
using System.Collections.Generic;
using System.IO;
using System.Linq;
using System.Threading;
using Microsoft.Office.Core;
using Microsoft.Office.Interop.Outlook;
using Microsoft.VisualStudio.Tools.Applications.Runtime;
using Microsoft.Win32;
using crmoutlookplugin;

namespace OutlookHost
{
    public class Host : IRuntimeServiceProvider, IHostItemProvider
    {
        public readonly NameSpace Session;
        public readonly Application Application;
        public readonly Explorer Explorer;
        private OutlookAddIn2003.ThisAddIn fAddIn;

        /// <summary>
        /// Outlook for aUserAddress, its data in aDataDir, and the add-in's settings pointing at the CRM
        /// on 127.0.0.1:aPort/aInstallName as aCrmUser.
        /// </summary>
        public Host(string aDataDir, int aPort, string aInstallName, string aCrmUser, string aUserAddress)
        {
            Directory.CreateDirectory(aDataDir);
            Registry.CurrentUser.CreateSubKey(@"Software\Microsoft\Windows\CurrentVersion\Explorer\Shell Folders").SetValue("AppData", Path.GetFullPath(aDataDir));
            RegistryKey lServer = Registry.CurrentUser.CreateSubKey(@"Software\Sage\CRM\OutlookPlugin\CrmServerSettings");
            lServer.SetValue("ServerName", "127.0.0.1");
            lServer.SetValue("Port", aPort);
            lServer.SetValue("InstallName", aInstallName);
            Registry.CurrentUser.CreateSubKey(@"Software\RALTAZA\CRM\OutlookPlugin").SetValue("DebugLevel", 2);

            Dictionary<string, string> lCrm = OutlookCRMPluginClass.Properties;
            lCrm["ServerName"] = "127.0.0.1:" + aPort;
            lCrm["InstallationName"] = aInstallName;
            lCrm["UserName"] = aCrmUser;
            lCrm["Password"] = "";
            lCrm["CurrentUserEMail"] = aUserAddress;
            lCrm["UseOutlookPlugin"] = "Y";
            lCrm["ConflictResolvingMode"] = "Y";    // the CRM wins
            lCrm["SyncDirection"] = "N";            // both ways
            lCrm["SyncObjectTypes"] = "7";          // appointments, tasks and contacts
            lCrm["SyncDeletions"] = "Y";
            lCrm["UseDeduplication"] = "N";
            lCrm["AutoSyncInterval"] = "0";         // auto-sync off until the user sets it
            lCrm["LoginCancelled"] = "N";
            lCrm["MAXDELCOUNT"] = "10";

            Session = new NameSpace(aUserAddress, aUserAddress);
            Application = new Application(Session, 1033);
            Explorer = Application.Explorers.Add(Session.GetDefaultFolder(OlDefaultFolders.olFolderInbox), null);
        }

        public object GetService(Type serviceType) { return serviceType == typeof(IHostItemProvider) ? this : null; }

        public int GetHostObject(string primaryType, string primaryCookie, out object hostObject)
        {
            hostObject = Application;
            return 0;
        }

        /// <summary>Loads the add-in and waits until its toolbar is in the explorer.</summary>
        public void Start()
        {
            fAddIn = new OutlookAddIn2003.ThisAddIn(this);
            IStartup lStartup = fAddIn;
            lStartup.Initialize();
            lStartup.FinishInitialization();
            lStartup.InitializeDataBindings();
            for (int i = 0; i < 100 && Toolbar == null; i++) Thread.Sleep(100);
            Thread.Sleep(200);
        }

        public void Stop() { ((IStartup)fAddIn).OnShutdown(); }

        public CommandBar Toolbar { get { return Explorer.CommandBars["CRM"]; } }

        /// <summary>The add-in's CRM popup, which it puts in Outlook's File menu.</summary>
        public CommandBarPopup Menu { get { return ((CommandBarPopup)Explorer.CommandBars["Menu Bar"].Controls[1]).Controls.Cast<CommandBarControl>().OfType<CommandBarPopup>().FirstOrDefault(p => p.Caption == "CRM"); } }

        /// <summary>The toolbar button, else the menu item, with this caption.</summary>
        public CommandBarButton Button(string aCaption)
        {
            return Toolbar.Controls.Cast<CommandBarControl>().Concat(Menu.Controls.Cast<CommandBarControl>())
                .OfType<CommandBarButton>().FirstOrDefault(b => b.Caption == aCaption);
        }

        /// <summary>What a click on the button does; false when there is no such enabled button.</summary>
        public bool Press(string aCaption)
        {
            CommandBarButton lButton = Button(aCaption);
            if (lButton == null || !lButton.Enabled) return false;
            lButton.Execute();
            return true;
        }

        public MAPIFolder Folder(OlDefaultFolders aFolder) { return Session.GetDefaultFolder(aFolder); }

        public T Add<T>(OlDefaultFolders aFolder, Action<T> aSet) where T : OutlookItem
        {
            T lItem = (T)Folder(aFolder).Items.Add(null);
            aSet(lItem);
            lItem.Save();
            return lItem;
        }
    }

    public static class Program
    {
        private static void Print(Host aHost, OlDefaultFolders aFolder)
        {
            int i = 1;
            foreach (OutlookItem lItem in aHost.Folder(aFolder).Items)
            {
                UserProperty lID = lItem.UserProperties.Find("SOSFITEMID");
                string lName = lItem is ContactItem ? ((ContactItem)lItem).FullName + " <" + ((ContactItem)lItem).Email1Address + ">"
                    : lItem is _AppointmentItem ? lItem.Subject + " " + ((_AppointmentItem)lItem).Start.ToString("g") + (((_AppointmentItem)lItem).IsRecurring ? " (recurring)" : "")
                    : lItem is TaskItem ? lItem.Subject + " due " + ((TaskItem)lItem).DueDate.ToString("d") : lItem.Subject;
                Console.WriteLine("  " + i++ + ". " + lName + (lID == null ? "" : "  [SOSFITEMID " + lID.Value + "]"));
                if (lItem is _AppointmentItem && ((_AppointmentItem)lItem).IsRecurring)
                    foreach (Microsoft.Office.Interop.Outlook.Exception e in ((_AppointmentItem)lItem).GetRecurrencePattern().Exceptions)
                        Console.WriteLine("     exception " + e.OriginalDate.ToString("g") + (e.Deleted ? " deleted" : " moved to " + e.AppointmentItem.Start.ToString("g")));
            }
        }

        private static OlDefaultFolders ParseFolder(string aName)
        {
            switch (aName.ToLowerInvariant())
            {
                case "calendar": return OlDefaultFolders.olFolderCalendar;
                case "tasks": return OlDefaultFolders.olFolderTasks;
                case "contacts": return OlDefaultFolders.olFolderContacts;
                case "deleted": return OlDefaultFolders.olFolderDeletedItems;
                default: return OlDefaultFolders.olFolderInbox;
            }
        }

        /// <summary>
        /// OutlookHost [data dir] [port]: starts Outlook with the add-in and the CRM endpoint, then reads commands:
        ///   buttons | press CAPTION | list FOLDER | select FOLDER N... | mail SUBJECT | appointment SUBJECT
        ///   | task SUBJECT | contact FIRST LAST EMAIL | edit FOLDER N SUBJECT | delete FOLDER N
        ///   | crm | crmtask SUBJECT | crmappointment SUBJECT | crmcontact FIRST LAST EMAIL | crmedit ID TEXT
        ///   | crmdelete ID | set CRM-PLUGIN-PROPERTY VALUE | wait SECONDS | answer yes|no | messages | pages | quit
        ///   | weekly SUBJECT | occurrence N DAYS delete|move HOURS | attach N FILENAME
        /// </summary>
        public static void Main(string[] aArgs)
        {
            string lDataDir = aArgs.Length > 0 ? aArgs[0] : "outlookhost-data";
            int lPort = aArgs.Length > 1 ? int.Parse(aArgs[1]) : 8123;
            using (CrmEndpoint.CrmServer lCrm = new CrmEndpoint.CrmServer(lPort, "crm"))
            {
                lCrm.Users["admin"] = "";
                Host lHost = new Host(lDataDir, lPort, "crm", "admin", "user@example.com");
                lHost.Start();
                Console.WriteLine("Outlook started; CRM on " + lCrm.Prefix);
                string lLine;
                while ((lLine = Console.ReadLine()) != null)
                {
                    string[] lArgs = lLine.Trim().Split(new[] { ' ' }, StringSplitOptions.RemoveEmptyEntries);
                    if (lArgs.Length == 0) continue;
                    string lRest = lArgs.Length > 1 ? lLine.Trim().Substring(lLine.Trim().IndexOf(' ') + 1) : "";
                    try
                    {
                        switch (lArgs[0])
                        {
                            case "quit": lHost.Stop(); return;
                            case "buttons":
                                foreach (CommandBarButton b in lHost.Toolbar.Controls.Cast<CommandBarControl>().Concat(lHost.Menu.Controls.Cast<CommandBarControl>()).OfType<CommandBarButton>())
                                    Console.WriteLine("  " + b.Caption + (b.Enabled ? "" : " (disabled)"));
                                break;
                            case "press": Console.WriteLine(lHost.Press(lRest) ? "pressed" : "no such enabled button"); break;
                            case "list": Print(lHost, ParseFolder(lRest)); break;
                            case "select":
                                object[] lItems = lHost.Folder(ParseFolder(lArgs[1])).Items.Cast<object>().ToArray();
                                lHost.Explorer.Select(lArgs.Skip(2).Select(n => lItems[int.Parse(n) - 1]).ToArray());
                                break;
                            case "mail":
                                lHost.Add<MailItem>(OlDefaultFolders.olFolderInbox, m => { m.Subject = lRest; m.Body = "About " + lRest; m.SenderEmailAddress = "sender@example.com"; m.SenderName = "Sender"; m.ReceivedByName = "user@example.com"; m.Recipients.Add("user@example.com").Resolve(); m.Attachments.Add("notes.txt", System.Text.Encoding.UTF8.GetBytes("notes of " + lRest)); });
                                break;
                            case "appointment":
                                lHost.Add<AppointmentItem>(OlDefaultFolders.olFolderCalendar, a => { a.Subject = lRest; a.Start = DateTime.Today.AddDays(1).AddHours(10); a.End = a.Start.AddHours(1); });
                                break;
                            case "weekly":
                                lHost.Add<AppointmentItem>(OlDefaultFolders.olFolderCalendar, a =>
                                {
                                    a.Subject = lRest; a.Start = DateTime.Today.AddDays(1).AddHours(8); a.End = a.Start.AddMinutes(30);
                                    RecurrencePattern lPattern = a.GetRecurrencePattern();
                                    lPattern.RecurrenceType = OlRecurrenceType.olRecursWeekly;
                                    lPattern.DayOfWeekMask = (OlDaysOfWeek)(1 << (int)a.Start.DayOfWeek);
                                    lPattern.PatternEndDate = a.Start.Date.AddDays(28);
                                    lPattern.NoEndDate = false;
                                    lPattern.Occurrences = 5;
                                });
                                break;
                            case "task":
                                lHost.Add<TaskItem>(OlDefaultFolders.olFolderTasks, t => { t.Subject = lRest; t.StartDate = DateTime.Today; t.DueDate = DateTime.Today.AddDays(3); });
                                break;
                            case "contact":
                                lHost.Add<ContactItem>(OlDefaultFolders.olFolderContacts, c => { c.FirstName = lArgs[1]; c.LastName = lArgs[2]; c.Email1Address = lArgs.Length > 3 ? lArgs[3] : ""; });
                                break;
                            case "occurrence": // occurrence N DAYS delete|move HOURS: the occurrence DAYS after the start of calendar item N
                                AppointmentItem lSeries = (AppointmentItem)lHost.Folder(OlDefaultFolders.olFolderCalendar).Items[int.Parse(lArgs[1])];
                                AppointmentItem lOccurrence = lSeries.GetRecurrencePattern().GetOccurrence(lSeries.Start.AddDays(int.Parse(lArgs[2])));
                                if (lArgs[3] == "delete") lOccurrence.Delete();
                                else { lOccurrence.Start = lOccurrence.Start.AddHours(int.Parse(lArgs[4])); lOccurrence.End = lOccurrence.End.AddHours(int.Parse(lArgs[4])); lOccurrence.Save(); }
                                break;
                            case "attach": // attach N FILENAME: a file attached to inbox item N
                                ((MailItem)lHost.Folder(OlDefaultFolders.olFolderInbox).Items[int.Parse(lArgs[1])]).Attachments.Add(lArgs[2], System.Text.Encoding.UTF8.GetBytes("content of " + lArgs[2]));
                                break;
                            case "edit":
                                OutlookItem lEdited = (OutlookItem)lHost.Folder(ParseFolder(lArgs[1])).Items[int.Parse(lArgs[2])];
                                lEdited.Subject = string.Join(" ", lArgs.Skip(3));
                                lEdited.Save();
                                break;
                            case "delete":
                                ((OutlookItem)lHost.Folder(ParseFolder(lArgs[1])).Items[int.Parse(lArgs[2])]).Delete();
                                break;
                            case "crm":
                                foreach (CrmEndpoint.CrmRecord r in lCrm.Records)
                                    Console.WriteLine("  " + r.Kind + " " + r.ID + (r.Deleted ? " (deleted)" : "") + ": " + r["sageSubject"] + r["sagePersonFirstName"] + " " + r["sagePersonLastName"] + " otl id " + r["sageOtlUniqueID"]);
                                foreach (CrmEndpoint.FiledEmail e in lCrm.Emails) Console.WriteLine("  E-mail: " + e["comm_note"] + " from " + e["comm_from"] + (e.Attachments.Count == 0 ? "" : ", attachments " + string.Join(", ", e.Attachments)));
                                break;
                            case "crmtask": lCrm.AddTask(lRest, DateTime.Today.AddDays(2), "admin"); break;
                            case "crmappointment": lCrm.AddAppointment(lRest, DateTime.Today.AddDays(2).AddHours(9), DateTime.Today.AddDays(2).AddHours(10), "user@example.com", "admin"); break;
                            case "crmcontact": lCrm.AddContact(lArgs[1], lArgs[2], lArgs.Length > 3 ? lArgs[3] : "", "admin"); break;
                            case "crmedit":
                                CrmEndpoint.CrmRecord lRecord = lCrm.Records.First(r => r.ID == int.Parse(lArgs[1]));
                                lRecord[lRecord.Kind == "Contact" ? "sagePersonLastName" : "sageSubject"] = string.Join(" ", lArgs.Skip(2));
                                lCrm.Touch(lRecord, "admin");
                                break;
                            case "crmdelete":
                                CrmEndpoint.CrmRecord lDeleted = lCrm.Records.First(r => r.ID == int.Parse(lArgs[1]));
                                lDeleted.Deleted = true;
                                lCrm.Touch(lDeleted, "admin");
                                break;
                            case "set": OutlookCRMPluginClass.Properties[lArgs[1]] = lArgs.Length > 2 ? lArgs[2] : ""; break;
                            case "wait": Thread.Sleep(int.Parse(lRest) * 1000); break;
                            case "answer": OutlookCRMPluginClass.NextAnswer = lRest == "yes" ? 6 : 7; break;
                            case "messages": OutlookCRMPluginClass.Messages.ForEach(m => Console.WriteLine("  " + m)); break;
                            case "pages": OutlookCRMPluginClass.Pages.ForEach(p => Console.WriteLine("  " + p.Replace("\n", "\n    "))); break;
                            default: Console.WriteLine("unknown command"); break;
                        }
                    }
                    catch (System.Exception lException)
                    {
                        Console.WriteLine("error: " + lException.Message);
                    }
                }
                lHost.Stop();
            }
        }
    }
}
