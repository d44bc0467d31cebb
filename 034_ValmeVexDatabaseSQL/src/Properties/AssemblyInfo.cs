using System.Reflection;

// The file version is stamped into the warehouse's DWHSetting row after an update (major, minor,
// build), so it names the warehouse schema that these scripts build.
[assembly: AssemblyTitle("ValmeVex.Database.SQL")]
[assembly: AssemblyVersion("13.0.0.0")]
[assembly: AssemblyFileVersion("13.0.0.0")]
