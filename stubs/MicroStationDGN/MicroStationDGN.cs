// Stand-in for MicroStation and its COM automation library (namespace MicroStationDGN).
// The CAD host is not rebuilt: this keeps the elements that GeotechPlotLibrary and PelvaDex
// add to a design file's models (kind, level, colour, style, weight, points, text) and
// SaveAs/Close write them, one element a line, as a plain text listing to the named file.
using System;
using System.Collections.Generic;
using System.Globalization;
using System.IO;
using System.Linq;

namespace MicroStationDGN
{
    public enum MsdTextJustification { msdTextJustificationLeftCenter, msdTextJustificationCenterCenter, msdTextJustificationRightCenter, msdTextJustificationCenterBottom }
    public enum MsdFontType { msdFontTypeMicroStation }
    public enum MsdV7Action { msdV7ActionWorkmode, msdV7ActionReadOnly }
    public enum MsdConversionMode { msdConversionModeNone, msdConversionModeAlways }
    public enum MsdDesignFileFormat { msdDesignFileFormatV8 }
    public enum MsdElementType { msdElementTypeCellHeader, msdElementTypeLine, msdElementTypeLineString, msdElementTypeEllipse, msdElementTypeText }
    public enum MsdDrawingMode { msdDrawingModeNormal }
    public enum MsdFillMode { msdFillModeNotFilled }
    public enum MsdXDatumType { msdXDatumTypeString, msdXDatumTypeInt32 }

    public struct Point3d
    {
        public double X, Y, Z;
        public override string ToString()
        {
            return string.Format(CultureInfo.InvariantCulture, "({0:0.###},{1:0.###})", X, Y);
        }
    }

    public struct Matrix3d
    {
        public Point3d RowX, RowY, RowZ;
        public Point3d Apply(Point3d p)
        {
            Point3d r;
            r.X = RowX.X * p.X + RowX.Y * p.Y + RowX.Z * p.Z;
            r.Y = RowY.X * p.X + RowY.Y * p.Y + RowY.Z * p.Z;
            r.Z = RowZ.X * p.X + RowZ.Y * p.Y + RowZ.Z * p.Z;
            return r;
        }
    }

    public struct Transform3d
    {
        public Point3d RowX, RowY, RowZ;
        public double TranslationX, TranslationY, TranslationZ;
        public Point3d Apply(Point3d p)
        {
            Matrix3d m = new Matrix3d { RowX = RowX, RowY = RowY, RowZ = RowZ };
            Point3d r = m.Apply(p);
            r.X += TranslationX; r.Y += TranslationY; r.Z += TranslationZ;
            return r;
        }
    }

    public class Font { public string Name; }
    public class Fonts
    {
        public Font Find(MsdFontType type, string name, Font missing) { return new Font { Name = name }; }
    }

    public class LineStyle { public int Number; }
    public class LineStyles
    {
        public LineStyle this[object index] { get { return new LineStyle { Number = Convert.ToInt32(index) }; } }
    }

    public class Level { public string Name; public int Number; }
    public class Levels : List<Level>
    {
        public Level Find(string name, Level missing = null) { return this.FirstOrDefault(l => l.Name == name); }
        public Level FindByNumber(int number)
        {
            Level level = this.FirstOrDefault(l => l.Number == number);
            if (level == null) Add(level = new Level { Name = "Level " + number, Number = number });
            return level;
        }
        /// <summary>
        /// Does nothing in this stub, whereas MicroStation writes changes to the level table into
        /// the design file.
        /// </summary>
        public void Rewrite() { }
    }

    public class View
    {
        public bool IsOpen;
        /// <summary>
        /// Fitting leaves every view unchanged here, whereas MicroStation fits the view to the
        /// design's elements.
        /// </summary>
        public void Fit(bool all) { }
    }
    public class Views
    {
        readonly Dictionary<int, View> views = new Dictionary<int, View>();
        public View this[int index] { get { if (!views.ContainsKey(index)) views[index] = new View(); return views[index]; } }
    }

    public class TextStyle
    {
        public double Width, Height;
        public MsdTextJustification Justification;
        public Font Font;
    }

    public class XDataObject
    {
        readonly List<object> data = new List<object>();
        public int Count { get { return data.Count; } }
        public void DeleteEntry(int index) { data.RemoveAt(index); }
        public void AppendXDatum(MsdXDatumType type, object value) { data.Add(value); }
    }

