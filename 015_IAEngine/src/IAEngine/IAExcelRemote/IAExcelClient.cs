/*
 * Reaches a remote server behind IIAExcelServer, either through a .NET Remoting TCP proxy or
 * through an HTTP SOAP proxy, and forwards query, report and batch calls to whichever one answers.
 * All state is static and shared by every caller. That state is the two URLs read once from the
 * config file by _configure, one cached proxy per transport, the last error text and a failure
 * flag. Every public forwarding method first calls ToBestExcelServer, which tries TCP and then
 * HTTP, subject to the MustUse flags. A few also run authenticate before forwarding.
 * ResetConnection clears the cache so the next call rereads configuration.
 */
namespace IAEngine.IAExcelRemote
{
	using System;
	using System.Runtime.Remoting.Activation;
	using System.Security.Principal;
	using System.IO;
	using global::IAEngine.IAEngineRx;
	using IAService = IAServiceCore.IAService;

	public class IAExcelClient
	{
		/// <summary>
		/// Cleared by the first _configure call before any reading happens, so a failed read is not
		/// retried; only ResetConnection sets it back to true.
		/// </summary>
		private static bool		_willConfigure	 = true;
		private static string	_TcpServerUrl	 = null;
		private static string	_HttpServerUrl	 = null;
		private static string	_lastError		 = null;
		private static bool		_hasFailed		 = false;
		/// <summary>
		/// Result of the last AreWeTogether call: true when the picked server reports the same host
		/// name as this machine.
		/// </summary>
		private static bool     _co_loc          = false;
		/// <summary>
		/// Server last returned by ToBestExcelServer; AreWeTogether queries it, and the RunQuery
		/// family reads it back after picking.
		/// </summary>
		private static IIAExcelServer _srv    	 = null;
		/// <summary>
		/// Set by MustUseHttp and MustUseTcp to skip the other transport in ToBestExcelServer;
		/// nothing shown clears them, ResetConnection included.
		/// </summary>
		private static bool  _mustUseHttp = false;
		private static bool  _mustUseTcp  = false;
		public static void MustUseHttp()
		{
			_mustUseHttp = true;
		}
		public static void MustUseTcp()
		{
			_mustUseTcp = true;
		}
		/// <summary>
		/// Drops both URLs, both cached proxies, the picked server and the failure flag, so the
		/// next server access runs _configure and reconnects; _lastError and the MustUse flags are
		/// kept.
		/// </summary>
		public static void ResetConnection()
		{
			_HttpServerUrl = null;
			_TcpServerUrl = null;
			_willConfigure = true;
			_tcpExcelService = null;
			_webExcelService = null;			
			_hasFailed = false;
			_srv = null;
			System.GC.Collect();
		}
		/// <summary>
		/// Tries TCP unless HTTP is forced, then HTTP unless TCP is forced, and returns the first
		/// non-null proxy. Example: with no flags set and no TCP line in the config, the TCP proxy
		/// is null, so the HTTP proxy is tried.
		/// </summary>
		public static IIAExcelServer ToBestExcelServer
		{
			get
			{
				if(!_mustUseHttp){
					if ((_srv = ToExcelServer)!=null){
						return _srv;
					}
				}
				if(!_mustUseTcp){
                    if ((_srv = ToExcelWebServices) != null){
						return _srv;
					}
				}
				return _srv;
			}
		}
		/// <summary>
		/// Connects only while no TCP proxy is cached; a failed attempt leaves the field null, so
		/// every later access tries again.
		/// </summary>
		public static IIAExcelServer ToExcelServer
		{
			get
			{
				if (_tcpExcelService == null)
				{
					_connectToTcpExcelServer();
					AreWeTogether();
				}
				return _tcpExcelService;
			}
		}

