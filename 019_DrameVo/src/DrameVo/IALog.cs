/*
 * Static logger that turns each kind of report into a LogEvent. It appends the event as one
 * semicolon-separated line to a local file, then forwards it to a remote logging web service when
 * one is reachable. Every logging method takes the same path: set the type, source, host and
 * message, call SendToFile, then call _connect and SendToLog. The connection is tried once per
 * process: _connect calls _connectToLoggingService, which first runs _configure to read the
 * service URL from the config file. Later calls reuse that outcome, including a failure. The
 * source, local file name and service client are shared static state. Read helpers fetch recent
 * events from the service and render them as text or HTML.
 */
using System;
using System.Net;
using System.Text;
using System.IO;
using IAServiceCore;
using EltaTix;
using IAEngine.IAEngineRx;

namespace DrameVo {
	public class IALog {
		
		// Program or web service will typically send an IALog to an IAService for handling logging
		// within an IAService-ASP.NET:XML-WebService framework. The service's URL should appear as
		// IAService on IALog/_HttpServerUrl = [proto://fully.qualified.domain.name/path/IAService/IALogService.asmx]
		
		private static string _HttpServerUrl = null;

		private static string _thisSource    = null;
		/// <summary>
		/// Set only when a connection attempt throws; the read helpers return it in place of
		/// results when there is no service.
		/// </summary>
		private static string _connect_error = null;
		
		/// <summary>
		/// Local logging is on by default. SendToFile turns it off for the rest of the process if
		/// no local log file name can be found.
		/// </summary>
		private static bool _send_to_local_file = true;
		private static String _local_file_name  = null;
		
		/// <summary>
		/// Used only by ToHTML to turn markers in a decoded dump into matching link and anchor
		/// pairs.
		/// </summary>
		private static IAGotoCodeRx	_IAGotoCodeRx = new IAGotoCodeRx();
		private static IAHereCodeRx	_IAHereCodeRx = new IAHereCodeRx();
		
		public static bool EnableLocalLogging {
			get { return _send_to_local_file; }
			set { _send_to_local_file = value; }
		}		
		
		/// <summary>
		/// The file name is looked up lazily on the first call. The file is opened with
		/// FileMode.Append on each call, so earlier lines are kept and the file is created if it is
		/// missing. Field order is T;AtTime;Source;Host;Message;Ex;Error;ExStack;SessionId;Username
		/// with a trailing semicolon; null fields write as empty text.
		/// </summary>
		private static void SendToFile( LogEvent _e ) {
			if( _send_to_local_file && _local_file_name == null ) {
				// A null from LocalLogFile disables file logging, so later calls skip this lookup.
				if( (_local_file_name = IAServiceCore.IAService.LocalLogFile()) == null ) {
					_send_to_local_file = false;
				}
			}
			if( _send_to_local_file ) {
				FileStream fs  = new FileStream(_local_file_name,FileMode.Append,FileAccess.Write);
				StreamWriter tw = new StreamWriter(fs);
				StringBuilder o = new StringBuilder();
				o.Append(_e.T);
				o.Append(";");
				o.Append(_e.AtTime);
				o.Append(";");
				o.Append(_e.Source);
				o.Append(";");
				o.Append(_e.Host);
				o.Append(";");
				o.Append(_e.Message);
				o.Append(";");
				o.Append(_e.Ex);
				o.Append(";");
				o.Append(_e.Error);
				o.Append(";");
				o.Append(_e.ExStack);
				o.Append(";");
				o.Append(_e.SessionId);
				o.Append(";");
				o.Append(_e.Username);
				o.Append(";");
				// A stack trace holding newlines spreads one event over several physical lines of
				// the file.
				tw.WriteLine(o.ToString());
				// Errors from flushing and closing are ignored here.
				try {
					tw.Flush();
					fs.Flush();
				} catch {}
				try {
					tw.Close();
					fs.Close();
				} catch {}
			}
		}
		
