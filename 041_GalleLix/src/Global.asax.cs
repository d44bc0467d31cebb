/*
 * Application class for the web app. The start, end, error and session handlers are empty. Only
 * the begin and end request handlers run code, and both read the request's SOAPAction server
 * variable.
 */
using System;
using System.Web;
using System.Web.SessionState;

using GalleLix;

public class Global : System.Web.HttpApplication
{

    #region Constructors
    public Global()
    {
    }
    #endregion

    #region Event Handlers
    private void Application_Start(Object sender, EventArgs e)
    {
    }

    private void Application_End(Object sender, EventArgs e)
    {
    }

    private void Application_Error(Object sender, EventArgs e)
    {
    }

    private void Session_Start(Object sender, EventArgs e)
    {
    }

    private void Session_End(Object sender, EventArgs e)
    {
    }

    private void Application_BeginRequest(Object sender, EventArgs e)
    {
        // ASP.NET raises the event with the application as sender, and the cast gives access to
        // the current request context.
        HttpApplication currentApplication = (HttpApplication)sender;
        //Leave if it is not a SOAP Call
        if (currentApplication.Context.Request.ServerVariables["HTTP_SOAPACTION"] == null)
        {
            // When the SOAPAction header is absent, its server variable is null and the handler
            // exits before reading the path info.
            return;
        }

        string requestFileName = currentApplication.Context.Request.PathInfo;
    }

    private void Application_EndRequest(object sender, EventArgs e)
    {
        HttpApplication currentApplication = (HttpApplication)sender;
        // Holds null when the request carried no SOAPAction header.
        string soapAction = currentApplication.Context.Request.ServerVariables["HTTP_SOAPACTION"];
    }
    #endregion
}