    public class Element
    {
        public MsdElementType Type;
        public int Color = -1;
        public int LineWeight;
        public Level Level;
        public LineStyle LineStyle;
        public List<Point3d> Points = new List<Point3d>();
        readonly Dictionary<string, XDataObject> xdata = new Dictionary<string, XDataObject>();

        public bool IsValid { get { return true; } }
        public TextElement AsTextElement { get { return (TextElement)this; } }
        public XDataObject GetXData1(string application)
        {
            return xdata.ContainsKey(application) ? xdata[application] : new XDataObject();
        }
        public void SetXData1(string application, XDataObject data) { xdata[application] = data; }

        public virtual void Transform(ref Transform3d transform)
        {
            for (int i = 0; i < Points.Count; i++) Points[i] = transform.Apply(Points[i]);
        }
        public void Move(ref Point3d offset)
        {
            Transform3d t = Translation(offset.X, offset.Y, offset.Z);
            Transform(ref t);
        }
        public void Mirror(ref Point3d start, ref Point3d end)
        {
            // reflection of the XY plane about the line through start and end
            double dx = end.X - start.X, dy = end.Y - start.Y, len2 = dx * dx + dy * dy;
            double a = (dx * dx - dy * dy) / len2, b = 2 * dx * dy / len2;
            Transform3d t = new Transform3d();
            t.RowX = new Point3d { X = a, Y = b };
            t.RowY = new Point3d { X = b, Y = -a };
            t.RowZ = new Point3d { Z = 1 };
            t.TranslationX = start.X - a * start.X - b * start.Y;
            t.TranslationY = start.Y - b * start.X + a * start.Y;
            Transform(ref t);
        }
        /// <summary>
        /// Does nothing here because elements live only in memory, whereas MicroStation writes the
        /// changed element back to the design file.
        /// </summary>
        public void Rewrite() { }
        public void Redraw(MsdDrawingMode mode) { }

        internal static Transform3d Translation(double x, double y, double z)
        {
            return new Transform3d
            {
                RowX = new Point3d { X = 1 }, RowY = new Point3d { Y = 1 }, RowZ = new Point3d { Z = 1 },
                TranslationX = x, TranslationY = y, TranslationZ = z
            };
        }

        internal virtual string Describe()
        {
            return string.Format(CultureInfo.InvariantCulture, "{0} level={1} color={2} style={3} weight={4} points={5}",
                Type.ToString().Replace("msdElementType", ""), Level == null ? "" : Level.Name, Color,
                LineStyle == null ? 0 : LineStyle.Number, LineWeight, string.Join(" ", Points));
        }
    }

    public class LineElement : Element { }
    public class EllipseElement : Element
    {
        public double PrimaryRadius, SecondaryRadius;
        internal override string Describe()
        {
            return base.Describe() + string.Format(CultureInfo.InvariantCulture, " radius={0:0.###}", PrimaryRadius);
        }
    }
    public class TextElement : Element
    {
        public string Text;
        public bool IsViewIndependent;
        public TextStyle TextStyle = new TextStyle();
        public Point3d Origin { get { return Points[0]; } }
        internal override string Describe()
        {
            return base.Describe() + string.Format(CultureInfo.InvariantCulture, " height={0:0.###} text=\"{1}\"", TextStyle.Height, Text);
        }
    }
    public class CellElement : Element
    {
        public string Name;
        public List<Element> Elements = new List<Element>();
        public Point3d Scale;
        public override void Transform(ref Transform3d transform)
        {
            base.Transform(ref transform);
            foreach (Element e in Elements) e.Transform(ref transform);
        }
        public void ScaleUniform(ref Point3d origin, double scale)
        {
            Transform3d t = Translation(origin.X * (1 - scale), origin.Y * (1 - scale), 0);
            t.RowX.X = t.RowY.Y = scale;
            Transform(ref t);
        }
        internal override string Describe()
        {
            string s = base.Describe() + " name=" + Name;
            foreach (Element e in Elements) s += Environment.NewLine + "  " + e.Describe().Replace(Environment.NewLine, Environment.NewLine + "  ");
            return s;
        }
    }

