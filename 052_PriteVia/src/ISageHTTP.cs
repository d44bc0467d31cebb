/*
 * Declares an HTTP request contract: set target, payload and credentials, call SendRequest, then
 * read StatusCode and LastException.
 */
namespace PriteVia
{
	/// <summary>
	/// Summary description for ISageHTTP.
	/// </summary>
	public interface ISageHTTP
	{
		string Server {get;set;}
		string Url {get;set;}
		string FileName {get;set;}
		string Data {get;set;}
		string User {get;set;}
		string Password {get;set;}
		bool Authenticate {get;set;}
		int StatusCode { get;}
		string LastException {get;}
		string SendRequest();
	}
}
