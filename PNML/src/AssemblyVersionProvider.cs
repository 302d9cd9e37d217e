using System;

/// <summary>
/// The version strings must be kept in step with VelvonixVersion and the revision number by hand.
/// </summary>
static class AssemblyVersionProvider
  { internal const string VelvonixVersion = "2.1";
    internal const int LatestAssemblySVNRevision = 4073;
    internal const bool AssemblyHasUncommittedSVNChanges = false;
    internal const string Version = "2.1.4073.0";
    internal const string FileVersion = "2.1.4073.0";
  }