        private static IIAExcelServer _tcpExcelService = null;
        private static IIAExcelServer _webExcelService = null;
        /// <summary>
        /// Caches the same way as ToExcelServer, but errors from reading the config or from the
        /// HTTP probe propagate out of this getter and through ToBestExcelServer.
        /// </summary>
        public static IIAExcelServer ToExcelWebServices
		{
			get
			{
				if (_webExcelService == null)
				{
					_connectToWebExcelService();
					AreWeTogether();
				}
				return _webExcelService;
			}
		}
		public static bool HasFailed
		{
			get
			{
				return _hasFailed;
			}
		}
		public static string LastError
		{
			get
			{
				return (_lastError);
			}
		}
		/// <summary>
		/// True only when a server is picked and its WhoAreYou returns non-null; any exception,
		/// including one raised while connecting, is stored in _lastError and gives false.
		/// </summary>
		public static bool ConnectAndCheck()
		{
			try
			{
				IIAExcelServer srv = ToBestExcelServer;
				if (srv != null)
				{
					string nm = srv.WhoAreYou();
					if (nm != null)
						return true;
				}
			}
			catch(System.Exception xx)
			{
				_lastError = xx.Message;
			}
			return false;
		}
		/// <summary>
		/// Returns 0 when no server is reachable or a call throws; in the second case the message
		/// is kept in _lastError.
		/// </summary>
		public static int WhatPort()
		{
			try
			{
				IIAExcelServer srv = ToBestExcelServer;
				if (srv != null)
				{
					return srv.WhatPort();
				}
			}
			catch(System.Exception xx)
			{
				_lastError = xx.Message;
			}
			return 0;
		}
		/// <summary>
		/// False whenever no server has been picked yet; otherwise compares the server's
		/// WhereAreYou with the given host name.
		/// </summary>
		public static bool AreWeTogether(string Here)
		{
			_co_loc = (_srv != null) 
				&& (_srv.WhereAreYou() == Here);
			return _co_loc;
		}
		public static bool AreWeTogether()
		{
			return AreWeTogether(System.Net.Dns.GetHostName());
		}
		public static string WhoAreYou()
		{
			IIAExcelServer srv = ToBestExcelServer;
			return (srv != null) ? srv.WhoAreYou() : null;
		}
		public static string WhereAreYou()
		{
			IIAExcelServer srv = ToBestExcelServer;
			return (srv != null) ? srv.WhereAreYou() : null;
		}
		public static void SessionEnd(string aSessionId)
		{
			IIAExcelServer srv = ToBestExcelServer;
			if (srv != null)
				srv.SessionEnd(aSessionId);
		}
		/// <summary>
		/// Authenticates as the current Windows user with no password under a fresh GUID, then runs
		/// the report set under that same GUID. Failures set _lastError and return false; otherwise
		/// the server's message is written into _lastError through the out argument.
		/// </summary>
		public static bool RunReportSet(int cfs_ref,string aReportName,string target_subdir)
		{
			IIAExcelServer srv = ToBestExcelServer;
			if (srv == null)
				{
					_lastError = "Fails to connect to IAWebDeploymentServices";
					return false;
				}
				string yref = Guid.NewGuid().ToString();
				if (!authenticate(srv,null,null,yref))
				{
					_lastError = "Fails to authenticate user with BridaTix Web Deployment Services";
					return false;
				}


			return srv.RunReportSet(yref,cfs_ref,aReportName,target_subdir,out _lastError);
		}

		/// <summary>
		/// Passes u and pw straight to the server, with no authenticate step. Outputs are nulled
		/// first because C# requires out parameters to be assigned on the early return. With no
		/// server, aResponse becomes a small HTML page naming the TCP URL and the method returns 0.
		/// </summary>
		public static int RunQuery(string yref,string u,string pw,int bref,
			string aName,ref string qName,out string qTitle,
			string[] href,string[] slicechanges,string drillon,
			ref int[] paging,out string[] slice,out string aResponse)
		{
			_srv = ToBestExcelServer;
			slice = null;
			qTitle = null;
			aResponse = null;
			if (_srv == null)
			{
				aResponse = "<HTML><body><br>";
				aResponse = aResponse + "Fails to connect to BridaTix Web Deployment Services";
				aResponse = aResponse + " tcp url " + _TcpServerUrl;
				aResponse = aResponse +  "</body></HTML>";
				return 0;
			}
			return _srv.RunQuery(yref,u,pw,bref,aName,ref qName,
				href,slicechanges,drillon,ref paging,out qTitle,
				out slice,out aResponse);
		}

