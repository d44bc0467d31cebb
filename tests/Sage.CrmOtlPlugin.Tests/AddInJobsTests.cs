using System;
using System.IO;
using System.Linq;
using System.Threading;
using System.Windows.Forms;
using CrmEndpoint;
using crmoutlookplugin;
using Microsoft.Office.Interop.Outlook;
using OutlookHost;
using Sage.OtlSyncFramework;
using Xunit;

namespace Sage.CrmOtlPlugin.Tests
{
    /// <summary>Outlook (the host stand-in) with the add-in started once, and the CRM endpoint it talks to.</summary>
    public class OutlookFixture : IDisposable
    {
        public readonly CrmServer Crm;
        public readonly Host Outlook;
        public readonly string DataDir = Path.Combine(Path.GetTempPath(), "crmotl-tests-" + Guid.NewGuid().ToString("N"));

        public OutlookFixture()
        {
            Crm = new CrmServer(8125, "crm");
            Crm.Users["admin"] = "";
            Outlook = new Host(DataDir, 8125, "crm", "admin", "user@example.com");
            Outlook.Start();
        }

        public string PluginDir { get { return Path.Combine(DataDir, "Sage", "CRM", "OutlookPlugin"); } }

        public void Dispose()
        {
            Outlook.Stop();
            Crm.Dispose();
            try { Directory.Delete(DataDir, true); } catch (IOException) { }
        }
    }

    [CollectionDefinition("Outlook")]
    public class OutlookCollection : ICollectionFixture<OutlookFixture> { }

    [Collection("Outlook")]
    public class AddInJobsTests
    {
        private readonly OutlookFixture f;
        private Host Outlook { get { return f.Outlook; } }
        private CrmServer Crm { get { return f.Crm; } }

        public AddInJobsTests(OutlookFixture aFixture) { f = aFixture; }

        private T Find<T>(OlDefaultFolders aFolder, string aSubject) where T : OutlookItem
        {
            return Outlook.Folder(aFolder).Items.Cast<object>().OfType<T>().FirstOrDefault(i => i.Subject == aSubject);
        }

        /// <summary>Presses Sync once no sync is running (the auto-sync timer may have one going).</summary>
        private bool Sync()
        {
            string lRunning;
            for (int i = 0; i < 300 && OutlookCRMPluginClass.Properties.TryGetValue("SYNCINPROGRESS", out lRunning) && lRunning == "Y"; i++)
                Thread.Sleep(100);
            return Outlook.Press("Sync");
        }

        private CrmRecord CrmRecordFor(string aSubject)
        {
            return Crm.Records.FirstOrDefault(r => r["sageSubject"] == aSubject);
        }

        [Fact]
        public void StartupBuildsToolbarAndMenu()
        {
            Assert.NotNull(Outlook.Toolbar);
            Assert.NotNull(Outlook.Menu);
            foreach (string lCaption in new[] { "FileEmail", "Sync", "AddContact", "ViewContact", "ViewConflicts", "ViewSkippedItems", "ResetSyncInfo" })
                Assert.NotNull(Outlook.Button(lCaption));
            Outlook.Explorer.Select();
            Assert.False(Outlook.Button("AddContact").Enabled);
            Assert.False(Outlook.Button("ViewContact").Enabled);
        }

