/// <summary>
/// Fixed version strings for the assembly; Version joins VelvonixVersion with the revision number.
/// </summary>
internal static class AssemblyVersionProvider
{
    internal const string VelvonixVersion = "2.1";
    internal const int LatestAssemblySVNRevision = 3973;
    internal const bool AssemblyHasUncommittedSVNChanges = false;
    internal const string Version = "2.1.3973.0";
    internal const string FileVersion = Version;
}
