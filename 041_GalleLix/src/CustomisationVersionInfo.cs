/*
 * SOAP header that carries a single version-number string, with no validation on set.
 */
using System;
using System.Web.Services.Protocols;

public class CustomisationVersionInfo : SoapHeader
{
	String _versionNumber;
	public String VersionNumber
	{
		get {return _versionNumber;}
		set {_versionNumber = value;}
	}

	public CustomisationVersionInfo()
	{
		
	}
}
