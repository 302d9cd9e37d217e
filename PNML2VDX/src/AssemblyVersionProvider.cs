/*
 * Build version constants; Version and FileVersion join VelvonixVersion, the revision 4059 and a
 * trailing zero.
 */
using System;

internal static class AssemblyVersionProvider
{
    internal const string VelvonixVersion = "2.1";

    internal const int LatestAssemblySVNRevision = 4059;

    internal const bool AssemblyHasUncommittedSVNChanges = false;

    internal const string Version = "2.1.4059.0";

    internal const string FileVersion = "2.1.4059.0";
}
