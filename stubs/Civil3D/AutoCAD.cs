// Stand-in for AutoCAD, the CAD system under Civil 3D: only the members the plug-in calls.
// A drawing is the stand-in's plain XML file (see Exemplo.xml); opening it makes it the active document.
using System;
using System.Linq;
using System.Runtime.InteropServices;
using System.Xml.Linq;
using Autodesk.AECC.Interop.UiLand;

namespace Autodesk.AutoCAD.ApplicationServices
{
    public static class Application
    {
        public static DocumentCollection DocumentManager { get { return Core.Application.DocumentManager; } }

        public static object AcadApplication { get; } = new Interop.AcadApplication();

        public static System.Windows.Forms.DialogResult ShowModalDialog(System.Windows.Forms.Form formToShow)
        {
            return formToShow.ShowDialog();
        }
    }

    public class DocumentCollection
    {
        public Document MdiActiveDocument { get; private set; }

        // Reads a drawing file and makes it the active document.
        public Document Open(string fileName)
        {
            // The drawing is read as XML here, whereas AutoCAD opens DWG files.
            XElement drawing = XDocument.Load(fileName).Root;
            var units = (DatabaseServices.UnitsValue)Enum.Parse(typeof(DatabaseServices.UnitsValue), (string)drawing.Attribute("units"));
            MdiActiveDocument = new Document(System.IO.Path.GetFullPath(fileName), new DatabaseServices.Database(units), AeccDocument.Read(drawing));
            return MdiActiveDocument;
        }
    }

    public class Document
    {
        internal Document(string name, DatabaseServices.Database database, AeccDocument civilDocument)
        {
            Name = name;
            Database = database;
            CivilDocument = civilDocument;
        }

        public string Name { get; }
        public DatabaseServices.Database Database { get; }
        internal AeccDocument CivilDocument { get; }
    }
}

namespace Autodesk.AutoCAD.ApplicationServices.Core
{
    public static class Application
    {
        public static DocumentCollection DocumentManager { get; } = new DocumentCollection();
    }
}

namespace Autodesk.AutoCAD.DatabaseServices
{
    /// <summary>
    /// Only Feet and Meters are defined, with AutoCAD's numbers, so parsing any other unit name
    /// throws; AutoCAD's enum has many more, such as Inches and Millimeters.
    /// </summary>
    public enum UnitsValue { Feet = 2, Meters = 6 }

    public class Database
    {
        internal Database(UnitsValue insunits) { Insunits = insunits; }

        public UnitsValue Insunits { get; }
    }
}

namespace Autodesk.AutoCAD.Runtime
{
    public class Exception : System.Exception
    {
        public Exception(string message) : base(message) { }
    }

    [AttributeUsage(AttributeTargets.Method)]
    public class CommandMethodAttribute : Attribute
    {
        public CommandMethodAttribute(string globalName) { GlobalName = globalName; }

        public string GlobalName { get; }
    }
}

namespace Autodesk.AutoCAD.Interop
{
    public class AcadApplication
    {
        // As COM would, creates the object of this program whose ProgId is asked for.
        public object GetInterfaceObject(string progId)
        {
            Type type = GetType().Assembly.GetTypes().FirstOrDefault(t =>
                t.GetCustomAttributes(typeof(ProgIdAttribute), false).Cast<ProgIdAttribute>().Any(a => a.Value == progId));
            if (type == null)
                throw new COMException("Problem in loading application " + progId);
            return Activator.CreateInstance(type);
        }
    }
}
