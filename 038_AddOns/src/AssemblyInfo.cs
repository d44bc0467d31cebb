using System.Reflection;

[assembly: AssemblyVersion("13.0.54.0")]