		/// <summary>
		/// Runs authenticate with the given u and pw before forwarding; a null u makes it use the
		/// current Windows identity. A connection failure and an authentication failure each return
		/// 0 with an HTML message in aResponse.
		/// </summary>
		public static int RunQueryFullHTML(string yref,string u,string pw,int bref,
			string aName,int onSheet,ref string qName,out string qTitle,
			string[] href,string[] slicechanges,string drillon,
			ref int[] paging,out string[] slice,out string[] filelist,
			out string[] filecontent,out string[] chartlist,
			out string[] sheetlist,out string[] rslist,out string[] rsrefs,
			out string aResponse)
		{
			_srv = ToBestExcelServer;
			slice = null;
			qTitle = null;
			aResponse = null;
			filelist = filecontent = chartlist = sheetlist = rslist = null;
			rsrefs = null;
			if (_srv == null)
			{
				aResponse = "<HTML><body><br>";
				aResponse = aResponse + "Fails to connect to BridaTix Web Deployment Services";
				aResponse = aResponse + " tcp url " + _TcpServerUrl;
				aResponse = aResponse + "</body></HTML>";
				return 0;
			}
			if (!authenticate(_srv,u,pw,yref))
			{
				aResponse = "<HTML><body><br>";
				aResponse = aResponse + "Fails to authenticate user with BridaTix Web Deployment Services";
				aResponse = aResponse + " : user " + u;
				aResponse = aResponse + "</body></HTML>";
				return 0;
			}
			return _srv.RunQueryFullHTML(
				yref,u,pw,bref,
				aName,onSheet,ref qName,
				href,slicechanges,drillon,ref paging,
				out qTitle,
				out slice,
				out filelist, out filecontent,out chartlist, 
				out sheetlist,out rslist, out rsrefs,
				out aResponse);
		}

		/// <summary>
		/// Authenticates with null credentials, which means the current Windows user, then
		/// forwards; its error handling matches RunQueryFullHTML.
		/// </summary>
		public static int RunQueryHTML(string yref,int bref,
			string aName,string sName,ref string qName,out string qTitle,
			string[] href,string[] slicechanges,string drillon,
			ref int[] paging,out string[] slice,out string[] filelist,
			out string[] filecontent,out string[] chartlist,
			out string[] sheetlist,out string[] rslist,out string[] rsrefs,
			out string aResponse)
		{
			_srv = ToBestExcelServer;
			qTitle = null;
			aResponse = null;
			slice = filelist = filecontent = chartlist = sheetlist = rslist = null;
			rsrefs = null;
			if (_srv == null)
			{
				aResponse = "<HTML><body><br>";
				aResponse = aResponse + "Fails to connect to BridaTix Web Deployment Services";
				aResponse = aResponse + " tcp url " + _TcpServerUrl;
				aResponse = aResponse + "</body></HTML>";
				return 0;
			}
			if (!authenticate(_srv,null,null,yref))
			{
				aResponse = "<HTML><body><br>";
				aResponse = aResponse + "Fails to authenticate user with BridaTix Web Deployment Services";
				aResponse = aResponse + "</body></HTML>";
				return 0;
			}
			return _srv.RunQueryHTML(yref,bref,
				aName,sName,ref qName,href,slicechanges,drillon,ref paging,
				out qTitle,out slice,
				out filelist, out filecontent, out chartlist,
				out sheetlist, out rslist, out rsrefs,
				out aResponse);
		}
		public static int RunQueryChart(string yref,int bref,
			string aName,string chartname,out string aResponse)
		{
			_srv = ToBestExcelServer;
			aResponse = null;
			if (_srv == null)
			{
				aResponse = "Fails to connect to Web Deployment Services";
				aResponse = aResponse + " tcp url " + _TcpServerUrl;
				return 0;
			}
			return _srv.RunQueryChart(yref,bref,
				aName,chartname,out aResponse);
		}

		/// <summary>
		/// Works like RunQuery but without credentials: there is no authentication, and it returns
		/// a plain-text error and 0 when no server is reachable.
		/// </summary>
		public static int PublishQuery(string yref, int bref,
			string aName,ref string qName,out string qTitle,
			string[] href,string[] slicechanges,string drillon,
			ref int[] paging,out string[] slice,out string aResponse)
		{
			IIAExcelServer srv = ToBestExcelServer;
			slice = null;
			qTitle = null;
			aResponse = null;
			if (srv == null)
			{
				aResponse = "Fails to connect to Web Deployment Services";
				aResponse = aResponse + " tcp url " + _TcpServerUrl;
				return 0;
			}
			return srv.PublishQuery(yref,bref,aName,ref qName,
				href,slicechanges,drillon,ref paging,out qTitle,
				out slice,out aResponse);
		}

