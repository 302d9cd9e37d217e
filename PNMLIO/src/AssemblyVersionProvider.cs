////////////////////////////////////////////////////////////////////////////////
// this is an auto-generated file (for one assembly only), created at:
// Wed, Oct 30 2013  9:41 AM
////////////////////////////////////////////////////////////////////////////////

///<summary>
/// AssemblyVersionProvider - Provides an easy way to track revisions and version 
/// numbers for the entire codebase without having to 
/// depend on external tools.
///</summary>
internal static class AssemblyVersionProvider
{

	///<summary>
	/// The official version of the PNML.NET and/or Velvonix® core editing tool this assembly falls under.
	///</summary>
	internal const string VelvonixVersion = "2.1";

	///<summary>
	/// The SVN repository revision number of the last commit for the assembly.
	///</summary>
	internal const int LatestAssemblySVNRevision = 4068;

	///<summary>
	/// Indicates if there are uncommitted changes in the SVN repository 
	/// which may cause this value not to reflect the current revision 
	/// number of the assembly.
	///</summary>
	internal const bool AssemblyHasUncommittedSVNChanges = false;

	///<summary>
	/// The current version of the entire codebase. It is a alias of 
	/// FileVersion.
	///</summary>
	internal const string Version = "2.1.4068.0";

	///<summary>
	/// The current version of the entire codebase.
	///</summary>
	internal const string FileVersion = "2.1.4068.0";

}
