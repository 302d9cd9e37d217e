/// <summary>
/// Compile-time version constants for the assembly; both version strings join the version prefix
/// with the revision number.
/// </summary>
internal static class AssemblyVersionProvider {
	internal const string VelvonixVersion = "2.1";
	internal const int LatestAssemblySVNRevision = 4034;
	internal const bool AssemblyHasUncommittedSVNChanges = false;
	internal const string Version = "2.1.4034.0";
	internal const string FileVersion = "2.1.4034.0";
}