		public static int GetReadyHint(string yref, int bref,
			string aName,int onSheet)
		{
			IIAExcelServer srv = ToBestExcelServer;
			if (srv == null)
				return 0;
			return srv.GetReadyHint(yref,bref,aName,onSheet);
		}
		/// <summary>
		/// This and the remaining forwarders null their outputs first, forward when a server is
		/// picked, and otherwise return 0 or null.
		/// </summary>
		public static int GetMembers(string yref,int bref,
			string aName,string qName,string dName,string mName,
			bool expand,string[] slicechanges,
			out string[] aMembers,out string[] slice)
		{
			IIAExcelServer srv = ToBestExcelServer;
			aMembers = null;slice = null;
			if (srv != null)
				return srv.GetMembers(yref,bref,aName,qName,dName,mName,
					expand,slicechanges,out aMembers,out slice);
			return 0;
		}
        public static int ChangeRSReport(string yref, int bref,
            string aName, string rsPath, string rsParams, string rsRef)
        {
			IIAExcelServer srv = ToBestExcelServer;
            if (srv != null)
                return srv.ChangeRSReport(yref, bref,
                    aName, rsPath, rsParams, rsRef);
			return 0;
        }
		public static int GetRSReports(string yref,int bref,
			string aName,out string[] rsPaths,out string[] rsRefs)
		{	IIAExcelServer srv = ToBestExcelServer;
			rsPaths = rsRefs = null;
			if (srv != null)
				return srv.GetRSReports(yref,bref,
					aName,out rsPaths,out rsRefs);
			return 0;

		}
        public static int GetRSParams(string yref, int bref,
            string aName, string rsPath, string rsRef, out string[] rsParams)
        {	
			IIAExcelServer srv = ToBestExcelServer;
            rsParams = null;
            if (srv != null)
                return srv.GetRSParams(yref, bref,
                    aName, rsPath, rsRef, out rsParams);
			return 0;
        }
		public static int  GetRSValues(string yref,int bref,
			string aName,string rsPath,string rsRef,string rsParam,
			out int  sel_idx,out string rsPrompt,
				out string[] rsCaptions,out string[] rsValues)
		{	
			IIAExcelServer srv = ToBestExcelServer;
			rsCaptions = rsValues = null;
			rsPrompt = null;
			sel_idx = 0;
			if (srv != null)
				return srv.GetRSValues(yref,bref,
					aName,rsPath,rsRef,rsParam,out sel_idx,
					out rsPrompt,out rsCaptions,out rsValues);
			return 0;
		}
		public static int CollectQueryDetails(string yref, int bref,
			string aName,string qName, 
			out string qTitle,ref int[] paging,
			out string[] slice)
		{
			IIAExcelServer srv = ToBestExcelServer;
			slice = null;
			qTitle = null;
			if (srv != null)
				return srv.CollectQueryDetails(yref,bref,aName,qName,
					ref paging,out qTitle,out slice);

			return 0;
		}
		public static int NavigateDim(string yref,int bref,
			string aName,string qName,string dName,string action,
			out string aMember)
		{
			IIAExcelServer srv = ToBestExcelServer;
			aMember = null;
			if (srv != null)
				return srv.NavigateDim(yref,bref,aName,qName,dName,action,out aMember);
			return 0;
		}
		public static int FindMember(string yref,int bref,
			string aName,string qName,string dName,string mName,
			out string[] m)
		{
			IIAExcelServer srv = ToBestExcelServer;
			m = null;
			if (srv != null)
				return srv.FindMember(yref,bref,aName,qName,dName,mName,out m);
			return 0;
		}
		public static string ReportFile(int bref)
		{
			IIAExcelServer srv = ToBestExcelServer;
			if (srv!=null)
 				return srv.ReportFile(bref);
			return null;
		}
		public static string[] SubmitBatch(string yref,string s,string aUrl,string fUrl)
		{
			IIAExcelServer srv = ToBestExcelServer;
			if (srv != null)
				return srv.SubmitBatch(yref,s,aUrl,fUrl);
			return null;
		}
		public static string[] BatchStatus(int bref)
		{
			IIAExcelServer srv = ToBestExcelServer;
			if (srv != null)
				return srv.BatchStatus(bref);
			return null;
		}
		
