/*
 * Defines an application exception that carries a message and, optionally, the inner exception
 * that caused it, passing both to the ApplicationException base.
 */
using System;
using System.Runtime.CompilerServices;
using System.Xml.Serialization;

namespace PNMLUtilities
{
	public class InstallationException : System.ApplicationException
	{

		public InstallationException( string msg )
			: base( msg ) { }

		public InstallationException( string msg, Exception ex )
			: base( msg, ex ) { }

	}

}
