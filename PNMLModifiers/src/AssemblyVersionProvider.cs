using System;
using System.Runtime.CompilerServices;

/// <summary>
/// Provides access to the packaged PNML Modifiers header.
/// </summary>
[System.Diagnostics.CodeAnalysis.SuppressMessage("Microsoft.Maintainability", "CA1506:AvoidExcessiveClassCoupling")]
internal static class AssemblyVersionProvider
{
    /// <summary>
    /// The Velvonix release.
    /// </summary>
    internal const string VelvonixVersion = "2.1";

    /// <summary>
    /// The last assembly SVN revision. Useful to distinguish official releases from builds in-between official releases.
    /// </summary>
    internal const int LatestAssemblySVNRevision = 4073;

    /// <summary>
    /// Whether the assembly was built from uncommitted SVN changes.
    /// </summary>
    internal const bool AssemblyHasUncommittedSVNChanges = false;

    /// <summary>
    /// The full version of the assembly. Note, the revision is only appended when the assembly was built from uncommittedSVN changes. Else, the version number is fully self-contained.
    /// </summary>
    internal const string Version = "2.1.4073.0";

	// Legacy.
	internal const string FileVersion = Version;
}
