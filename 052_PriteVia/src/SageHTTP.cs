using System;
using System.IO;
using System.Net;
using System.Text;

namespace PriteVia
{
	/// <summary>
	/// Summary description for SageHTTP.
	/// </summary>
	public class SageHTTP : ISageHTTP
	{
		#region ISageHTTP
		/// <summary>
		/// Holds the base address; CreateRequest joins it to Url with no separator, so one of the
		/// two must supply the slash.
		/// </summary>
		public string Server
		{
			get
			{
				return fServer;
			}
			set
			{
				fServer = value;
			}
		}
		public string Url
		{
			get
			{
				return fUrl;
			}
			set
			{
				fUrl = value;
			}
		}
		public string FileName
		{
			get
			{
				return fFileName;
			}
			set
			{
				fFileName = value;
			}
		}
		public string Data
		{
			get
			{
				return fData;
			}
			set
			{
				fData = value;
			}
		}
		public string User
		{
			get
			{
				return fUser;
			}
			set
			{
				fUser = value;
			}
		}
		public string Password
		{
			get
			{
				return fPassword;
			}
			set
			{
				fPassword = value;
			}
		}
		public bool Authenticate
		{
			get
			{
				return fAuthenticate;
			}
			set
			{
				fAuthenticate = value;
			}
		}
		public int StatusCode
		{
			get
			{
				return fStatusCode;
			}
		}
		public string LastException
		{
			get
			{
				return fLastException;
			}
		}
		/// <summary>
		/// Any failure in SendRequest ends here, so a status of -1 with a message means the request
		/// never got a usable reply.
		/// </summary>
		private void HandleException(Exception aException)
		{
			fStatusCode=-1;
			fLastException=aException.Message;
			// A reply with an error status (e.g. 401) keeps the server's status code, and is
			// closed so that its connection is free for the next request.
			WebException lWebException = aException as WebException;
			if (lWebException != null && lWebException.Response is HttpWebResponse)
			{
				fStatusCode=(int)((HttpWebResponse)lWebException.Response).StatusCode;
				lWebException.Response.Close();
			}
		}
		/// <summary>
		/// Milliseconds to wait after the reply arrives before its body is read.
		/// </summary>
		public int ResponseReadDelay
		{
			get
			{
				return fResponseReadDelay;
			}
			set
			{
				fResponseReadDelay = value;
			}
		}

		#endregion
		#region private vars
		private string fServer=string.Empty;
		private string fUrl=string.Empty;
		private string fData=string.Empty;
		private string fFileName=string.Empty;
		private string fUser=string.Empty;
		private string fPassword=string.Empty;
		private bool fAuthenticate=false;
		private int fResponseReadDelay=0;
		//http status code
		private int fStatusCode=0;
		//client side exceptioon
		private string fLastException=string.Empty;
		#endregion
		#region public functions
		public SageHTTP(string aServer,string aUrl,string aDataToSend,bool aAuthenticate,string aUser,string aPass)
		{
			fServer = aServer;
			fUrl = aUrl;
			fData = aDataToSend;
			fUser = aUser;
			fPassword=aPass;
			fAuthenticate=aAuthenticate;
		}
		public SageHTTP()
		{
		}
		public SageHTTP(string aUrl)
		{
			fUrl = aUrl;
		}

		/// <summary>
		/// Picks the verb from which inputs are set: a file is posted, otherwise data is posted,
		/// otherwise a GET is sent. Setting both is rejected.
		/// </summary>
		public string SendRequest()
		{
			fLastException=string.Empty;
			try
			{
				if(fFileName!=null && fFileName!="" && fData!=null && fData!="")
					throw new Exception("At least one of FileName and Data must be empty");
				if(fFileName!=null && fFileName!="")
					return PostFile();
				if(fData!=null && fData!="")
					return PostData();
				return Get();
			}
			catch (Exception e)
			{
				HandleException(e);
				// Callers must check StatusCode or LastException, since an empty string is also
				// what a non-OK reply gives.
				return "";
			}
		}
		#endregion

