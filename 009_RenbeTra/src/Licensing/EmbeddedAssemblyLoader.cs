/*
 * Makes assemblies stored as manifest resources of the executing assembly available at run time,
 * either by writing them to files next to it or by loading them from memory when the runtime
 * cannot find them. Initialize must run first. It decodes a name/resource table, extracts the
 * entries marked for disk, records the rest in assemblyResources, and then hooks
 * AppDomain.AssemblyResolve. OnAssemblyResolve looks the requested name up in that map, decodes
 * the resource and an optional symbols resource through ResourceDecoder, loads the result, and
 * caches it in loadedAssemblies so later requests reuse the same Assembly.
 */
using System;
using System.Windows.Forms;
using System.IO;
using System.Collections;
using System.Reflection;
using System.Resources;
using System.IO.Compression;

namespace Licensing
{
	/// <summary>
	/// Loads assemblies that are embedded as resources of the executing assembly.
	/// </summary>
	internal class EmbeddedAssemblyLoader
	{
		/// <summary>
		/// loadedAssemblies caches loaded assemblies by table key; assemblyResources maps an
		/// assembly name to its resource name.
		/// </summary>
		static readonly Hashtable	loadedAssemblies	=	new Hashtable(),
			assemblyResources	=	new Hashtable();

		/// <summary>
		/// Must run before any embedded assembly is needed, because the resolve handler is attached
		/// only at its very end.
		/// </summary>
		internal static void Initialize()
		{
			string	encoded	=	"";
			char[]	chars	=	encoded.ToCharArray();
			// Each character is bitwise complemented to recover the table text; applying the same
			// step twice gives back the input.
			for(int i = 0; i < chars.Length; i++)
				chars[i]	=	(char) ~chars[i];
			string	table	=	new string(chars);

			// The table alternates names and resource names: entry index holds a file or assembly
			// name and index + 1 holds its resource. Empty pieces are dropped by the split.
			string[]	entries	=
				table.Split(new string[]{StringTable.ReadString(0x38A3)}, StringSplitOptions.RemoveEmptyEntries);

			if(entries != null && entries.Length >= 0)
				for(int index = 0; index < entries.Length; index += 2)
				{
					// Resources whose name starts with this marker are written to disk instead of
					// being registered for in-memory loading.
					if(entries[index + 1].StartsWith(StringTable.ReadString(0x38A8)))
					{

						// Any failure while extracting is swallowed, so the remaining table
						// entries are still processed.
						try
						{
							Assembly	executingAssembly	=	Assembly.GetExecutingAssembly();
							string		targetPath	=	Path.Combine(Path.GetDirectoryName(executingAssembly.Location), entries[index]);

							// An existing file is left untouched, so a file is written only when
							// none is present at the target path.
							if(new FileInfo(targetPath).Exists == false)
								foreach(string resourceName in executingAssembly.GetManifestResourceNames())
								{
									if(resourceName != entries[index + 1])
										continue;

									Stream	resourceStream	=	executingAssembly.GetManifestResourceStream(resourceName);

									byte[]	data	=	ResourceDecoder.Decode(resourceStream);

									using(FileStream fileStream = new FileStream(targetPath, FileMode.Create, FileAccess.Write))
										fileStream.Write(data, 0, data.Length);

									resourceStream.Close();
								}
						}
						catch
						{
						}

						continue;
					}

					// Entries without the marker are mapped from assembly name to resource name
					// for OnAssemblyResolve; a repeated name keeps the last resource.
					assemblyResources[entries[index]]	=	entries[index + 1];
				}

			AppDomain.CurrentDomain.AssemblyResolve += new ResolveEventHandler(OnAssemblyResolve);
		}

		/// <summary>
		/// Returns null when no registered key matches, which lets the runtime report the load
		/// failure as usual.
		/// </summary>
		static Assembly OnAssemblyResolve(object sender, ResolveEventArgs args)
		{
			Assembly	assembly	=	null;

			string	requestedName	=	args.Name,
                resourceName	=	string.Empty,
                matchedKey	=	string.Empty;

			foreach(string key in assemblyResources.Keys)
				if(key.StartsWith(requestedName))
				{
					// A cached assembly is returned at once, so the same resource is not loaded
					// into the domain a second time.
					if((assembly = loadedAssemblies[key] as Assembly) !=  null)
						return		assembly;

					resourceName	=	assemblyResources[key] as string;
					matchedKey	=	key;

					break;
				}

			if(resourceName.Length == 0)
				return		null;

			Assembly	me	=	Assembly.GetExecutingAssembly();

			string[]	resourceNames	=	me.GetManifestResourceNames();

			for(int i=0; i<resourceNames.Length; i++)
			{
				string	source	=	resourceNames[i];

				if(source != resourceName)
					continue;

				Stream	assemblyStream	=	me.GetManifestResourceStream(source);

				byte[]	rawAssembly	=	ResourceDecoder.Decode(assemblyStream);

				byte[]	rawSymbols	=	null;

				try
				{
					// resourceName is reused to hold the symbols resource name, which is the
					// assembly resource name plus a fixed suffix.
					resourceName	=	resourceName + StringTable.ReadString(0x38AB);

					string[]	symbolResourceNames	=	me.GetManifestResourceNames();

					for(int j=0; j<symbolResourceNames.Length; j++)
					{
						string	symbolResourceName	=	symbolResourceNames[j];

						if(symbolResourceName != resourceName)
							continue;

						Stream	symbolStream	=	me.GetManifestResourceStream(symbolResourceName);

						rawSymbols			=	ResourceDecoder.Decode(symbolStream);
					}
				}
				catch(Exception)
				{}

				if(rawSymbols != null)
				{
					// If loading with symbols throws, the assembly is loaded again from the raw
					// bytes alone.
					try
					{
						assembly	=	Assembly.Load(rawAssembly, rawSymbols);
					}
					catch(Exception)
					{
						assembly	=	Assembly.Load(rawAssembly);
					}
				}
				else
					assembly	=	Assembly.Load(rawAssembly);

				// The cache key is the matched map key, not the requested name, so different
				// requests matching the same key share one Assembly.
				loadedAssemblies[matchedKey]	=	assembly;

				return	assembly;
			}

			return		null;
		}
	}
}
