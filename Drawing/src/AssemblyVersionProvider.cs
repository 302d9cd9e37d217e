/// <summary>
/// Holds compile-time version constants; Version and FileVersion each append the revision and a
/// trailing zero to VelvonixVersion.
/// </summary>
static class AssemblyVersionProvider
{
  internal const bool AssemblyHasUncommittedSVNChanges = false;
  internal const int LatestAssemblySVNRevision = 4031;
  internal const string VelvonixVersion = "2.1";
  internal const string Version = VelvonixVersion + ".4031.0";
  internal const string FileVersion = VelvonixVersion + ".4031.0";
}
