// Stand-in for ProxyDllTemplate.tpl, the template Civil 3D ships beside its program. A subassembly
// fills in %SubassemblyClassName_Proxy%, %XamlFileName_Proxy% and %Version_Proxy% and compiles it
// into its helper; each action prints one line, so that a run shows what was built.
namespace Autodesk.SubassemblyComposer.CivilRuntime
{
    public class %SubassemblyClassName_Proxy%
    {
        public void GetLogicalNames() { Print("GetLogicalNames"); }

        public void GetInputParameters() { Print("GetInputParameters"); }

        public void GetOutputParameters() { Print("GetOutputParameters"); }

        public void Draw() { Print("Draw"); }

        static void Print(string action)
        {
            System.Console.WriteLine("%SubassemblyClassName_Proxy% " + action + " %XamlFileName_Proxy%.xaml %Version_Proxy%");
        }
    }
}
