/*
 * Lets a user pick a file from a store dialog set up for one of several actions, and runs a chosen
 * remote report set through the Excel client. showStore configures a frmStore by action and shows
 * it modally only when the form's own showStore check passes. It then copies the chosen file and
 * its local flag into public fields. itemSorter orders list items by the IAFile or IADirectory
 * held in their Tag.
 */
using System;
using System.Collections.Generic;
using System.Windows.Forms;
using System.Collections;
using System.IO;
using ValmeVex.Branding;


using IACheckServer;

using IAForms;
using ValmeVex.Utility;



namespace IAStore
{
	/// <summary>
	/// Places directories before files and sorts each group by name; both arguments must be
	/// ListViewItems with non-null Tags, or the cast or GetType call throws.
	/// </summary>
	class itemSorter : IComparer
	{

		public int Compare(Object x, Object y)
		{
			System.Object xTag = ((System.Windows.Forms.ListViewItem)x).Tag;
			System.Object yTag = ((System.Windows.Forms.ListViewItem)y).Tag;
			IAFile fileX;
			IAFile fileY;
			IADirectory directoryX;
			IADirectory directoryY;

			// Type checks are exact, so a subclass of IAFile or IADirectory falls to the final
			// branch and compares equal to anything.
			if (xTag.GetType() == typeof(IAFile))
			{
				fileX = (IAFile)xTag;
				if (yTag.GetType() == typeof(IAFile))
				{
					fileY = (IAFile)yTag;
					return string.Compare(fileX.name, fileY.name);
				}
				else
				{
					return 1;
				}
			}
			else if (xTag.GetType() == typeof(IADirectory))
			{
				directoryX = (IADirectory)xTag;
				if (yTag.GetType() == typeof(IADirectory))
				{
					directoryY = (IADirectory)yTag;
					return string.Compare(directoryX.name, directoryY.name);
				}
				else if (yTag.GetType() == typeof(IAFile))
				{
					return -1;
				}
				else
				{
					return 0;
				}
			}
			else
			{
				return 0;
			}

		}
	}



	

	public class IAStore
	{
		#region Events
		public delegate void fileEditHandler(string filename);
		public event fileEditHandler OnFileEdit;
		#endregion

		#region Attributes
		public string selectedFile;
		public bool selectedLocal;
			#endregion

		#region Constructor
		public IAStore()
		{
		}
		#endregion 



		/// <summary>
		/// defaultFilename fills the target box only for RunReport, SaveReport and ExportIPAD;
		/// PublishCube and RunTask match no case and leave the form as constructed.
		/// </summary>
		public void showStore(string root, string fileSpec, string title, eActions action, string defaultFilename)
		{
			frmStore frmStore1 = new frmStore();
			frmStore1.root = root;
			frmStore1.fileSpec = fileSpec;
			frmStore1.Text = title;
			frmStore1.action = action;
			switch (action)
			{
				case eActions.RunReport:
					{
						frmStore1.edtTargetSubDir.Text = defaultFilename;
						frmStore1.edtTargetSubDir.Visible = true;
						frmStore1.lblTargetSubDir.Text = "Target Directory";
						frmStore1.lblTargetSubDir.Visible = true;
						frmStore1.connectToServer();
						frmStore1.forAdmin = false;
						frmStore1.showLocal = false;
						break;
					}
				case eActions.Administration:
					{
						frmStore1.edtTargetSubDir.Visible = false;
						frmStore1.lblTargetSubDir.Visible = false;
						frmStore1.forAdmin = true;
						frmStore1.showLocal = true;
						break;
					}
				case eActions.OpenReport:
					{
						frmStore1.edtTargetSubDir.Visible = false;
						frmStore1.lblTargetSubDir.Visible = false;
						frmStore1.forAdmin = false;
						frmStore1.showLocal = true;
						break;
					}
				case eActions.SaveReport:
					{
						frmStore1.edtTargetSubDir.Text = defaultFilename;
						frmStore1.edtTargetSubDir.Visible = true;
						frmStore1.lblTargetSubDir.Text = "Filename";
						frmStore1.lblTargetSubDir.Visible = true;
						frmStore1.forAdmin = false;
						frmStore1.showLocal = true;
						break;
					}
				case eActions.ExportIPAD:
					{
						frmStore1.edtTargetSubDir.Text = defaultFilename;
						frmStore1.edtTargetSubDir.Visible = true;
						frmStore1.lblTargetSubDir.Text = "Filename";
						frmStore1.lblTargetSubDir.Visible = true;
						frmStore1.forAdmin = false;
						frmStore1.showLocal = true;
						break;
					}
			}

			// When frmStore.showStore returns false, the dialog is not shown and selectedFile and
			// selectedLocal keep their previous values.
			if (frmStore1.showStore())
			{
				frmStore1.ShowDialog();

				selectedFile = frmStore1.selectedFile;
				selectedLocal = frmStore1.selectedLocal;


				// running a report set needs to be run via Excel
				if ((selectedFile != "") && (action == eActions.RunReport))
				{
					// A null selectedFile passes the outer empty-string test, so null is rejected
					// here; local selections are never run.
					if ((frmStore1.selectedFile != null) && (!frmStore1.selectedLocal))
					{
						// Claim, file and target subdirectory come from the form; a false result
						// means failure, reported from LastError.
						if (!IAEngine.IAExcelRemote.IAExcelClient.RunReportSet(frmStore1.selectedFileClaim, frmStore1.selectedFile, frmStore1.selectedTargetSubDir))
						{
							MessageBox.Show(IAEngine.IAExcelRemote.IAExcelClient.LastError, TerminologyManager._MSG_(TW3SMenuItems.Error, "Error"), MessageBoxButtons.OK, MessageBoxIcon.Error);
						}
						else
						{
							MessageBox.Show(TerminologyManager._MSG_(TW3SMenuItems.HaveRunReportSet, "The Report set has run"), TerminologyManager._MSG_(TW3SMenuItems.Error, "Report Set"), MessageBoxButtons.OK, MessageBoxIcon.Information);
						}
					}
				}

				frmStore1.Close();
			}
		}

		/// <summary>
		/// Raises OnFileEdit with the given filename only when a handler is attached, since the
		/// event is null otherwise.
		/// </summary>
		private void f_OnFileEdit(string filename)
		{
			if (OnFileEdit != null)
			{
				OnFileEdit(filename);
			}
		}

		


	}
}
