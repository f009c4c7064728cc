// Stand-in for the Civil 3D program. With a drawing, a plug-in's DLL and a command name it opens the
// drawing as the active document, loads the DLL and runs the method whose CommandMethod bears that
// name, as typing the command does. With a subassembly's DLL and its class's full name it creates
// the class and calls its four actions, as Civil 3D does when it draws a subassembly.
using System;
using System.Linq;
using System.Reflection;
using Autodesk.AutoCAD.Runtime;

namespace Civil3D
{
    public static class Program
    {
        [STAThread]
        public static void Main(string[] args)
        {
            if (args.Length == 3)
            {
                Autodesk.AutoCAD.ApplicationServices.Application.DocumentManager.Open(args[0]);
                RunCommand(Assembly.LoadFrom(args[1]), args[2]);
            }
            else if (args.Length == 2)
            {
                Type type = Assembly.LoadFrom(args[0]).GetType(args[1], true);
                object subassembly = Activator.CreateInstance(type, true);
                foreach (string action in new[] { "GetLogicalNames", "GetInputParameters", "GetOutputParameters", "Draw" })
                    type.GetMethod(action).Invoke(subassembly, null);
            }
            else
            {
                Console.Error.WriteLine("usage: Civil3D.exe DRAWING PLUGIN.dll COMMAND | Civil3D.exe SUBASSEMBLY.dll CLASS");
                Environment.Exit(2);
            }
        }

        public static void RunCommand(Assembly plugin, string command)
        {
            MethodInfo method = plugin.GetTypes().SelectMany(t => t.GetMethods())
                .Single(m => m.GetCustomAttributes<CommandMethodAttribute>().Any(a => a.GlobalName == command));
            method.Invoke(method.IsStatic ? null : Activator.CreateInstance(method.DeclaringType), null);
        }
    }
}
