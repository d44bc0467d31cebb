/*
 * Finds an engine server from a config file and hands out one shared connection, either a remoting
 * proxy over TCP or a web service over HTTP, all through static state. _configure scans the config
 * once until ResetConnection, and picks the TCP and HTTP URLs. The connect methods build a client
 * and probe it with WhoAreYou, returning null when it gives nothing. ToBestEngineServer tries TCP,
 * then HTTP, honouring MustUseHttp and MustUseTcp, and caches the winner. authenticate runs a
 * token exchange that yields a session id.
 */
using System;
using System.Security.Principal;
using System.Drawing.Drawing2D;
using System.Xml.Serialization ;
using IAEngine.IAEngineMDX ;
using IAEngineServer;
using System.IO;
using IAEngine.IAUserSession;
using System.Data.OleDb;
using System.Data.SqlClient ;
using System.Runtime.Remoting;
using System.Runtime.Remoting.Channels;
using IAServiceCore;

namespace IAEngineServer {
    public class IAEngineClient {
		// list of TCP and HTTP connection points ...
		private	static	bool						_willConfigure = true ;
		private	static	string						_TcpServerUrl = null;
		private	static	string						_HttpServerUrl = null;
		private static	string						_lastError = null ;
		private	static	bool						_hasFailed = false ;
		private	static	bool						_mustUseHttp = false ;
		private	static	bool						_mustUseTcp = false ;
		private static	IIAEngineServer				_srv = null ;

		private static	IIAEngineServer				_tcpEngineService = null ;
		private static	IIAEngineServer				_webEngineService = null ;


		internal static void	_configure() {
				if (_willConfigure) {
					// The flag is cleared before reading, so a failed read is not retried until
					// ResetConnection sets it again.
					_willConfigure = false ;
					try {
						string	filepath = IAService.FindConfig() ;
						StreamReader	sr = new StreamReader(filepath) ;
						string	line ;
						global::IAEngine.IAEngineRx.IAAppServicesRx	rx = new global::IAEngine.IAEngineRx.IAAppServicesRx();
						global::IAEngine.IAEngineRx.IATcpRx			tcpRx = new global::IAEngine.IAEngineRx.IATcpRx() ;
						global::IAEngine.IAEngineRx.IAHttpRx			httpRx = new global::IAEngine.IAEngineRx.IAHttpRx() ;
						while ((line = sr.ReadLine()) != null) {
							// Later matching lines overwrite earlier ones, so the last TCP line
							// and the last HTTP line win; other lines are ignored.
							if (rx.IsMatch(line)) {
								// it is a BusIntAnalyser server config
								if (tcpRx.IsMatch(line))
									_TcpServerUrl = line ;
								else
									if (httpRx.IsMatch(line))
										_HttpServerUrl = line ;
							}
						}
						sr.Close() ;
					}
					catch (Exception e) {
						_lastError = "Configure error " + e.Message ;
						_hasFailed = true ;
						// The error is recorded and then rethrown; the TCP path catches it, but
						// the web path lets it reach its caller.
						throw ;
					}
				}
				return ;
		}

		internal static	IIAEngineServer	_connectToTcpEngineService() {
											try {
												_configure() ;
												if (_TcpServerUrl != null)
													_tcpEngineService = (IIAEngineServer) Activator.GetObject(
															typeof(IIAEngineServer),
															_TcpServerUrl);
											}
											catch (Exception e) {
												_lastError = "Proxy error " + e.Message ;
												_hasFailed = true ;
											}
											if (_tcpEngineService == null) return null ;
											try {
												// Activator.GetObject only builds a proxy, so this
												// call is the first real contact with the server.
												if (_tcpEngineService.WhoAreYou() == null) return null ;
											}
											catch (Exception e) {
												_lastError = "Proxy error " + e.Message ;
												_hasFailed = true ;
												return null ;
											}
											return _tcpEngineService ;
										}

