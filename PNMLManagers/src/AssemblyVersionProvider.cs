internal static class AssemblyVersionProvider {

	// Velvonix stuff.
	// The name or version number of VELVONIX could be internally used for other tasks also, e.g.,
	// storing present version number of each subproject for identification of format updates.

	internal const string VelvonixVersion = "2.1";

	// There may be built releases in between these two:
	internal const int LatestAssemblySVNRevision = 4073;
	/// <summary>
	/// Fixed at false; the revision above is written into Version as its third part.
	/// </summary>
	internal const bool AssemblyHasUncommittedSVNChanges = false;

	// SubWCRev.exe *.sln AssemblyVersionProvider.cs
	internal const string Version = "2.1.4073.0";
	/// <summary>
	/// File version is kept identical to the assembly version string.
	/// </summary>
	internal const string FileVersion = Version;

	// Applications of this library may need to report both their own and this library's version in response
	// to some user request for version info, e.g., a CLI response to some command line option like "-V|--version".
}