    public class Attachment
    {
        public Point3d Offset;
        public void Move(ref Point3d offset, bool undo) { Offset.X += offset.X; Offset.Y += offset.Y; }
        public void Redraw(MsdDrawingMode mode) { }
        public void Rewrite() { }
    }
    public class Attachments
    {
        readonly Dictionary<string, Attachment> attachments = new Dictionary<string, Attachment>();
        public Attachment this[object name]
        {
            get { string key = name.ToString(); if (!attachments.ContainsKey(key)) attachments[key] = new Attachment(); return attachments[key]; }
        }
    }

    public class ElementScanCriteria
    {
        internal readonly List<MsdElementType> Types = new List<MsdElementType>();
        public void ExcludeNonGraphical() { }
        public void ExcludeAllTypes() { Types.Clear(); }
        public void IncludeType(MsdElementType type) { Types.Add(type); }
    }

    public class ElementEnumerator
    {
        readonly List<Element> elements;
        int index = -1;
        internal ElementEnumerator(List<Element> elements) { this.elements = elements; }
        public bool MoveNext() { return ++index < elements.Count; }
        public Element Current { get { return elements[index]; } }
    }

    public class ModelReference
    {
        public string Name;
        public DesignFile DesignFile;
        public List<Element> Elements = new List<Element>();
        public Attachments Attachments = new Attachments();
        public double UORsPerSubUnit = 1000;
        public Levels Levels { get { return DesignFile.Levels; } }
        public void AddElement(Element element) { Elements.Add(element); }
        public void AddElements(ref Array elements) { foreach (Element e in elements) AddElement(e); }
        public ElementEnumerator Scan(ElementScanCriteria criteria)
        {
            return new ElementEnumerator(Elements.Where(e => criteria.Types.Contains(e.Type)).ToList());
        }
        public void Activate() { DesignFile.Active = this; }
    }

    public class ModelReferences : List<ModelReference>
    {
        internal DesignFile DesignFile;
        public ModelReference this[object name]
        {
            get
            {
                ModelReference model = this.FirstOrDefault(m => m.Name == name.ToString());
                if (model == null) Add(model = new ModelReference { Name = name.ToString(), DesignFile = DesignFile });
                return model;
            }
        }
    }

    public class DesignFile
    {
        public string FullName;
        public MsdDesignFileFormat Format = MsdDesignFileFormat.msdDesignFileFormatV8;
        public ModelReferences Models;
        public Levels Levels = new Levels();
        public Fonts Fonts = new Fonts();
        public LineStyles LineStyles = new LineStyles();
        public Views Views = new Views();
        internal ModelReference Active;

        internal DesignFile(string fullName)
        {
            FullName = fullName;
            Models = new ModelReferences { DesignFile = this };
            Active = Models["Default"];
        }
        public Level AddNewLevel(string name)
        {
            Level level = new Level { Name = name, Number = Levels.Count + 100 };
            Levels.Add(level);
            return level;
        }
        public void SaveAs(string fileName, bool overwrite, MsdDesignFileFormat format)
        {
            using (StreamWriter w = new StreamWriter(fileName))
            {
                w.WriteLine("# design file listing");
                foreach (ModelReference m in Models)
                    foreach (Element e in m.Elements)
                        w.WriteLine("model=" + m.Name + " " + e.Describe());
            }
        }
        public void Close() { SaveAs(FullName, true, Format); }
    }

    public class Application
    {
        public bool Visible;
        public DesignFile ActiveDesignFile;
        public string AttachedCellLibrary;
        public ModelReference ActiveModelReference { get { return ActiveDesignFile.Active; } }

        public DesignFile OpenDesignFile(string fileName, bool readOnly, MsdV7Action action)
        {
            if (!File.Exists(fileName)) throw new FileNotFoundException("Design file not found", fileName);
            return ActiveDesignFile = new DesignFile(fileName);
        }
        public void AttachCellLibrary(string fileName, MsdConversionMode mode)
        {
            if (!File.Exists(fileName)) throw new FileNotFoundException("Cell library not found", fileName);
            AttachedCellLibrary = fileName;
        }
        public void DetachCellLibrary() { AttachedCellLibrary = null; }
        public void SaveSettings() { }
        /// <summary>
        /// Only drops the active design file here, whereas MicroStation's Quit closes the
        /// application.
        /// </summary>
        public void Quit() { ActiveDesignFile = null; }
        public object CreateObjectInMicroStation(string className)
        {
            return Activator.CreateInstance(typeof(Application).Assembly.GetType(className, true));
        }

