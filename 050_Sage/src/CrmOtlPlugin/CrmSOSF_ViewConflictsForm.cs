/*
 * Shows the logged synchronisation conflicts in a modal dialog: the upper grid is bound to the
 * shared SOSF_ConflictHeadersList instance, and the lower panel lists the fields of the selected
 * conflict, with their CRM and Outlook values. Execute runs the form in a fixed order: restore the
 * saved layout, translate captions, bind data, show it modally, then save the layout back.
 * Entering a header row calls refreshConflictDetailsGrid, which filters that conflict's fields
 * through the two checkboxes and rebinds the detail grid. The DataBindingComplete handlers then
 * fill the cells that have no bound property. Delete and Clear change the shared list, save it and
 * rebind the grid afterwards.
 */
using System;
using System.Collections;
using System.Drawing;
using System.Windows.Forms;
using System.Diagnostics;
using Sage.Utilities.Localization;
using Sage.OtlSyncFramework;

namespace Sage.CrmOtlPlugin
{
    public partial class CrmSOSF_ViewConflictsForm : Form
    {
        #region Initilalization
        /// <summary>
        /// Private, so the form is only built through Execute, which also does the setup that
        /// InitializeComponent leaves out.
        /// </summary>
        private CrmSOSF_ViewConflictsForm()
        {
            InitializeComponent();
            // Auto-generation is turned off so only the designer columns appear. Without this,
            // binding the lists would add a column for every public property of the bound items.
            fConflictsHeaderGrid.AutoGenerateColumns = false;
            fConflictDetailsGrid.AutoGenerateColumns = false;
        }

        /// <summary>
        /// Call order matters here. InitDialog must run before ShowDialog so the first layout
        /// already uses the saved sizes. SaveSettings runs only after the modal loop returns, so it
        /// records the sizes, splitters and checkboxes as the user left them.
        /// </summary>
        public static void Execute()
        {
            CrmSOSF_ViewConflictsForm lForm = new CrmSOSF_ViewConflictsForm();

            lForm.InitDialog();

            lForm.ShowDialog();

            lForm.SaveSettings();
        }

        /// <summary>
        /// The list is bound last. Binding raises fConflictsHeaderGrid_DataBindingComplete, which
        /// fills the WhoWon and TypeOfObject cells; those two columns have no DataPropertyName in
        /// the designer.
        /// </summary>
        private void InitDialog()
        {
            InitializeFromSettings();

            Translate();

            fConflictsHeaderGrid.DataSource = SOSF_ConflictHeadersList.Instance();
        }

        /// <summary>
        /// Replaces every designer caption with a value looked up by key through BelneNia.GetTrans.
        /// The show/hide button is left out because ShowConflictDetails and HideConflictDetails set
        /// its text.
        /// </summary>
        private void Translate()
        {
            this.Text = BelneNia.GetTrans("ConflictCaption");
            fButtonClose.Text = BelneNia.GetTrans("Close");
            fButtonClearLog.Text = BelneNia.GetTrans("ClearLog");
            fButtonDeleteSelected.Text = BelneNia.GetTrans("DeleteSelectedConflict");
            fButtonCopyDetails.Text = BelneNia.GetTrans("CopyOutlookDetails");
            fButtonHelp.Text = BelneNia.GetTrans("Help");
            fHeader.Text = BelneNia.GetTrans("ConflictHeader");

            fConflictHeadersHeader.Text = BelneNia.GetTrans("ConflictsHeaders");
            fConflictDetailsLabel.Text = BelneNia.GetTrans("ConflictsDetails");
            fConflictDetailsHelplabel.Text = BelneNia.GetTrans("ConflictDetailsHelp");
            fCrmValHeader.Text = BelneNia.GetTrans("CRMValue");
            fOtlValHeader.Text = BelneNia.GetTrans("OTLValue");
            fOnlyDifferentCheckbox.Text = BelneNia.GetTrans("OnlyDifferent");
            fHideEpmtyCheckbox.Text = BelneNia.GetTrans("HideEmpty");
            fConflictFieldsHeader.Text = BelneNia.GetTrans("FieldName");

            fHeaderCol_LogDate.HeaderText = BelneNia.GetTrans("LogDate");
            fHeaderCol_ModifiedBy.HeaderText = BelneNia.GetTrans("ModifiedBy");
            fHeaderCol_TypeOfObject.HeaderText = BelneNia.GetTrans("TypeOfObject");
            fHeaderCol_Description.HeaderText = BelneNia.GetTrans("Description");
            fHeaderCol_WhoWon.HeaderText = BelneNia.GetTrans("WhoWon");
        }

