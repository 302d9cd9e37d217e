/*
 * Supplies compile-time constants for the assembly version attributes; both version strings join
 * one shared prefix with the same revision suffix.
 */
using System.Reflection;

[assembly: AssemblyVersion(AssemblyVersionProvider.Version)]
[assembly: AssemblyFileVersion(AssemblyVersionProvider.FileVersion)]

static class AssemblyVersionProvider
{
    internal const string VelvonixVersion = "2.1";
    /// <summary>
    /// Must stay const, because attribute arguments require constant expressions.
    /// </summary>
    internal const string Version = VelvonixVersion + ".4071.0";
    internal const string FileVersion = VelvonixVersion + ".4071.0";
    internal const int LatestAssemblySVNRevision = 4071;
    internal const bool AssemblyHasUncommittedSVNChanges = false;
}
