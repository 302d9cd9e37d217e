// Generated from Version Assembly Information template

using System;

internal static class AssemblyVersionProvider
{
	internal const string VelvonixVersion = "2.1";
	internal const int LatestAssemblySVNRevision = 4020;
	/// <summary>
	/// Set to true iff the assembly has been build from an SVN checkout with local changes.
	/// </summary>
	/// <remarks>Should always be false when build by CI server (with AssemblyInfo.cs being generated).</remarks>
	internal const bool AssemblyHasUncommittedSVNChanges = /* #= @HasUncommittedChanges =# */ false;
	/// <summary>
	/// Built from VelvonixVersion and LatestAssemblySVNRevision: 2.1 and 4020 give 2.1.4020.0;
	/// FileVersion follows the same pattern.
	/// </summary>
	internal const string Version = /* #= @VersionedAssemblyMajorMinorRevision =# */ "2.1.4020.0";
	
	internal const string FileVersion = /* #= @VersionedAssemblyMajorMinorRevision =# */ "2.1.4020.0";
}