		/// <summary>
		/// Reads the file from IAService.FindConfig line by line. A line counts only if it matches
		/// IAWebServicesRx, and the TCP pattern is checked before the HTTP one. Each later match
		/// overwrites the earlier one, so the last matching line of each kind wins. Errors set
		/// _lastError and _hasFailed and are rethrown.
		/// </summary>
		internal static void _configure()
		{
			if (_willConfigure)
			{
				_willConfigure = false;
				try
				{
					StreamReader f = new StreamReader(IAService.FindConfig());
					string rd;
					IAWebServicesRx	 wss = new IAWebServicesRx();
					IATcpRx		 tcp = new IATcpRx();
					IAHttpRx	 http = new IAHttpRx();

					while((rd=f.ReadLine()) != null)
					{
						if (wss.IsMatch(rd))
						{
							// The whole line, not a captured part of it, is stored as the URL.
							if (tcp.IsMatch(rd))
							{
								_TcpServerUrl = rd;
							}
							else if (http.IsMatch(rd))
							{
								_HttpServerUrl = rd;
							}
						}
					}
					f.Close();
				}
				catch(Exception ex)
				{
					_lastError = "Configure error " + ex.Message;
					_hasFailed = true;
					throw;
				}
			}
		}
		/// <summary>
		/// Errors from _configure or Activator.GetObject are caught and recorded instead of thrown.
		/// The proxy is kept only if a WhoAreYou probe returns non-null; a null answer or an
		/// exception clears it, so the next access retries.
		/// </summary>
		internal static IIAExcelServer _connectToTcpExcelServer()
		{
			try
			{
				_configure();
				if (_TcpServerUrl != null)
				{
					// GetObject only creates a proxy; the first real network call is WhoAreYou
					// below.
					_tcpExcelService = 
						(IIAExcelServer)
						Activator.GetObject(
							typeof(IIAExcelServer),
							_TcpServerUrl );
				}
			}
			catch(Exception ex)
			{
				_lastError = "Proxy error " + ex.Message;
				_hasFailed = true;
			}
			// When the config has no TCP URL, no proxy is created, so the method returns null
			// without probing.
			if (_tcpExcelService == null)
				return null;
			try
			{
				if(_tcpExcelService.WhoAreYou()==null)
				{
					_tcpExcelService = null;
					return null;
				}
			}
			catch(Exception ex)
			{
				_lastError = "Proxy error " + ex.Message;
				_hasFailed = true;
				_tcpExcelService = null;
				return null;
			}
			return _tcpExcelService;
		}
		/// <summary>
		/// No try block here, so config or connection errors reach the caller; a proxy whose
		/// WhoAreYou returns null is not kept.
		/// </summary>
		internal static IIAExcelServer _connectToWebExcelService()
		{
			_configure();
            _webExcelService = new IAWebDeployService();
            // The URL stays null when the config had no matching HTTP line.
            _webExcelService.Url = _HttpServerUrl;
			if(_webExcelService.WhoAreYou()==null)
			{
				_webExcelService = null;
				return null;
			}
			return _webExcelService;
		}
		/// <summary>
		/// Runs a token handshake. IAService.ClientContextToken makes the first token and a
		/// context, and these go to the server with the user, password and yref; a null reply means
		/// rejection. Each server token is then passed to AcceptServerResponse, and any further
		/// client token is sent back through AcceptClientResponse until the client side returns
		/// null. Any exception yields false.
		/// </summary>
		internal static bool authenticate(
			IIAExcelServer _srv,
			string u,
			string pw,
			string yref
			)
		{
			try
			{
				if (u == null)
				{
					u = System.Security.Principal.WindowsIdentity.GetCurrent().Name;
				}
				Object ctx = null;
                byte[] stc = IAService.ClientContextToken(out ctx);
                byte[] atc = _srv.AcceptAuthenticateRequest(stc, u, pw, yref);
				if(atc == null)
					return false;
				while((stc=IAService.AcceptServerResponse(ctx,atc)) != null)
				{
					atc = _srv.AcceptClientResponse(stc,yref);
				}
				return true;
			}
			catch
			{
				return false;
			}
		}

	}
}