        /// <summary>
        /// Setting the checkboxes here raises onFilterChanged. Nothing is bound yet at this point,
        /// so getSelectedHeaderIndex returns -1 and the detail grid's DataSource is just set to
        /// null.
        /// </summary>
        private void InitializeFromSettings()
        {
            this.Width = CrmGlobalSettings.ViewConflictsFormSettings.Width;
            this.Height = CrmGlobalSettings.ViewConflictsFormSettings.Height;
            this.WindowState = CrmGlobalSettings.ViewConflictsFormSettings.WindowState;
            fConflictDetailsSplitter.SplitterDistance = CrmGlobalSettings.ViewConflictsFormSettings.ConflictDetailsSplitter_SplitterDiestance;
            fConflictValuesSplitter.SplitterDistance = CrmGlobalSettings.ViewConflictsFormSettings.ConflictValuesSplitter_SplitterDiestance;
            fHideEpmtyCheckbox.Checked = CrmGlobalSettings.ViewConflictsFormSettings.HideEmptySet;
            fOnlyDifferentCheckbox.Checked = CrmGlobalSettings.ViewConflictsFormSettings.OnlyDifferentSet;
            // The saved DetailsVisible flag picks the branch. Each branch also sets the form's
            // DetailsVisible field, so SaveSettings writes back the state the user last chose.
            if (CrmGlobalSettings.ViewConflictsFormSettings.DetailsVisible)
            {//Sets the view Details vizible/invizible at the beggining of the application
             //Reads values from registry. 
                ShowConflictDetails();
            }
            else
            {
                HideConflictDetails();
            }
        }

        private void SaveSettings()
        {
            CrmGlobalSettings.ViewConflictsFormSettings.WindowState = this.WindowState;
            // Width and height are stored only in the normal or minimized state. A maximized
            // window therefore keeps the last normal size for the next time the form opens, and
            // only the WindowState records that it was maximized.
            if (this.WindowState != FormWindowState.Maximized)
            {
                CrmGlobalSettings.ViewConflictsFormSettings.Width = this.Width;
                CrmGlobalSettings.ViewConflictsFormSettings.Height = this.Height;
            }
            CrmGlobalSettings.ViewConflictsFormSettings.ConflictDetailsSplitter_SplitterDiestance = fConflictDetailsSplitter.SplitterDistance;
            CrmGlobalSettings.ViewConflictsFormSettings.ConflictValuesSplitter_SplitterDiestance = fConflictValuesSplitter.SplitterDistance;
            CrmGlobalSettings.ViewConflictsFormSettings.HideEmptySet = fHideEpmtyCheckbox.Checked;
            CrmGlobalSettings.ViewConflictsFormSettings.OnlyDifferentSet = fOnlyDifferentCheckbox.Checked;
            CrmGlobalSettings.ViewConflictsFormSettings.DetailsVisible = DetailsVisible;
            // The settings values above are only written to the registry by this call, so it must
            // come after all of them.
            CrmGlobalSettings.ViewConflictsFormSettings.SaveRegistrySettings();
        }
        #endregion


        /// <summary>
        /// The toggle keys off fConflictDetailsPanel.Visible, not the DetailsVisible field. The two
        /// stay in step because Show/HideConflictDetails always set both together.
        /// </summary>
        private void fButtonShowDetails_Click(object sender, EventArgs e)
        {
            try
            {
                // The header panel is hidden while its height, help label and button text change.
                // The finally makes it visible again even if the toggle throws.
                fConflictDetailsHeaderPanel.Visible = false;
                try
                {
                    if (!fConflictDetailsPanel.Visible)
                    {
                        ShowConflictDetails();
                    }
                    else
                    {
                        HideConflictDetails();
                    }
                }
                finally
                {
                    fConflictDetailsHeaderPanel.Visible = true;
                }
            }
            catch (Exception lEx)
            {
                // Every handler here catches its own exceptions and passes them to the shared
                // logger with a distinct code, so a failure in one UI event does not escape the
                // dialog.
                CrmOutlookPlugin.Logger.HandleException("MJ1197", lEx);
            }
        }

