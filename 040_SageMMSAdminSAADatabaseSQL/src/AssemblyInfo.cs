using System.Reflection;

// The builder stamps the config database with this version and runs the update scripts up to it.
[assembly: AssemblyVersion("12.0.0.0")]
[assembly: AssemblyFileVersion("12.0.0.0")]
