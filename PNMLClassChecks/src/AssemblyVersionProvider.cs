/*
 * Compile-time version constants, where Version and FileVersion both append the same fixed suffix
 * to the release constant and so yield identical strings.
 */
using System;

internal static class AssemblyVersionProvider
{
	internal const string VelvonixVersion = "2.1";

	internal const int LatestAssemblySVNRevision = 3985;
	internal const bool AssemblyHasUncommittedSVNChanges = false;
	
	internal const string Version = VelvonixVersion + ".3985" + ".0";
	internal const string FileVersion = VelvonixVersion + ".3985" + ".0";
}
