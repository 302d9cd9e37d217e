/// <summary>
/// Compile-time constants giving the assembly's version strings and source revision data, visible
/// only inside this assembly.
/// </summary>
internal static class AssemblyVersionProvider
{
    internal const string VelvonixVersion = "2.1";
    internal const int LatestAssemblySVNRevision = 4049;
    internal const bool AssemblyHasUncommittedSVNChanges = false;
    internal const string Version = "2.1.4049.0";
    internal const string FileVersion = "2.1.4049.0";
}
