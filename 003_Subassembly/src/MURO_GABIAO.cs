/*
 * Builds or reuses a helper library compiled from a text template, then loads one type from it by
 * reflection and forwards four parameterless calls to a single shared instance of that type. The
 * static constructor runs before the first use of this class: it decides whether to rebuild,
 * compiles if needed, then caches the method handles and creates the instance. All state is
 * static, so every MURO_GABIÃO object forwards to that same instance.
 */
namespace Subassembly
{
	// Helper class that calls subassembly's related actions to draw it in Civil3D
	internal class MURO_GABIÃO
	{
		static MURO_GABIÃO()
		{
			string assemblyDirectory = System.IO.Path.GetDirectoryName(System.Reflection.Assembly.GetExecutingAssembly().Location);
			// The compiled library lives beside the executing assembly, while the template is
			// looked up beside the host executable.
			string proxyDllFile = System.IO.Path.Combine(assemblyDirectory, "1e5cdb2e637a4a188d94778dcc0b2e6b_Proxy.dll");

			string executableDirectory = System.IO.Path.GetDirectoryName(System.Windows.Forms.Application.ExecutablePath);
			string templateFile = System.IO.Path.Combine(executableDirectory, "ProxyDllTemplate.tpl");

			bool recreate = false;
			// Rebuild when the helper library is missing, or when the template's last write time
			// is later than the library's. With no template, the library already built is loaded.
			if (!System.IO.File.Exists(proxyDllFile))
				recreate = true;
			else if (System.IO.File.Exists(templateFile))
				recreate = System.IO.File.GetLastWriteTime(proxyDllFile) < System.IO.File.GetLastWriteTime(templateFile);

			if (recreate)
			{
				// Also reached when the library is absent, so if the template is absent too,
				// ReadAllText throws here and type initialization fails.
				string source = System.IO.File.ReadAllText(templateFile);

				// The type looked up in InitializeMethods ends with this same class name.
				source = source.Replace("%SubassemblyClassName_Proxy%", "MURO_GABIÃO");
				source = source.Replace("%XamlFileName_Proxy%", "1e5cdb2e637a4a188d94778dcc0b2e6b");
				source = source.Replace("%Version_Proxy%", "13.3.641.0");

				string[] assembliesReferenced = {"System.Windows.Forms.dll", "Microsoft.CSharp.dll", "System.dll"};

				// The outdated library is removed before compiling to the same path.
				if (System.IO.File.Exists(proxyDllFile))
					System.IO.File.Delete(proxyDllFile);

				CompileCodes(source, assembliesReferenced, proxyDllFile);
			}

			InitializeMethods(proxyDllFile);
		}

		private static void InitializeMethods(string dllFile)
		{
			try
			{
				System.Reflection.Assembly assembly = System.Reflection.Assembly.LoadFrom(dllFile);
				// Passing true makes GetType throw rather than return null, so a missing type
				// surfaces through the wrapped ApplicationException below.
				System.Type type = assembly.GetType("Autodesk.SubassemblyComposer.CivilRuntime.MURO_GABIÃO", true);

				// GetMethod returns null when no public method has that name; the matching wrapper
				// then fails only when it is called.
				_DrawMethod = type.GetMethod("Draw");
				_GetLogicalNamesMethod = type.GetMethod("GetLogicalNames");
				_GetInputParametersMethod = type.GetMethod("GetInputParameters");
				_GetOutputParametersMethod = type.GetMethod("GetOutputParameters");
				// Requires a public parameterless constructor on the loaded type.
				_subassemblyProxy = System.Activator.CreateInstance(type);

			}
			catch (System.Exception ex)
			{
				throw new System.ApplicationException("Failed to load assembly " + dllFile + "!", ex);
			}
		}

		private static void CompileCodes(string sourceCodes, string[] assembliesReferenced, string outputDLLPath)
		{
			// The third argument requests debug information; with GenerateExecutable false the
			// output is a DLL.
			System.CodeDom.Compiler.CompilerParameters cp = new System.CodeDom.Compiler.CompilerParameters(assembliesReferenced, outputDLLPath, true);
			cp.GenerateExecutable = false;

			using (Microsoft.CSharp.CSharpCodeProvider provider = new Microsoft.CSharp.CSharpCodeProvider())
			{
				System.CodeDom.Compiler.CompilerResults cr = provider.CompileAssemblyFromSource(cp, sourceCodes);
				if (cr.Errors.HasErrors)
				{
					throw new System.ApplicationException("Failed to compile assembly from source!" + cr.Errors.ToString());
				}
			}
		}

		/// <summary>
		/// Call subassembly's Draw action
		/// </summary>
		public void Draw()
		{
			// Invoked with no arguments, and any return value is discarded.
			_DrawMethod.Invoke(_subassemblyProxy, null);
		}
		/// <summary>
		/// Call subassembly's GetLogicalNames action
		/// </summary>
		public void GetLogicalNames()
		{
			_GetLogicalNamesMethod.Invoke(_subassemblyProxy, null);
		}
		/// <summary>
		/// Call subassembly's GetOutputParameters action
		/// </summary>
		public void GetOutputParameters()
		{
			_GetOutputParametersMethod.Invoke(_subassemblyProxy, null);
		}
		/// <summary>
		/// Call subassembly's GetInputParameters action
		/// </summary>
		public void GetInputParameters()
		{
			_GetInputParametersMethod.Invoke(_subassemblyProxy, null);
		}
		// Singleton object from runtime assembly.
		private static object _subassemblyProxy = null;
		// Methods cached from _subassemblyProxy
		private static System.Reflection.MethodInfo _DrawMethod = null;
		private static System.Reflection.MethodInfo _GetLogicalNamesMethod = null;
		private static System.Reflection.MethodInfo _GetInputParametersMethod = null;
		private static System.Reflection.MethodInfo _GetOutputParametersMethod = null;
	}
}
