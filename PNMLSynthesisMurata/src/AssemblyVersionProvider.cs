// Automatically generated, don't edit.

internal static class AssemblyVersionProvider
{
	internal const string VelvonixVersion = "2.1";
	internal const int LatestAssemblySVNRevision = 4068;
	internal const bool AssemblyHasUncommittedSVNChanges = false;
	/// <summary>
	/// Version and FileVersion are VelvonixVersion, then LatestAssemblySVNRevision, then a trailing
	/// zero, joined by dots.
	/// </summary>
	internal const string Version = "2.1.4068.0";
	internal const string FileVersion = "2.1.4068.0";
}