		internal	static	IIAEngineServer	_connectToWebEngineService() {
												_configure() ;
												_webEngineService = new IAWebEngineService() ;
												// The URL stays null when the config had no HTTP
												// line.
												_webEngineService.Url = _HttpServerUrl ;
												if (_webEngineService.WhoAreYou() == null) return null ;
												return _webEngineService ;
						}

		internal	static	int	 authenticate(IIAEngineServer _srv,string u,string pw) {
			try {
					// A null user falls back to the current Windows identity name.
					if (u == null) u = WindowsIdentity.GetCurrent().Name ;
					object	context;
					byte[]	token = IAService.ClientContextToken(out context) ;
					int sessionId = 0 ;
					byte[] response = _srv.AcceptAuthenticateRequest(token, u, pw, out sessionId);
					if (response == null) return 0 ;
					// Tokens are exchanged until the client side returns null, reusing the session
					// id from the first request. A null first response or any exception gives 0.
					while ((token = IAService.AcceptServerResponse(context, response)) != null) {
						response = _srv.AcceptClientResponse(token,sessionId);
					}
					return sessionId;
				}
			catch {return 0 ;}
		}

		static public	void				MustUseHttp() {_mustUseHttp = true ;}
		static public	void				MustUseTcp() {_mustUseTcp = true ;}
		/// <summary>
		/// Clears every cached URL, client and failure flag, so the next access reads the config
		/// again.
		/// </summary>
		static public	void				ResetConnection() {
							_HttpServerUrl = null ;
							_TcpServerUrl = null ;
							_willConfigure = true ;
							_tcpEngineService = null ;
							_webEngineService = null ;
							_hasFailed = false ;
							_srv = null ;
							System.GC.Collect() ;
						}

		static public	IIAEngineServer		ToBestEngineServer {get {
													// Once a server is cached, the forcing flags are not
													// checked again until ResetConnection. When both
													// attempts fail, _srv stays null and the next access
													// retries.
													if (_srv == null) {
														if (!_mustUseHttp) {
															// MustUseHttp skips TCP and MustUseTcp skips HTTP;
															// with both set, no server is returned.
															if ((_srv = ToEngineServer) != null)
																return _srv ;
														}
														if (!_mustUseTcp) {
															if ((_srv = ToEngineWebServices) != null)
																return _srv ;
														}
													}
													return _srv ;
												}
												}
		static public	IIAEngineServer		ToEngineServer {get {if (_tcpEngineService == null)
																	_tcpEngineService = _connectToTcpEngineService() ;
																		return(_tcpEngineService) ;
																}
												}
		static public	IIAEngineServer		ToEngineWebServices {get {if (_webEngineService == null)
																	_webEngineService = _connectToWebEngineService() ;
																		return(_webEngineService) ;
																}
												}
		static public	bool				HasFailed {get {return _hasFailed ;}}
		static public	string				LastError {get {return _lastError;}}
		static public	bool				ConnectAndCheck() {
												try {
													// This local hides the static field, so the cache is
													// filled only inside ToBestEngineServer.
													IIAEngineServer _srv;
													if ((_srv = ToBestEngineServer) != null) {
														if (_srv.WhoAreYou() != null)
															return true ;
													}
												}
												catch (Exception e) {_lastError = e.Message;}
												return false ;
											}
		/// <summary>
		/// Gives 0 when there is no server or the call throws, with the message kept in LastError.
		/// </summary>
		static public	int		WhatPort() {
			try {
													IIAEngineServer _srv;
													if ((_srv = ToBestEngineServer) != null) {
														return _srv.WhatPort();
													}
												}
												catch (Exception e) {_lastError = e.Message;}
												return 0 ;
						}
		static public	void		SessionEnd(string aSessionId) {
											IIAEngineServer _srv;
											// Does nothing without a server, and unlike the calls
											// above it lets exceptions reach the caller.
											if ((_srv = ToBestEngineServer) != null) {
												 _srv.SessionEnd(aSessionId);
											}
						}
	}
}
