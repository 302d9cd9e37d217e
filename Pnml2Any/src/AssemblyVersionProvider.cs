/// <summary>
/// Holds compile-time version constants; Version and FileVersion join VelvonixVersion,
/// LatestAssemblySVNRevision and a trailing zero.
/// </summary>
internal static class AssemblyVersionProvider
{
	internal const string VelvonixVersion = "2.1";
	internal const int LatestAssemblySVNRevision = 4028;
	internal const bool AssemblyHasUncommittedSVNChanges = false;
	internal const string Version = "2.1.4028.0";
	internal const string FileVersion = "2.1.4028.0";
}
