/// <summary>
/// Compile-time version constants; Version and FileVersion join VelvonixVersion, the revision
/// number and a zero.
/// </summary>
internal static class AssemblyVersionProvider
{
	internal const string VelvonixVersion = "2.1";
	internal const int LatestAssemblySVNRevision = 4075;
	internal const bool AssemblyHasUncommittedSVNChanges = false;
	internal const string Version = "2.1.4075.0";
	internal const string FileVersion = "2.1.4075.0";
}