		// Register a source on Host for a series of log events...
		
		public static string Source {
			get  { 
				return _thisSource;
			}
			set {
				_thisSource = value;
			}
		}
		
		// Log a STATus report/event
		
		public static void Stat(string s) {
			// AtTime is left unset here, as in most event types. Only MDX and the two
			// SendException overloads taking an Exception or an object array stamp it.
			LogEvent e = new LogEvent();
			e.T = GalteTixType.STAT;
			e.Source = _thisSource;
			// The host name is looked up again for every event.
			e.Host = Dns.GetHostName();
			e.Message = s;
			SendToFile( e );
			if(_connect()) {
				_loggingService.SendToLog(e);
			}
		}

		public static void Stat(string s,string from) {
			// Changes the shared source, so every later event from any caller carries this value
			// too.
			_thisSource = from;
			Stat(s);
		}
		
		// Log a debug Message. 
		
		public static void Debug(string s) {
			LogEvent e = new LogEvent();
			e.T = GalteTixType.DBUG;
			e.Source = _thisSource;
			e.Host = Dns.GetHostName();
			e.Message = s;
			SendToFile( e );
			if(_connect()) {
				_loggingService.SendToLog(e);
			}
		}

		public static void Debug(string s,string from) {
			_thisSource = from;
			Debug(s);
		}

		public static void MDX(string _mdx) {
			LogEvent e = new LogEvent();
			e.T = GalteTixType.MDX;
			e.Source = _thisSource;
			e.Host = Dns.GetHostName();
			e.Message = _mdx;
			// Time of day only, with no date, for example "14:03:27.1234567".
			e.AtTime = DateTime.Now.TimeOfDay.ToString();
			SendToFile( e );
			if(_connect()) {
				_loggingService.SendToLog(e);
			}
		}

		public static void MDXSchema(string _mdx) {
			MDXSchema(_mdx,false);
		}
		
		public static void MDXSchema(string _mdx,bool aHit) {
			LogEvent e = new LogEvent();
			// aHit picks MDXSchemaHit instead of MDXSchema; the one-argument overload passes
			// false.
			e.T = aHit?GalteTixType.MDXSchemaHit:GalteTixType.MDXSchema;
			e.Source = _thisSource;
			e.Host = Dns.GetHostName();
			e.Message = _mdx;
			SendToFile( e );
			if(_connect()) {
				_loggingService.SendToLog(e);
			}
		}

		// Log a schema look-up. 
		
		public static void Schema(string op,string opOn) {
			LogEvent e = new LogEvent();
			e.T = GalteTixType.SchemaLookUp;
			e.Source = _thisSource;
			e.Host = Dns.GetHostName();
			// For op "Get" and opOn "Cube" the message reads "Schema call Get on Cube".
			e.Message = String.Format("Schema call {0} on {1}",op,opOn);
			SendToFile( e );
			if(_connect()) {
				_loggingService.SendToLog(e);
			}
		}
		
		public static void SendInfo(string s) {
			LogEvent e = new LogEvent();
			e.T = GalteTixType.INFO;
			e.Source = _thisSource;
			e.Host = Dns.GetHostName();
			e.Message = s;
			SendToFile( e );
			if(_connect()) {
				_loggingService.SendToLog(e);
			}
		}
		
		public static void SendInfo(string s,string from) {
			_thisSource = from;
			SendInfo(s);
		}
		
		// Log an STACK Message. 
		
		public static void SendStack(string s) {
			LogEvent e = new LogEvent();
			e.T = GalteTixType.STACK;
			e.Source = _thisSource;
			e.Host = Dns.GetHostName();
			e.Message = s;
			// Environment.StackTrace is the current call stack, so it includes the logging frames
			// themselves.
			e.ExStack = System.Environment.StackTrace;
			SendToFile( e );
			if(_connect()) {
				_loggingService.SendToLog(e);
			}
		}
		
