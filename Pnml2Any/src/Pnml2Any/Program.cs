/*
 * Command-line entry point. It parses type= and operation= options, each prefixed by / or -, plus
 * input file names, then picks a converter for the type. With no file named it converts standard
 * input; otherwise it converts each existing file in turn with the operation applied. Every result
 * goes to the same standard output, one after another. Any uncaught exception ends with one fatal
 * message.
 */
using System;
using System.Collections;
using System.IO;
using System.Reflection;

namespace Pnml2Any
{
	public class MainContainer
    {
		public static void Main(string[] args)
        {
		  try
		  {
		  
			ArrayList xmlfiles = new ArrayList();
            string intype = "pnml";
			string operation = "";
			foreach (string arg in args)
            {
                if (arg.Length == 0)
                    continue;
                if (arg.StartsWith("/") || arg.StartsWith("-"))
                {
                    string argval = arg.Substring(1);
                    // Option values are lowercased, so "-Type=PNG" selects "png". Substring(5)
                    // drops "type=" and Substring(10) drops "operation=".
                    if (argval.ToLower().StartsWith("type="))
					  intype = argval.ToLower().Substring(5);
					else if (argval.ToLower().StartsWith("operation="))
					  operation = argval.ToLower().Substring(10);
					else
					{
					  // Any other option prints usage and exits before anything is converted.
					  Console.WriteLine("Usage: {0} [type=<format>] [operation=<operation>] [inputfile]", Assembly.GetEntryAssembly().GetName().Name);
 					  return;
					}
                    continue;
                }
		        xmlfiles.Add(arg);
            }

			switch (operation.ToLower())
			{
				case "make_caseless":		//modifier name in older PNML files
                    operation = "change to case insensitive";
					break;
			}

            PnmlConverter converter = PnmlConverter.Outputting(intype);
			if (converter == null)
			{ 
			  Console.Error.WriteLine("Fatal error: no converter defined for the file type defined by extension " + intype);
			  return;
			}

			// With no file arguments, standard input is converted and no operation is passed.
			if (xmlfiles.Count == 0)
			{
              converter.ConvertedStdinToStdout(null);
			  return;
			}
			
			foreach (string pnmlfile in xmlfiles)
			{
				if (!File.Exists(pnmlfile))
				{
					Console.Error.WriteLine("Warning: file '" + pnmlfile + "' does not exist, ignored");
					continue;
				}
			  // Redirecting Console.In lets ConvertedStdinToStdout read each file as if it were
			  // standard input.
			  Console.SetIn(new StreamReader(pnmlfile));
			  converter.ConvertedStdinToStdout(operation);
			}
				
		  } 
		  catch (Exception exc) 
          {
              Console.Error.WriteLine("Fatal error: " + exc.Message);
          }
		}
	}
}
