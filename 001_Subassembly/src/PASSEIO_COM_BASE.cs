/*
 * Builds a helper assembly when needed, loads it, and forwards four parameterless calls to one
 * object inside it by reflection. All of this setup happens once, in the static constructor,
 * before any instance is used. The helper DLL sits beside this assembly and is compiled from a
 * text template found beside the running program. It is rebuilt when the DLL is absent or older
 * than the template, with three placeholders filled in first. The four methods are then resolved,
 * and a single shared target is created that every wrapper instance calls.
 */
using System;
using System.Reflection;
using System.IO;
using System.Windows.Forms;


namespace Subassembly
{
    internal class PASSEIO_COM_BASE
    {
        /// <summary>
        /// Set once in the static constructor and only read afterwards, so all wrapper instances
        /// share this one target object.
        /// </summary>
        static object _subassemblyProxy;
        static MethodInfo _DrawMethod;
        static MethodInfo _GetLogicalNamesMethod;
        static MethodInfo _GetInputParametersMethod;
        static MethodInfo _GetOutputParametersMethod;

        static PASSEIO_COM_BASE()
        {
            _subassemblyProxy = null;
            _DrawMethod = null;
            _GetLogicalNamesMethod = null;
            _GetInputParametersMethod = null;
            _GetOutputParametersMethod = null;

            // The output DLL goes beside this assembly, while the template is looked up beside the
            // host executable, and the two directories can differ.
            string processPath = Path.GetDirectoryName(Assembly.GetExecutingAssembly().Location);
            string proxyDllFile = Path.Combine(processPath, "e35fa9034dd842809bf1cad069039ded_Proxy.dll");
            string proxySourceFile = Path.GetDirectoryName(Application.ExecutablePath);
            proxySourceFile = Path.Combine(proxySourceFile, "ProxyDllTemplate.tpl");

            bool bNeedRecompile = false;
            if (File.Exists(proxyDllFile) == false)
            {
                bNeedRecompile = true;
            }
            else 
            {
                if (File.Exists(proxySourceFile))
                {
                    DateTime dtModifyProxyDllFile = File.GetLastWriteTime(proxyDllFile);
                    DateTime dtModifyProxySourceFile = File.GetLastWriteTime(proxySourceFile);

                    // Example: if the DLL was written before the template was last edited, its
                    // timestamp is earlier, so the helper is rebuilt from the newer template.
                    if (dtModifyProxyDllFile < dtModifyProxySourceFile)
                        bNeedRecompile = true;
                }
                else
                {
                    //this maybe happen when this dll is not under acad production path.
                    // The helper already built is then loaded as it is.
                }
            }

            if (bNeedRecompile)
            {
                // This also runs when the DLL is missing, so in that case the template must exist
                // or reading it throws.
                string proxySourceCodes = File.ReadAllText(proxySourceFile);
                proxySourceCodes = proxySourceCodes.Replace("%SubassemblyClassName_Proxy%", "PASSEIO_COM_BASE");
                proxySourceCodes = proxySourceCodes.Replace("%XamlFileName_Proxy%", "e35fa9034dd842809bf1cad069039ded");
                proxySourceCodes = proxySourceCodes.Replace("%Version_Proxy%", "13.3.641.0");
                string[] referencedAssemblies = {"System.Windows.Forms.dll", "Microsoft.CSharp.dll", "System.dll"};

                // The stale DLL is removed before compiling so that the compiler can write a fresh
                // file to the same path.
                if (File.Exists(proxyDllFile))
                    File.Delete(proxyDllFile);
                CompileCodes(proxySourceCodes, referencedAssemblies, proxyDllFile);
            }

            // This runs after any rebuild, so it always loads the DLL now on disk.
            InitializeMethods(proxyDllFile);
        }

        static void InitializeMethods(string dllFile)
        {
            try 
            { 
                Assembly subassemblyProxyAssembly = Assembly.LoadFrom(dllFile);

                // Passing true makes GetType throw when the type is absent, and the catch below
                // reports that as a load failure for this file.
                Type subassemblyProxyType = subassemblyProxyAssembly.GetType("Autodesk.SubassemblyComposer.CivilRuntime.PASSEIO_COM_BASE", true);

                // A name that matches no public method leaves its field null, and the failure then
                // shows up only when the matching wrapper is called.
                _DrawMethod = subassemblyProxyType.GetMethod("Draw");
                _GetLogicalNamesMethod = subassemblyProxyType.GetMethod("GetLogicalNames");
                _GetInputParametersMethod = subassemblyProxyType.GetMethod("GetInputParameters");
                _GetOutputParametersMethod = subassemblyProxyType.GetMethod("GetOutputParameters");
                _subassemblyProxy = Activator.CreateInstance(subassemblyProxyType);
            }
            catch (Exception ex)
            {
                throw new System.ApplicationException("Failed to load assembly " + dllFile + "!", ex);
            }
        }

        static void CompileCodes(string sourceCodes, string[] assembliesReferenced, string outputDLLPath)
        {
            // The true argument requests debug information, and turning off GenerateExecutable
            // makes the compiler produce a library.
            System.CodeDom.Compiler.CompilerParameters cplrParams = new System.CodeDom.Compiler.CompilerParameters(assembliesReferenced, outputDLLPath, true);
            cplrParams.GenerateExecutable = false;

            using (Microsoft.CSharp.CSharpCodeProvider cSharpCodeProvider = new Microsoft.CSharp.CSharpCodeProvider())
            {
                System.CodeDom.Compiler.CompilerResults cmpRes = cSharpCodeProvider.CompileAssemblyFromSource(cplrParams, sourceCodes);

                if (cmpRes.Errors.HasErrors)
                {
                    // The compiler's error collection is appended to the message so that the
                    // failing template lines can be traced.
                    throw new System.ApplicationException("Failed to compile assembly from source!" + cmpRes.Errors.ToString());
                }
            }
        }

        /// <summary>
        /// Each wrapper passes no arguments and discards any return value. Exceptions raised by the
        /// target arrive wrapped in TargetInvocationException.
        /// </summary>
        public void Draw()
        {
            _DrawMethod.Invoke(_subassemblyProxy, null);
        }

        public void GetLogicalNames()
        {
            _GetLogicalNamesMethod.Invoke(_subassemblyProxy, null);
        }

        public void GetOutputParameters()
        {
            _GetOutputParametersMethod.Invoke(_subassemblyProxy, null);
        }

        public void GetInputParameters()
        {
            _GetInputParametersMethod.Invoke(_subassemblyProxy, null);
        }
    }
}
