/// <summary>
/// Holds compile-time constants for the assembly and file version strings, a revision number and an
/// uncommitted-changes flag.
/// </summary>
internal static class AssemblyVersionProvider
{
    internal const string VelvonixVersion = "2.1";
    internal const int LatestAssemblySVNRevision = 4068;
    internal const bool AssemblyHasUncommittedSVNChanges = false;
    internal const string Version = "2.1.4068.0";
    internal const string FileVersion = "2.1.4068.0";
}