        /// <summary>
        /// The header panel grows to 66 to make room for the help label again. Copy is disabled
        /// because the value text boxes it reads are hidden.
        /// </summary>
        private void HideConflictDetails()
        {
            fConflictDetailsPanel.Visible = false;
            fButtonShowDetails.Text = BelneNia.GetTrans("Show");
            fConflictDetailsHelplabel.Visible = true;
            fConflictDetailsHeaderPanel.Height = 66;
            fButtonCopyDetails.Enabled = false;
            DetailsVisible = false;
        }

        /// <summary>
        /// The help label is hidden and the header panel shrinks to 43 to make room for the details
        /// splitter. Copy is enabled again.
        /// </summary>
        private void ShowConflictDetails()
        {
            fConflictDetailsPanel.Visible = true;
            fButtonShowDetails.Text = BelneNia.GetTrans("Hide");
            fConflictDetailsHelplabel.Visible = false;
            fConflictDetailsHeaderPanel.Height = 43;
            fButtonCopyDetails.Enabled = true;
            DetailsVisible = true;
        }

        private void fButtonClose_Click(object sender, EventArgs e)
        {
            try
            {
                // fButtonClose also has DialogResult Cancel and is the form's CancelButton, so Esc
                // closes the dialog the same way.
                this.Close();
            }
            catch (Exception lEx)
            {
                CrmOutlookPlugin.Logger.HandleException("MJ1198", lEx);
            }
        }

        private void fConflictsHeaderGrid_RowEnter(object sender, DataGridViewCellEventArgs e)
        {
            try
            {
                // Runs for every row entered, including the automatic entry while the grid is
                // being bound, so the details always follow the current selection.
                refreshConflictDetailsGrid();
            }
            catch (Exception lEx)
            {
                CrmOutlookPlugin.Logger.HandleException("MJ1211", lEx);
            }
        }

        private void fButtonHelp_Click(object sender, EventArgs e)
        {
            try
            {
                // The scheme follows the server's HTTPS setting. Example: with HTTPS on, "https"
                // is the first format argument.
                string lAddress = "http";
                if (CrmGlobalSettings.ServerSettings.HTTPS)
                {
                    lAddress = "https";
                }
                // The translated help address template gets the scheme, server name, port and
                // install name as format arguments, in that order. The result is passed as the
                // command-line argument to iexplore, started through the shell.
                Process lProcess = new Process()
                {
                    StartInfo = new ProcessStartInfo()
                    {
                        UseShellExecute = true,
                        CreateNoWindow = false,
                        FileName = "iexplore",
                        Arguments = String.Format(BelneNia.GetTrans("ConflictScreenOnlineHelpAddress"),
                        lAddress,
                        CrmGlobalSettings.ServerSettings.ServerName,
                        CrmGlobalSettings.ServerSettings.Port,
                        CrmGlobalSettings.ServerSettings.InstallName)
                    }
                };
                lProcess.Start();
            }
            catch (Exception lEx)
            {
                CrmOutlookPlugin.Logger.HandleException("MJ1209", lEx);
            }
        }

        private void fButtonCopyDetails_Click(object sender, EventArgs e)
        {
            try
            {
                // Returns -1 when there are no rows or nothing is selected; in that case nothing
                // is copied.
                int lIndex = getSelectedHeaderIndex();
                if (lIndex >= 0)
                {
                    String lCopyValue;
                    // When Outlook won, the CRM text box is copied. For any other WhoWon value,
                    // including one that is neither side, the Outlook text box is copied. The
                    // source is whatever the text boxes show for the detail row entered last.
                    if (SOSF_ConflictHeadersList.Instance()[lIndex].WhoWon == SOSF_ConflictResolvingWinner.wnOTL)
                    {
                        lCopyValue = fCrmValEdit.Text;
                    }
                    else
                    {
                        lCopyValue = fOtlValEdit.Text;
                    }
                    // A null Text becomes "" before the clipboard is cleared and set.
                    lCopyValue = lCopyValue ?? "";
                    Clipboard.Clear();
                    Clipboard.SetText(lCopyValue);
                }
            }
            catch (Exception lEx)
            {
                CrmOutlookPlugin.Logger.HandleException("MJ1210", lEx);
            }
        }