        [Fact]
        public void FileEmailSendsMailAndAttachmentToCrm()
        {
            MailItem lMail = Outlook.Add<MailItem>(OlDefaultFolders.olFolderInbox, m =>
            {
                m.Subject = "Filed offer"; m.Body = "Offer body"; m.SenderEmailAddress = "buyer@example.com"; m.ReceivedByName = "user";
                m.Recipients.Add("user@example.com");
                m.Attachments.Add("offer.txt", System.Text.Encoding.UTF8.GetBytes("offer text"));
            });
            Outlook.Explorer.Select(lMail);

            Assert.True(Outlook.Press("FileEmail"));

            FiledEmail lFiled = Crm.Emails.Single(e => e["comm_note"] == "Filed offer");
            Assert.Equal("buyer@example.com", lFiled["comm_from"]);
            Assert.Equal("Offer body", lFiled["comm_email"]);
            Assert.Contains(Crm.Attachments.Values, a => System.Text.Encoding.UTF8.GetString(a) == "offer text");
            Assert.Contains("Filed 1 e-mail(s): Filed offer", OutlookCRMPluginClass.Pages.Last());

            MailItem lHtmlMail = Outlook.Add<MailItem>(OlDefaultFolders.olFolderInbox, m =>
            {
                m.Subject = "Filed HTML offer"; m.BodyFormat = OlBodyFormat.olFormatHTML; m.Body = "Offer"; m.HTMLBody = "<p><b>Offer</b></p>";
                m.SenderEmailAddress = "buyer@example.com"; m.ReceivedByName = "user";
            });
            Outlook.Explorer.Select(lHtmlMail);
            Assert.True(Outlook.Press("FileEmail"));
            Assert.Equal("<p><b>Offer</b></p>", Crm.Emails.Single(e => e["comm_note"] == "Filed HTML offer")["comm_email"]);
        }

        [Fact]
        public void SyncNowCreatesUpdatesAndDeletesBothWays()
        {
            Outlook.Add<TaskItem>(OlDefaultFolders.olFolderTasks, t => { t.Subject = "Keep this task"; t.DueDate = DateTime.Today.AddDays(5); });
            TaskItem lOtlTask = Outlook.Add<TaskItem>(OlDefaultFolders.olFolderTasks, t => { t.Subject = "Task from Outlook"; t.DueDate = DateTime.Today.AddDays(1); });
            CrmRecord lCrmTask = Crm.AddTask("Task from CRM", DateTime.Today.AddDays(2), "admin");

            Assert.True(Sync());
            Assert.NotNull(CrmRecordFor("Task from Outlook"));
            Assert.NotNull(Find<TaskItem>(OlDefaultFolders.olFolderTasks, "Task from CRM"));

            lOtlTask.Subject = "Task from Outlook, changed";
            lOtlTask.Save();
            lCrmTask["sageSubject"] = "Task from CRM, changed";
            Crm.Touch(lCrmTask, "admin");
            Assert.True(Sync());
            Assert.False(CrmRecordFor("Task from Outlook, changed").Deleted);
            Assert.NotNull(Find<TaskItem>(OlDefaultFolders.olFolderTasks, "Task from CRM, changed"));

            lOtlTask.Delete();
            lCrmTask.Deleted = true;
            Crm.Touch(lCrmTask, "admin");
            Assert.True(Sync());
            Assert.True(CrmRecordFor("Task from Outlook, changed").Deleted);
            Assert.Null(Find<TaskItem>(OlDefaultFolders.olFolderTasks, "Task from CRM, changed"));
        }

        private CrmRecord CrmSeries(string aSubject, int aRecurrenceType)
        {
            DateTime lStart = DateTime.Today.AddDays(1).AddHours(9);
            CrmRecord lSeries = Crm.AddAppointment(aSubject, lStart, lStart.AddHours(1), "user@example.com", "admin");
            lSeries["sageIsRecurrent"] = "true";
            lSeries["sageRecurrenceType"] = aRecurrenceType.ToString();
            lSeries["sageRecurrenceInterval"] = "1";
            lSeries["sageRecurrenceDayOfWeek"] = ((int)Math.Pow(2, (int)lStart.DayOfWeek)).ToString();
            lSeries["sageRecurrenceDayOfMonth"] = "0";
            lSeries["sageRecurrenceInstance"] = "0";
            lSeries["sageRecurrenceStartDateTime"] = lStart.ToString("yyyy-MM-ddTHH:mm:ss");
            lSeries["sageRecurrenceEndDateTime"] = lStart.AddDays(21).ToString("yyyy-MM-ddTHH:mm:ss");
            return lSeries;
        }