        public Matrix3d Matrix3dIdentity() { return Matrix3dFromScale(1); }
        public Matrix3d Matrix3dFromScale(double scale)
        {
            return new Matrix3d { RowX = new Point3d { X = scale }, RowY = new Point3d { Y = scale }, RowZ = new Point3d { Z = scale } };
        }
        /// <summary>
        /// The axis argument is ignored, so the rotation is always about Z, whereas MicroStation
        /// rotates about the axis it is given.
        /// </summary>
        public Matrix3d Matrix3dFromAxisAndRotationAngle(int axis, double radians)
        {
            double c = Math.Cos(radians), s = Math.Sin(radians);
            return new Matrix3d { RowX = new Point3d { X = c, Y = -s }, RowY = new Point3d { X = s, Y = c }, RowZ = new Point3d { Z = 1 } };
        }
        public Transform3d Transform3dFromMatrix3dPoint3d(ref Matrix3d matrix, ref Point3d point)
        {
            return new Transform3d { RowX = matrix.RowX, RowY = matrix.RowY, RowZ = matrix.RowZ, TranslationX = point.X, TranslationY = point.Y, TranslationZ = point.Z };
        }
        public Transform3d Transform3dFromTransform3dTimesMatrix3d(ref Transform3d transform, ref Matrix3d matrix)
        {
            Matrix3d rows = new Matrix3d { RowX = transform.RowX, RowY = transform.RowY, RowZ = transform.RowZ };
            Matrix3d columns = new Matrix3d
            {
                RowX = new Point3d { X = matrix.RowX.X, Y = matrix.RowY.X, Z = matrix.RowZ.X },
                RowY = new Point3d { X = matrix.RowX.Y, Y = matrix.RowY.Y, Z = matrix.RowZ.Y },
                RowZ = new Point3d { X = matrix.RowX.Z, Y = matrix.RowY.Z, Z = matrix.RowZ.Z }
            };
            Transform3d r = transform;
            r.RowX = columns.Apply(rows.RowX);
            r.RowY = columns.Apply(rows.RowY);
            r.RowZ = columns.Apply(rows.RowZ);
            return r;
        }

        /// <summary>
        /// The template is ignored, so new lines keep default colour, level and style, whereas
        /// MicroStation takes these from a template element when one is given.
        /// </summary>
        public LineElement CreateLineElement1(Element template, ref Array vertices)
        {
            LineElement line = new LineElement();
            line.Points.AddRange(vertices.Cast<Point3d>());
            line.Type = line.Points.Count > 2 ? MsdElementType.msdElementTypeLineString : MsdElementType.msdElementTypeLine;
            return line;
        }
        public EllipseElement CreateEllipseElement2(Element template, ref Point3d origin, double primaryRadius, double secondaryRadius, ref Matrix3d rotation, MsdFillMode fill)
        {
            EllipseElement ellipse = new EllipseElement { Type = MsdElementType.msdElementTypeEllipse, PrimaryRadius = primaryRadius, SecondaryRadius = secondaryRadius };
            ellipse.Points.Add(origin);
            return ellipse;
        }
        public TextElement CreateTextElement1(Element template, string text, ref Point3d origin, ref Matrix3d rotation)
        {
            TextElement element = new TextElement { Type = MsdElementType.msdElementTypeText, Text = text };
            element.Points.Add(origin);
            return element;
        }
        public CellElement CreateCellElement1(string name, ref Array elements, ref Point3d origin, bool isPointCell)
        {
            CellElement cell = new CellElement { Type = MsdElementType.msdElementTypeCellHeader, Name = name };
            cell.Points.Add(origin);
            cell.Elements.AddRange(elements.Cast<Element>());
            return cell;
        }
        /// <summary>
        /// Only checks that a library is attached, and the cell comes back with no elements,
        /// whereas MicroStation reads the named cell's elements from the attached library.
        /// </summary>
        public CellElement CreateCellElement2(string cellName, ref Point3d origin, ref Point3d scale, bool trueScale, ref Matrix3d rotation)
        {
            if (AttachedCellLibrary == null) throw new InvalidOperationException("No cell library attached");
            CellElement cell = new CellElement { Type = MsdElementType.msdElementTypeCellHeader, Name = cellName, Scale = scale };
            cell.Points.Add(origin);
            return cell;
        }
    }

    public class ApplicationClass : Application { }

    public class ApplicationObjectConnectorClass
    {
        public Application Application = new ApplicationClass();
    }
}