        private void fConflictDetailsGrid_RowEnter(object sender, DataGridViewCellEventArgs e)
        {
            try
            {
                // e.RowIndex indexes the filtered ArrayList that refreshConflictDetailsGrid bound,
                // not the conflict's full field list. The cast therefore depends on DataSource
                // always being set from FilterFields' ArrayList result.
                fOtlValEdit.Text = ((SOSF_ConflictDetails)((ArrayList)fConflictDetailsGrid.DataSource)[e.RowIndex]).OtlValue;
                fCrmValEdit.Text = ((SOSF_ConflictDetails)((ArrayList)fConflictDetailsGrid.DataSource)[e.RowIndex]).ServerValue;
            }
            catch (Exception lEx)
            {
                CrmOutlookPlugin.Logger.HandleException("MJ1212", lEx);
            }
        }

        /// <summary>
        /// The list is unbound first, then the row is removed and saved, and the list is rebound in
        /// the finally, even if the removal or save fails.
        /// </summary>
        private void fButtonDeleteSelected_Click(object sender, EventArgs e)
        {
            try
            {
                int lIndex = getSelectedHeaderIndex();
                if (lIndex >= 0)
                {
                    try
                    {
                        fConflictsHeaderGrid.DataSource = null;
                        fConflictDetailContainerPanel = null;
                        fOtlValEdit.Text = "";
                        fCrmValEdit.Text = "";
                        // Removal changes the shared list instance, so every other user of
                        // SOSF_ConflictHeadersList.Instance() sees the deletion. Save then
                        // persists it.
                        SOSF_ConflictHeadersList.Instance().RemoveAt(lIndex);
                        SOSF_ConflictHeadersList.Instance().Save();
                    }
                    finally
                    {
                        fConflictsHeaderGrid.DataSource = SOSF_ConflictHeadersList.Instance();
                    }
                    // If the last conflict was deleted, the dialog closes, because there is
                    // nothing left to show.
                    if (SOSF_ConflictHeadersList.Instance().Count == 0)
                    {
                        Close();
                    }
                    else
                    {
                        // Selects the row above the deleted one, or row 0 when the first row was
                        // deleted. Example: deleting index 3 selects row 2; deleting index 0 gives
                        // Math.Max(0, -1) = 0.
                        lIndex = Math.Max(0, lIndex - 1);
                        fConflictsHeaderGrid.Rows[lIndex].Selected = true;
                        // Called explicitly because setting Selected does not move the current
                        // row, so RowEnter may not run for the new selection.
                        refreshConflictDetailsGrid();
                    }
                }
            }
            catch (Exception lEx)
            {
                CrmOutlookPlugin.Logger.HandleException("MJ1237", lEx);
            }
        }

        private void fButtonClearLog_Click(object sender, EventArgs e)
        {
            try
            {
                try
                {//to display empty grid, which was created previously. Saving list must be finished after setting display settings (grid view); otherwise program crashes.
                 //Because grid view is not empty.
                    fConflictsHeaderGrid.DataSource = null;
                    fConflictDetailContainerPanel = null;
                    fOtlValEdit.Text = "";
                    fCrmValEdit.Text = "";
                    // Clearing empties the shared list for all of its users. Save persists the
                    // empty list before the dialog closes.
                    SOSF_ConflictHeadersList.Instance().Clear();
                    SOSF_ConflictHeadersList.Instance().Save();
                    Close();
                }
                catch (Exception lEx)
                {
                    CrmOutlookPlugin.Logger.HandleException("MJ1238", lEx);
                }
            }
            finally
            {
                // Runs after Close as well, so the grid ends up bound to the list instance again,
                // now empty when the clear succeeded.
                fConflictsHeaderGrid.DataSource = SOSF_ConflictHeadersList.Instance();
            }
        }

        /// <summary>
        /// The grid has MultiSelect off, so SelectedRows holds at most one row. Its index is that
        /// row's position in the bound list.
        /// </summary>
        private int getSelectedHeaderIndex()
        {
            int lResult = -1;
            if (fConflictsHeaderGrid.RowCount > 0)
            {
                if (fConflictsHeaderGrid.SelectedRows != null && fConflictsHeaderGrid.SelectedRows.Count > 0)
                {
                    lResult = fConflictsHeaderGrid.SelectedRows[0].Index;
                }
            }

            return lResult;
        }