        [Fact]
        public void SyncBringsCrmSeriesAndSkipsPatternOutlookCannotHold()
        {
            CrmSeries("Weekly planning", (int)OlRecurrenceType.olRecursWeekly);
            CrmSeries("Yearly review", (int)OlRecurrenceType.olRecursYearly);

            Assert.True(Sync());

            AppointmentItem lSeries = Find<AppointmentItem>(OlDefaultFolders.olFolderCalendar, "Weekly planning");
            Assert.True(lSeries.IsRecurring);
            Assert.Equal(OlRecurrenceType.olRecursWeekly, lSeries.GetRecurrencePattern().RecurrenceType);
            Assert.Null(Find<AppointmentItem>(OlDefaultFolders.olFolderCalendar, "Yearly review"));
            Assert.Contains("Incorrect recurring appointment pattern type", File.ReadAllText(Path.Combine(f.PluginDir, "skippeditems.log")));
        }

        [Fact]
        public void SeriesRenamedInCrmKeepsItsMovedAndDeletedOccurrences()
        {
            AppointmentItem lSeries = Outlook.Add<AppointmentItem>(OlDefaultFolders.olFolderCalendar, a =>
            {
                a.Subject = "Weekly standup"; a.Start = DateTime.Today.AddDays(1).AddHours(8); a.End = a.Start.AddMinutes(30);
                RecurrencePattern lPattern = a.GetRecurrencePattern();
                lPattern.RecurrenceType = OlRecurrenceType.olRecursWeekly;
                lPattern.DayOfWeekMask = (OlDaysOfWeek)(1 << (int)a.Start.DayOfWeek);
                lPattern.PatternEndDate = a.Start.Date.AddDays(28);
                lPattern.NoEndDate = false;
            });
            AppointmentItem lMoved = lSeries.GetRecurrencePattern().GetOccurrence(lSeries.Start.AddDays(7));
            lMoved.Start = lMoved.Start.AddHours(2); lMoved.End = lMoved.End.AddHours(2);
            lMoved.Save();
            lSeries.GetRecurrencePattern().GetOccurrence(lSeries.Start.AddDays(14)).Delete();
            Assert.True(Sync());

            CrmRecord lRecord = CrmRecordFor("Weekly standup");
            lRecord["sageSubject"] = "Weekly standup, renamed";
            Crm.Touch(lRecord, "admin");
            Assert.True(Sync());

            Exceptions lExceptions = Find<AppointmentItem>(OlDefaultFolders.olFolderCalendar, "Weekly standup, renamed").GetRecurrencePattern().Exceptions;
            Assert.Equal(2, lExceptions.Count);
            Microsoft.Office.Interop.Outlook.Exception lKept = lExceptions.Cast<Microsoft.Office.Interop.Outlook.Exception>().Single(e => !e.Deleted);
            Assert.Equal(DateTime.Today.AddDays(8).AddHours(10), lKept.AppointmentItem.Start);
        }

        /// <summary>An appointment changed on both sides since the last sync: the CRM wins and the conflict is logged.</summary>
        private void MakeConflict(string aSubject)
        {
            AppointmentItem lAppointment = Outlook.Add<AppointmentItem>(OlDefaultFolders.olFolderCalendar, a =>
            {
                a.Subject = aSubject; a.Start = DateTime.Today.AddDays(3).AddHours(14); a.End = a.Start.AddHours(1);
            });
            Assert.True(Sync());
            CrmRecord lRecord = CrmRecordFor(aSubject);
            lAppointment.Subject = aSubject + " (Outlook)";
            lAppointment.Save();
            lRecord["sageSubject"] = aSubject + " (CRM)";
            Crm.Touch(lRecord, "admin");
            Assert.True(Sync());
        }

