/// <summary>
/// Holds compile-time constants that build the assembly version and the file version, both as the
/// product version, then the revision, then zero.
/// </summary>
internal static class AssemblyVersionProvider {
  internal const string VelvonixVersion = "2.1";
  internal const string LatestAssemblySVNRevision = "3985";
  internal const bool AssemblyHasUncommittedSVNChanges = false;
  internal const string Version     = VelvonixVersion + "." + LatestAssemblySVNRevision + ".0";
  internal const string FileVersion = VelvonixVersion + "." + LatestAssemblySVNRevision + ".0";
}