        /// <summary>
        /// Fills the two columns that have no DataPropertyName on every rebinding. Row k is read as
        /// item k of the bound list, which relies on the grid showing the list unsorted and without
        /// a new-row line (AllowUserToAddRows is false).
        /// </summary>
        private void fConflictsHeaderGrid_DataBindingComplete(object sender, DataGridViewBindingCompleteEventArgs e)
        {
            try
            {
                // Setting DataSource to null during delete or clear also raises this event; the
                // check skips the loop in that case.
                if (fConflictsHeaderGrid.DataSource != null)
                {
                    for (int k = 0; k < fConflictsHeaderGrid.Rows.Count; k++)
                    {
                        SOSF_ConflictHeader lConflictHeader = ((SOSF_ConflictHeadersList)fConflictsHeaderGrid.DataSource)[k];

                        DataGridViewCell lWhoWonCell = fConflictsHeaderGrid[fHeaderCol_WhoWon.Index, k];

                        DataGridViewCell lTypeOfObjectCell = fConflictsHeaderGrid[fHeaderCol_TypeOfObject.Index, k];

                        // The winner labels are fixed strings. Any value other than wnOTL or
                        // wnServer shows an empty cell.
                        switch (lConflictHeader.WhoWon)
                        {
                            case SOSF_ConflictResolvingWinner.wnOTL:
                                {
                                    lWhoWonCell.Value = "Outlook";
                                    break;
                                }
                            case SOSF_ConflictResolvingWinner.wnServer:
                                {
                                    lWhoWonCell.Value = "CRM";
                                    break;
                                }
                            default:
                                {
                                    lWhoWonCell.Value = "";
                                    break;
                                }
                        }

                        // The object type is shown through translation keys. Any type not listed
                        // falls back to the "TCRMUnknown" text.
                        switch (lConflictHeader.TypeOfObject)
                        {
                            case SOSF_IntegratedItemType.sitAppointment:
                                {
                                    lTypeOfObjectCell.Value = BelneNia.GetTrans("TCRMAppointment");
                                    break;
                                }
                            case SOSF_IntegratedItemType.sitContact:
                                {
                                    lTypeOfObjectCell.Value = BelneNia.GetTrans("TCRMContact");
                                    break;
                                }
                            case SOSF_IntegratedItemType.sitRecurringAppointment:
                                {
                                    lTypeOfObjectCell.Value = BelneNia.GetTrans("TCRMRecurringAppointment");
                                    break;
                                }
                            case SOSF_IntegratedItemType.sitRecurringAppointmentException:
                                {
                                    lTypeOfObjectCell.Value = BelneNia.GetTrans("TCRMRecurringApptException");
                                    break;
                                }
                            case SOSF_IntegratedItemType.sitTask:
                                {
                                    lTypeOfObjectCell.Value = BelneNia.GetTrans("TCRMTask");
                                    break;
                                }
                            default:
                                {
                                    lTypeOfObjectCell.Value = BelneNia.GetTrans("TCRMUnknown");
                                    break;
                                }
                        }
                    }
                }
            }
            catch (Exception lEx)
            {
                CrmOutlookPlugin.Logger.HandleException("MJ1241", lEx);
            }
        }

        /// <summary>
        /// Sets each detail row's traffic-light image from the field's DataLoss flag and copies the
        /// field name into its cell. Nothing is done when no header row is selected or the detail
        /// grid was just unbound.
        /// </summary>
        private void fConflictDetailsGrid_DataBindingComplete(object sender, DataGridViewBindingCompleteEventArgs e)
        {
            int lIndex = getSelectedHeaderIndex();
            if (lIndex >= 0)
            {
                if (fConflictDetailsGrid.DataSource != null)
                {
                    for (int k = 0; k < fConflictDetailsGrid.Rows.Count; k++)
                    {
                        // Row k matches item k of the filtered ArrayList, for the same reason as
                        // in the header grid handler.
                        SOSF_ConflictDetails lConflictDetail = (SOSF_ConflictDetails)((ArrayList)fConflictDetailsGrid.DataSource)[k];

                        DataGridViewImageCell lTrafficLightCell = (DataGridViewImageCell)fConflictDetailsGrid[fConflictFNCol_TrafficLight.Index, k];
                        DataGridViewCell lFieldNameCell = fConflictDetailsGrid[fConflictFNCol_FieldName.Index, k];

                        string lLeftValue = "";
                        string lRightValue = "";

                        if (SOSF_ConflictHeadersList.Instance()[lIndex].WhoWon == SOSF_ConflictResolvingWinner.wnOTL)
                        {
                            lLeftValue = lConflictDetail.OtlValue;
                            lRightValue = lConflictDetail.ServerValue;
                        }
                        else
                        {
                            lRightValue = lConflictDetail.OtlValue;
                            lLeftValue = lConflictDetail.ServerValue;
                        }

                        System.Drawing.Image lTrafficImage = null;
                        // dlDataAdded maps to green, dlDataChanged to orange and dlLost to red.
                        // Any other flag maps to white.
                        switch (lConflictDetail.DataLoss)
                        {
                            case SOSF_DataLossFlag.dlDataAdded:
                                {
                                    lTrafficImage = CrmImages.getImage(CrmImage.PointGreen);
                                    break;
                                }
                            case SOSF_DataLossFlag.dlDataChanged:
                                {
                                    lTrafficImage = CrmImages.getImage(CrmImage.PointOrange);
                                    break;
                                }
                            case SOSF_DataLossFlag.dlLost:
                                {
                                    lTrafficImage = CrmImages.getImage(CrmImage.PointRed);
                                    break;
                                }
                            default:
                                {
                                    lTrafficImage = CrmImages.getImage(CrmImage.PointWhite);
                                    break;
                                }
                        }

                        // The image column takes the marker bitmap itself, so no icon handle is
                        // made for each cell.
                        lTrafficLightCell.Value = lTrafficImage;

                        lFieldNameCell.Value = lConflictDetail.FieldName;
                    }
                }
            }
        }