        [Fact]
        public void SyncLogsConflictAndCrmWins()
        {
            int lConflicts = SOSF_ConflictHeadersList.Instance().Count;
            MakeConflict("Budget review");

            Assert.Equal(lConflicts + 1, SOSF_ConflictHeadersList.Instance().Count);
            SOSF_ConflictHeader lHeader = SOSF_ConflictHeadersList.Instance()[0];
            Assert.Equal(SOSF_ConflictResolvingWinner.wnServer, lHeader.WhoWon);
            Assert.NotNull(Find<AppointmentItem>(OlDefaultFolders.olFolderCalendar, "Budget review (CRM)"));
            Assert.True(File.Exists(Path.Combine(f.PluginDir, "sosf.cts")));
            Assert.True(Outlook.Button("ViewConflicts").Enabled);
        }

        [Fact]
        public void ConflictsDialogListsAndClearsTheLog()
        {
            MakeConflict("Design review");
            int lRows = -1;
            Thread lUser = new Thread(() =>
            {
                for (int i = 0; i < 100; i++)
                {
                    Form lForm = System.Windows.Forms.Application.OpenForms.Cast<Form>().FirstOrDefault(x => x is CrmSOSF_ViewConflictsForm);
                    if (lForm != null)
                    {
                        lForm.Invoke(new MethodInvoker(() =>
                        {
                            lRows = ((DataGridView)lForm.Controls.Find("fConflictsHeaderGrid", true)[0]).Rows.Count;
                            ((Button)lForm.Controls.Find("fButtonClearLog", true)[0]).PerformClick();
                        }));
                        return;
                    }
                    Thread.Sleep(100);
                }
            });
            lUser.Start();

            Assert.True(Outlook.Press("ViewConflicts"));
            lUser.Join();

            Assert.True(lRows >= 1);
            Assert.Empty(SOSF_ConflictHeadersList.Instance());
            Assert.False(Outlook.Button("ViewConflicts").Enabled);
        }

        [Fact]
        public void AddContactThenAutoSyncThenViewContact()
        {
            ContactItem lContact = Outlook.Add<ContactItem>(OlDefaultFolders.olFolderContacts, c =>
            {
                c.FirstName = "Carla"; c.LastName = "Nowak"; c.Email1Address = "carla@example.com"; c.BusinessTelephoneNumber = "+44 (20) 7946 0000";
            });
            Outlook.Explorer.Select(lContact);
            Assert.True(Outlook.Button("AddContact").Enabled);

            Assert.True(Outlook.Press("AddContact"));
            CrmRecord lRecord = Crm.Records.Single(r => r["sagePersonLastName"] == "Nowak");
            Assert.Equal("carla@example.com", lRecord["sagePersonEmailAddress"]);
            Assert.Equal("20", lRecord["sageBusinessPhoneAreaCode"]);
            Assert.Equal(lContact.UserProperties.Find("SOSFITEMID").Value.ToString(), lRecord["sageOtlUniqueID"]);

            // The auto-sync timer fetches the new CRM contact soon after, which makes it a CRM contact.
            for (int i = 0; i < 200 && !Outlook.Button("ViewContact").Enabled; i++)
            {
                Thread.Sleep(100);
                Outlook.Explorer.Select(lContact);
            }
            Assert.True(Outlook.Button("ViewContact").Enabled);
            Assert.True(Outlook.Press("ViewContact"));
            Assert.Contains("Person " + lRecord.ID + ": Carla Nowak", OutlookCRMPluginClass.Pages.Last());
        }