		public static void SendStack(string s,string from) {
			_thisSource = from;
			SendStack(s);
		}

		// Log an Error encountered by the program, typically for diagnostic purposes.
		
		public static void SendError(string s) {
			LogEvent e = new LogEvent();
			e.T = GalteTixType.ERR;
			e.Source = _thisSource;
			e.Host = Dns.GetHostName();
			e.Message = s;
			SendToFile( e );
			if(_connect()) {
				_loggingService.SendToLog(e);
			}
		} 
		
		public static void SendError(string s,string from) {
			_thisSource = from;
			SendError(s);
		} 
		
		// Log an Exception encountered by the program

		public static void SendException(string s,string ex) {
			LogEvent e = new LogEvent();
			e.T = GalteTixType.EXCP;
			e.Source = _thisSource;
			e.Host = Dns.GetHostName();
			e.Message = s;
			e.Ex = ex;
			e.ExStack = System.Environment.StackTrace;
			SendToFile( e );
			if(_connect()) {
				_loggingService.SendToLog(e);
			}
		}
		
		public static void SendException(string s,string ex,string from) {
			_thisSource = from;
			SendException(s,ex);
		}

		/// <summary>
		/// ex must not be null, since ex.Message would throw. The message and stack come from the
		/// exception rather than the current stack.
		/// </summary>
		public static void SendException(string s,Exception ex) {
			LogEvent e = new LogEvent();
			e.T = GalteTixType.EXCP;
			e.Source = _thisSource;
			e.Host = Dns.GetHostName();
			e.Message = s;
			e.Ex = ex.Message;
			e.ExStack = ex.StackTrace;
			e.AtTime = DateTime.Now.TimeOfDay.ToString();
			SendToFile( e );
			if(_connect()) {
				_loggingService.SendToLog(e);
			}
		}
		
		// Allow an emergency style of LOG call that can handle 
		// N object parameters per call.
		
		public static void SendException(Object[] ax) {
			// Layout of ax: [0] is an Exception or null, [1] is the object to dump, and [3] and
			// [4] form the message; [2] is not read. ax must have at least one element, and a
			// non-null ax[0] must be an Exception for the InnerException check.
			LogEvent ex = new LogEvent();
			ex.T = GalteTixType.EXCP;
			ex.Source = _thisSource;
			ex.Host = Dns.GetHostName();
			// For ax[3] "Load" and ax[4] "timeout" the message is "Load : timeout". A short array
			// falls back to the fixed text.
			try{ ex.Message = Convert.ToString(ax[3]) + " : " + Convert.ToString(ax[4]); }
			catch{ ex.Message = "Exception source reason unavailable"; }
			if(ax[0] != null){
				try{ex.Ex = ((Exception)ax[0]).Message;}
				catch{ ex.Ex = "Exception message unavailable"; }
				if(((Exception)ax[0]).InnerException != null) {
					ex.Error = ((Exception)ax[0]).InnerException.Message;
				}
				try { ex.ExStack = ((Exception)ax[0]).StackTrace; }
				catch { ex.ExStack = System.Environment.StackTrace; }
			}else{
				ex.Ex = "Exception is null"; 
				ex.ExStack = System.Environment.StackTrace; 
			}
			// A null ax[1] gives a null Dump, and a failing dump is stored as null.
			try { ex.Dump = _dump(ax[1]); }
			catch { ex.Dump = null; }
			ex.AtTime = DateTime.Now.TimeOfDay.ToString();
			SendToFile( ex );
			if(_connect()) {
				_loggingService.SendToLog(ex);
			}
		}


		// Get the last N log messages, in full or in brief.

