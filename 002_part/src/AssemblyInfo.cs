using System.Reflection;

// The version SiteStatus and ServiceVersionInfo report for this service.
[assembly: AssemblyVersion("12.0.0.0")]
[assembly: AssemblyFileVersion("12.0.0.0")]

// The tests call the site-access service through its contracts, which are internal.
[assembly: System.Runtime.CompilerServices.InternalsVisibleTo("Sage.MMSAdmin.WebService.Tests")]
