/*
 * Sets the assembly and file version attributes and exposes the same version values as internal
 * constants that code can read.
 */
using System;
using System.Reflection;

[assembly: AssemblyVersion("2.1.4062.0")]
[assembly: AssemblyFileVersion("2.1.4062.0")]
internal static class AssemblyVersionProvider
{
	internal const string VelvonixVersion = "2.1";
	internal const int LatestAssemblySVNRevision = 4062;
	internal const bool AssemblyHasUncommittedSVNChanges = false;

	internal const string Version = "2.1.4062.0";
	internal const string FileVersion = "2.1.4062.0";
}
