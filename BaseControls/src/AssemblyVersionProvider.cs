/// <summary>
/// Holds compile-time version constants; Version and FileVersion join the major.minor string, the
/// revision number and a trailing zero.
/// </summary>
internal static class AssemblyVersionProvider
{
    internal const string VelvonixVersion = @"2.1";
    internal const int LatestAssemblySVNRevision = 3984;
    internal const bool AssemblyHasUncommittedSVNChanges = false;

    internal const string Version = "2.1.3984.0";
    internal const string FileVersion = "2.1.3984.0";
}