		public static string[] LastAsStrings(int n) {
			// Without a service, a one-element array holding _connect_error is returned rather
			// than an empty one.
			if( ! _connect() ) return new string[1] { _connect_error };
			LogEvent[] ae = _loggingService.LastAsEvents(n);
			string[] ab = new string[ae.Length];
			for( int i=0;i<ae.Length;i++ ) {
				ab[i] = AsString(ae[i]);
			}
			return ab;
		}
		
		public static LogEvent[] LastEvents(int n) {
			if( ! _connect() ) return new LogEvent[1] { new LogEvent() { Message = _connect_error }};
			return _loggingService.LastAsEvents(n); 
		} 

		public static LogEvent GetEntry(int n) {
			if( ! _connect() ) return new LogEvent() { Message = _connect_error };
			return _loggingService.GetEntry(n);
		}

		/// <summary>
		/// Builds one readable block per event. The dump is shown only when Ex is set. &lt;b&gt;
		/// markers are stripped from it and &lt;t&gt; becomes a tab.
		/// </summary>
		public static string AsString(LogEvent e) {
			StringBuilder s = new StringBuilder();
                        s.Append( e.AtTime + " From " + e.Source + " on " + e.Host + " : " + e.Message );
                        s.Append(" User : " + e.Username + " Session : " + e.SessionId );
			if(e.Error !=null){	
				s.Append("\nError : " + e.Error );
			}
			if(e.Ex !=null){	
				s.Append("\nException : " + e.Ex );
				if(e.ExStack != null){
					s.Append("\n Stack : \n" + e.ExStack + "\n");
				}
				if(e.Dump != null){
					String dump =  _PrideDex.__dump_decode(e.Dump);
					dump =dump.Replace("<b>","");
					dump =dump.Replace("</b>","");
					dump =dump.Replace("<t>","\t");
					s.Append("\n Dump : \n" + dump + "\n");
				}
			}
			return s.ToString();
		}

		/// <summary>
		/// Every field is HTML-encoded. In the dump, a few markup tags are restored after encoding,
		/// newlines become &lt;br&gt;, and code markers become in-page links.
		/// </summary>
		public static string ToHTML(LogEvent e) {
			StringBuilder s = new StringBuilder();
			s.Append("<STYLE type=\"test/css\">p3 {text-indent:4em}</STYLE>");
			s.Append("<p>");
			s.Append("<b>");
                        s.Append( WebUtility.HtmlEncode(e.AtTime) + " From " + WebUtility.HtmlEncode(e.Source) + " on " + WebUtility.HtmlEncode(e.Host) + " : " + WebUtility.HtmlEncode(e.Message) );
			s.Append("</b><br><br>");
                        s.Append(" User " + WebUtility.HtmlEncode(e.Username) + " Session " + WebUtility.HtmlEncode(e.SessionId) );
			if(e.Error !=null){	
				s.Append("<br><br>Error : " + WebUtility.HtmlEncode(e.Error) );
			}
			if(e.Ex !=null){	
				s.Append("<br><br><b>Exception : " + WebUtility.HtmlEncode(e.Ex) + "</b>");
				if(e.ExStack != null) {
					// Render NewLines into <br> instead
					String xtrace = WebUtility.HtmlEncode(e.ExStack).Replace("\n","<br>");
					s.Append("<br><b>Stack : </b><br>" + xtrace + "<br>");
				}
				if(e.Dump != null && e.Dump.Length > 0) {
					String dump = _PrideDex.__dump_decode(e.Dump);
					dump = WebUtility.HtmlEncode(dump);
					// Encoding first and then restoring only b, t and p3 lets those tags through
					// while any other markup in the dump stays as text.
					dump =dump.Replace("&lt;b&gt;","<b>").Replace("&lt;/b&gt;","</b>").Replace("&lt;t&gt;","<t>").Replace("&lt;p3&gt;","<p3>").Replace("&lt;/p3&gt;","</p3>");
					dump =dump.Replace("\n","<br>");
					// $1 is the regex's first captured group. A "Goto Code" link only works if the
					// same number also has a "Here" marker that becomes its named anchor.
					dump = _IAGotoCodeRx.Replace(dump,"<a href=\"#Code$1\" target=_self>Goto Code$1</a>");
					dump = _IAHereCodeRx.Replace(dump,"<a Name=\"Code$1\">Code$1</a>");
					s.Append("<br><b>Dump : </b><br>" + dump + "<br>");
				}
			}
			s.Append("</p>");
			return s.ToString();
		}
					