        [Fact]
        public void ServerRefusingAnonymousRequestIsAskedAgainWithLogOnAndRemembered()
        {
            CrmGlobalSettings.ServerSettings.Authenticate = false;
            CrmGlobalSettings.ServerSettings.UserName = "admin";
            CrmGlobalSettings.ServerSettings.Password = "secret";
            Crm.RequireAuthentication = true;
            try
            {
                MailItem lMail = Outlook.Add<MailItem>(OlDefaultFolders.olFolderInbox, m => { m.Subject = "Filed with log on"; m.SenderEmailAddress = "a@example.com"; });
                Outlook.Explorer.Select(lMail);
                Assert.True(Outlook.Press("FileEmail"));
            }
            finally
            {
                Crm.RequireAuthentication = false;
            }
            Assert.Contains(Crm.Emails, e => e["comm_note"] == "Filed with log on");
            Assert.True(CrmGlobalSettings.ServerSettings.Authenticate);
            Assert.Equal("true", Microsoft.Win32.Registry.CurrentUser.OpenSubKey(@"Software\Sage\CRM\OutlookPlugin\CrmServerSettings").GetValue("Authenticate"));
        }

        [Fact]
        public void ViewSkippedItemsWithoutLogSaysSo()
        {
            File.Delete(Path.Combine(f.PluginDir, "skippeditems.log"));
            Assert.True(Outlook.Press("ViewSkippedItems"));
            Assert.Equal("noskippeditems", OutlookCRMPluginClass.Messages.Last());
        }

        [Fact]
        public void ResetSyncInfoForgetsMappingsAfterConfirmation()
        {
            Outlook.Add<TaskItem>(OlDefaultFolders.olFolderTasks, t => { t.Subject = "Mapped task"; t.DueDate = DateTime.Today.AddDays(1); });
            Assert.True(Sync());
            Assert.True(SOSF_MappedItemsList.Instance().Count() > 0);

            OutlookCRMPluginClass.NextAnswer = (int)CrmModalResult.mrNo;
            Assert.True(Outlook.Press("ResetSyncInfo"));
            Assert.True(SOSF_MappedItemsList.Instance().Count() > 0);

            OutlookCRMPluginClass.NextAnswer = (int)CrmModalResult.mrYes;
            Assert.True(Outlook.Press("ResetSyncInfo"));
            Assert.Equal(0, SOSF_MappedItemsList.Instance().Count());
            Assert.Equal(DateTime.MinValue, SOSF_SynchronizationSettings.LastTaskSyncTime);
        }

        [Fact]
        public void NewOutlookItemsGetTheirSyncIds()
        {
            TaskItem lTask = Outlook.Add<TaskItem>(OlDefaultFolders.olFolderTasks, t => t.Subject = "Stamped task");
            AppointmentItem lMeeting = Outlook.Add<AppointmentItem>(OlDefaultFolders.olFolderCalendar, a =>
            {
                a.Subject = "Stamped meeting"; a.Recipients.Add("guest@example.com").Resolve();
            });

            Assert.NotNull(lTask.UserProperties.Find("SOSFITEMID"));
            Assert.NotNull(lMeeting.UserProperties.Find("SOSFITEMID"));
            Assert.Matches("^[0-9A-F]{32}$", lMeeting.UserProperties.Find("SOSFMEETINGID").Value.ToString());
        }

        [Fact]
        public void DecliningAMeetingIsRemembered()
        {
            AppointmentItem lMeeting = Outlook.Add<AppointmentItem>(OlDefaultFolders.olFolderCalendar, a =>
            {
                a.Subject = "Declined meeting"; a.Organizer = "boss@example.com"; a.Recipients.Add("user@example.com");
            });
            string lMeetingID = lMeeting.UserProperties.Find("SOSFMEETINGID").Value.ToString();
            Assert.Null(SOSF_OutlookDeclinedItemMapper.Instance().Find(lMeetingID));

            lMeeting.ResponseStatus = OlResponseStatus.olResponseDeclined;
            Assert.True(Outlook.Application.Send(new MeetingItem(lMeeting)));

            Assert.NotNull(SOSF_OutlookDeclinedItemMapper.Instance().Find(lMeetingID));
        }
    }
}
