/*
 * Defines the remote operations a server offers for running named queries and returning the
 * results as plain responses, HTML, charts or Reporting Services report lists. It also covers
 * batch submission and exposes state lists. Most calls take a session reference yref, an integer
 * bref and a name aName, and most of those return an int with their results in out parameters.
 * AcceptAuthenticateRequest and AcceptClientResponse exchange byte arrays for session set-up,
 * keyed by yref, and SessionEnd takes the same yref.
 */
using System.Collections;

namespace IAEngine.IAExcelRemote
{
	public interface IIAExcelServer
	{
		#region public properties

		System.Collections.ArrayList StateOfPlay { get; }
		System.Collections.ArrayList StateOfBatch { get; }
		System.Collections.ArrayList StateOfQueue { get; }
		string Url { get; set; }

		#endregion

		#region interface methods
		string WhoAreYou();
		string WhereAreYou();
		int WhatPort();
		//session set up
		byte[] AcceptAuthenticateRequest(byte[] authenticateRequest, string u, string pw, string yref);
		byte[] AcceptClientResponse(byte[] clientResponse, string yref);
		/// <summary>
		/// qName and paging are ref, so the server can change the query name and paging values that
		/// the caller passed in. qTitle, slice and aResponse are always written back.
		/// </summary>
		int RunQuery(string yref, string u, string pw, int bref, string aName, ref string qName,
			string[] href, string[] slicechanges, string drillon, ref int[] paging,
			out string qTitle, out string[] slice, out string aResponse);
		/// <summary>
		/// Adds onSheet and returns file names and contents, chart names, sheet names and report
		/// paths and references as separate string arrays.
		/// </summary>
		int RunQueryFullHTML(string yref, string u, string pw, int bref, string aName,int onSheet, ref string qName,
			string[] href, string[] slicechanges, string drillon, ref int[] paging,
			out string qTitle, out string[] slice, out string[] filelist, out string[] filecontent, out string[] chartlist, out string[] sheetlist, out string[] rslist, out string[] rsrefs, out string aResponse);
		/// <summary>
		/// Unlike the other query runners, it takes a sheet name and no user or password.
		/// </summary>
		int RunQueryHTML(string yref, int bref, string aName, string sName, ref string qName,
			string[] href, string[] slicechanges, string drillon, ref int[] paging,
			out string qTitle, out string[] slice, out string[] filelist, out string[] filecontent, out string[] chartlist, out string[] sheetlist, out string[] rslist, out string[] rsrefs, out string aResponse);

        int RunQueryChart(string yref, int bref, string aName, string chartname, out string aResponse);
        int PublishQuery(string yref, int bref, string aName, ref string qName,
			string[] href, string[] slicechanges, string drillon, ref int[] paging,
			out string qTitle, out string[] slice, out string aResponse);
		int GetMembers(string yref, int bref, string aName, string qName, string dName, string mName, bool expand, 
			string[] slicechanges, out string [] aMembers, out string[] slice);
		
		int ChangeRSReport(string yref, int bref, string aName, string rsPath, string rsParams, string rsRef);
		
		int GetRSReports(string yref, int bref, string aName, out string[] rsPaths, out string[] rsRefs);
		int GetRSParams(string yref, int bref, string aName, string rsPath, string rsRef, out string[] rsParams);
		/// <summary>
		/// Besides captions and values, it returns sel_idx and a prompt text for the chosen
		/// parameter.
		/// </summary>
		int GetRSValues(string yref, int bref, string aName, string rsPath, string rsRef, string rsParam, out int sel_idx, out string rsPrompt, out string[] rsCaptions, out string[] rsValues);
		
		int CollectQueryDetails(string yref, int bref, string aName, string qName, 
			ref int[] paging, out string qTitle, out string[] slice);
		int NavigateDim(string yref, int bref, string aName, string qName, 
			string dName, string action, out string aMember);
		int FindMember(string yref, int bref, string aName, string qName, string dName, string mName, out string [] m);
		/// <summary>
		/// Reports success as a bool and passes error text out through err, instead of returning an
		/// int.
		/// </summary>
		bool RunReportSet(string yref, int bref, string aName, string target_subdir,  out string err);
		
		int GetReadyHint(string yref, int bref, string aName, int onSheet);
		
		string ReportFile(int bref);
	
		/// <summary>
		/// SubmitBatch returns a string array, and BatchStatus looks up a batch by bref alone.
		/// </summary>
		string [] SubmitBatch(string yref, string s, string aUrl, string fUrl);
		string [] BatchStatus(int bref);
		
		void SessionEnd(string yref);
		
		#endregion
	}
}