		#region private functions
		/// <summary>
		/// send a request as binary, a la old fashion HTML forms
		/// </summary>
		private string PostFile()
		{
			HttpWebRequest HTTPRequest = CreateRequest();

			FileInfo FileToPost = new FileInfo(fFileName);
			if(!FileToPost.Exists)
				throw new Exception(string.Format("File '{0}' does not exist",fFileName));
			HTTPRequest.Method = "POST" ;
			HTTPRequest.ContentType = "text/xml" ;
			// The whole file is read into one array, whose length must fit an int.
			if(FileToPost.Length > Int32.MaxValue)
				throw new Exception(string.Format("File '{0}' is too big",fFileName));
			int FileLength = (int)FileToPost.Length;

			HTTPRequest.ContentLength = FileLength;

			FileStream fs = FileToPost.OpenRead();
			try
			{
				// Get file contents, and write the data to the request as well
				byte[] data = new byte[FileLength] ;
				// A single Read call is relied on to fill the buffer.
				fs.Read(data, 0, FileLength) ;

				Stream PostData = HTTPRequest.GetRequestStream();
				try
				{
					PostData.Write(data, 0, data.Length) ;
				}
				finally
				{
					if (PostData != null) 
						((IDisposable)PostData).Dispose();
				}
			}
			finally
			{
				fs.Close() ;
			}
			return GetResponse(HTTPRequest);
		}
		/// <summary>
		/// Send xml text, typically soap
		/// </summary>
		private string PostData()
		{
			HttpWebRequest HTTPRequest = CreateRequest();

			//Set the method as POST, and take characters from data
			HTTPRequest.Method = "POST" ;
			HTTPRequest.ContentType = "text/xml" ;
			// The body is sent as UTF-8, so ContentLength is the byte count, not the character
			// count.
			UTF8Encoding encoding=new UTF8Encoding();
			byte[] bytes=encoding.GetBytes(fData);
			HTTPRequest.ContentLength = bytes.Length;

			Stream PostData = HTTPRequest.GetRequestStream();
			PostData.Write(bytes,0,bytes.Length) ; 
			PostData.Close();
			return GetResponse(HTTPRequest);
		}

		private string Get()
		{
			HttpWebRequest HTTPRequest = CreateRequest();

			//Set the method as GET, and spit out the response
			HTTPRequest.Method = "GET" ;

			return GetResponse(HTTPRequest);
		}

		private HttpWebRequest CreateRequest()
		{
			Uri HTTPRequestUri = new Uri(fServer + fUrl);

			HttpWebRequest HTTPRequest;
			HTTPRequest = (HttpWebRequest) WebRequest.Create(HTTPRequestUri);
			//this duplicates fensaTecs browser control
			HTTPRequest.UserAgent="MSIE 5.5";
			
			if(fAuthenticate)
			{
				// An empty user falls back to the Windows account the process runs as.
				if(fUser!=null && fUser!="")
					HTTPRequest.Credentials = new NetworkCredential(fUser,fPassword);
				else
					HTTPRequest.Credentials = CredentialCache.DefaultNetworkCredentials;
				// Sends credentials on the first request rather than waiting for a challenge.
				HTTPRequest.PreAuthenticate = true;

			}
			return HTTPRequest;
		}
		//generic reponse handling
		private string GetResponse(HttpWebRequest aRequest)
		{
			//the response to return to caller
			string response=String.Empty;
			//Dim an HttpWebResponse object by issuing the GetResponse method 
			HttpWebResponse HTTPWebResponse = (HttpWebResponse) aRequest.GetResponse();

			// A non-success status raises a WebException from GetResponse, so only the success
			// codes that do not throw reach this line.
			fStatusCode=(int)HTTPWebResponse.StatusCode;
			// Only a 200 reply has its body read; other codes return an empty string with the
			// status kept.
			if(fStatusCode==(int)HttpStatusCode.OK)
			{
				if(fResponseReadDelay>0)
					System.Threading.Thread.Sleep(fResponseReadDelay);
				//Get the response stream
				Stream stream =HTTPWebResponse.GetResponseStream();
				StreamReader reader=new StreamReader(stream,Encoding.UTF8);
				response=reader.ReadToEnd();
			}
			// Closing the reply frees the connection for the next request to the same server.
			HTTPWebResponse.Close();
			return response;
		}

		#endregion

	}
}