        /// <summary>
        /// Selects the first conflict once the form is on screen and loads its details, so the
        /// lower panel is not empty on opening. An empty list leaves both grids without a
        /// selection.
        /// </summary>
        private void CrmSOSF_ViewConflictsForm_Shown(object sender, EventArgs e)
        {
            try
            {
                if (SOSF_ConflictHeadersList.Instance().Count > 0)
                {
                    fConflictsHeaderGrid.Rows[0].Selected = true;
                    refreshConflictDetailsGrid();
                }
            }
            catch (Exception lEx)
            {
                CrmOutlookPlugin.Logger.HandleException("MJ1240", lEx);
            }
        }

        /// <summary>
        /// With both checkboxes clear, the original list is returned as is. Otherwise a new list is
        /// built. A field is dropped as empty only when both values are null or "". With
        /// only-different on, a field is dropped when its values match after null becomes "".
        /// Example with both boxes checked: (null, "") is dropped as empty; ("a", "a") is dropped
        /// as equal; (null, "x") is kept.
        /// </summary>
        private ArrayList FilterFields(ArrayList aAllFields)
        {
            if (!fHideEpmtyCheckbox.Checked && !fOnlyDifferentCheckbox.Checked)
            {
                return aAllFields;
            }
            else
            {
                ArrayList lResult = new ArrayList();
                foreach (SOSF_ConflictDetails lConflictDetail in aAllFields)
                {
                    if (!(fHideEpmtyCheckbox.Checked && String.IsNullOrEmpty(lConflictDetail.OtlValue) && String.IsNullOrEmpty(lConflictDetail.ServerValue)))
                    {
                        if (fOnlyDifferentCheckbox.Checked && ((lConflictDetail.OtlValue ?? "") == (lConflictDetail.ServerValue ?? "")))
                        {
                            continue;
                        }
                        lResult.Add(lConflictDetail);
                    }
                }
                return lResult;
            }
        }

        /// <summary>
        /// The single place the detail grid is rebound. Header selection, the filter checkboxes,
        /// delete and Shown all go through it, so the filter always matches the current checkbox
        /// state.
        /// </summary>
        private void refreshConflictDetailsGrid()
        {
            int lIndex = getSelectedHeaderIndex();
            if (lIndex >= 0)
            {
                // Fields of the selected header go through FilterFields, so the grid shows only
                // the rows the checkboxes allow. Binding then raises
                // fConflictDetailsGrid_DataBindingComplete to set the images.
                fConflictDetailsGrid.DataSource = FilterFields(SOSF_ConflictHeadersList.Instance()[lIndex].Fields);
            }
            else
            {
                fConflictDetailsGrid.DataSource = null;
            }
        }

        /// <summary>
        /// Shared by both checkboxes: checking or unchecking either one reruns the filter for the
        /// selected conflict.
        /// </summary>
        private void onFilterChanged(object sender, EventArgs e)
        {
            try
            {
                refreshConflictDetailsGrid();
            }
            catch (Exception lEx)
            {
                CrmOutlookPlugin.Logger.HandleException("MJ1239", lEx);
            }
        }
    }
}
