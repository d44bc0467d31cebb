using System;

namespace Sage.Utilities
{
	/// <summary>
	/// Class used to by SOSF_OutlookIntegrator to notify subscribers of the OnProgress event about the current SOSF progress, feeding info from the Delphi plugin
	/// </summary>
	public class SageProgressEventArgs : System.EventArgs
	{
		/// <summary>
		/// Fields are readonly and set only in the constructor, so subscribers see one fixed
		/// snapshot of the progress per event.
		/// </summary>
		public readonly string CurrentStage;
		/// <summary>
		/// Uses the same scale as CrmDelphiPlugin.ShowProgress: -1 for start, 0 to 99 while
		/// running, 100 when done.
		/// </summary>
		public readonly int StageProgress;
		public readonly bool ShowWindow;

		/// <summary>
		/// Constructor (this version does NOT need the "this" reference)
		/// </summary>
		/// <param name="aCurrentStage">Current SOSF stage</param>
		/// <param name="aStageProgress">Progress of the current stage</param>
		/// <param name="aShowWindow">Whether the progress window should be shown</param>
		public SageProgressEventArgs(string aCurrentStage, int aStageProgress, bool aShowWindow)
		{
			CurrentStage	= aCurrentStage;
			StageProgress	= aStageProgress;
			ShowWindow		= aShowWindow;
		}
	}
}
