/*
 * Resolves assembly load requests by loading a DLL of the same simple name from a fixed library
 * folder. Resource requests are declined. If a load fails, the requested name and stack trace are
 * logged to a file in that folder and the exception is rethrown.
 */
using System;
using System.IO;
using System.Reflection;

namespace GBAssemblyLoader
{
	public class GBAssemblyLoader
	{
		public static Assembly GBResolveEventHandler(Object sender, ResolveEventArgs args)
		{

			try
			{
				string assemblyPath = "";
				if(args.Name.ToUpper().IndexOf("RESOURCES") >= 0)
				{
					return null;
				}
				else
				{
					int commaIndex = args.Name.IndexOf(",");
					string simpleName = commaIndex >= 0 ? args.Name.Substring(0, commaIndex) : args.Name;
					assemblyPath = @"C:\gb\Lib\" + simpleName + ".dll";
					if(assemblyPath != string.Empty)
					{																		
						return Assembly.LoadFrom(assemblyPath);
					}
				}
			}
			catch(Exception e)
			{	
				// CreateText overwrites the log, so only the latest failure is kept.
				StreamWriter debugFile = File.CreateText(@"C:\gb\Lib\AssemblyLoadFailed.txt");
				debugFile.WriteLine("Assembly name:=" + args.Name);
				debugFile.WriteLine(e.StackTrace);

				debugFile.Close();

				throw e;
			}

			return null;
		}		
	}
}
