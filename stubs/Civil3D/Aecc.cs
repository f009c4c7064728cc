// Stand-in for Civil 3D's COM objects (Autodesk.AECC.Interop): the application, its documents, sites
// and alignments, read from the stand-in's drawing file. Only the members the plug-in calls; an
// alignment is a chain of tangents and circular arcs, and its points are computed along them.
using System;
using System.Collections.Generic;
using System.Globalization;
using System.Linq;
using System.Runtime.InteropServices;
using System.Xml.Linq;
using Autodesk.AECC.Interop.Land;

namespace Autodesk.AECC.Interop.UiLand
{
    [ProgId("AeccXUiLand.AeccApplication.13.3")]
    public class AeccApplication
    {
        // The program's folder, as Civil 3D's Path is its own.
        public string Path { get; } = System.IO.Path.GetDirectoryName(typeof(AeccApplication).Assembly.Location);

        public AeccDocument ActiveDocument
        {
            get { return AutoCAD.ApplicationServices.Application.DocumentManager.MdiActiveDocument.CivilDocument; }
        }
    }

    public class AeccDocument
    {
        public AeccAlignments AlignmentsSiteless { get; } = new AeccAlignments();
        public AeccDatabase Database { get; } = new AeccDatabase();

        internal static AeccDocument Read(XElement drawing)
        {
            var document = new AeccDocument();
            document.AlignmentsSiteless.AddRange(drawing.Elements("alignment").Select(AeccAlignment.Read));
            foreach (XElement site in drawing.Elements("site"))
            {
                var aeccSite = new AeccSite();
                aeccSite.Alignments.AddRange(site.Elements("alignment").Select(AeccAlignment.Read));
                document.Database.Sites.Add(aeccSite);
            }
            return document;
        }
    }
}

namespace Autodesk.AECC.Interop.Land
{
    public class AeccDatabase
    {
        public AeccSites Sites { get; } = new AeccSites();
    }

    public class AeccSites : List<AeccSite> { }

    public class AeccSite
    {
        public AeccAlignments Alignments { get; } = new AeccAlignments();
    }

    public class AeccAlignments : List<AeccAlignment> { }

    public class AeccAlignmentEntities : List<AeccAlignmentEntity> { }

    public class AeccAlignment
    {
        public string Name { get; set; }
        public string Description { get; set; }
        public double StartingStation { get; set; }
        public double EndingStation { get { return Entities.Last().EndingStation; } }
        public double StationIndexIncrement { get; set; }
        public AeccAlignmentEntities Entities { get; } = new AeccAlignmentEntities();

        // "E+R": E whole increments, R the metres past them, two decimals.
        public string GetStationStringWithEquations(double station)
        {
            // Station equations are not applied and the format is fixed, whereas Civil 3D applies
            // the alignment's station equations and the drawing's station format settings.
            double whole = Math.Floor(station / StationIndexIncrement);
            double rest = Math.Round(station - whole * StationIndexIncrement, 2);
            if (rest >= StationIndexIncrement)
            {
                whole += 1;
                rest = 0;
            }
            return whole.ToString(CultureInfo.InvariantCulture) + "+" + rest.ToString("0.00", CultureInfo.InvariantCulture);
        }

        // The point at a station, offset to the right of the alignment (to the left when negative).
        public void PointLocation(double station, double offset, out double easting, out double northing)
        {
            AeccAlignmentEntity entity = Entities.FirstOrDefault(e => station <= e.EndingStation) ?? Entities.Last();
            double azimuth;
            entity.Locate(station - entity.StartingStation, out easting, out northing, out azimuth);
            easting += offset * Math.Cos(azimuth);
            northing -= offset * Math.Sin(azimuth);
        }

        internal static AeccAlignment Read(XElement element)
        {
            var alignment = new AeccAlignment
            {
                Name = (string)element.Attribute("name"),
                Description = (string)element.Attribute("description") ?? "",
                StartingStation = (double)element.Attribute("startingStation"),
                StationIndexIncrement = (double)element.Attribute("stationIndexIncrement"),
            };
            double station = alignment.StartingStation;
            double easting = (double)element.Attribute("east");
            double northing = (double)element.Attribute("north");
            double azimuth = (double)element.Attribute("azimuth") * Math.PI / 180;
            foreach (XElement piece in element.Elements())
            {
                // Any element other than arc is read as a tangent; Civil 3D alignments also have
                // spiral entities, which have no type here.
                AeccAlignmentEntity entity = piece.Name == "arc"
                    ? new AeccAlignmentArc { Radius = (double)piece.Attribute("radius"), TurnsRight = (string)piece.Attribute("turn") == "right" }
                    : (AeccAlignmentEntity)new AeccAlignmentTangent();
                entity.StartingStation = station;
                entity.Length = (double)piece.Attribute("length");
                entity.StartEasting = easting;
                entity.StartNorthing = northing;
                entity.StartAzimuth = azimuth;
                entity.Locate(entity.Length, out easting, out northing, out azimuth);
                station += entity.Length;
                alignment.Entities.Add(entity);
            }
            return alignment;
        }
    }

    public abstract class AeccAlignmentEntity
    {
        public double StartingStation { get; internal set; }
        public double EndingStation { get { return StartingStation + Length; } }
        public double Length { get; internal set; }
        internal double StartEasting, StartNorthing, StartAzimuth;

        // The point and azimuth (radians, clockwise from north) at a distance from the start.
        internal abstract void Locate(double distance, out double easting, out double northing, out double azimuth);
    }

    public class AeccAlignmentTangent : AeccAlignmentEntity
    {
        internal override void Locate(double distance, out double easting, out double northing, out double azimuth)
        {
            azimuth = StartAzimuth;
            easting = StartEasting + distance * Math.Sin(azimuth);
            northing = StartNorthing + distance * Math.Cos(azimuth);
        }
    }

    public class AeccAlignmentArc : AeccAlignmentEntity
    {
        public double Radius { get; internal set; }
        internal bool TurnsRight;

        internal override void Locate(double distance, out double easting, out double northing, out double azimuth)
        {
            double turn = (TurnsRight ? 1 : -1) * distance / Radius;
            double chord = 2 * Radius * Math.Sin(Math.Abs(turn) / 2);
            easting = StartEasting + chord * Math.Sin(StartAzimuth + turn / 2);
            northing = StartNorthing + chord * Math.Cos(StartAzimuth + turn / 2);
            azimuth = StartAzimuth + turn;
        }
    }
}