		// This is static so that all logging can share the same
		// logging service connection...
		
		static bool  _triedconnect = false;
		static bool  _willConfigure = true;
		static global::EltaTixServer.IEltaTixService _loggingService = null;
		
                /// <summary>
                /// Returns null for a null object.
                /// </summary>
                internal static byte[] _dump(Object o) {
                        if(o!=null) { return _PrideDex.__dump(o); }
                        return null;
                }
                
		/// <summary>
		/// Only the first call tries to connect; every later call returns whether that attempt left
		/// a client. An exception is turned into _connect_error and false.
		/// </summary>
		internal static bool _connect() {
			if(_triedconnect) { return (!(_loggingService == null)); }
			_triedconnect = true;
			try {
				if(_loggingService==null){
					_connectToLoggingService();
				}
				return (!(_loggingService == null));
			}catch(Exception e){
				_connect_error = 
					"Fails to connect to " + _HttpServerUrl + " because " + e.Message;
				return false;
			}
		}

		/// <summary>
		/// Runs at most once. Every config line matching both patterns replaces the URL, so the
		/// last match wins and the whole line becomes the URL. Read errors are ignored and the
		/// reader is closed in finally.
		/// </summary>
		internal static void _configure() {
			StreamReader sr = null;
			if(_willConfigure) {
				_willConfigure = false;
				try {
					String confFile = IAServiceCore.IAService.FindConfig();
					if( ! string.IsNullOrEmpty(confFile) ){
						sr = new StreamReader(confFile);
						String conf;
						IALogServicesRx rExp         = new IALogServicesRx();
						IAHttpRx        httpRexp     = new IAHttpRx();
						while ((conf = sr.ReadLine()) != null){
							if(rExp.IsMatch(conf) && httpRexp.IsMatch(conf)){
								_HttpServerUrl = conf;
							}
						}
					}
				}catch{
				}finally{
					if(sr!=null) { sr.Close(); }
				}
			}
		}
		
		/// <summary>
		/// With no configured URL nothing is created and null is returned. Otherwise the client is
		/// kept only if WhoAreYou answers non-null without throwing.
		/// </summary>
		internal static global::EltaTixServer.IEltaTixService _connectToLoggingService() {
			// Placing it here allows the config file to be routinely found on the first Log access...
			_configure();
			if(_HttpServerUrl!=null){
				try {
                    _loggingService = new EltaTixServer();
                    _loggingService.Url = _HttpServerUrl;
					if( _loggingService.WhoAreYou() == null ) {
						_loggingService = null;
					}
				}catch(Exception e){
					_connect_error = 
			                        "Fails to connect to " + _HttpServerUrl + " because " + e.Message;
					_loggingService = null;
				}
			}
			return _loggingService;
		}
		
		/// <summary>
		/// A substring test on the options string: "ALL" or the enum name anywhere returns true.
		/// With options "MDXSchema", type MDX also returns true because "MDX" is found inside it. A
		/// null or empty string returns false.
		/// </summary>
		public static bool ClientWillLog(GalteTixType logType ) {
			String WillLogOpts = IAServiceCore.IAService.GetLogOptions();
			if( WillLogOpts != null && WillLogOpts.Length > 0 ) {
				if( WillLogOpts.IndexOf("ALL") > -1) return true;
				if( WillLogOpts.IndexOf(Enum.GetName(typeof(GalteTixType), logType)) > -1 ) return true;
			}
			return false;
		}

	}
}
