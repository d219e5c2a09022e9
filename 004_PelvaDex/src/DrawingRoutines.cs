using System;
using System.Windows.Forms;
using MicroStationDGN;
using System.Collections.Generic;
using System.Collections;
using System.IO;
using System.ComponentModel;
using System.Linq;

namespace PelvaDex
{
    /// <summary>
    /// All members are static and share the fields below, so only one plate is composed at a time,
    /// and values left behind by one routine (pen, origin, page sizes, plate counters) carry into
    /// the next call unless reassigned.
    /// </summary>
    public class DrawingRoutines
    {
        #region Member Variables
        /// <summary>
        /// Reused by every TransformElements call, which resets its rotation rows to identity and
        /// overwrites its translation, so no value from an earlier plate survives into the next.
        /// </summary>
        private static MicroStationDGN.Transform3d g_transVal = new Transform3d();
        /// <summary>
        /// Row of the current plate within its column, cycling 0, 1, 2; MakeDrawing advances it
        /// after each plate, and PlotBorder and TransformElements read it to place the plate number
        /// and to offset the plate vertically.
        /// </summary>
        internal static int g_iPlateRowCount = 0;
        /// <summary>
        /// Number of completed columns of plates; it grows by one each time a third plate finishes
        /// a column, and TransformElements adds it to the X offset as a one-unit gap per column.
        /// </summary>
        internal static int g_iPlateColumnCount = 0;

        /// <summary>
        /// Passed by MakeDrawing into the soil table and notes routines; both of those replace or
        /// ignore the value they receive, so it does not move any drawn element.
        /// </summary>
        public static double g_dSPACING = 1;
        /// <summary>
        /// Passed to PlotGeneralNotes, which positions its text from g_dGNOTX and g_dGNOTY instead
        /// of its argument.
        /// </summary>
        public static double g_dNOTESL = 1;

        /// <summary>
        /// Origin added by CreateText and CreateNumericString on every call, and by
        /// CreateLineString, CreateCircle and CreateTextString when their origin flag is true.
        /// PlotLegend and PlotSoilTable set both coordinates to 0, and no other shown code assigns
        /// them.
        /// </summary>
        private static double g_XOR = 0;                  //Drawing Origin
        private static double g_YOR = 0;
        private static double g_LASTX = 0;               //Last X Drawn
        private static double g_LASTY = 0;               //Last Y Drawn
        /// <summary>
        /// Index into g_sLevels that CreateLineString, CreateCircle, CreateNumericString and
        /// CreateText pass to GetLevel; callers change it just before each group of elements.
        /// </summary>
        private static int g_Level = 1;                 //Drawing Level   
        /// <summary>
        /// Line weight copied onto elements by CreateLineString, CreateCircle, CreateNumericString
        /// and CreateText.
        /// </summary>
        private static int g_Weight = 0;                //Line Weight Number
        /// <summary>
        /// Colour copied onto line strings, circles and numeric text; CreateText and
        /// CreateTextString ignore it and always use colour 4.
        /// </summary>
        private static int g_Color = 1;                 //Micro Station color number
        private static double g_UOR = 0;                 //Units of Resolution

        /// <summary>
        /// The eight offsets below are written only by CalculateWedgeBoxPositioning, from the page
        /// width and the wedge count, and are read by the notes, legend, soil table and wedge table
        /// routines.
        /// </summary>
        private static double g_dGNOTX;                    //Value for X offset for Notes
        private static double g_dGNOTY;                    //Value for Y offset for Notes
        private static double g_dSOILBX;                   //Value for X offset for Soil Table
        private static double g_dWedgeBox1StartX;         //Value for X offset for Wedge Box
        private static double g_dWedgeBox2StartX;         // Value for X offset for Wedge Box 2                
        /// <summary>
        /// Y of the wedge table body's top edge; PlotWedgeTableHeader and PlotWedgeTableData both
        /// switch their vertical layout at the 6.25 threshold on this value.
        /// </summary>
        private static double g_dWedgeBoxStartY;          //Value for Y offset for Wedge Box
        private static double g_dNOTEX;                   //Value for X offset for Notes and Legend
        private static double g_dNOTEY;                   //Value for Y offset for Notes and Legend

        //variables for draw border
        public static double g_dScaleFactor = 0;          //Vertical Scale Factor
        /// <summary>
        /// Computed in PlotBorder as the right boring station divided by the scale factor plus
        /// g_dXOffset; it is the profile width in page units and sets the page width and the tick
        /// count of the top scale.
        /// </summary>
        public static double g_dDISTA;                   //Profile Width
        /// <summary>
        /// Bottom of the elevation scales; (g_dSTH - g_dSTL) / g_dScaleFactor gives the scale
        /// height in page units, one unit per tick.
        /// </summary>
        public static double g_dSTL;                     //Scale min elev in feet
        public static double g_dXNS;                     //Flag for RSL and adjacency map on page-_iNSS1
        /// <summary>
        /// Left margin that centres the profile: PlotBorder sets it to (page width - g_dDISTA -
        /// 3.5) / 2, and every profile, scale and title X starts from 2.5 + g_dAD.
        /// </summary>
        public static double g_dAD;                      //X Offset for title block process
        /// <summary>
        /// Top of the elevation scales; MakeDrawing passes it to the profile, crossover and wedge
        /// routines, which use it to put that elevation 3 units below the top of the page.
        /// </summary>
        public static double g_dSTH;                     //Scale max Elev In feet
        /// <summary>
        /// Used by MakeDrawing as a divisor (g_dSIZE - 9) for the soil table argument, by
        /// PlotBorder for dSpace_2, and by PlotNotes.
        /// </summary>
        public static double g_dSIZE;                    //Boring Data Positions
        /// <summary>
        /// Page width, rounded by PlotBorder to a multiple of 8; also the width recorded per plate
        /// in g_PlateXSizeArray.
        /// </summary>
        public static double g_dMaxXPageSize;            //Page Sizes
        /// <summary>
        /// Page height; PlotBorder sets it to 22 on every call before drawing the frames.
        /// </summary>
        public static double g_dMaxYPageSize;
        /// <summary>
        /// Sum of the widest plate of each completed column plus the spacing from
        /// RangeScanPlot.g_dSpaceOut; TransformElements uses it as the X offset of the current
        /// column.
        /// </summary>
        public static double g_dPreviousMaxXPageSize;
        public static double g_dASCL;                    //Current Horizontal Scale
        /// <summary>
        /// Recomputed by PlotBorder as -g_dXNN / g_dScaleFactor, shifting the profile left by the
        /// start station expressed in page units.
        /// </summary>
        public static double g_dXOffset = 0;             //X Offset for title block process
        /// <summary>
        /// Distance of the right boring; when _iIFL is below 2 (below or equal to 2 for crossovers)
        /// stations are mirrored as g_dDISTB - x so the drawing reads from the other side.
        /// </summary>
        public static double g_dDISTB;                   //Station at right Boring
        /// <summary>
        /// Subtracted from elevations before they are scaled into page units and added back when an
        /// elevation is printed, so labels show true elevations.
        /// </summary>
        public static double g_dSTORE;                   //Elevation Offset 
        /// <summary>
        /// Station shown at the left end of the top scale; PlotTopScale overwrites it with g_dDISTB
        /// - 200 when _iIFL is below 2, after PlotBorder has already used it for g_dXOffset and
        /// g_dDISTA.
        /// </summary>
        public static double g_dXNN;                     //X-Adjust for right title block margin to draw STA scale
        public static bool g_bSpaceOut = false;

        //variables for drawsoiltable and PlotProfile
        public static double[] _aSOILYCOORD = new double[16];
        /// <summary>
        /// PlotSoilTable moves this by +1 or -1 on every call depending on
        /// DataFileParser.BorderValues[7], so the value accumulates across plates.
        /// </summary>
        public static double _dSOILXCOORD;                //CorrForPlate
        /// <summary>
        /// Station of the first vertical; used to place the VERT markers and the stratum labels in
        /// the profile area.
        /// </summary>
        public static double g_dBoringLocation1;
        /// <summary>
        /// Station of the second vertical; when it is not greater than the first, only a single
        /// combined "VERT. 1 AND 2" marker is drawn.
        /// </summary>
        public static double g_dBoringLocation2;

        //Related to Plot of titles
        public static int _iIW;                   //Integer High/Low Water Value
        /// <summary>
        /// Side flag that controls mirroring (below 2), label justification and stratum label
        /// position (below 3), crossover arm direction (above 2) and the crown elevation marker (1
        /// or 9).
        /// </summary>
        public static int _iIFL;                  //Flood Protection Flag
        /// <summary>
        /// Soil table row count, taken in PlotSoilTable from DataFileParser.BoringLocations[3]; one
        /// row is drawn per SoilInfo entry up to this count.
        /// </summary>
        public static int _iLSTNO;                //Number of Borings
        /// <summary>
        /// 0 draws the general notes block; values below 1 also give PlotBorder five title spaces
        /// instead of six.
        /// </summary>
        public static int _iNSS2;                 //General Note Flag
        /// <summary>
        /// 1 draws the right elevation scale in place of the top distance scale and side titles.
        /// </summary>
        public static int _iNSS3;                 //Stratification Flag
        /// <summary>
        /// Right-hand side title index, 1 to 7 into PlotTitles' name table; together with _iNL
        /// equal to 5, no titles are drawn.
        /// </summary>
        public static int _iNF;                   //Top Title Flag-N-Factor
        /// <summary>
        /// Left-hand side title index, 1 to 7 into the same table as _iNF.
        /// </summary>
        public static int _iNL;                   //Top Title Flag-Distance N-Factor
        public static int _iNOTESL = 1;             //note left
        public static int _iNOTESR = 1;             //note right
        #endregion

        /// <summary>
        /// Widths of the plates placed so far in the current column; when the column fills, its
        /// largest width is added to g_dPreviousMaxXPageSize and the list is cleared.
        /// </summary>
        public static List<double> g_PlateXSizeArray = new List<double>();

        /// <summary>
        /// AddXDataToElement writes extended data only while this is not negative and
        /// g_sCurrentOperation is non-empty.
        /// </summary>
        private static int g_iCurrentRecord = 0;
        private static string g_sCurrentOperation = string.Empty;

        #region Helpers
        /// <summary>
        /// Orders Point3d values by descending Y, so after Array.Sort index 0 holds the highest
        /// point; equal Y values compare as 0 and Array.Sort is not stable, so their order is not
        /// kept.
        /// </summary>
        private class sortPointsHelper : IComparer
        {
            /// <summary>
            /// Example: a point with Y = 5 against one with Y = 3 returns -1, placing the Y = 5
            /// point first.
            /// </summary>
            int IComparer.Compare(Object a, Object b)
            {
                Point3d ptA = (Point3d)a;
                Point3d ptB = (Point3d)b;

                if (ptA.Y < ptB.Y)
                    return 1;
                else if (ptA.Y > ptB.Y)
                    return -1;
                else
                    return 0;
            }
        }

        /// <summary>
        /// Returns a new comparer each call; callers pass it to Array.Sort on Point3d arrays.
        /// </summary>
        public static IComparer sortPoints()
        {
            return (IComparer)new sortPointsHelper();
        }
        #endregion

        #region Layout & Plot Routines
        /// <summary>
        /// Builds a point in the drawing plane with Z fixed at 0; every 2D helper below goes
        /// through it.
        /// </summary>
        public static Point3d PointXY(double dX, double dY)
        {
            Point3d a = new Point3d();

            a.X = dX;
            a.Y = dY;
            a.Z = 0;

            return a;
        }

        /// <summary>
        /// Same as PointXY but keeps the caller's Z.
        /// </summary>
        private static Point3d PointXYZ(double dX, double dY, double dZ)
        {
            Point3d a = new Point3d();

            a.X = dX;
            a.Y = dY;
            a.Z = dZ;

            return a;
        }

        /// <summary>
        /// Adds the shared origin; with g_XOR and g_YOR at 0 this returns the input point
        /// unchanged.
        /// </summary>
        private static Point3d PointXYPlusOrg(double dx, double dy)
        {
            return PointXY(dx + g_XOR, dy + g_YOR);
        }

        private static Point3d LastXY()
        {
            return PointXY(g_LASTX, g_LASTY);
        }

        private static Point3d LastXYPlusOrg()
        {
            return PointXY(g_LASTX + g_XOR, g_LASTY + g_YOR);
        }

        private static Point3d Origin()
        {
            return PointXY(g_XOR, g_YOR);
        }

        /// <summary>
        /// Rotation about axis index 2, the Z axis, so text rotates within the drawing plane;
        /// callers convert degrees to radians with * Math.PI / 180 first.
        /// </summary>
        private static Matrix3d RotationMatrix(double dRadians)
        {
            return RangeScanPlot.MSApp.Matrix3dFromAxisAndRotationAngle(2, dRadians);
        }

        /// <summary>
        /// Used by CreateCircle so circles lie flat in the XY plane.
        /// </summary>
        private static Matrix3d IdentityMatrix()
        {
            return RangeScanPlot.MSApp.Matrix3dIdentity();
        }

        /// <summary>
        /// Tags an element with the current operation name and record number under the "UpliftPlot"
        /// application name.
        /// </summary>
        private static void AddXDataToElement(Element elm)
        {
            // Both conditions must hold, so nothing is written while the operation name is empty.
            if (g_iCurrentRecord > -1 &&
                g_sCurrentOperation.Length > 0)
            {
                try
                {
                    XDataObject xd = elm.GetXData1("UpliftPlot");
                    // Existing entries are deleted first so the element carries exactly one name
                    // and one record number, not values appended by an earlier call.
                    while (xd.Count > 0)
                        xd.DeleteEntry(0);

                    xd.AppendXDatum(MsdXDatumType.msdXDatumTypeString, g_sCurrentOperation);
                    xd.AppendXDatum(MsdXDatumType.msdXDatumTypeInt32, g_iCurrentRecord);
                    elm.SetXData1("UpliftPlot", xd);
                }
                catch (Exception e)
                {
                    // Failures only reach the console; the element is left as it was.
                    System.Console.WriteLine(e.Message);
                    System.Console.WriteLine(e.StackTrace);
                }
            }
        }

        /// <summary>
        /// Maps the numeric level used by the drawing code to a named level; an empty entry means
        /// GetLevel falls back to the numeric level of that number. Indexes 0 to 30 exist, so level
        /// 24 used for plate numbers, and any number of 31 or more, resolve by number only.
        /// </summary>
        private static string[] g_sLevels = {
                ""                 // 0 UNDEFINED
                ,""                // 1 wrs line widths
                ,"B-ANNO-TEXT"      // 2 GRAD-UPLF is in here
                ,"B-ANNO-TEXT"      // 3 VERT-PRO is in here
                ,"G-ANNO-TTLB"      // 4 title block text
                ,"B-DETL-GRPH"      // 5 boring profile lines
                ,"B-SECT-MCUT"      // 6 vert profile lines
                ,"C-GRAD-WATR"      // 7 WL cell & lines
                ,"B-SECT-MCUT"      // 8 WEDGE LINE
                ,"B-SECT-IDEN"      // 9 wedge circle
                ,""                // 10 NO LONGER USED
                ,"G-ANNO-LEGN"      // 11 NOTES legend
                ,"B-ANNO-KEYN"      // 12 general notes
                ,"B-TABT-GRID"      // 13 SOIL TABLE grid
                ,"B-TABT-DATA-TEXT" // 14 SOIL TABLE text
                ,"B-TABT-DATA"      // 15 SOIL DATA
                ,"B-TABT-GRID"      // 16 stratum symbol in soil table
                ,"B-TABT-GRID"      // 17 Wedge Table lines
                ,"B-TABT-DATA-TEXT" // 18 Wedge Header Text
                ,"B-TABT-DATA"      // 19 Wedge Table Data
                ,"B-TABT-DATA"      // 20 circle for wedge table
                ,"B-ANNO-SYMB"      // 21 cross over cell
                ,"G-ANNO-TEXT"      // 22 Elevation Plot Text
                ,"B-ANNO-SYMB"      // 23 stratum cell
                ,""
                ,""
                ,""
                ,""
                ,""
                ,""
                ,""
            };

        // enums for modelview MSC-element drawing
        private enum PenOp
        {
            /// <summary>
            /// Pen codes held in the data records; CreateLineString draws only DrawSolid2 and
            /// DrawDashed25 and returns null for the others, so a Move3 pair produces no element.
            /// </summary>
            SetOriginMinus2 = -2
            , SetOriginMinus3 = -3
            , DrawSolid2 = 2
            , DrawDashed25 = 25
            , Move3 = 3
        }

        /// <summary>
        /// Returns the named level from g_sLevels when one exists, creating it in the design file
        /// on first use; otherwise the numeric level. Example: GetLevel(13) finds or creates
        /// "B-TABT-GRID", while GetLevel(24) returns level number 24, which may be null if the
        /// model has none.
        /// </summary>
        private static Level GetLevel(Int32 iLevel)
        {
            // The numeric lookup runs first so there is a fallback result whenever the name
            // mapping is empty or the named level cannot be found or created.
            Level ret = RangeScanPlot.MSApp.ActiveModelReference.Levels.FindByNumber(iLevel);

            if (iLevel < g_sLevels.Length)
            {
                string sTest = g_sLevels[iLevel];
                if (!string.IsNullOrEmpty(sTest))
                {
                    // Looking up before creating keeps repeated calls for the same name from
                    // adding a duplicate level.
                    Level test = RangeScanPlot.MSApp.ActiveModelReference.Levels.Find(sTest, null);
                    if (test == null)
                    {
                        try
                        {
                            // Errors from adding the level are ignored; the second Find below
                            // decides whether the named level is used.
                            RangeScanPlot.MSApp.ActiveModelReference.DesignFile.AddNewLevel(sTest);
                            // Rewriting the level table makes the new level available to the Find
                            // that follows.
                            RangeScanPlot.MSApp.ActiveModelReference.DesignFile.Levels.Rewrite();
                        }
                        catch
                        {
                        }
                        test = RangeScanPlot.MSApp.ActiveModelReference.Levels.Find(sTest, null);
                    }
                    if (test != null)
                    {
                        return test;
                    }
                }
            }
            // Reached when the mapping is empty, out of range or the named level is still missing.
            return ret;
        }

        /// <summary>
        /// Turns a flat array of x, y pairs into one line string using the current pen. Needs at
        /// least two points; with fewer, with a Move3 pen, or on any MicroStation error it returns
        /// null, and callers that set properties on the result then throw.
        /// </summary>
        private static Element CreateLineString(double[] dArray, int iPen, bool bUseOrg)
        {
            List<Point3d> ptList = new List<Point3d>();
            // The index steps by two at the bottom of the loop, so each pass reads one pair; with
            // an odd-length array the last lone X throws on dArray[i + 1], that exception is
            // swallowed and the value is skipped.
            for (int i = 0; i < dArray.Length;)
            {
                try
                {
                    // bUseOrg false keeps the coordinates unchanged, as cell builders do when they
                    // pass coordinates that already include their own position.
                    if (bUseOrg)
                    {
                        ptList.Add(DrawingRoutines.PointXY(dArray[i] + g_XOR, dArray[i + 1] + g_YOR));
                    }
                    else
                    {
                        ptList.Add(DrawingRoutines.PointXY(dArray[i], dArray[i + 1]));
                    }
                }
                catch (Exception er)
                {
                }
                i += 2;
            }

            try
            {
                // A single point cannot form a line element, so such input returns null.
                if (ptList.Count > 1)
                {
                    LineElement rtn = null;

                    switch (iPen)
                    {
                        // Both drawing pens create the same geometry; they differ only in the line
                        // style chosen below.
                        case (int)PenOp.DrawSolid2:
                        case (int)PenOp.DrawDashed25:
                            {
                                // draw string
                                Array list = ptList.ToArray();
                                rtn = (LineElement)RangeScanPlot.MSApp.CreateLineElement1(null, ref list);
                            }
                            break;
                        case (int)PenOp.Move3:                            
                            break;
                    }

                    if (rtn != null)
                    {
                        // Line style index 3 of the design file for the dashed pen, index 1 for
                        // the solid pen; the same indexes are used for circles and the water line.
                        if (iPen == (int)PenOp.DrawDashed25)
                        {
                            rtn.LineStyle = RangeScanPlot.MSApp.ActiveDesignFile.LineStyles[3];
                        }
                        else
                        {
                            rtn.LineStyle = RangeScanPlot.MSApp.ActiveDesignFile.LineStyles[1];
                        }
                        rtn.Color = g_Color;
                        rtn.LineWeight = g_Weight;
                        rtn.Level = GetLevel(g_Level);
                        return (Element)rtn;
                    }
                }
            }
            catch (Exception er)
            {
            }

            return null;
        }

        /// <summary>
        /// Creates an unfilled circle whose top, not centre, lies at (dX, dY): the centre is placed
        /// dRadius lower. Example: dX = 1, dY = 2, radius 0.128 gives centre (1, 1.872), so a label
        /// centred at dY - radius sits in the middle of the circle. Returns null on any error.
        /// </summary>
        private static Element CreateCircle(double dX, double dY, double dRadius, bool bAddOrg)
        {
            try
            {
                Point3d center = DrawingRoutines.PointXY(dX + (bAddOrg ? g_XOR : 0.0), dY + (bAddOrg ? g_YOR : 0.0) - dRadius);
                Matrix3d rot = DrawingRoutines.IdentityMatrix();
                EllipseElement circle = RangeScanPlot.MSApp.CreateEllipseElement2(null, ref center, dRadius, dRadius, ref rot, MsdFillMode.msdFillModeNotFilled);
                circle.Color = g_Color;
                circle.LineStyle = RangeScanPlot.MSApp.ActiveDesignFile.LineStyles[1];
                circle.LineWeight = g_Weight;
                circle.Level = GetLevel(g_Level);
                return (Element)circle;
            }
            catch (Exception er)
            { }
            return null;
        }

        /// <summary>
        /// Formats a number as MicroStation text: iNDecPl of -1 or 0 gives no decimals, n gives n
        /// decimals. Example: 3.456 with iNDecPl 1 gives "3.5". The origin is always added and the
        /// pen supplies colour, level and weight.
        /// </summary>
        private static Element CreateNumericString(double dXX, double dYY, double dTextH, double dValue, double dRotation, int iNDecPl, MicroStationDGN.MsdTextJustification textJust)
        {
            try
            {
                string sTemp = string.Empty;

                if (iNDecPl == -1)
                    sTemp = "F0";
                else
                    sTemp = string.Format("F{0}", iNDecPl);

                // Format strings of the form Fn round to n decimals; the result is what appears on
                // the drawing.
                string sValue = dValue.ToString(sTemp);
                // Prepends a 0 when the formatted text begins with a decimal point, so a value
                // between 0 and 1 shows a leading zero.
                if (dValue > 0 && dValue < 1 && sValue.IndexOf(".") == 0)
                    sValue = "0" + sValue; //Converting to MS Decimal Point Convension

                Point3d ptText = DrawingRoutines.PointXY(dXX + g_XOR, dYY + g_YOR);//set up the text and matrix
                // The rotation argument is in degrees and converted to radians here.
                Matrix3d matrix = DrawingRoutines.RotationMatrix(dRotation * Math.PI / 180);

                TextElement number = RangeScanPlot.MSApp.CreateTextElement1(null, sValue.ToString(), ref ptText, ref matrix);
                // Height and width are (dTextH + 0.01) * 1.0638; for example dTextH 0.154 gives
                // 0.164 * 1.0638 = 0.1745. CreateText uses the same formula and CreateTextString
                // leaves out the + 0.01.
                number.TextStyle.Width = number.TextStyle.Height = (dTextH + 0.01) * 1.0638;// set the text height and width
                number.TextStyle.Justification = textJust;
                number.Color = g_Color;
                number.Level = GetLevel(g_Level);
                number.LineWeight = g_Weight;

                Font missing = null;
                // The "WORKING" font is looked up by name in the active design file on each call.
                number.TextStyle.Font = RangeScanPlot.MSApp.ActiveDesignFile.Fonts.Find(MsdFontType.msdFontTypeMicroStation, "WORKING", missing);// set the font
                return (Element)number;

            }
            catch (Exception er)
            { }
            return null;
        }

        //bIsGreek selects the symbol font, otherwise the default font is used
        private static Element CreateTextString(double dXX, double dYY, double dTextH, string sValue, double dRotation, Boolean bIsGreek, Boolean bAddOrg, MicroStationDGN.MsdTextJustification textJust)
        {
            // Creates a text element whose colour is fixed at 4 and whose level and weight are not
            // set here; callers that need a level, such as PlotProfiles and PlotWedgeTableData,
            // assign it and may override the colour afterwards. Returns null on any error.
            try
            {
                Point3d ptText = new Point3d();
                // bAddOrg false is used for text whose coordinates are later moved by a profile
                // transform or are already in the caller's frame.
                if (bAddOrg)
                    ptText = DrawingRoutines.PointXYPlusOrg(dXX, dYY);
                else
                    ptText = DrawingRoutines.PointXY(dXX, dYY);

                Matrix3d matrix = DrawingRoutines.RotationMatrix(dRotation * Math.PI / 180);

                TextElement line = RangeScanPlot.MSApp.CreateTextElement1(null, sValue, ref ptText, ref matrix);

                Font missing = null;
                // Symbol text first tries the "GREEK" font; only if that lookup throws does it try
                // "font026", and if that throws too the text keeps its default font.
                if (bIsGreek)
                {
                    //Try Greek then fall back to font026
                    try
                    {
                        line.TextStyle.Font = RangeScanPlot.MSApp.ActiveDesignFile.Fonts.Find(MsdFontType.msdFontTypeMicroStation, "GREEK", missing);// set the font
                    }
                    catch
                    {
                        try
                        {
                            line.TextStyle.Font = RangeScanPlot.MSApp.ActiveDesignFile.Fonts.Find(MsdFontType.msdFontTypeMicroStation, "font026", missing);// set the font
                        }
                        catch (Exception er)
                        {
                        }
                    }

                }
                else
                {
                    line.TextStyle.Font = RangeScanPlot.MSApp.ActiveDesignFile.Fonts.Find(MsdFontType.msdFontTypeMicroStation, "WORKING", missing);// set the font

                }
                // Size is dTextH * 1.0638 with no + 0.01, so at equal requested heights this text
                // is slightly smaller than CreateText output.
                line.TextStyle.Width = line.TextStyle.Height = dTextH * 1.0638;// set the text height and width
                line.TextStyle.Justification = textJust;
                // The fixed colour means g_Color has no effect on text made here.
                line.Color = 4;// set the color;
                return (Element)line;

            }
            catch (Exception er)
            { }
            return null;
        }

        /// <summary>
        /// Creates left-centre justified text at the given point plus the origin, in the "GREEK" or
        /// "WORKING" font; colour is always 4 while weight and level come from the pen. Returns
        /// null on any error.
        /// </summary>
        private static Element CreateText(double dXX, double dYY, double dTextH, string sValue, double dRotation, bool bIsGreek)
        {
            try
            {
                Point3d ptText = DrawingRoutines.PointXYPlusOrg(dXX, dYY);
                Matrix3d matrix = DrawingRoutines.RotationMatrix(dRotation * Math.PI / 180);
                TextElement line = RangeScanPlot.MSApp.CreateTextElement1(null, sValue, ref ptText, ref matrix);

                Font missing = null;
                if (bIsGreek)
                {                    
                    line.TextStyle.Font = RangeScanPlot.MSApp.ActiveDesignFile.Fonts.Find(MsdFontType.msdFontTypeMicroStation, "GREEK", missing);// set the font
                }
                else
                {
                    line.TextStyle.Font = RangeScanPlot.MSApp.ActiveDesignFile.Fonts.Find(MsdFontType.msdFontTypeMicroStation, "WORKING", missing);// set the font

                }
                // Example: a 0.12 height becomes (0.12 + 0.01) * 1.0638 = 0.1383.
                line.TextStyle.Width = line.TextStyle.Height = (dTextH + 0.01) * 1.0638;// set the text height and width
                line.TextStyle.Justification = MsdTextJustification.msdTextJustificationLeftCenter;
                // Setting g_Color before calling CreateText does not change the text colour; it
                // only affects line strings and circles created afterwards.
                line.Color = 4;// set the color;
                line.LineWeight = g_Weight;// set the weight;
                line.Level = GetLevel(g_Level);// set the level;
                return (Element)line;
            }
            catch (Exception er)
            { }
            return null;
        }

        /// <summary>
        /// Each record is an ArrayList of boxed values; a value that cannot be unboxed as a double,
        /// or a column past the end, yields the -99.0 sentinel.
        /// </summary>
        private static double DoubleFromRecord(ArrayList alRecords, int iRecordIndex, int iColumnIndex)
        {
            // This fetch is outside the try, so a record index out of range or a record that is
            // not an ArrayList throws to the caller instead of returning the sentinel.
            ArrayList oneRecord = (ArrayList)alRecords[iRecordIndex];

            try
            {
                // An unboxing cast needs the exact boxed type, so a boxed int or a string here
                // also falls through to -99.0.
                return (double)oneRecord[iColumnIndex];
            }
            catch
            {
                return -99.0;
            }
        }

        /// <summary>
        /// Column 0 of each record holds its DrawingOperation; anything else gives
        /// DrawingOperation.Error.
        /// </summary>
        private static DataFileParser.DrawingOperation GetRecordType(ArrayList alRecords, int iRecordIndex)
        {
            ArrayList oneRecord = (ArrayList)alRecords[iRecordIndex];

            try
            {
                return (DataFileParser.DrawingOperation)oneRecord[0];
            }
            catch
            {
                return DataFileParser.DrawingOperation.Error;
            }
        }

        /// <summary>
        /// Returns -99 when the column is missing or not a boxed int, a boxed double included.
        /// </summary>
        private static int IntFromRecord(ArrayList alRecords, int iRecordIndex, int iColumnIndex)
        {
            ArrayList oneRecord = (ArrayList)alRecords[iRecordIndex];

            try
            {
                return (int)oneRecord[iColumnIndex];
            }
            catch
            {
                return -99;
            }
        }

        /// <summary>
        /// Returns an empty string for a missing column or a null value, since ToString on null
        /// throws inside the try.
        /// </summary>
        private static string StringFromRecord(ArrayList alRecords, int iRecordIndex, int iColumnIndex)
        {
            ArrayList oneRecord = (ArrayList)alRecords[iRecordIndex];

            try
            {
                return oneRecord[iColumnIndex].ToString();
            }
            catch
            {
                return "";
            }
        }

        /// <summary>
        /// Reads point triples (x, y, pen) that start at column 3, point i taking columns 3(i+1),
        /// 3(i+1)+1 and 3(i+1)+2. Example: point 0 uses columns 3, 4, 5 and point 1 uses 6, 7, 8.
        /// The three arrays must hold at least iArrayLength entries; an exception ends filling and
        /// leaves the remaining entries as they were.
        /// </summary>
        private static void ArraysFromRecord(ArrayList alRecords, int iRecordIndex,
            ref double[] dX, ref double[] dY, ref int[] iPen, int iArrayLength)
        {
            try
            {
                for (int i = 0; i < iArrayLength; i++)
                {
                    // Missing or mistyped columns become -99 through the helpers instead of
                    // throwing, so a short record fills the tail with sentinels.
                    dX[i] = DoubleFromRecord(alRecords, iRecordIndex, ((i + 1) * 3));
                    dY[i] = DoubleFromRecord(alRecords, iRecordIndex, ((i + 1) * 3) + 1);
                    iPen[i] = IntFromRecord(alRecords, iRecordIndex, ((i + 1) * 3) + 2);
                }
            }
            catch
            {
            }
        }
        #endregion


        #region Drawing Routines
        /// <summary>
        /// Prepares MicroStation for a new plate: copies the seed file to the temp folder, opens
        /// the copy with MicroStation hidden, converts it to V8 format if needed and attaches the
        /// cell library. Returns false only if an error escapes every inner handler; the error is
        /// reported through RangeScanPlot.UpdateOutput.
        /// </summary>
        public static bool CreateDrawing(string sDataFileName, string sSeedFileName, string sCellLibraryName, ref string sWorkingFileNameP)
        {
            bool bRetValue = true;

            try
            {
                // open a working copy of the seed file
                string sWorkingFileName = "";
                // The first copy keeps the seed's file name, so it reuses the same temp path each
                // run and overwrites the previous copy.
                sWorkingFileName = Path.Combine(Path.GetTempPath(), Path.GetFileName(sSeedFileName));
                // The path is recorded before the copy is tried, so the caller's cleanup list
                // includes it even if the copy fails.
                RangeScanPlot.TemporaryFiles.Add(sWorkingFileName);
             
                try
                {
                    // Overwrite is allowed so an existing temp copy from an earlier plate is
                    // replaced.
                    File.Copy(sSeedFileName, sWorkingFileName, true);
                }
                catch (IOException iox)
                {
                    // If the fixed name cannot be written, a name built from the current tick
                    // count is used instead, which does not collide with the earlier copy.
                    sWorkingFileName = Path.Combine(Path.GetTempPath(), DateTime.Now.Ticks.ToString() + Path.GetExtension(sSeedFileName));
                    File.Copy(sSeedFileName, sWorkingFileName, true);
                    RangeScanPlot.TemporaryFiles.Add(sWorkingFileName);
                }
                // The caller receives the path before any V8 conversion below, so it holds the
                // first copy's path, not the converted file's path.
                sWorkingFileNameP = sWorkingFileName;

                DesignFile dsgFile =null;
                
                try
                {

                    // MicroStation is kept hidden while the drawing is built.
                    RangeScanPlot.MSApp.Visible = false;
                    dsgFile = RangeScanPlot.MSApp.OpenDesignFile(sWorkingFileName, false, MsdV7Action.msdV7ActionReadOnly);

                    // Only V8 files are used as is; an older format is saved under a new
                    // tick-named path as V8 and that file is reopened as the active design file.
                    if(!dsgFile.Format.Equals(MsdDesignFileFormat.msdDesignFileFormatV8))
                    {
                        // convert an older seed file to V8
                        sWorkingFileName = Path.Combine(Path.GetTempPath(), DateTime.Now.Ticks.ToString() + Path.GetExtension(sSeedFileName));

                        dsgFile.SaveAs(sWorkingFileName,true,MsdDesignFileFormat.msdDesignFileFormatV8);
                        dsgFile = RangeScanPlot.MSApp.OpenDesignFile(sWorkingFileName, false, MsdV7Action.msdV7ActionReadOnly);
                        RangeScanPlot.TemporaryFiles.Add(sWorkingFileName);
                    }
                }
                catch (Exception er)
                {
                    // If opening or converting throws, MicroStation is restarted through
                    // RangeScanPlot and the copy is opened once more, without the format check.
                    RangeScanPlot.KillUstn();
                    RangeScanPlot.OpenWithStartInfo();
                    RangeScanPlot.MSApp.Visible = false;
                    dsgFile = RangeScanPlot.MSApp.OpenDesignFile(sWorkingFileName, false, MsdV7Action.msdV7ActionReadOnly);
                }                

                try
                {
                    // Detaching first ensures only the named library supplies the cells placed
                    // later, such as the "Arrow" cell used by PlaceArrowHeadCell.
                    RangeScanPlot.MSApp.DetachCellLibrary();
                    RangeScanPlot.MSApp.AttachCellLibrary(sCellLibraryName, MsdConversionMode.msdConversionModeNone);
                }
                catch (Exception er)
                {
                    // When attaching fails and the library file exists, a tick-named copy in the
                    // temp folder is attached instead; if that fails too the error is ignored and
                    // the drawing continues without the library.
                    if (File.Exists(sCellLibraryName))
                    {
                        string cell = Path.Combine(Path.GetTempPath(),string.Format("{0}.cel", DateTime.Now.Ticks));
                        try
                        {                                                        
                            File.Copy(sCellLibraryName, cell, true);
                            RangeScanPlot.TemporaryFiles.Add(cell);
                            RangeScanPlot.MSApp.AttachCellLibrary(cell, MsdConversionMode.msdConversionModeNone);
                        }
                        catch (Exception ex)
                        {                            
                        }
                    }
                }
            }
            catch (Exception e)
            {
                // The message is shown to the user and false tells the caller not to go on with
                // this plate.
                RangeScanPlot.UpdateOutput("Error: " + e.Message);
                bRetValue = false;
            }
            return bRetValue;
        }

        /// <summary>
        /// Builds one plate and adds it to the active model. Order matters: PlotBorder sets the
        /// page size and horizontal offsets, CalculateWedgeBoxPositioning sets block positions, and
        /// the notes, soil table, profiles, crossovers, wedges and wedge table read both.
        /// Afterwards the plate counters move on so the next call is placed above or beside this
        /// plate.
        /// </summary>
        public static void MakeDrawing(string sDataFileName, string sSeedFileName, string sCellLibraryName, ArrayList alRecords,
            string sOutputFolder, BackgroundWorker bgw)
        {

            // These starting pen values are replaced by PlotBorder before it draws its first line.
            g_Color = -1;  //color of the element
            g_Weight = 2;  //width of the element
            g_Level = 4;
            // Collects every element of the plate so the whole set can be moved together and added
            // with one AddElements call.
            List<Element> colElement = new List<Element>();

            //Plot border
            colElement.AddRange(PlotBorder());            

            //Plot Wedges and other objects
            int _iDrawCount = DataFileParser.GetWedgeCount();
            // Uses the page width that PlotBorder has just computed, so this call must follow
            // PlotBorder.
            CalculateWedgeBoxPositioning(g_dMaxXPageSize, _iDrawCount);
    
                //Plot notes
                colElement.Add(PlotNotes());

                //Plot Soil Table
                colElement.Add(PlotSoilTable(-g_dSPACING / (g_dSIZE - 9)));

                //Plot Profiles
                colElement.AddRange(PlotProfiles(g_dSTH));

                //Plot Crossover points
                colElement.AddRange(PlotCrossOverPoints(g_dSTH));

                //Draw Wedges
                colElement.AddRange(PlotWedges(g_dSTH));

                //Plot Wedge Table
                colElement.Add(PlotWedgeTableData());

 
            // Transform & Re-Align
            if (colElement.Count > 0)
            {
                // The first plate (row 0, column 0) stays at the model origin; every later plate
                // is translated into its slot.
                if (g_iPlateRowCount > 0 || g_iPlateColumnCount > 0) 
                {
                    colElement = TransformElements(colElement);                    
                }
                // Null entries from failed builders remain in the list when no transform ran;
                // TransformElements drops nulls and invalid elements.
                Array list = colElement.ToArray();
                RangeScanPlot.MSApp.ActiveModelReference.AddElements(ref list);
            }

            // plates are stacked three to a column; then a new column is started
            if (g_iPlateRowCount < 2)
            {
                // Rows run 0, 1, 2; the first two plates of a column only record their width.
                g_iPlateRowCount++;
                g_PlateXSizeArray.Add(g_dMaxXPageSize);
            }
            else
            {
                // The third plate resets the row to 0 and starts a new column.
                g_iPlateRowCount = 0;
                g_iPlateColumnCount++;
                g_PlateXSizeArray.Add(g_dMaxXPageSize);
                // After sorting, the last entry is the widest plate of the column. Example: widths
                // 24, 32, 24 sort to 24, 24, 32, so the next column starts 32 + g_dSpaceOut
                // further right.
                g_PlateXSizeArray.Sort();
                // The running sum accumulates over all completed columns, so column n is placed to
                // the right of the widest plates of columns 0 to n-1.
                g_dPreviousMaxXPageSize += g_PlateXSizeArray[g_PlateXSizeArray.Count - 1];
                g_dPreviousMaxXPageSize += RangeScanPlot.g_dSpaceOut;

                // make sure column array is re-set.
                g_PlateXSizeArray.Clear();
            }
        }

        // performs transpose for plot row and set the rotation to 0
        private static List<Element> TransformElements(List<Element> elements)
        {
            // Receives the moved elements; null or invalid input elements are left out, so the
            // result can be shorter than the input.
            List<Element> retElements = new List<Element>();

            try
            {
                // Identity rows leave rotation and scale unchanged, so the transform is a pure
                // translation.
                Point3d pt = new Point3d();
                pt.X = 1;
                pt.Y = 0;
                pt.Z = 0;
                g_transVal.RowX = pt;
                pt.X = 0;
                pt.Y = 1;
                pt.Z = 0;
                g_transVal.RowY = pt;
                pt.X = 0;
                pt.Y = 0;
                pt.Z = 1;
                g_transVal.RowZ = pt;

                // stack in y
                g_transVal.TranslationY = g_dMaxYPageSize * g_iPlateRowCount + g_iPlateRowCount;
                // space in x use this for columns
                g_transVal.TranslationX = g_dPreviousMaxXPageSize + g_iPlateColumnCount;

                // Each element is moved by X = g_dPreviousMaxXPageSize + column count and Y =
                // g_dMaxYPageSize * row + row. Example: page height 22, row 2, column 0 gives Y =
                // 46, leaving a one-unit gap between stacked plates.
                foreach (Element e in elements)
                {
                    // An exception part-way through leaves the elements already moved in the
                    // result and drops the rest.
                    if (e != null)
                    {
                        if (e.IsValid)
                        {
                            e.Transform(ref g_transVal);
                            retElements.Add(e);
                        }
                    }
                }
            }
            catch (Exception er)
            {
            }

            // The returned list replaces the caller's list, so MakeDrawing adds only the elements
            // that were kept.
            return retElements;
        }

        /// <summary>
        /// Fits view 1, saves MicroStation settings and writes the active design file as "&lt;data
        /// file name&gt;.dgn" in the output folder in V8 format, then reopens and closes the
        /// working copy and sets the new file's times to now.
        /// </summary>
        public static void SaveDrawing(string sDataFileName, string sOutputFolder, string sWorkingFileName)
        {
            try
            {
                // set the working view
                RangeScanPlot.MSApp.ActiveDesignFile.Views[1].IsOpen = true;
                // The view is opened and fitted before saving so the saved file opens showing the
                // whole drawing.
                RangeScanPlot.MSApp.ActiveDesignFile.Views[1].Fit(false);


                //save the settings
                RangeScanPlot.MSApp.SaveSettings();

                // Save the file as dgn file
                string sFileName = Path.Combine(sOutputFolder, string.Format("{0}.dgn", sDataFileName));
                // Overwrite is allowed, so an existing file of the same name in the output folder
                // is replaced.
                RangeScanPlot.MSApp.ActiveDesignFile.SaveAs(sFileName, true, MsdDesignFileFormat.msdDesignFileFormatV8);
                RangeScanPlot.UpdateOutput(string.Format("Wrote file {0}", sFileName));                
                // Reopening the working copy makes it the active file again and the next line
                // closes it, leaving the saved output file not open in MicroStation.
                RangeScanPlot.MSApp.OpenDesignFile(sWorkingFileName, false, MsdV7Action.msdV7ActionReadOnly);
                RangeScanPlot.MSApp.ActiveDesignFile.Close();
                // All three timestamps are set to the current time after the save.
                File.SetLastWriteTime(sFileName, DateTime.Now);
                File.SetLastAccessTime(sFileName, DateTime.Now);
                File.SetCreationTime(sFileName, DateTime.Now);
            }
            catch (Exception e)
            {
                RangeScanPlot.UpdateOutput("Error: " + e.Message);
            }
        }

        /// <summary>
        /// Builds a "STRATUM" cell of a centred label inside a hexagon, both at level 14, with text
        /// colour 2 and outline colour 6. Returns null on any error; PlotProfiles then throws
        /// inside its outer try, which ends its profile loop.
        /// </summary>
        private static CellElement CreateStratumSymbol(Point3d pt, double dSize, double dRotation, string sText)
        {
            try
            {
                // Rotation is given in degrees about the Z axis.
                Matrix3d matrix = RangeScanPlot.MSApp.Matrix3dFromAxisAndRotationAngle(2, (dRotation * Math.PI) / 180);
                TextElement text = RangeScanPlot.MSApp.CreateTextElement1(null, sText, ref pt, ref matrix);

                // The label height equals dSize exactly; the 1.0638 factor used by the text
                // helpers is not applied.
                text.TextStyle.Width = text.TextStyle.Height = dSize;
                text.TextStyle.Justification = MsdTextJustification.msdTextJustificationCenterCenter;
                Font missing = null;
                text.TextStyle.Font = RangeScanPlot.MSApp.ActiveDesignFile.Fonts.Find(MsdFontType.msdFontTypeMicroStation, "STANDARD", missing);// set the font

                // Seven vertices at 0, 60, 120, 180, 240, 300 and back to 0 degrees around pt, at
                // radius 1.1 * dSize. Example: dSize 0.128 gives radius 0.1408 and first vertex
                // (pt.X + 0.1408, pt.Y).
                double[] dArr = new double[14]{
                                pt.X+dSize*1.1,pt.Y, pt.X+Math.Cos(Math.PI/3)*1.1*dSize, pt.Y+Math.Sin(Math.PI/3)*1.1*dSize, 
                                pt.X+Math.Cos(2*Math.PI/3)*1.1*dSize, pt.Y+Math.Sin(2*Math.PI/3)*1.1*dSize,
                                pt.X-dSize*1.1,pt.Y,
                                pt.X+Math.Cos(2*Math.PI/3)*1.1*dSize, pt.Y-Math.Sin(2*Math.PI/3)*1.1*dSize,
                                pt.X+Math.Cos(Math.PI/3)*1.1*dSize, pt.Y-Math.Sin(Math.PI/3)*1.1*dSize,
                                pt.X+dSize*1.1,pt.Y
                            };

                // bUseOrg false keeps the hexagon centred on pt; pen 2 draws it solid.
                LineElement lineElement = (LineElement)CreateLineString(dArr, 2, false);

                Element[] array = new Element[2];
                // Colour and level are set here after the helpers, replacing the pen and default
                // values they applied.
                text.Color = 2;
                lineElement.Color = 6;
                text.Level = GetLevel(14);
                lineElement.Level = GetLevel(14);
                array[0] = (Element)text;
                array[1] = (Element)lineElement;

                Array list = (Array)array;

                // The cell origin is pt, so scaling or moving the cell keeps the label at the
                // hexagon's centre.
                CellElement stratumSymbol = RangeScanPlot.MSApp.CreateCellElement1("STRATUM", ref list, ref pt, false);
                return stratumSymbol;
            }
            catch (Exception er)
            {

                // Any failure, including a null line string, ends up here.
                return null;
            }
        }

        /// <summary>
        /// Groups the elements into a named cell at the given origin and, when g_dScaleFactor is
        /// not 0, scales it uniformly by that factor about the origin. Callers in the profile code
        /// build parts in page units, and the later profile transform divides by the scale factor
        /// again, so the parts end at page size.
        /// </summary>
        private static CellElement CreateCellFromElements(List<Element> listElements, string cellName, double dOriginX, double dOriginY)
        {
            CellElement cellElement = null;

            Element[] array = new Element[listElements.Count];
            for (int i = 0; i < listElements.Count; i++)
            {
                array[i] = listElements[i];
            }
            Array list = (Array)array;
            Point3d Origin;
            Origin.X = dOriginX;
            Origin.Y = dOriginY;
            Origin.Z = (double)0;

            cellElement = RangeScanPlot.MSApp.CreateCellElement1(cellName, ref list, ref Origin, false);
            // With a scale factor of 0 the cell keeps its built size.
            if(g_dScaleFactor != 0)
                cellElement.ScaleUniform(ref Origin, DrawingRoutines.g_dScaleFactor);
            return cellElement;
        }

        /// <summary>
        /// Places the "Arrow" cell from the attached cell library, rotated by the given degrees and
        /// scaled by 1 / g_dScaleFactor.
        /// </summary>
        private static Element PlaceArrowHeadCell(Point3d ptOrigin, double rotation)
        {
            double angle = rotation * Math.PI / 180;
            Matrix3d dMatrix = RotationMatrix(angle);
            Point3d scale;
            // Example: scale factor 10 gives an arrow at 0.1 size; CreateCellFromElements then
            // scales the enclosing cell by 10, so the arrow is back to its library size before the
            // profile transform.
            scale.X = 1 / g_dScaleFactor;
            scale.Y = 1 / g_dScaleFactor;
            scale.Z = (double)1;

            // A zero scale factor makes the scale values infinite, so callers rely on PlotBorder
            // having set a non-zero factor.
            Element arrowHead = (Element)RangeScanPlot.MSApp.CreateCellElement2("Arrow", ref ptOrigin, ref scale, false, ref dMatrix);
            return arrowHead;
        }

        /// <summary>
        /// Builds the vertical markers and, for side flags 1 and 9, a crown elevation marker,
        /// placed relative to the highest point of the first profile. Returns null without drawing
        /// when that highest point lies above g_dMaxYPageSize.
        /// </summary>
        private static List<CellElement> CreateCrownInfoAndVertTextCell(Point3d[] profilePoints)
        {
            List<Element> listElements = new List<Element>();
            List<CellElement> listCells = new List<CellElement>();
            Point3d[] arr = new Point3d[profilePoints.Length];
            profilePoints.CopyTo(arr, 0);
            // Sorting a copy leaves the caller's profile array in its original order.
            Array.Sort(arr, DrawingRoutines.sortPoints());
            Point3d[] ordProfilePoints = arr;
            // After the descending sort, index 0 holds the highest profile point; its Y anchors
            // every marker and its X places the crown marker.
            double maxYInFeet = ordProfilePoints[0].Y;

            if (maxYInFeet > g_dMaxYPageSize)
                return null;

            // X of the highest point, used only by the crown elevation marker.
            double offsetX = ordProfilePoints[0].X;
            double vert1 = 0;
            double vert2 = 0;

            // Side flag below 2 mirrors both verticals from the right boring. Example: g_dDISTB
            // 300 and location 50 give vert1 = 250.
            if (_iIFL - 2 < 0)
            {
                vert1 = g_dDISTB - g_dBoringLocation1;
                vert2 = g_dDISTB - g_dBoringLocation2;
            }
            else
            {
                vert1 = g_dBoringLocation1;
                vert2 = g_dBoringLocation2;
            }

            Point3d arrowOrigin = new Point3d();
            arrowOrigin.Z = 0;
            // Arrow tips sit 0.4854 above the highest point and 0.018 right of each vertical.
            arrowOrigin.Y = maxYInFeet + 0.4854;

            // Set when two separate vertical markers are needed, so the second marker is built
            // after the first.
            bool dupVert = false;
            // Only when the second vertical lies strictly right of the first; equal or reversed
            // locations fall to the single combined marker.
            if (g_dBoringLocation2 - g_dBoringLocation1 > 0)
            {
                arrowOrigin.X = vert1 + 0.018;
                // Label starts 0.5 right of the vertical and 0.65 above the highest point, at the
                // end of the leader drawn below.
                listElements.Add(CreateTextString(vert1 + 0.5, maxYInFeet + 0.65, 0.102, "VERT. 1", 0, false, false, MsdTextJustification.msdTextJustificationLeftCenter));
                // Short vertical stroke from 0.35 to 0.6 above the highest point, at the
                // vertical's X.
                double[] dArrVert1Vert = new double[4]{
                                        vert1,maxYInFeet +0.6, vert1,maxYInFeet + 0.35
                                    };
                // Leader from the stroke's middle (0.475 up) rising 0.3 right to label height,
                // then running 0.15 along under the label.
                double[] dArrVert1Hz = new double[6]{
                                        vert1,maxYInFeet +0.475, vert1 +0.3,maxYInFeet + 0.65, vert1+ 0.45, maxYInFeet + 0.65
                                    };
                listElements.Add(CreateLineString(dArrVert1Vert, 2, false));
                listElements.Add(CreateLineString(dArrVert1Hz, 2, false));
                // The arrow points down toward the profile at -150 degrees.
                listElements.Add(PlaceArrowHeadCell(arrowOrigin, -150));

                // The cell origin is at the vertical and the highest point, so
                // CreateCellFromElements scales the marker about that point.
                listCells.Add(CreateCellFromElements(listElements, "VERT1", vert1, maxYInFeet));
                dupVert = true;
                listElements.Clear();
            }
            else
            {
                // Same geometry as the VERT. 1 marker, with a label naming both verticals.
                arrowOrigin.X = vert1 + 0.018;
                listElements.Add(CreateTextString(vert1 + 0.5, maxYInFeet + 0.65, 0.102, "VERT. 1 AND 2", 0, false, false, MsdTextJustification.msdTextJustificationLeftCenter));

                double[] dArrVert1Vert = new double[4]{
                                        vert1,maxYInFeet +0.6, vert1,maxYInFeet + 0.35
                                    };
                double[] dArrVert1Hz = new double[6]{
                                        vert1,maxYInFeet +0.475, vert1 +0.3,maxYInFeet + 0.65, vert1+ 0.45, maxYInFeet + 0.65
                                    };
                listElements.Add(CreateLineString(dArrVert1Vert, 2, false));
                listElements.Add(CreateLineString(dArrVert1Hz, 2, false));
                listElements.Add(PlaceArrowHeadCell(arrowOrigin, -150));

                listCells.Add(CreateCellFromElements(listElements, "VERT1AND2", vert1, maxYInFeet));
                listElements.Clear();
            }

            // Second marker uses the same offsets at the second vertical's X.
            if (dupVert)
            {
                arrowOrigin.X = vert2 + 0.018;
                listElements.Add(CreateTextString(vert2 + 0.5, maxYInFeet + 0.65, 0.102, "VERT. 2", 0, false, false, MsdTextJustification.msdTextJustificationLeftCenter));

                double[] dArrVert2Vert = new double[4]{
                                        vert2,maxYInFeet +0.6, vert2,maxYInFeet + 0.35
                                    };
                double[] dArrVert2Hz = new double[6]{
                                        vert2,maxYInFeet +0.475, vert2 +0.3,maxYInFeet + 0.65, vert2+ 0.45, maxYInFeet + 0.65
                                    };
                listElements.Add(CreateLineString(dArrVert2Vert, 2, false));
                listElements.Add(CreateLineString(dArrVert2Hz, 2, false));
                listElements.Add(PlaceArrowHeadCell(arrowOrigin, -150));

                listCells.Add(CreateCellFromElements(listElements, "VERT2", vert2, maxYInFeet));
                listElements.Clear();
            }
            // Crown marker: a leader rising up and left from the highest point, a short horizontal
            // at crown level and a 45-degree arrow.
            if (_iIFL == 1)
            {
                // The arrow tip sits 0.0147 left of and 0.0147 above the crown point.
                arrowOrigin.X = offsetX - 0.0147;
                arrowOrigin.Y = maxYInFeet + 0.0147;
                // Leader goes 0.3 up and left, then 0.3 further left, ending under the elevation
                // label.
                double[] arrowArr = new double[6]{
                                        offsetX,maxYInFeet, offsetX - 0.3, maxYInFeet + 0.3, offsetX - 0.6, maxYInFeet + 0.3
                                    };
                listElements.Add(CreateLineString(arrowArr, 2, false));
                double[] dArrCrownElevationLine = new double[4]{
                                        offsetX - 0.3,maxYInFeet, offsetX + 0.3, maxYInFeet
                                    };
                listElements.Add(CreateLineString(dArrCrownElevationLine, 2, false));

                listElements.Add(PlaceArrowHeadCell(arrowOrigin, -45));
                // Printed elevation adds g_dSTORE back. Example: highest point 10.5 and g_dSTORE
                // 100 give "EL. 110.50".
                string elevationText = string.Format("EL. {0:F2}", maxYInFeet + g_dSTORE);
                listElements.Add(CreateTextString(offsetX - 0.65, maxYInFeet + 0.3, 0.102, elevationText, 0, false, false, MsdTextJustification.msdTextJustificationRightCenter));
                // Overrides the fixed colour 4 that CreateTextString applied to this label.
                listElements[listElements.Count - 1].Color = 2;
                listCells.Add(CreateCellFromElements(listElements, "CROWNELEVATION", offsetX, maxYInFeet));
                listElements.Clear();

            }

            // Flag 9 builds the same crown marker as flag 1; the two blocks are identical.
            if (_iIFL == 9)
            {
                arrowOrigin.X = offsetX - 0.0147;
                arrowOrigin.Y = maxYInFeet + 0.0147;
                double[] arrowArr = new double[6]{
                                        offsetX,maxYInFeet, offsetX - 0.3, maxYInFeet + 0.3, offsetX - 0.6, maxYInFeet + 0.3
                                    };
                listElements.Add(CreateLineString(arrowArr, 2, false));
                double[] dArrCrownElevationLine = new double[4]{
                                        offsetX - 0.3,maxYInFeet, offsetX + 0.3, maxYInFeet
                                    };
                listElements.Add(CreateLineString(dArrCrownElevationLine, 2, false));

                listElements.Add(PlaceArrowHeadCell(arrowOrigin, -45));

                string elevationText = string.Format("EL. {0:F2}", maxYInFeet + g_dSTORE);
                listElements.Add(CreateTextString(offsetX - 0.65, maxYInFeet + 0.3, 0.102, elevationText, 0, false, false, MsdTextJustification.msdTextJustificationRightCenter));
                listElements[listElements.Count - 1].Color = 2;
                listCells.Add(CreateCellFromElements(listElements, "CROWNELEVATION", offsetX, maxYInFeet));
                listElements.Clear();

            }
            // Holds one or two vertical cells plus the crown cell when drawn; callers move each
            // cell with the profile transform.
            return listCells;
        }

        #region Draw Profiles
        /// <summary>
        /// Draws each soil profile from DataFileParser.GetProfileInfo through one transform that
        /// scales by 1 / g_dScaleFactor and moves the result into the border's profile area. Adds
        /// vertical and crown markers for the first profile, a water line once, an elevation label
        /// per distinct top elevation, and stratum symbols with soil text for every profile after
        /// the first. An exception ends the loop and returns what was built so far.
        /// </summary>
        private static List<Element> PlotProfiles(double dSTH)
        {
            List<Element> listElement = new List<Element>();

            try
            {
                //Exception handling for g_dSCALE
                double resolution = g_UOR / RangeScanPlot.MSApp.ActiveModelReference.UORsPerSubUnit;
                // The ratio computed on the line above is replaced by 1.0, so the scale applied
                // below depends only on g_dScaleFactor.
                resolution = 1.0;
                // With a non-positive scale factor the transform does not scale.
                if(g_dScaleFactor >0)
                    resolution = resolution / g_dScaleFactor;
                
                Point3d p;
                // 2.5 is the inner border's left edge, so profile X 0 lands at the left end of the
                // scales.
                p.X = 2.5 + g_dAD + g_dXOffset;
                // Places elevation g_dSTH 3 units below the top of the page. Example: page height
                // 22, g_dSTH 120, g_dSTORE 100, scale 10 give p.Y = 22 - 3 - 2 = 17, and a profile
                // point at Y 20 (elevation 120) maps to 17 + 20/10 = 19.
                p.Y = g_dMaxYPageSize - 3 - (dSTH - g_dSTORE) / g_dScaleFactor;
                p.Z = 0.0;
                Matrix3d identityMatrix = RangeScanPlot.MSApp.Matrix3dIdentity();
                Matrix3d scaleMatrix = RangeScanPlot.MSApp.Matrix3dFromScale(resolution);
                Transform3d translationMatrix = RangeScanPlot.MSApp.Transform3dFromMatrix3dPoint3d(ref identityMatrix, ref p);
                // Translation times scale, so each point is first scaled by resolution and then
                // shifted by p: (x, y) becomes (p.X + x * resolution, p.Y + y * resolution).
                Transform3d trans = RangeScanPlot.MSApp.Transform3dFromTransform3dTimesMatrix3d(ref translationMatrix, ref scaleMatrix);
                // write the soil profile

                Hashtable hashSoilY = new Hashtable();
                // Position of the current profile in the list; it selects the first-profile
                // markers and the SoilInfo row for the stratum label.
                int iProfIdx = 0;
                // Ensures only one water line and symbol set is drawn even when several profiles
                // match the water elevation.
                bool bWaterPlotted = false;

                // Each entry is an array of profile points in elevation units minus g_dSTORE.
                foreach (Point3d[] profileInfo in DataFileParser.GetProfileInfo)
                {
                    Array array = (Array)profileInfo;
                    // True elevation of the profile's first point, used both for the water match
                    // and for the elevation label.
                    double soilY=profileInfo[0].Y + g_dSTORE;
                    // plot profile
                    if (iProfIdx == 0)  
                    {
                        // draw cell text along vertical profile
                        List<CellElement> listCells = CreateCrownInfoAndVertTextCell(profileInfo);
                        // Null comes back when the highest point is above the page height, in
                        // which case no markers are drawn.
                        if (listCells != null)
                        {
                            foreach (CellElement cell in listCells)
                            {
                                cell.Transform(ref trans);
                                listElement.Add((Element)cell);
                            }
                        }
                    }

                    // The profile line uses level 6 and colour 6, and its default line style.
                    LineElement element = RangeScanPlot.MSApp.CreateLineElement1(null, ref array);
                    element.Transform(ref trans);
                    element.Level = GetLevel(6);
                    element.Color = 6;
                    listElement.Add((Element)element);

                    // plot water surface
                    if (((double)_iIW) == soilY)
                    {
                        // Runs for the first profile whose first-point elevation equals _iIW
                        // exactly; the line runs at the Y of point 1, from point 1's X to the last
                        // point's X.
                        if (!bWaterPlotted)
                        {
                            Point3d water = new Point3d();
                            water.Y = (double)profileInfo[1].Y;
                            water.X = (double)profileInfo[1].X;
                            water.Z = 0.0;

                            Point3d water2 = new Point3d();
                            water2.Y = profileInfo[1].Y;
                            water2.X = profileInfo[profileInfo.Length-1].X;
                            water2.Z = 0.0;
                            
                            listElement.AddRange(PlotWaterLineAndSymbol(water, water2, trans));
                            bWaterPlotted = true;
                        }
                    }

                    // label each distinct elevation once
                    if (!hashSoilY.ContainsKey(soilY))
                    {
                        // Profiles with the same top elevation share one label; the hashtable keys
                        // on the elevation value.
                        hashSoilY.Add(soilY, soilY);

                        string strEL = string.Format("EL. = {0:F0}", soilY);
                        // Offset and height are multiplied by the scale factor because the
                        // transform divides by it; in page units the label sits 0.135 above the
                        // point at 0.17 height. Side flag below 3 right-justifies it, otherwise
                        // left-justifies.
                        Element el = CreateTextString(profileInfo[0].X, profileInfo[0].Y + 0.135*g_dScaleFactor, 0.17 * g_dScaleFactor, strEL, 0, false, false,
                        (_iIFL < 3)?MsdTextJustification.msdTextJustificationRightCenter:MsdTextJustification.msdTextJustificationLeftCenter);
                        el.Level = GetLevel(22);
                        el.Color = 4;

                        el.Transform(ref trans);
                        listElement.Add(el);
                    }


                    Point3d cellSoilPoint = new Point3d();
                    cellSoilPoint.Z = 0.0;

                    // draw only the plate below the profile
                    if (iProfIdx == 1)
                    {
                        // profilePoints are not guaranteed in order of size from top to bottom
                        // orders them from Y max to Y min
                        Point3d[] profilePoints = new Point3d[DataFileParser.GetProfileInfo[iProfIdx].Length];
                        DataFileParser.GetProfileInfo[iProfIdx].CopyTo(profilePoints, 0);
                        Array.Sort(profilePoints, sortPoints());
                        cellSoilPoint.Y = profilePoints[0].Y;
                    }
                    else if (iProfIdx > 1)
                        cellSoilPoint = DataFileParser.GetProfileInfo[iProfIdx][0];    // get 1st point - array index starts at 0
                    else
                    {
                        // The index is advanced before continue because the increment at the
                        // bottom of the loop is skipped.
                        iProfIdx++;
                        continue;
                    }

                    // Moves the stratum symbol 0.14 page units above the chosen point.
                    cellSoilPoint.Y = cellSoilPoint.Y + 0.14*g_dScaleFactor;

                    // The label X is set from the first vertical and not from the profile.
                    // Example: g_dDISTB 300, location 50 and flag below 3 give X = 275, which the
                    // transform at scale 10 puts 27.5 units right of the profile start.
                    if (_iIFL < 3)
                    {
                        // upstream
                        cellSoilPoint.X = g_dDISTB - g_dBoringLocation1 + 25;
                    }
                    else
                    {
                        // downstream
                        cellSoilPoint.X = g_dBoringLocation1 - 10 ;
                    }

                    ArrayList alData = new ArrayList();
                    // Profile n takes SoilInfo row n - 1, so profile 1 is labelled with soil row
                    // 0; column 3 holds the stratum number and column 4 the soil type text, as in
                    // the soil table.
                    if (iProfIdx > 0)
                        alData = (ArrayList)DataFileParser.SoilInfo[iProfIdx - 1];

                    // print stratum cell - with number
                    double eTmp = (double)alData[3];
                    // The stratum number is printed with no decimals inside a hexagon of 0.128
                    // page units after the transform.
                    CellElement stratumCell = CreateStratumSymbol(cellSoilPoint, 0.128*g_dScaleFactor, 0, string.Format("{0:F0}", eTmp));
                    stratumCell.Transform(ref trans);
                    stratumCell.Level = GetLevel(23);
                    listElement.Add(stratumCell);

                    // Soil type text goes 0.5 page units right of the symbol and 0.06 lower.
                    cellSoilPoint.X = cellSoilPoint.X + (0.5 * g_dScaleFactor);                        
                    cellSoilPoint.Y = cellSoilPoint.Y + (-0.06 * g_dScaleFactor);

                    // Both this text and the symbol are put on level 23 after transforming.
                    Element text = CreateTextString(cellSoilPoint.X, cellSoilPoint.Y, 0.128*g_dScaleFactor, alData[4].ToString(), 0, false, false, MsdTextJustification.msdTextJustificationLeftCenter);
                    text.Transform(ref trans);
                    text.Level = GetLevel(23);
                    listElement.Add(text);

                    iProfIdx++;
                }

            }
            catch (Exception er)
            {
                Console.WriteLine(er.Message);
                Console.WriteLine(er.StackTrace);
            }

            return listElement;
        }


        /// <summary>
        /// Draws a dashed line between the two points on level 7 with colour 7, plus water symbols
        /// at its start, middle and end, each moved by the given transform.
        /// </summary>
        private static List<Element> PlotWaterLineAndSymbol(Point3d ptStart, Point3d ptEnd, Transform3d transform)
        {
            List<Element> listElements = new List<Element>();
            
            Point3d[] arr = new Point3d[2] { ptStart,ptEnd };
            Array array = arr;
            LineElement waterLine = RangeScanPlot.MSApp.CreateLineElement1(null, ref array);
            waterLine.Transform(ref transform);
            waterLine.Level = GetLevel(7);
            waterLine.Color = 7;
            // Line style index 3 gives the dashed look; the element was already moved by the
            // transform above.
            waterLine.LineStyle = RangeScanPlot.MSApp.ActiveDesignFile.LineStyles[3];
            listElements.Add((Element)waterLine);

            //Water Symbols
            CellElement cell = DrawingRoutines.CreateWaterSurfaceCell(ptStart.X, ptStart.Y);
            cell.Transform(ref transform);
            listElements.Add((Element)cell);

            // The middle symbol sits halfway along X at the start point's height.
            double tempVal = (ptStart.X + ptEnd.X) / 2;
            cell = DrawingRoutines.CreateWaterSurfaceCell(tempVal, ptStart.Y);
            cell.Transform(ref transform);
            listElements.Add((Element)cell);
            // The end symbol uses ptEnd's own Y; PlotProfiles passes equal Y values, so all three
            // symbols line up.
            cell = DrawingRoutines.CreateWaterSurfaceCell(ptEnd.X, ptEnd.Y );

            cell.Transform(ref transform);
            listElements.Add((Element)cell);
            return listElements;
        }
        #endregion

        /// <summary>
        /// Places a crossover cell at each point of DataFileParser.CrossOverPoints. Unlike the
        /// profile code, the coordinates are converted to page units here by hand and the transform
        /// only translates, so the cell keeps its built size.
        /// </summary>
        private static List<Element> PlotCrossOverPoints(double dSTH)
        {
            List<Element> listElements = new List<Element>();
            // Resolution 1 leaves the cell geometry unscaled; only the translation to the profile
            // area applies.
            double resolution = 1.0;
            Point3d p;
            // The same translation as PlotProfiles, so crossover points line up with the profile
            // lines.
            p.X = 2.5 + g_dAD + g_dXOffset;
            p.Y = g_dMaxYPageSize - 3 - (dSTH - g_dSTORE) / g_dScaleFactor;
            p.Z = 0.0;
            Matrix3d identityMatrix = RangeScanPlot.MSApp.Matrix3dIdentity();
            Matrix3d scaleMatrix = RangeScanPlot.MSApp.Matrix3dFromScale(resolution);
            Transform3d translationMatrix = RangeScanPlot.MSApp.Transform3dFromMatrix3dPoint3d(ref identityMatrix, ref p);
            Transform3d trans = RangeScanPlot.MSApp.Transform3dFromTransform3dTimesMatrix3d(ref translationMatrix, ref scaleMatrix);

            double sign = 1.0;
            // Flags above 2 flip the cell's arms horizontally through the sign passed to
            // CreateCrossOverCell.
            if (_iIFL > 2)
                sign = -1.0;

            foreach (Point3d pointA in DataFileParser.CrossOverPoints)
            {

                Point3d point = pointA;

                // Points whose Y equals 90000000 are skipped and produce no cell.
                if (point.Y == 90000000)
                    continue; // skip

                // mirror the station
                if (_iIFL <= 2)
                {
                    // Mirroring here uses flag 2 or below, while the vertical markers mirror only
                    // below 2. Example: X 50 with g_dDISTB 300 becomes 250.
                    point.X = g_dDISTB - point.X;
                }

                // Example: X 250 at scale 10 becomes 25 page units right of the translation point.
                point.X = point.X / g_dScaleFactor;
                // Example: Y 115 with g_dSTORE 100 and scale 10 becomes 1.5, the same place the
                // profile transform gives elevation 115.
                point.Y = (point.Y - g_dSTORE) / g_dScaleFactor;
                point.Z = 0;


                // create a cross over cell and save it in our array list
                CellElement xOverCell = DrawingRoutines.CreateCrossOverCell(point.X, point.Y, sign);
                
                // A null cell is left out instead of being added.
                if (xOverCell != null)
                {
                    xOverCell.Transform(ref trans);
                    listElements.Add((Element)xOverCell);
                }
               
            }

            return listElements;
        }


        /// <summary>
        /// Draws each wedge's polyline and a circled label at its second-to-last point, scaled and
        /// moved by the same transform as the profiles. A wedge labelled as passing more than 20
        /// shows "1"; the others take the next letter A to Z, wrapping after Z. Any exception ends
        /// the loop and returns what was built so far.
        /// </summary>
        private static List<Element> PlotWedges(double dSTH)
        {
          
            List<Element> listElements = new List<Element>();           

            try
            {
                //Exception handling for g_dSCALE               
                double resolution = 1.0;
                // With a non-positive scale factor the wedge geometry is not scaled.
                if (g_dScaleFactor > 0)
                    resolution = resolution / g_dScaleFactor;

                Point3d p;
                p.X = 2.5 + g_dAD + g_dXOffset;
                p.Y = g_dMaxYPageSize - 3 - (dSTH - g_dSTORE) / g_dScaleFactor;
                p.Z = 0.0;
                Matrix3d identityMatrix = RangeScanPlot.MSApp.Matrix3dIdentity();
                Matrix3d scaleMatrix = RangeScanPlot.MSApp.Matrix3dFromScale(resolution);
                Transform3d translationMatrix = RangeScanPlot.MSApp.Transform3dFromMatrix3dPoint3d(ref identityMatrix, ref p);
                Transform3d trans = RangeScanPlot.MSApp.Transform3dFromTransform3dTimesMatrix3d(ref translationMatrix, ref scaleMatrix);
               
               
                // 0.128 page units after the transform divides by the scale factor.
                double circleDiameter = 0.128*g_dScaleFactor;
                // Holds the same value as circleDiameter; both the circle size and the label
                // offset use it.
                double circleRadius = (double)circleDiameter;
                // Letters are taken modulo 26, so the 27th lettered wedge shows "A" again.
                string charactersCircle = "ABCDEFGHIJKLMNOPQRSTUVWXYZ"; // 26 characters...
                int iChar = 0;

                // transfer wedgeinfo to new paramaterized arrays
                foreach (WedgeInfo wInfo in DataFileParser.WedgeInfoList)
                {
                    // Wedges with no points are skipped; a wedge with a single point makes the
                    // second-to-last index -1, which throws and ends the loop.
                    if (wInfo.WedgePoints.Count > 0)
                    {
                        // The wedge points already hold Point3d values, so they are passed
                        // directly as the line's vertices.
                        Array array = wInfo.WedgePoints.ToArray();

                        // wedgeline
                        LineElement wl = RangeScanPlot.MSApp.CreateLineElement1(null, ref array);
                        // Solid line style index 1, level 8, colour 6.
                        wl.LineStyle = RangeScanPlot.MSApp.ActiveDesignFile.LineStyles[1];
                        wl.Transform(ref trans);
                        wl.Level = GetLevel(8);
                        wl.Color = 6;
                        listElements.Add((Element)wl);



                        // endpoints
                        // circle
                        // letter or "1" for quasi static wedge
                        Point3d prevPoint = wInfo.WedgePoints[wInfo.WedgePoints.Count - 2];
                        // CreateCircle places the circle's top at this point, so with the label
                        // below at Y minus the radius, the letter sits at the circle's centre.
                        Element cir = DrawingRoutines.CreateCircle(prevPoint.X, prevPoint.Y, circleDiameter, false);
                        cir.Transform(ref trans);
                        cir.Level = GetLevel(9);
                        cir.Color = 2;
                        listElements.Add(cir);

                        string temp = "";

                        // Only wedges that take a letter advance the counter, so "1" wedges do not
                        // use up letters.
                        if (wInfo.PASS > 20)
                        { temp = "1"; }
                        else
                        {
                            // Example: the third lettered wedge takes index 2, "C".
                            temp = charactersCircle[iChar % charactersCircle.Length].ToString();
                            iChar++;
                        }

                        // Text height equals the circle radius and is centre-justified on the
                        // circle's centre.
                        Element txt = DrawingRoutines.CreateTextString(prevPoint.X, prevPoint.Y - circleRadius,
                            circleRadius, string.Format("{0}", temp), 0, false, false,MsdTextJustification.msdTextJustificationCenterCenter);
                        txt.Transform(ref trans);
                        txt.Level = GetLevel(3);
                        txt.Color = 2;
                        listElements.Add(txt);

                        
                    }
                }
            }
            catch (Exception er)
            { }

            return listElements;
        }

        //Handles the Wedge table positioning based on the number of wedge elements
        public static void CalculateWedgeBoxPositioning(double dXLP, int iWedgeCnt)
        {
            try
            {
                // Spreads the free page width evenly between the fixed blocks: 9.5 + 5 + 9 + 10 +
                // 5.5 = 39 units are reserved, and the rest is shared as gaps of dIter. Example:
                // page width 48 and 6 wedges give 9 / 5 = 1.8, notes X 3.8, soil table X 11.1,
                // wedge table X 21.4, wedge table Y 1.1 + 6 * 0.55 + 0.2 = 4.6 and notes X 33.7.
                double dToolsBoundary = dXLP - 9.5 - 5 - 9 - 10 - 5.5;
                double dIter;
                // A second wedge table is used only for more than 8 wedges and when more than 10
                // units remain for the gaps.
                if (iWedgeCnt > 8 && dToolsBoundary > 10)
                {
                    dToolsBoundary = dXLP - 9.5 - 5 - 9 - 10 - 10 - 5.5;
                    // The second table takes another 10 units, and the remainder is split into 6
                    // gaps instead of 5.
                    dIter = dToolsBoundary / 6;
                    g_dGNOTX = 2.5 + (dIter) - 0.5;
                    g_dGNOTY = 6.4;
                    g_dSOILBX = 2.5 + dIter + 5 + dIter;
                    g_dWedgeBox1StartX = 2.5 + dIter + 5 + dIter + 9 + dIter;
                    g_dWedgeBox2StartX = 2.5 + dIter + 5 + dIter + 9 + dIter + 10 + dIter;
                    // With two tables each holds half the wedges, rounded up, and the top is
                    // raised one more unit.
                    if ((int)(iWedgeCnt / 2.0) == iWedgeCnt / 2.0)
                    {
                        // Example: 10 wedges give 5 rows: 1.1 + 5 * 0.55 + 0.2 + 1 = 5.05.
                        g_dWedgeBoxStartY = 1.1 + (iWedgeCnt / 2.0) * 0.55 + 0.2 + 1;
                    }
                    else
                    {

                        // Example: 9 wedges give (9 / 2) + 1 = 5 rows in integer arithmetic, so
                        // also 5.05.
                        g_dWedgeBoxStartY = 1.1 + ((iWedgeCnt / 2) + 1) * .55 + 0.2 + 1;
                    }
                    // Notes and legend sit after both wedge tables, two table widths plus gaps to
                    // the right of the soil table.
                    g_dNOTEX = 2.5 + dIter + 5 + dIter + 9 + dIter + 2 * (10 + dIter);
                    g_dNOTEY = 5.7;
                }
                else
                {
                    dToolsBoundary = dXLP - 9.5 - 5 - 9 - 10 - 5.5;
                    // Five gaps between the fixed blocks in the single-table layout.
                    dIter = dToolsBoundary / 5;
                    g_dGNOTX = 2.5 + (dIter) - 0.5;
                    g_dGNOTY = 6.4;
                    g_dSOILBX = 2.5 + dIter + 5 + dIter;
                    // This X starts from 2 instead of 2.5, so the single table sits 0.5 further
                    // left than the two-table formula would place it.
                    g_dWedgeBox1StartX = (double)(2 + dIter + 5 + dIter + 9 + dIter);
                    // -999 marks that no second table exists; PlotWedgeTableData checks for
                    // exactly this value.
                    g_dWedgeBox2StartX = (double)-999;
                    // The table grows upward 0.55 per wedge from a base of 1.3.
                    g_dWedgeBoxStartY = 1.1 + iWedgeCnt * 0.55 + 0.2;
                    g_dNOTEX = 2.5 + dIter + 5 + dIter + 9 + dIter + 10 + dIter;
                    g_dNOTEY = 5.7;
                }
            }
            catch (Exception er)
            {
            }
        }
        #endregion

        #region Draw Right and Left Scale         
        /// <summary>
        /// Computes the page layout and draws the frames, title block, plate number, elevation
        /// scales and side titles, then wraps everything into a single "BORDER" cell at the origin.
        /// An exception skips the rest of the drawing but the elements made so far still go into
        /// the cell.
        /// </summary>
        private static List<Element> PlotBorder()
        {
            double dSpace_2, dLT, dRL, dASS;
            double NumberOf11_5Spaces;
            double Title_Block_Width = 19;
            List<Element> plotBorder = new List<Element>();

            try
            {
                double DISTB_inFeet = g_dDISTB;

                double initialHeight = 22; //by default
                // The start station becomes a negative page offset, so station g_dXNN lines up
                // with the left end of the profile area.
                g_dXOffset = -1 * g_dXNN / g_dScaleFactor;

                // Example: g_dDISTB 300, g_dXNN 0 and scale 10 give a profile width of 30 page
                // units.
                g_dDISTA = DISTB_inFeet / g_dScaleFactor + g_dXOffset;

                // page width is rounded up to a multiple of 8
                double d = (g_dDISTA + 5.5 + .5) / 8;
                // Example: width 30 gives (30 + 6) / 8 = 4.5, truncated to 4, so the page is (4 +
                // 1) * 8 = 40. An exact multiple still goes up: width 26 gives 32 / 8 = 4 and a
                // page of 40.
                int iD = (int)d;
                g_dMaxXPageSize = (iD + 1) * 8;

                // This value is replaced below once the note widths are known.
                dASS = 4.460;

                // note left                                                                                                      
                // note right   
                int NNL = 0;
                int NNR = 0;

                // With NNL and NNR fixed at 0, both switches take their default branch, so dLT and
                // dRL stay 0.
                switch (NNL)
                {
                    case 1:
                        dLT = _iNOTESL;
                        break;
                    default:
                        dLT = 0;
                        break;
                }

                switch (NNR)
                {
                    case 1:
                        dRL = _iNOTESR;
                        break;
                    default:
                        dRL = 0;
                        break;
                }

                // The general-notes flag chooses five or six spaces for the dSpace_2 divisor
                // below.
                if (_iNSS2 < 1)
                    NumberOf11_5Spaces = 5;
                else
                    NumberOf11_5Spaces = 6;

                // With both widths 0 this is 0, and the check below raises it to 2.5.
                dASS = (dLT + dRL) * 0.12;

                // The minimum applies whenever either side flag is below 1.
                if (NNL < 1 || NNR < 1)
                {

                    if (dASS < 2.5) dASS = 2.5;
                }

                dSpace_2 = ((g_dMaxXPageSize - Title_Block_Width) * g_dSIZE - 14.68 - dASS) / NumberOf11_5Spaces;

                // Example: page 40 and profile width 30 give (40 - 30 - 3.5) / 2 = 3.25.
                g_dAD = (g_dMaxXPageSize - g_dDISTA - 3.5) / 2;

                // assign to member variable                
                g_dMaxYPageSize = initialHeight;

                #region PLOT COMMANDS
                // Outer frame: weight 2, level 4, colour 6, drawn as a closed line string around
                // the full page.
                g_Weight = 2; // line weight
                g_Level = 4;
                g_Color = 6; // color
                // outer border
                plotBorder.Add(DrawingRoutines.CreateLineString(new double[]
                                                 {
                                                 0,     0,
                                                 0,     g_dMaxYPageSize,
                                                 g_dMaxXPageSize, g_dMaxYPageSize,
                                                 g_dMaxXPageSize, 0,
                                                 0,     0
                                                 }, 2, true));


                // The inner frame starts 2.5 from the left and 1 from the other three edges; its
                // left edge is the X where the profile area and scales begin.
                g_Weight = 4;// weight of line            
                // inner border
                plotBorder.Add(DrawingRoutines.CreateLineString(new double[]
                                                 {
                                                 2.5, 1,                        
                                                 2.5, g_dMaxYPageSize-1,
                                                 g_dMaxXPageSize-1,      g_dMaxYPageSize-1,
                                                 g_dMaxXPageSize-1,      1,
                                                 2.5, 1
                                                 }, 2, true));

                // title block frame
                plotBorder.Add(DrawingRoutines.CreateLineString(new double[]
                                                 {
                                                 g_dMaxXPageSize-1,4,
                                                 g_dMaxXPageSize-7,	4,
                                                 g_dMaxXPageSize-7,1
                                                 }, 2, true));

                // Title block text is drawn with weight 0.
                g_Weight = 0;

                // title block labels
                double dTitleX = g_dMaxXPageSize - 7;
                double dTitleY = 4;
                double dTitleH = 0.128;
                int iLabel = 1;
                string sPlateNumber = null;
                // The first two labels step down 0.4 each from Y 4 (to 3.6 and 3.2), the third is
                // larger and 0.6 lower at 2.6, and labels four to six sit at fixed heights 1.8,
                // 1.42 and 1.2; any further labels reuse the last height and Y.
                foreach (string sLabel in DataFileParser.TitleBlockLabels)
                {
                    if (iLabel <= 2)
                    {
                        dTitleH = 0.128;
                        dTitleY -= 0.4;
                    }
                    else if (iLabel == 3)
                    {
                        dTitleH = 0.257;
                        dTitleY -= 0.6;
                    }
                    else if (iLabel == 4)
                    {
                        // The plate number is characters 15 to 18 of label four, padded so a
                        // shorter label gives spaces instead of an exception. Example: a
                        // 17-character label yields its last two characters followed by two
                        // spaces.
                        sPlateNumber = sLabel.PadRight(19).Substring(15, 4);
                        dTitleH = 0.128;
                        dTitleY = 1.8;
                    }
                    else if (iLabel == 5)
                    {
                        dTitleH = 0.128;
                        dTitleY = 1.42;
                    }
                    else if (iLabel == 6)
                    {
                        dTitleH = 0.13;
                        dTitleY = 1.2;
                    }
                    plotBorder.Add(CreateText(dTitleX, dTitleY, dTitleH, sLabel, 0, false));
                    iLabel++;
                }

                // plate number outside the top and bottom plate of a column
                g_Level = 24;
                // The plate number is drawn large and small outside the plate: below the bottom
                // plate of a column (row 0) and above the top plate (row 2); the middle plate gets
                // none.
                if (g_iPlateRowCount == 0)
                {
                    plotBorder.Add(CreateText(5, -37, 10, sPlateNumber, 0, false));
                    plotBorder.Add(CreateText(5, -3.5, 2, sPlateNumber, 0, false));
                }
                else if (g_iPlateRowCount == 2)
                {
                    plotBorder.Add(CreateText(5, initialHeight + 37, 10, sPlateNumber, 0, false));
                    plotBorder.Add(CreateText(5, initialHeight + 3.5, 2, sPlateNumber, 0, false));
                }

                // Bottom inner border line drawn again at weight 4 after the title text.
                g_Level = 4;
                g_Weight = 4;
                plotBorder.Add(DrawingRoutines.CreateLineString(new double[]
                                             {
                                                g_dMaxXPageSize-1, 1,
                                                2.5, 1
                                             }, 2, true));

                g_Weight = 0;
                g_Level = 2;
                g_Color = 4;
                // "PLATE" caption near the bottom right corner on level 2.
                plotBorder.Add(CreateText(g_dMaxXPageSize - 2.9, 0.6, 0.18, "PLATE", 0, false));
                #endregion

                // left scale
                plotBorder.AddRange(PlotLeftScale());

                // Number of one-unit ticks on the elevation scale; the scale routines compute the
                // same value themselves.
                double range = (g_dSTH - g_dSTL) / g_dScaleFactor;
                double dTemp = g_dMaxYPageSize - range - 3;

                // right scale                
                if (_iNSS3 == 1)
                    plotBorder.AddRange(PlotRightScale());
                else
                {
                    // top scale
                    double AdIterVal = 1;
                    // PlotTopScale may set AdIterVal to -1 and change g_dXNN, and both feed the
                    // title position computed next.
                    plotBorder.AddRange(PlotTopScale(ref AdIterVal));

                    // X where the two side titles meet, in profile page units; PlotTitles adds the
                    // margin.
                    double AdIterVal2 = g_dDISTA - g_dXNN * AdIterVal / g_dScaleFactor;

                    bool bTitleOnPlate = false;
                    // Titles count as on the plate only for flags 1 to 7 that are not both 5, and
                    // when the meeting point lies between 0 and g_dDISTA.
                    if (!(_iNF == 5 && _iNL == 5) &&
                        _iNF >= 1 && _iNF <= 7 && _iNL >= 1 && _iNL <= 7)
                    {
                        bTitleOnPlate = !(AdIterVal2 < 0) && !(AdIterVal2 > g_dDISTA);
                    }

                    // The right elevation scale is drawn in addition to the top scale when the
                    // titles are off the plate or not used.
                    if (!bTitleOnPlate)
                    {
                        plotBorder.AddRange(PlotRightScale());
                    }

                    // PlotTitles runs in either case; it returns nothing when both flags are 5.
                    plotBorder.AddRange(PlotTitles(AdIterVal2, _iIFL, g_dDISTA, g_dAD, _iNF, _iNL));
                }


            }
            catch (Exception er)
            {
            }
            // Every border part is copied into one array so MicroStation creates a single cell
            // from it.
            Element[] array = new Element[plotBorder.Count];
            for (int i = 0; i < plotBorder.Count; i++)
            { array[i] = plotBorder[i]; }
            Array list = (Array)array;            
            Point3d Origin;
            Origin.X = 0;
            Origin.Y = 0;
            Origin.Z = 0;
            // Origin (0, 0) keeps the border's coordinates unchanged; the cell replaces the
            // individual elements in the returned list.
            CellElement Border = RangeScanPlot.MSApp.CreateCellElement1("BORDER", ref list, ref Origin, false);
            plotBorder.Clear();
            plotBorder.Add((Element)Border);
            return plotBorder;
        }

        /// <summary>
        /// Draws an elevation scale just right of the profile: one tick per page unit from g_dSTL
        /// upward, each labelled with its elevation, plus a rotated caption.
        /// </summary>
        private static List<Element> PlotRightScale()
        {
            List<Element> elements = new List<Element>();
            double elevVal = g_dSTL;
            // Starts at the right end of the profile, 2.5 + g_dAD + g_dDISTA.
            double x = 2.5 + g_dAD + g_dDISTA;
            double range = (g_dSTH - g_dSTL) / g_dScaleFactor;
            // Puts the scale's top, after range units, 3 units below the top of the page, matching
            // the profile transform.
            double y = g_dMaxYPageSize - range - 3;
            double y_coordBottom = y;

            // The scale stands 0.5 right of the profile, or 1 for side flags below 2.
            double correction = 0.5;
            //handle when signs are from -1 to +1
            if (_iIFL < 2)
                correction = 1;
            x += correction;

            int ticks = 0;
            // Ticks run while the count is below the range, so a fractional range rounds up.
            // Example: range 4.5 draws 5 ticks labelled g_dSTL to g_dSTL + 4 * scale, and the last
            // line below adds a sixth label.
            while (ticks < range)
            {
                g_Level = 5;
                g_Color = 6;
                // Vertical segment from this tick up to the next.
                double[] dY = new double[4]{
                        x, y_coordBottom,
                        x, y_coordBottom+1
                    };
                elements.Add(CreateLineString(dY, 2, true));// draw the line

                // Tick mark 0.2 long pointing left toward the profile.
                double[] dX = new double[4]{
                        x, y_coordBottom,
                        x-0.2, y_coordBottom
                    };

                elements.Add(CreateLineString(dX, 2, true));// draw the line

                g_Level = 3;
                g_Color = 2;
                // Labels are whole numbers written 0.1 right of the scale.
                elements.Add(CreateNumericString(x + 0.1, y_coordBottom, 0.154, elevVal, 0, -1, MsdTextJustification.msdTextJustificationLeftCenter));// write the elevation text

                // One page unit on the drawing equals g_dScaleFactor in elevation.
                y_coordBottom += 1;
                elevVal += g_dScaleFactor;
                ticks++;
            }

            // last line
            g_Level = 5;
            g_Color = 6;
            
            // Closing tick at the top, without a vertical segment above it.
            double[] dX2 = new double[4]{
                        x, y_coordBottom,
                        x-0.2, y_coordBottom
                    };
            elements.Add(CreateLineString(dX2, 2, true));

            g_Level = 3;
            g_Color = 2;
            elements.Add(CreateNumericString(x + 0.1, y_coordBottom, 0.154, elevVal, 0, -1, MsdTextJustification.msdTextJustificationLeftCenter));

            // The caption goes on level 5 when the top label is within 1 of g_dSTH and on level 2
            // otherwise; its colour stays 4 because CreateText fixes it.
            double diff = elevVal - g_dSTH;            
            if (diff <= 1)
            {
                g_Level = 5;
                g_Color = 6;
            }
            else
            {
                g_Level = 2;
                g_Color = 4;
            }
            
            // Recomputed because x was moved only once, by the correction, and the caption is
            // placed 1 further right.
            x = 2.5 + g_dAD + g_dDISTA + correction;
            // Rotated 90 degrees and placed near the middle of the scale: (range + 1) / 2 up from
            // its bottom, less 2.
            elements.Add(CreateText(x + 1, y + (range + 1) / 2 - 2, 0.128, "ELEVATION IN FEET N.A.V.D. 88", 90, false));

            return elements;
        }

        /// <summary>
        /// Draws the left elevation scale 0.5 left of the profile area, in the same steps as the
        /// right scale with ticks pointing right and right-justified labels.
        /// </summary>
        private static List<Element> PlotLeftScale()
        {
            List<Element> elements = new List<Element>();
            double elevVal = g_dSTL;

            double range = (g_dSTH-g_dSTL) / g_dScaleFactor;
            double y = g_dMaxYPageSize - range - 3;

            // The scale line sits at 2.5 + g_dAD - 0.5, just left of the profile's start.
            double x = 2.5 + g_dAD - 0.5;

            double y_coordBottom = y;
            int ticks = 0;
            // Same loop count as the right scale, so both scales end at the same elevation.
            while (ticks < range)
            {
                g_Level = 5;
                g_Color = 6;

                //tick mark
                double[] dX1 = new double[4]{
                        x, y_coordBottom,
                        x+0.2, y_coordBottom
                    };
                elements.Add(CreateLineString(dX1, 2, true));                // draw the line                

                //vertical segment going up
                double[] dY = new double[4]{
                        x, y_coordBottom,
                        x, y_coordBottom+1
                    };
                elements.Add(CreateLineString(dY, 2, true));                   // draw the line

                g_Level = 3;
                g_Color = 2;
                // Labels are right-justified 0.1 left of the scale line so they read toward the
                // profile.
                elements.Add(CreateNumericString(x - 0.1, y_coordBottom, 0.154, elevVal, 0, -1, MsdTextJustification.msdTextJustificationRightCenter));// write the elevation text

                elevVal += g_dScaleFactor;
                y_coordBottom += 1;
                ticks++;
            }


            // last line
            g_Level = 5;
            g_Color = 6;
            double[] dX2 = new double[4]{
                        x, y_coordBottom,
                        x+0.2, y_coordBottom
                    };
            elements.Add(CreateLineString(dX2, 2, true));


            g_Level = 3;
            g_Color = 2;
            elements.Add(CreateNumericString(x - 0.1, y_coordBottom, 0.154, elevVal, 0, -1, MsdTextJustification.msdTextJustificationRightCenter));

            // Here the caption switches to level 2 when the top label exceeds g_dSTH at all, while
            // the right scale allows a difference of up to 1.
            double diff = elevVal - g_dSTH;
            
            if (diff <= 0)
            {
                g_Level = 5;
                g_Color = 6;
            }
            else
            {
                g_Level = 2;
                g_Color = 4;
            }
            

            // Caption sits 0.8 left of the scale, rotated 90 degrees.
            elements.Add(CreateText(x - 0.8, y + (range + 1) / 2 - 2, 0.128, "ELEVATION IN FEET N.A.V.D. 88", 90, false));

            return elements;
        }

        /// <summary>
        /// Draws the distance scale along the top of the profile area, one tick per page unit
        /// starting at station g_dXNN. For side flags below 2 it sets dSIGN to -1 and restarts at
        /// g_dDISTB - 200, so the labels count down; labels are absolute values.
        /// </summary>
        private static List<Element> PlotTopScale(ref double dSIGN)
        {
            List<Element> elements = new List<Element>();
            int ticks = (int)g_dMaxXPageSize;

            // The scale runs 2 units below the top of the page, 1 unit above the top elevation.
            double y = g_dMaxYPageSize - 2;
            // Starts at the profile's left edge, 2.5 + g_dAD.
            double x = g_dAD + 2.5;

            //handle when signs are from -1 to +1
            if (_iIFL < 2)
            {
                // The caller's variable receives -1, which PlotBorder then uses when placing the
                // titles.
                dSIGN = -1;
                // Example: g_dDISTB 300 gives a first label of 100 that counts down.
                g_dXNN = g_dDISTB-200;
            }

            g_Level = 5;
            g_Weight = 0;
            g_Color = 6;
            // first tick
            elements.Add(CreateLineString(new double[]{
                        x, y,
                        x, y- 0.2
                    }, 2, true));

            elements.Add(CreateLineString(new double[]{
                        x, y,
                        x+1, y
                    }, 2, true));

            g_Level = 3;
            g_Color = 2;
            // Text is centred above the tick, 0.2 above the scale line.
            elements.Add(CreateNumericString(x, y + 0.2, 0.154, Math.Abs(g_dXNN), 0, -1, MsdTextJustification.msdTextJustificationCenterBottom));

            // remaining ticks
            ticks = (int)g_dDISTA;
            // Each tick changes the station by scale * sign. Example: start 100, scale 10, sign -1
            // gives 90, 80, ..., 0 and then 10, 20, ... because labels show absolute values.
            double valueToSubtract = g_dXNN;
            // One further tick per whole page unit of profile width; a fractional remainder gets
            // no tick.
            for (int i = 0; i < ticks; i++)
            {
                x = x + 1;

                // The value is updated before drawing, so tick i shows the station one step beyond
                // tick i - 1.
                valueToSubtract = valueToSubtract + g_dScaleFactor * dSIGN;
                g_Level = 5;
                g_Color = 6;

                // The connecting segment to the right is left off after the last tick so the line
                // ends there.
                if (i + 1 < ticks)
                    elements.Add(CreateLineString(new double[]{
                        x, y,
                        x+1, y
                    }, 2, true));

                elements.Add(CreateLineString(new double[]{
                    x, y,
                    x, y-0.2
                }, 2, true));

                // TEXT numbers on the x axis
                g_Level = 3;
                g_Weight = 0;
                g_Color = 2;
                elements.Add(CreateNumericString(x, y + 0.2, 0.154, Math.Abs(valueToSubtract), 0, -1, MsdTextJustification.msdTextJustificationCenterBottom));

            }

            g_Level = 2;
            g_Color = 4;
            // Caption placed from g_dAD + g_dDISTA / 2 + 1.508, 0.65 above the scale line.
            elements.Add(CreateText(g_dAD + g_dDISTA / 2 + 1.508, y + 0.65, 0.128, "DISTANCE IN FEET", 0, false));
                
            return elements;
        }


        /// <summary>
        /// Draws a sloped line from P1 to P2 with a "1 ON n" label, where n is horizontal run per
        /// unit rise, rotated to the slope. The label and line are drawn only when P1 lies more
        /// than 0.05 below P2, apart from the exact-equality branch.
        /// </summary>
        public static List<Element> DrawWRSL(double P1X, double P1Y, double P2X, double P2Y)
        {
            double XAX, YAX, ANG, BRJJ, iSTRY;
            List<Element> elements = new List<Element>();
            try
            {
                // Exact floating-point comparisons; inputs that differ by tiny amounts fall to the
                // else-if test.
                if (P1Y - (P2Y + 0.05) == 0)
                {
                    if (P1Y - (P2Y - 0.05) == 0)
                    {
                        YAX = (P2Y - P1Y) / (P2X - P1X);
                        BRJJ = Math.Abs(YAX);
                        XAX = Math.Atan(BRJJ) * 57.3;
                        iSTRY = 1 / BRJJ;

                        if (YAX - 0.001 >= 0)
                        {
                            //UPP
                            ANG = 360 - XAX;
                            XAX = ((P1X + P2X) / 2) + iSTRY / 10;
                            YAX = ((P1Y + P2Y) / 2) + 0.02;
                        }
                        else
                        {
                            //DOWN
                            ANG = XAX;
                            XAX = ((P1X + P2X) / 2) - iSTRY / 10;
                            YAX = ((P1Y + P2Y) / 2) - 0.05;
                        }
                        g_Level = 2;
                        elements.Add(CreateText(XAX, YAX, 0.085, "1 ON", ANG, false));

                        g_Level = 3;
                        elements.Add(CreateNumericString(XAX + 0.1, YAX - 0.1, 0.085, iSTRY, ANG, (int)1, MsdTextJustification.msdTextJustificationLeftCenter));

                        g_Level = 2;
                        //DRAW HORIZONTAL LINE                
                        elements.Add(DrawingRoutines.CreateLineString(new double[]{P1X, P2Y, P2X, P2Y}, 2, true));
                    }
                }
                else if (P1Y - (P2Y - 0.05) < 0)
                {
                    // Slope of P1 to P2; a zero horizontal run gives an infinite or NaN value
                    // instead of an exception.
                    YAX = (P2Y - P1Y) / (P2X - P1X);
                    BRJJ = Math.Abs(YAX);
                    // The arctangent is multiplied by 57.3 and the result is used as a rotation in
                    // degrees by the text helpers. Example: P1 (0, 0), P2 (4, 1) gives slope 0.25
                    // and about 14.04.
                    XAX = Math.Atan(BRJJ) * 57.3;
                    // Example: slope 0.25 gives n = 4, printed with one decimal as "4.0".
                    iSTRY = 1 / BRJJ;

                    // Slopes of at least 0.001 use a rotation of 360 minus the angle, with the
                    // label right of the midpoint and slightly above; others use the angle itself
                    // and go left of the midpoint and below. Example: (0, 0) to (4, 1) gives
                    // 345.96 at (2.4, 0.52).
                    if (YAX - 0.001 >= 0)
                    {
                        //UPP
                        ANG = 360 - XAX;
                        XAX = ((P1X + P2X) / 2) + iSTRY / 10;
                        YAX = ((P1Y + P2Y) / 2) + 0.02;
                    }
                    else
                    {
                        //DOWN
                        ANG = XAX;
                        XAX = ((P1X + P2X) / 2) - iSTRY / 10;
                        YAX = ((P1Y + P2Y) / 2) - 0.05;
                    }
                    g_Level = 2;
                    // Text on level 2, numbers on level 3; the line below goes back to level 2.
                    elements.Add(CreateText(XAX, YAX, 0.085, "1 ON", ANG, false));

                    g_Level = 3;
                    // The number sits 0.1 right of and 0.1 below the "1 ON" text.
                    elements.Add(CreateNumericString(XAX + 0.1, YAX - 0.1, 0.085, iSTRY, ANG, (int)1, MsdTextJustification.msdTextJustificationLeftCenter));

                    g_Level = 2;
                    //DRAW SLOPE LINE            
                    elements.Add(DrawingRoutines.CreateLineString(new double[]{P1X, P1Y, P2X, P2Y}, 2, true));
                }
            }
            catch (Exception er)
            { }
            return elements;
        }

        /// <summary>
        /// Writes the left and right side titles at Y 18.05, each underlined at Y 18, on either
        /// side of the meeting point dXDIS. iNL and iNF select names 1 to 7; an index outside that
        /// range throws, is caught, and returns whatever was added before.
        /// </summary>
        public static List<Element> PlotTitles(double dXDIS, int iIFL, double dDISTA, double dAD, int iNF, int iNL)
        {
            double x1;
            double x2;

            // Index n - 1 holds title n; the widths in dXEnd below are in the same order.
            string[] sListTitle = { "FLOODWAY SIDE", "FLOODSIDE", "RIVERSIDE", "CANAL SIDE", "PROTECTED SIDE", "LANDSIDE", "LAKE SIDE" };

            // drawn width of each title
            double[] dXEnd = { 2.52, 1.8, 1.8, 1.98, 0, 2.7, 1.62 };

            List<Element> elements = new List<Element>();
            try
            {
                // Moves the meeting point from profile units into page units by adding the margin
                // and the inner border offset.
                dXDIS = dXDIS + dAD + 2.5;

                // Each title is kept 1 unit clear of the meeting point.
                double dBufferSpace = 1;

                // the flags run from 1 to 7
                x1 = dXDIS - dBufferSpace - dXEnd[iNL - 1];
                // The right title starts 1 unit right of the meeting point. Example: meeting point
                // 15.75 gives x2 = 16.75.
                x2 = dXDIS + dBufferSpace;

                // Both flags 5 means no titles; the index above was already used, so a bad iNL
                // still throws first.
                if (iNL == 5 && iNF == 5)
                    return elements;

                // Example: iNL 6 with meeting point 15.75 gives x1 = 15.75 - 1 - 2.7 = 12.05, so
                // "LANDSIDE" starts at 12.14.
                String sText = sListTitle[iNL - 1];
                elements.Add(CreateText(x1 + 0.09, 18.05, 0.18, sText, 0, false));
                // Underline of the left title, from its end at the meeting point back to x1 + 1.
                elements.Add(CreateLineString(new double[]{x1 + dXEnd[iNL - 1] + dBufferSpace, 18,x1 + dBufferSpace,18}, 2, true));

                sText = sListTitle[iNF - 1];
                elements.Add(CreateText(x2 + 0.09, 18.05, 0.18, sText, 0, false));
                // Underline of the right title, from x2 out to its width plus 1.
                elements.Add(CreateLineString(new double[]{x2 + dXEnd[iNF - 1] + dBufferSpace, 18, x2,18}, 2, true));
            }
            catch (Exception er)
            {
            }
            return elements;
        }
        #endregion

        #region Draw Misc Objects

        /// <summary>
        /// Builds a "CROSSOVER" cell at (dx, dy): a small circle on level 21 with two arms running
        /// diagonally out from its centre and ending in short horizontal legs. A negative sign
        /// mirrors the arms left to right; the origin is added to all three parts.
        /// </summary>
        public static CellElement CreateCrossOverCell(double dx, double dy, double sign)
        {
            CellElement cell = null;

            // use circle to emulate liteweight polyline
            Element xOverLightWeightLN = DrawingRoutines.CreateCircle(dx, dy + .060, 0.061, true);
            // Circle colour 2, arms colour 6, all on level 21.
            xOverLightWeightLN.Color = 2;
            xOverLightWeightLN.Level = GetLevel(21);

            // Upper arm: from 0.0431 out along 45 degrees to 0.1141, then 0.06 further
            // horizontally.
            Element xOverBluePline1 =
                DrawingRoutines.CreateLineString(new double[6] { dx + sign*.0431, dy + .0431,dx + sign*.1141, dy + .1141,
                                                                    dx + sign*.1741, dy + .1141}, 2, true);
            xOverBluePline1.Color = 6;
            xOverBluePline1.Level = GetLevel(21);

            // Lower arm: the same shape through the opposite quadrant.
            Element xOverBluePline2 =
                DrawingRoutines.CreateLineString(new double[6]{dx-sign*.0431,dy-.0431,dx-sign*.1141,dy-.1141,
                                                                dx-sign*.1741,dy-.1141}, 2, true);
            xOverBluePline2.Color = 6;
            xOverBluePline2.Level = GetLevel(21);

            Element[] array = new Element[3];
            array[0] = (Element)xOverLightWeightLN;
            array[1] = (Element)xOverBluePline1;
            array[2] = (Element)xOverBluePline2;
            Array list = (Array)array;

            // The cell origin is the top of the circle, 0.06 above dy.
            Point3d Origin;
            Origin.X = dx;
            Origin.Y = dy + 0.06;
            Origin.Z = (double)0;
            cell = RangeScanPlot.MSApp.CreateCellElement1("CROSSOVER", ref list, ref Origin, false);

            return cell;
        }

        public static CellElement CreateWaterSurfaceCell(double dX, double dY)
        {
            CellElement cell = null;

            // Closed triangle 0.1 wide and 0.1 tall standing on its tip.
            double[] dBLUDBLTrng = new double[8]{
                                        dX,dY,
                                        dX-0.05,dY+0.1,
                                        dX+0.05,dY+0.1,
                                        dX,dY
                                    };

            Element DBLTRNG = CreateLineString(dBLUDBLTrng, 2, false);


            // Full-width line, 0.5 each side of the tip.
            double[] dDBLUDashedLevel1 = new double[4]{
                                        dX-0.5,dY-0.05,
                                        dX+0.5,dY-0.05
                                    };
            Element DJ3Level1 = CreateLineString(dDBLUDashedLevel1, 2, false);
            // Right and left short lines, each ending 0.1 from the centre so a 0.2 gap stays under
            // the tip.
            double[] dDBLUDashedLevel2 = new double[4]{
                                        dX+0.4,dY-0.09,
                                        dX+0.1,dY-0.09
                                    };
            Element DJ3Level2 = CreateLineString(dDBLUDashedLevel2, 2, false);
            double[] dDBLUDashedLevel3 = new double[4]{
                                        dX-0.1,dY-0.09,
                                        dX-0.4,dY-0.09
                                    };
            Element DJ3Level3 = CreateLineString(dDBLUDashedLevel3, 2, false);
            Element[] array = new Element[4];
            array[0] = DBLTRNG;
            array[1] = DJ3Level1;
            array[2] = DJ3Level2;
            array[3] = DJ3Level3;

            // Colour and level are set on all four parts after creation, replacing the pen values;
            // a null part throws here.
            foreach (Element element in array)
            {
                element.Color = 6;
                element.Level = GetLevel(7);
            }
            Array array1 = (Array)array;
            Point3d Origin;
            Origin.X = dX;
            Origin.Y = dY;
            Origin.Z = (double)0;
            // The origin is the triangle's tip, so scaling keeps the tip on the water line.
            cell = RangeScanPlot.MSApp.CreateCellElement1("WATERLINE", ref array1, ref Origin, false);

            // Scaled up by the scale factor because PlotProfiles' transform then divides by it,
            // leaving the symbol at its built page size.
            cell.ScaleUniform(ref Origin, DrawingRoutines.g_dScaleFactor);

            return cell;
        }
        #endregion      

        #region Print Legend, Notes, and Soil Tables

        /// <summary>
        /// Draws the notes legend block at g_dNOTEX, g_dNOTEY: a title, sample symbols with their
        /// meanings, force letter definitions and the factor of safety formula built from separate
        /// letters and subscripts.
        /// </summary>
        public static List<Element> PlotLegend(double dXN)
        {
            double XPLEGEND = 0;
            double YPLEGEND = 0;
            double YBRJ;
            List<Element> leg = new List<Element>();

            try
            {
                // Resets the shared origin to 0 so later text and lines use the coordinates below
                // directly.
                g_XOR = XPLEGEND;
                g_YOR = YPLEGEND;
                // The argument is replaced by the position from CalculateWedgeBoxPositioning.
                dXN = g_dNOTEX;
                // Example: g_dNOTEY 5.7 gives a title at 5.9, the first sample at 5.36, the
                // crossover row at 4.7, and the force definitions from 3.5 down to 2.3.
                YBRJ = g_dNOTEY + .2;
                g_Level = 11;
                // Only the underline and other lines take these colours; CreateText always writes
                // colour 4.
                g_Color = 4;
                leg.Add(CreateText(dXN + 1.9, YBRJ, 0.18, "NOTES ", 0, false)); //Title of Notes Block
                g_Color = 6;


                leg.Add(CreateLineString(new double[] { dXN + 1.9, YBRJ - .1, dXN + 2.8, YBRJ - .1 }, 2, true)); //Title Underline

                // Sample stratum symbol: a closed hexagon outline drawn as one line string.
                YBRJ = YBRJ - .54;
                // Each vertex is written as an offset from dXN and YBRJ so the sample moves with
                // the block.
                leg.Add(CreateLineString(new double[] {
                                dXN+.1455+.05, YBRJ,
                                dXN+.0785+.05, YBRJ+.188-.1,
                                dXN+.0015+.05, YBRJ+.188-.1, 
                                dXN-.0655+.05, YBRJ+.100-.1,
                                dXN+.0015+.05, YBRJ-.088+.1-.1,
                                dXN+.0785+.05, YBRJ-.088,
                                dXN+.1455+.05, YBRJ+.100-.1}, 2, true));

                // Text is dropped 0.06 to line up with the hexagon's centre.
                YBRJ = YBRJ - .06;
                leg.Add(CreateText(dXN + .12, YBRJ, 0.12, " -- STRATUM NUMBER", 0, false));
                g_Color = 2;

                // CreateCircle places the circle's top at this Y, so the circle hangs below the
                // stratum row.
                leg.Add(CreateCircle(dXN + .02 + .05, YBRJ - .04 - .1, .093, true)); //Yellow Circle
                leg.Add(CreateText(dXN + .12, YBRJ - .3, 0.12, " -- WEDGE NUMBER", 0, false));
                YBRJ = YBRJ - .6;
                // Sample crossover cell with arms in the default direction; the cell sets its own
                // colours.
                CellElement xOverCell = DrawingRoutines.CreateCrossOverCell(dXN + .01 + .05, YBRJ + .1 - .02, 1); //Crossover Cell on Notes
                leg.Add((Element)xOverCell);
                g_Color = 4;
                leg.Add(CreateText(dXN + .14, YBRJ, 0.12, " -- CROSSOVER POINT", 0, false));

                // The sample symbol for this line is the "V" written in the symbol font just
                // below.
                leg.Add(CreateText(dXN + .12, YBRJ - .3, 0.12, " -- ANGLE OF INTERNAL FRICTION, DEGREES", 0, false));

                // bIsGreek true selects the "GREEK" font for this single character.
                leg.Add(CreateText(dXN + 0, YBRJ - .28, .2, "V", 0, true));


                leg.Add(CreateText(dXN + 0, YBRJ - .6, 0.12, "C -- UNIT COHESION, P.S.F.", 0, false));

                leg.Add(CreateText(dXN + .12, YBRJ - .9, 0.12, " -- STATIC WATER SURFACE", 0, false));
                g_Color = 6;

                // Sample water symbol: a triangle standing on its tip above a short line.
                leg.Add(CreateLineString(new double[] {
                                    dXN+.04, YBRJ-.9,              //Water Table Cell on Notes
                                    dXN-.03, YBRJ-.76, 
                                    dXN+.11,YBRJ-.76 , 
                                    dXN+.04,YBRJ-.9}, 2, true));
                leg.Add(CreateLineString(new double[] { dXN - .06, YBRJ - .9, dXN + .14, YBRJ - .9 }, 2, true));//Water Table Cell on Notes
                // Moves back up 0.3 so the force definitions continue from the right height.
                YBRJ = YBRJ + .3;
                g_Color = 4;


                leg.Add(CreateText(dXN, YBRJ - 1.5, 0.12, "D -- HORIZONTAL DRIVING FORCE IN POUNDS", 0, false));

                leg.Add(CreateText(dXN, YBRJ - 1.8, 0.12, "R -- HORIZONTAL RESISTING FORCE IN POUNDS", 0, false));

                leg.Add(CreateText(dXN, YBRJ - 2.1, 0.12, "A -- AS A SUBSCRIPT,REFERS TO ACTIVE WEDGE", 0, false));

                leg.Add(CreateText(dXN, YBRJ - 2.4, 0.12, "B -- AS A SUBSCRIPT REFERS TO CENTRAL BLOCK", 0, false));

                leg.Add(CreateText(dXN, YBRJ - 2.7, 0.12, "P -- AS A SUBSCRIPT REFERS TO PASSIVE WEDGE", 0, false));

                // The factor of safety formula is built from single letters: sums of resisting
                // forces over driving forces.
                leg.Add(CreateText(dXN, YBRJ - 3.28, 0.12, "FACTOR OF SAFETY =", 0, false));

                // Each R or D is followed 0.15 to the right and 0.05 lower by a smaller 0.085-high
                // subscript letter.
                leg.Add(CreateText(dXN + 2.4 + .2, YBRJ - 3.1, 0.12, "R", 0, false));
                leg.Add(CreateText(dXN + 2.55 + .2, YBRJ - 3.15, 0.85 * 0.1, "A", 0, false));
                leg.Add(CreateText(dXN + 2.68 + .2, YBRJ - 3.1, 0.12, "+", 0, false));
                leg.Add(CreateText(dXN + 2.9 + .2, YBRJ - 3.1, 0.12, "R", 0, false));
                leg.Add(CreateText(dXN + 3.05 + .2, YBRJ - 3.15, 0.85 * 0.1, "B", 0, false));
                leg.Add(CreateText(dXN + 3.18 + .2, YBRJ - 3.1, 0.12, "+", 0, false));
                leg.Add(CreateText(dXN + 3.4 + .2, YBRJ - 3.1, 0.12, "R", 0, false));
                leg.Add(CreateText(dXN + 3.55 + .2, YBRJ - 3.15, 0.85 * 0.1, "P", 0, false));
                g_Color = 6;
                // Fraction bar under the numerator, 0.11 below its baseline.
                leg.Add(CreateLineString(new double[]{
                                dXN+2.28+.2,YBRJ-3.21,
                                dXN+3.7+.2, YBRJ-3.21}, 2, true));

                g_Color = 4;
                // Denominator letters sit 0.39 below the numerator.
                leg.Add(CreateText(dXN + 2.7 + .1, YBRJ - 3.49, .12, "D", 0, false));
                leg.Add(CreateText(dXN + 2.85 + .1, YBRJ - 3.53, 0.85 * 0.1, "A", 0, false));
                leg.Add(CreateText(dXN + 2.95 + .2, YBRJ - 3.49, .12, "-", 0, false));
                leg.Add(CreateText(dXN + 3.2 + .2, YBRJ - 3.49, .12, "D", 0, false));
                leg.Add(CreateText(dXN + 3.35 + .2, YBRJ - 3.53, 0.85 * 0.1, "P", 0, false));
            }
            catch (Exception er)
            {
            }
            return leg;
        }

        /// <summary>
        /// Writes the general notes block at g_dGNOTX, g_dGNOTY on level 12; the dNOTES argument
        /// does not affect positions.
        /// </summary>
        public static List<Element> PlotGeneralNotes(double dNOTES)
        {
            double dYPLEGEND = 0;
            double dXPLEGEND = 0;
            List<Element> gen_notes = new List<Element>();
            // Set before the try so every note is on level 12.
            g_Level = 12;
            

            try
            {
                //first text begins here
                dXPLEGEND = g_dGNOTX;
                // Example: g_dGNOTY 6.4 puts the header at 4.64 and the first body line at 4.0.
                dYPLEGEND = g_dGNOTY;
                // Header text at 0.18 height, larger than the 0.12 body lines.
                gen_notes.Add(CreateText(dXPLEGEND + 2.5, dYPLEGEND - 1.76, 0.18, "GENERAL NOTES", 0, false));

                //Underline on header
                gen_notes.Add(CreateLineString(new double[]{
                                dXPLEGEND+2.48, dYPLEGEND-1.85,
                                dXPLEGEND+4.88,dYPLEGEND-1.85}, 2, true));

                // Body lines are 0.3 apart and start 0.4 below the header.
                dYPLEGEND = dYPLEGEND - 0.4;
                gen_notes.Add(CreateText(dXPLEGEND + 1.5, dYPLEGEND - 2, 0.12, "CLASSIFICATION STRATIFICATION", 0, false));

                gen_notes.Add(CreateText(dXPLEGEND + 1.5, dYPLEGEND - 2.3, 0.12, "SHEAR STRENGTHS AND UNIT WEIGHTS OF", 0, false));

                gen_notes.Add(CreateText(dXPLEGEND + 1.5, dYPLEGEND - 2.6, 0.12, "THE SOIL WERE BASED ON THE RESULTS OF", 0, false));

                gen_notes.Add(CreateText(dXPLEGEND + 1.5, dYPLEGEND - 2.9, 0.12, "THE UNDISTURBED BORINGS.  SEE BORING", 0, false));

                gen_notes.Add(CreateText(dXPLEGEND + 1.5, dYPLEGEND - 3.2, 0.12, "DATA PLATES.", 0, false));
                // Extra 0.3 gap between the first and second paragraph.
                dYPLEGEND = dYPLEGEND - .3;

                gen_notes.Add(CreateText(dXPLEGEND + 1.5, dYPLEGEND - 3.5, 0.12, "SHEAR STRENGTHS BETWEEN VERTICALS", 0, false));

                gen_notes.Add(CreateText(dXPLEGEND + 1.5, dYPLEGEND - 3.8, 0.12, "1 AND 2 WERE ASSUMED TO VARY LINEARLY", 0, false));

                gen_notes.Add(CreateText(dXPLEGEND + 1.5, dYPLEGEND - 4.1, 0.12, "BETWEEN THE VALUES INDICATED FOR", 0, false));

                gen_notes.Add(CreateText(dXPLEGEND + 1.5, dYPLEGEND - 4.4, 0.12, "THESE LOCATIONS.", 0, false));
                // This last change to the local has no effect on the returned elements.
                dYPLEGEND = dYPLEGEND - 5;
                return gen_notes;

            }
            catch (Exception er)
            {
            }
            return gen_notes;

        }

        /// <summary>
        /// Draws the two-row header of one or two wedge tables: failure surface number and
        /// elevation, the resisting forces R with A, B and P subscripts, driving forces D with A
        /// minus P, summation of resisting and driving forces, and factor of safety. Each table is
        /// 10 units wide, from dX - 1 to dX + 9.
        /// </summary>
        private static List<Element> PlotWedgeTableHeader(int iCount)
        {
            List<Element> listElements = new List<Element>();

            double dX;
            double dY;

            try
            {
                // Header 1 uses the first table's X; any later header uses the second table's X.
                for (int i = 1; i <= iCount; i++)
                {
                    //From horizontal axis
                    if (i == 1)
                        dX = g_dWedgeBox1StartX;
                    else
                        dX = g_dWedgeBox2StartX;

                    // The header's bottom always meets the body's top edge: at or above 6.25 the
                    // header spans StartY + 0.55 to StartY - 0.45, and below it spans StartY + 1
                    // to StartY, matching PlotWedgeTableData's body top.
                    if (g_dWedgeBoxStartY >= 6.25)
                        dY = g_dWedgeBoxStartY + 0.55;
                    else
                        dY = g_dWedgeBoxStartY + 1;

                    // Header Box 
                    g_Level = 17;
                    g_Color = 6;
                    // Closed outer box of the header, 1 unit tall.
                    listElements.Add(CreateLineString(new double[] { dX - 1, dY, dX + 9, dY, 
                                                dX + 9, dY - 1, dX - 1, dY - 1, 
                                                dX - 1, dY }, 2, true));

                    g_Level = 18;
                    g_Color = 4;
                    listElements.Add(CreateText(dX - 0.43, dY - 0.22, 0.12, "ASSUMED", 0, false));
                    listElements.Add(CreateText(dX - 0.94, dY - 0.52, 0.12, "FAILURE SURFACE", 0, false));

                    g_Level = 17;
                    g_Color = 6;
                    // Splits the first column under "FAILURE SURFACE" from the NO. and ELEV. row.
                    listElements.Add(CreateLineString(new double[] { dX + 1, dY - 0.62, dX - 1, dY - 0.62 }, 2, true));

                    g_Level = 18;
                    g_Color = 4;
                    listElements.Add(CreateText(dX - .65, dY - 0.9, 0.12, "NO.", 0, false));
                    listElements.Add(CreateText(dX +.25, dY - 0.9, 0.12, "ELEV.", 0, false));

                    g_Level = 17;
                    g_Color = 6;
                    listElements.Add(CreateLineString(new double[]{
                            dX, dY-0.62,
                            dX, dY-1}, 2, true));

                    listElements.Add(CreateLineString(new double[]{
                        dX+1, dY,
                        dX+1, dY-1}, 2, true));

                    g_Level = 18;
                    g_Color = 4;
                    // Group heading over the three resisting columns.
                    listElements.Add(CreateText(dX + 1.6, dY - .33, 0.12, "RESISTING FORCES", 0, false));

                    // Each force symbol is a 0.12 letter with a 0.094 subscript 0.16 right and
                    // 0.05 lower.
                    listElements.Add(CreateText(dX + 1.4, dY - .85, 0.12, "R", 0, false));
                    listElements.Add(CreateText(dX + 1.56, dY - .9, 0.94 * 0.1, "A", 0, false));

                    listElements.Add(CreateText(dX + 2.4, dY - .85, 0.12, "R", 0, false));
                    listElements.Add(CreateText(dX + 2.56, dY - .9, 0.94 * 0.1, "B", 0, false));

                    listElements.Add(CreateText(dX + 3.4, dY - .85, 0.12, "R", 0, false));
                    listElements.Add(CreateText(dX + 3.56, dY - .9, 0.94 * 0.1, "P", 0, false));

                    g_Level = 17;
                    g_Color = 6;
                    listElements.Add(CreateLineString(new double[]{
                            dX+4, dY,
                            dX+4, dY-1}, 2, true));

                    // Short dividers between the R columns in the lower half of the header.
                    listElements.Add(CreateLineString(new double[]{
                        dX+2, dY-1,
                        dX+2, dY-0.5}, 2, true));

                    listElements.Add(CreateLineString(new double[]{
                        dX+3, dY-0.5,
                        dX+3, dY-1}, 2, true));

                    // NEXT COLUMN
                    g_Level = 18;
                    g_Color = 4;
                    // Driving forces column: D subscript A, a drawn minus sign, then D subscript
                    // P.
                    listElements.Add(CreateText(dX + 4.4, dY - .85, 0.12, "D  ", 0, false));
                    listElements.Add(CreateText(dX + 4.56, dY - .9, 0.94 * 0.1, "A  ", 0, false));

                    // minus sign between driving forces
                    g_Level = 17;
                    g_Color = 6;
                    // The minus sign is a 0.1-long line instead of text.
                    listElements.Add(CreateLineString(new double[]{
                            dX+5.2, dY-0.8,
                            dX+5.3, dY-0.8}, 2, true));

                    g_Level = 18;
                    g_Color = 4;
                    listElements.Add(CreateText(dX + 5.4, dY - .85, 0.12, "D  ", 0, false));
                    listElements.Add(CreateText(dX + 5.56, dY - .9, 0.94 * 0.1, "P  ", 0, false));

                    // VERTICAL LINE
                    g_Level = 17;
                    g_Color = 6;
                    // Right edge of the driving forces column.
                    listElements.Add(CreateLineString(new double[]{
                            dX+6, dY,
                            dX+6, dY-1}, 2, true));


                    listElements.Add(CreateLineString(new double[]{
                        dX+5, dY-1,
                        dX+5, dY-0.5}, 2, true));

                    // write the summation of driving resisting on the wedge table
                    g_Level = 18;
                    g_Color = 4;
                    listElements.Add(CreateText(dX + 4.61, dY - 0.1, 0.12, "DRIVING", 0, false));
                    listElements.Add(CreateText(dX + 4.61, dY - 0.35, 0.12, "FORCES", 0, false));

                    listElements.Add(CreateText(dX + 6.44, dY - 0.1, 0.12, "SUMMATION", 0, false));
                    listElements.Add(CreateText(dX + 6.44, dY - 0.35, 0.12, "OF FORCES", 0, false));

                    // The two summation subcolumns: resisting on the left, driving on the right.
                    listElements.Add(CreateText(dX + 7.15, dY - .85, 0.105, "DRIVING", 0, false));
                    listElements.Add(CreateText(dX + 6.051, dY - .85, 0.105, "RESISTING", 0, false));

                    // VERTICAL LINE NEXT
                    g_Level = 17;
                    g_Color = 6;
                    listElements.Add(CreateLineString(new double[]{
                            dX+7, dY-0.5,
                            dX+7, dY-1}, 2, true));

                    listElements.Add(CreateLineString(new double[]{
                        dX+8, dY,
                        dX+8, dY-1}, 2, true));

                    g_Level = 18;
                    g_Color = 4;
                    // Factor of safety heading stacked over three lines in the last column.
                    listElements.Add(CreateText(dX + 8.14, dY - 0.28, 0.12, "FACTOR", 0, false));
                    listElements.Add(CreateText(dX + 8.39, dY - 0.56, 0.12, "OF", 0, false));
                    listElements.Add(CreateText(dX + 8.15, dY - 0.85, 0.12, "SAFETY", 0, false));
                    //VERTICAL LINE
                    g_Level = 17;
                    g_Color = 6;
                    listElements.Add(CreateLineString(new double[]{
                            dX+8, dY,
                            dX+8, dY-1}, 2, true));

                    // HORIZONTAL LINE
                    listElements.Add(CreateLineString(new double[]{
                        dX+8, dY-0.5,
                        dX+1, dY-0.5}, 2, true));
                }
            }
            catch (Exception er)
            {
            }

            return listElements;
        }

        /// <summary>
        /// Fills one or two wedge tables with one row per DataFileParser.WedgeBoxData entry:
        /// circled letter and "1" markers, elevation with two decimals, integer force values, and
        /// the factor of safety from RoundNumber. Rows are 0.5 apart; everything, headers included,
        /// becomes one "WEDGETABLE" cell. On an exception null is returned.
        /// </summary>
        private static Element PlotWedgeTableData()
        {
            List<Element> listElements = new List<Element>();

            // Number of tables, 1 or 2.
            int iCount = 0;
            int iBegin = 0;
            int iEnd = 0;
            int iIter2 = 0;
            int iHold4 = 0;

            double dX = 0.0;
            double dY = 0.0;

            string sChrCircle = "ABCDEFGHIJKLMNOPQRSTUVWXYZ";          
            CellElement wedgeTable = null;           

            // one or two wedge boxes
            if (g_dWedgeBox2StartX == -999)
            {
                // The -999 marker from CalculateWedgeBoxPositioning means a single table.
                iCount = 1;
            }
            else
            {
                iCount = 2;
            }

            // Headers are drawn first, so the cell starts with their elements and the data
            // follows.
            listElements = PlotWedgeTableHeader(iCount);
            // The body top matches the header bottom for either threshold case.
            if (g_dWedgeBoxStartY >= 6.25)
                dY = g_dWedgeBoxStartY - 0.45;
            else
                dY = g_dWedgeBoxStartY;
            
            try
            {                
                // Table 0 takes the first rows and table 1 continues from where table 0 ended.
                for (int i = 0; i < iCount; i++)
                {
                    // Row within the current table; it restarts at 0 for the second table so that
                    // table gets its own column lines.
                    int iCharLoop = 0;
                    if (i == 0)
                    {
                        // X is the table's left edge, 1 left of the header's dX.
                        dX = g_dWedgeBox1StartX - 1;
                        iBegin = 0;
                        if (iCount > 1)
                        {
                            // With two tables the first takes rows 0 to 6, seven rows, and the
                            // second takes the rest.
                            iEnd = 7;
                            iHold4 = 7;                            
                        }
                        else
                        {
                            // With one table every row of WedgeBoxData goes into it.
                            iEnd = DataFileParser.WedgeBoxData.Count;
                            iHold4 = iEnd;
                        }
                    }
                    else
                    {
                        // The second table begins at row 7 and runs to the end.
                        dX = g_dWedgeBox2StartX - 1;
                        iBegin = iEnd;
                        iEnd = DataFileParser.WedgeBoxData.Count;
                        iHold4 = iEnd - iBegin;
                    }

                    // Open frame: left edge, bottom 3.8 down, right edge; the top is the header's
                    // bottom line.
                    double[] dArrWedgeABV = new double[8]{
                        dX,dY,
                        dX,dY-3.8,
                        dX+10,dY-3.8,
                        dX+10,dY
                    };
                    Element wabLine = CreateLineString(dArrWedgeABV, 2, false);
                    wabLine.Color = 6;
                    wabLine.Level = GetLevel(17);
                    listElements.Add(wabLine);

                    // write the wedge table
                    for (int iMain = iBegin; iMain < iEnd; iMain++)
                    {
                        // The letter index runs on across both tables and wraps after Z.
                        int iChar = iIter2 % sChrCircle.Length;

                        ArrayList alData = (ArrayList)DataFileParser.WedgeBoxData[iMain];
                        // Empty records are skipped without using a row position or a letter.
                        if (alData.Count > 0)
                        {
                            // Column position from the table's left edge; field iCol is drawn at
                            // dX + (iCol - 2).
                            int iRow = 1;
                            // Fields 0 to 2 are not printed; field 3 is the marker column, field 4
                            // the elevation and the last field the factor of safety.
                            for (int iCol = 3; iCol < alData.Count; iCol++)
                            {
                                // Only the first row of a table also draws the full-height column
                                // lines, so the lines are created once per table.
                                if (iCharLoop==0)
                                {
                                    if (iCol == 3)
                                    {
                                        // Line at the right edge of the marker column, full table
                                        // depth.
                                        double[] dArrCol1 = new double[4]{
                                            dX + iRow, dY,
                                            dX + iRow, dY - 3.8
                                        };
                                        Element element1 = CreateLineString(dArrCol1, 2, false);
                                        element1.Color = 6;
                                        element1.Level = GetLevel(17);
                                        listElements.Add(element1);

                                        // Circle top at dY - 0.08 with radius 0.128, so its centre
                                        // is at dY - 0.208, where the letter is placed.
                                        element1 = CreateCircle(dX + 0.25, dY - .08, 0.128, false);
                                        element1.Color = 2;
                                        element1.Level = GetLevel(20);
                                        listElements.Add(element1);

                                        // The row's letter, centre-justified in the left circle.
                                        element1 = CreateTextString(dX + 0.25, dY - 0.208 - iCharLoop * 0.5, 0.146, sChrCircle[iChar].ToString(), 0, false, false, MsdTextJustification.msdTextJustificationCenterCenter);
                                        element1.Color = 4;
                                        element1.Level = GetLevel(18);
                                        listElements.Add(element1);

                                        // Second circle 0.5 right of the first, holding "1".
                                        element1 = CreateCircle(dX + 0.75, dY - .08, 0.128, false);
                                        element1.Color = 2;
                                        element1.Level = GetLevel(20);
                                        listElements.Add(element1);

                                        element1 = CreateTextString(dX + 0.75, dY - 0.208 - iCharLoop * 0.5, 0.146, "1", 0, false, false, MsdTextJustification.msdTextJustificationCenterCenter);
                                        element1.Color = 2;
                                        element1.Level = GetLevel(18);
                                        listElements.Add(element1);
                                    }
                                    else if (iCol == 4)
                                    {
                                        // Line at the right edge of the elevation column.
                                        double[] dArrCol1 = new double[4]{
                                            dX + iRow, dY,
                                            dX + iRow, dY - 3.8
                                        };
                                        Element element1 = CreateLineString(dArrCol1, 2, false);
                                        element1.Color = 6;
                                        element1.Level = GetLevel(17);
                                        listElements.Add(element1);

                                        // Elevation with two decimals, right-justified 0.042 left
                                        // of the column line.
                                        element1 = CreateNumericString(dX + iRow - 0.042, dY - 0.125, 0.146, (double)alData[iCol], 0, 2, MsdTextJustification.msdTextJustificationRightCenter);
                                        element1.Color = 2;
                                        element1.Level = GetLevel(19);
                                        listElements.Add(element1);
                                    }
                                    else if (iCol == alData.Count - 1)
                                    {
                                        // factor of safety, rounded up to two decimals
                                        string tempText = RoundNumber((double)alData[iCol]);
                                        // The last field draws no column line; the header's right
                                        // edge closes the table.
                                        Element element1 = CreateTextString(dX + iRow - 0.042, dY - 0.125 - iCharLoop * 0.5, 0.146, tempText, 0, false, false, MsdTextJustification.msdTextJustificationRightCenter);
                                        element1.Color = 2;
                                        element1.Level = GetLevel(19);
                                        listElements.Add(element1);
                                        
                                    }
                                    else
                                    {
                                        // Line at the right edge of this force column.
                                        double[] dArrCol1 = new double[4]{
                                            dX + iRow, dY,
                                            dX + iRow, dY - 3.8
                                        };
                                        Element element1 = CreateLineString(dArrCol1, 2, false);
                                        element1.Color = 6;
                                        element1.Level = GetLevel(17);
                                        listElements.Add(element1);

                                        // Force values are printed with no decimals.
                                        element1 = CreateNumericString(dX + iRow - 0.042, dY - 0.125, 0.146, (double)alData[iCol], 0, 0, MsdTextJustification.msdTextJustificationRightCenter);
                                        element1.Color = 2;
                                        element1.Level = GetLevel(19);
                                        listElements.Add(element1);
                                    }
                                }
                                else
                                {
                                    // Later rows repeat the same layout 0.5 lower per row without
                                    // drawing lines.
                                    if (iCol == 3)
                                    {
                                        // Circle top at dY - 0.08 - row * 0.5 keeps the letter at
                                        // each circle's centre.
                                        Element element1 = CreateCircle(dX + 0.25, dY - .08 - iCharLoop * 0.5, 0.128, false);
                                        element1.Level = GetLevel(20);
                                        element1.Color = 2;
                                        listElements.Add(element1);

                                        element1 = CreateTextString(dX + 0.25, dY - 0.208 - iCharLoop * 0.5, 0.146, sChrCircle[iChar].ToString(), 0, false, false, MsdTextJustification.msdTextJustificationCenterCenter);
                                        element1.Color = 4;
                                        element1.Level = GetLevel(18);
                                        listElements.Add(element1);

                                        element1 = CreateCircle(dX + 0.75, dY - .08 - iCharLoop * 0.5, 0.128, false);
                                        element1.Level = GetLevel(20);
                                        element1.Color = 2;
                                        listElements.Add(element1);

                                        element1 = CreateTextString(dX + .75, dY - 0.208 - iCharLoop * 0.5, 0.146, "1", 0, false, false, MsdTextJustification.msdTextJustificationCenterCenter);
                                        element1.Color = 2;
                                        element1.Level = GetLevel(18);
                                        listElements.Add(element1);
                                    }                                    
                                    else if (iCol == 4)
                                    {
                                        // Same text positions as the first row, shifted down by
                                        // row * 0.5.
                                        Element element1 = CreateNumericString(dX + iRow - 0.042, dY - 0.125 - iCharLoop * 0.5, 0.146, (double)alData[iCol], 0, 2, MsdTextJustification.msdTextJustificationRightCenter);
                                        element1.Color = 2;
                                        element1.Level = GetLevel(19);
                                        listElements.Add(element1);
                                    }                                    
                                    else if (iCol == alData.Count - 1)
                                    {
                                        string tempText = RoundNumber((double)alData[iCol]);
                                        Element element1 = CreateTextString(dX + iRow - 0.042, dY - 0.125 - iCharLoop * 0.5, 0.146, tempText, 0, false, false, MsdTextJustification.msdTextJustificationRightCenter);
                                        element1.Color = 2;
                                        element1.Level = GetLevel(19);
                                        listElements.Add(element1);                                        
                                    }
                                    else
                                    {
                                        Element element1 = CreateNumericString(dX + iRow - 0.042, dY - 0.125 - iCharLoop * 0.5, 0.146, (double)alData[iCol], 0, 0, MsdTextJustification.msdTextJustificationRightCenter);
                                        element1.Color = 2;
                                        element1.Level = GetLevel(19);
                                        listElements.Add(element1);
                                    }
                                }
                                iRow++;
                            }
                                                       

                            // The row and letter counters advance only for records that were
                            // drawn.
                            iCharLoop++;                            
                            iIter2++;
                        }
                    }
                }

                // END WEDGE TABLE DATA
                Element[] array = new Element[listElements.Count];
                // The cell origin is the left edge and top of the last table processed, the second
                // table's when two are drawn.
                Point3d Origin;
                // dX holds the last table's left edge after the loop.
                Origin.X = dX;
                Origin.Y = dY;
                Origin.Z = 0;
                for (int z = 0; z < listElements.Count; z++)
                {
                    array[z] = listElements[z];
                }
                Array list = (Array)array;                                      
                // All header and data elements become one cell, so the table is moved and added as
                // a unit.
                wedgeTable = RangeScanPlot.MSApp.CreateCellElement1("WEDGETABLE", ref list, ref Origin, false);                    
            }
            catch (Exception er)
            {
                System.Console.WriteLine(er.Message);
            }           
            // Null when building threw; MakeDrawing adds it to its list as it is.
            return (Element)wedgeTable;
        }

        /// <summary>
        /// Formats a value with two decimals after adding 0.004 and truncating toward zero, so the
        /// value goes up to the next hundredth only when its part beyond two decimals is at least
        /// about 0.006.
        /// </summary>
        private static string RoundNumber(double dVal)
        {
            // Example: 1.236 gives (int)(1236 + 4) = 1240, divided by 10 gives 124; 1.235 gives
            // 1239 and then 123.
            int i1 = (int)(dVal * 1000 + 4) / 10;
            // Example: 124 / 100.0 = 1.24, shown as "1.24".
            dVal = i1 / 100.0;
            string s1 = string.Format("{0:0.00}", dVal); // two decimal places
            return s1;
        }

        /// <summary>
        /// Builds the "NOTES" cell from the general notes, shown only when _iNSS2 is 0, and the
        /// legend, which is always shown, with the cell origin at g_dGNOTX, g_dGNOTY.
        /// </summary>
        public static Element PlotNotes()
        {
            List<Element> listElements = new List<Element>();
            double g_dSOILYTOP; // in this cell        

            try
            {                
                // This local is not read again in this method.
                g_dSOILYTOP = -9 * g_dSIZE - 2 * g_dSPACING - 0;
                // Flag 0 adds the general notes; any other value leaves only the legend.
                if (DrawingRoutines._iNSS2 == 0)
                {                    
                    listElements.AddRange(PlotGeneralNotes(g_dNOTESL));
                }
                // The legend positions itself from g_dNOTEX and g_dNOTEY, so the argument does not
                // move it.
                listElements.AddRange(PlotLegend(10 * g_dSIZE + g_dSPACING));                
            }
            catch (Exception er)
            {
            }
            
                // Elements added before an exception are still wrapped into the cell.
                Element[] array = new Element[listElements.Count];                
                Point3d Origin;
                // The origin is the general notes position even when only the legend is drawn.
                Origin.X = g_dGNOTX;
                Origin.Y = g_dGNOTY;
                Origin.Z = 0;
                for (int i = 0; i < listElements.Count; i++)
                {
                    array[i] = listElements[i];
                }
                Array list = (Array)array;
                // Both blocks become one cell so TransformElements moves them together.
                CellElement completeModel = RangeScanPlot.MSApp.CreateCellElement1("NOTES", ref list, ref Origin, false);
                return completeModel;
            }
        #endregion      

        #region Print Soil Tables        
        /// <summary>
        /// Draws the soil table at g_dSOILBX: a three-row header, one 0.35-high row per stratum
        /// with its number, symbol, soil type and seven values, then the column lines, all grouped
        /// as a "SOILTABLE" cell. The header top is placed so the table bottom always lands at Y
        /// 1.2, just above the inner border.
        /// </summary>
        public static Element PlotSoilTable(double GX)
        {
            double MYSOILYTOP = 0;            // need for quasi matching to output files
            double XSHIFT = 0;                // need for crossover->soiltable logic                        
            double g_dSOILYTOP = 0;            
            double YSOILTABLE;
            double XCEL;
            double dXPos;

            List<Element> listElements = new List<Element>();
            double[] dArray;
            int i;
            int ii;

            try
            {
                // Grid lines use level 13; header text switches to level 14 below.
                g_Level = 13;
                // Resets the shared origin to 0 so CreateText and CreateLineString use coordinates
                // as given.
                g_XOR = XSHIFT;
                g_YOR = g_dSOILYTOP;
                // The row count comes from the boring locations, not from the size of SoilInfo, so
                // SoilInfo needs at least this many rows.
                _iLSTNO = (int)(DataFileParser.BoringLocations[3]);

                // The argument is replaced by the X from CalculateWedgeBoxPositioning.
                GX = g_dSOILBX;              
                //rows are measured downward, so the header sits above all rows
                MYSOILYTOP = 1 + (_iLSTNO - 1) * .35+.45+.2;

                // Example: 4 strata give a header bottom of 1 + 3 * 0.35 + 0.65 = 2.7 and a header
                // top of 3.7; rows then fall to 1.3 and the bottom line is at 1.2, which is 1.2
                // for any count.
                dArray = new double[10]{
                        GX, MYSOILYTOP,
                        GX, MYSOILYTOP+1,
                        GX+9, MYSOILYTOP+1,
                        GX+9, MYSOILYTOP,
                        GX, MYSOILYTOP
                    }; // header box
                listElements.Add(CreateLineString(dArray, 2, true));// draw the line

                // Header column lines at 1 and 2 span the full header height.
                dArray = new double[4]{
                        GX+1, MYSOILYTOP,
                        GX+1, MYSOILYTOP+1
                    };
                listElements.Add(CreateLineString(dArray, 2, true));// draw the line

                dArray = new double[4]{
                        GX+2, MYSOILYTOP,
                        GX+2, MYSOILYTOP+1
                    };
                listElements.Add(CreateLineString(dArray, 2, true));// draw the line

                dArray = new double[4]{
                        GX+3, MYSOILYTOP+0.35,
                        GX+3, MYSOILYTOP
                    };
                listElements.Add(CreateLineString(dArray, 2, true));// draw the line

                dArray = new double[4]{
                        GX+4, MYSOILYTOP,
                        GX+4, MYSOILYTOP+1
                    };
                listElements.Add(CreateLineString(dArray, 2, true));// draw the line

                dArray = new double[4]{
                        GX+6, MYSOILYTOP+0.65,
                        GX+6, MYSOILYTOP+0.65
                    };
                listElements.Add(CreateLineString(dArray, 2, true));// draw the line

                dArray = new double[4]{
                        GX+8, MYSOILYTOP+1,
                        GX+8, MYSOILYTOP
                    };
                listElements.Add(CreateLineString(dArray, 2, true));// draw the line

                // draw vertical line                
                dArray = new double[4]{
                        GX+6, MYSOILYTOP+.65,
                        GX+6, MYSOILYTOP
                    };
                listElements.Add(CreateLineString(dArray, 2, true));// draw the line

                // draw horz line - right header box                 
                dArray = new double[4]{
                        GX+8, MYSOILYTOP+.35,
                        GX+2, MYSOILYTOP+.35
                    };
                listElements.Add(CreateLineString(dArray, 2, true));// draw the line

                // draw horz line - third header row box                
                dArray = new double[4]{
                        GX+4, MYSOILYTOP+.65,
                        GX+8, MYSOILYTOP+.65
                    };
                listElements.Add(CreateLineString(dArray, 2, true));// draw the line

                // draw right line                
                dArray = new double[4]{
                        GX+9, MYSOILYTOP+1,
                        GX+9, MYSOILYTOP
                    };
                listElements.Add(CreateLineString(dArray, 2, true));// draw the line

                // Header labels in 0.102 text; CreateTextString centres the two wide headings over
                // their two columns.
                g_Level = 14;
                listElements.Add(CreateText(GX + 0.11, MYSOILYTOP + 0.6, 0.102, "STRATUM", 0, false));
                listElements.Add(CreateText(GX + 0.36, MYSOILYTOP + 0.2, 0.102, "NO.", 0, false));
                listElements.Add(CreateText(GX + 1.30, MYSOILYTOP + 0.6, 0.102, "SOIL", 0, false));
                listElements.Add(CreateText(GX + 1.26, MYSOILYTOP + 0.2, 0.102, "TYPE", 0, false));
                listElements.Add(CreateText(GX + 2.55, MYSOILYTOP + 0.8, 0.102, "EFFECTIVE", 0, false));              
                listElements.Add(CreateText(GX + 2.33, MYSOILYTOP + 0.5, 0.102, "UNIT WT. P.C.F.", 0, false));
                listElements.Add(CreateText(GX + 2.195, MYSOILYTOP + 0.125, 0.102, "VERT. 1", 0, false));
                listElements.Add(CreateText(GX + 3.195, MYSOILYTOP + 0.125, 0.102, "VERT. 2", 0, false));

                listElements.Add(CreateText(GX + 4.8, MYSOILYTOP + 0.8, 0.102, "C - UNIT COHESION - P.S.F.", 0, false));
                listElements.Add(CreateTextString(GX + 5, MYSOILYTOP + 0.5, 0.098, "CENTER OF STRATUM", 0, false, false, MsdTextJustification.msdTextJustificationCenterCenter));
                listElements.Add(CreateText(GX + 4.195, MYSOILYTOP + 0.125, 0.102, "VERT. 1", 0, false));
                listElements.Add(CreateText(GX + 5.195, MYSOILYTOP + 0.125, 0.102, "VERT. 2", 0, false));

                listElements.Add(CreateTextString(GX + 7, MYSOILYTOP + 0.5, 0.098, "BOTTOM OF STRATUM", 0, false, false, MsdTextJustification.msdTextJustificationCenterCenter));               
                listElements.Add(CreateText(GX + 6.195, MYSOILYTOP + 0.125, 0.102, "VERT. 1", 0, false));
                listElements.Add(CreateText(GX + 7.195, MYSOILYTOP + 0.125, 0.102, "VERT. 2", 0, false));

                listElements.Add(CreateText(GX + 8.13, MYSOILYTOP + 0.7, 0.102, "FRICTION", 0, false));
                listElements.Add(CreateText(GX + 8.22, MYSOILYTOP + 0.4, 0.102, "ANGLE", 0, false));
                listElements.Add(CreateText(GX + 8.14, MYSOILYTOP + 0.125, 0.102, "DEGREES", 0, false));              

                // Adjusts a shared field by one unit in either direction on every call, depending
                // on DataFileParser.BorderValues[7].
                if (Convert.ToInt32(DataFileParser.BorderValues[7]) == 1)
                    _dSOILXCOORD = _dSOILXCOORD + 1.0;
                else
                    _dSOILXCOORD = _dSOILXCOORD - 1.0;
                // Row positions start at the header's bottom edge and move down 0.35 per stratum.
                g_dSOILYTOP = MYSOILYTOP;

                //Soil Data ROW
                for (i = 0; i < _iLSTNO; i++)
                {
                    // Same column layout as PlotProfiles uses: 3 is the stratum number and 4 the
                    // soil type text.
                    ArrayList alData = (ArrayList)DataFileParser.SoilInfo[i];

                    // Field 3 must be a boxed double; any other type throws and ends the table
                    // early.
                    double EL = (double)alData[3];//ELEVATION CELL
                    string TXT = alData[4].ToString();
                    // Each row's baseline is 0.35 below the previous one.
                    g_dSOILYTOP = g_dSOILYTOP - 0.35;

                    // Two-digit numbers above 9.5 shift 0.064 left to stay centred in the symbol.
                    XCEL = GX + 0.45;
                    // Applies before the per-number adjustments below.
                    if (EL > 9.5)
                        XCEL = XCEL - 0.064;

                    g_Level = 15;
                    g_Color = 2;

                    // Numbers 1, 10, 11, 20 and 21 get their own X nudges; all others use +0.07.
                    if (EL == 1)
                        listElements.Add(CreateNumericString(XCEL + 0.055, g_dSOILYTOP + 0.06, 0.128, EL, 0, -1, MsdTextJustification.msdTextJustificationCenterCenter));
                    else if (EL == 11)
                        listElements.Add(CreateNumericString(XCEL + 0.18, g_dSOILYTOP + 0.06, 0.128, EL, 0, -1, MsdTextJustification.msdTextJustificationCenterCenter));
                    else if (EL == 21)
                        listElements.Add(CreateNumericString(XCEL + 0.2, g_dSOILYTOP + 0.06, 0.128, EL, 0, -1, MsdTextJustification.msdTextJustificationCenterCenter));
                    else if (EL == 20)
                        listElements.Add(CreateNumericString(XCEL + 0.22, g_dSOILYTOP + 0.06, 0.128, EL, 0, -1, MsdTextJustification.msdTextJustificationCenterCenter));
                    else if (EL == 10)
                        listElements.Add(CreateNumericString(XCEL + 0.17, g_dSOILYTOP + 0.06, 0.128, EL, 0, -1, MsdTextJustification.msdTextJustificationCenterCenter));
                    else
                        listElements.Add(CreateNumericString(XCEL + 0.07, g_dSOILYTOP + 0.06, 0.128, EL, 0, -1, MsdTextJustification.msdTextJustificationCenterCenter));

                    // The hexagon is centred 0.064 above the baseline, at the text's vertical
                    // middle.
                    YSOILTABLE = g_dSOILYTOP + 0.064;// move to y center of text

                    g_Level = 16;
                    g_Color = 6;

                    // Hexagon symbol centred at GX + 0.48, 0.344 wide and 0.264 tall, around the
                    // stratum number.
                    double[] dArrRotatingCell = new double[14]{
                        GX+0.652, YSOILTABLE,
                        GX+0.552, YSOILTABLE+0.132,
                        GX+0.408, YSOILTABLE+0.132,
                        GX+0.308, YSOILTABLE, 
                        GX+0.408,YSOILTABLE-0.132,
                        GX+0.552, YSOILTABLE-0.132, 
                        GX+0.652, YSOILTABLE}; // the stratum symbol

                    listElements.Add(CreateLineString(dArrRotatingCell, 2, true));

                    g_Level = 14;
                    g_Color = 2;
                    // Soil type text starts 1.4 into the table.
                    listElements.Add(CreateText(GX + 1.4, g_dSOILYTOP + 0.06, 0.128, TXT, 0, false));// write the soil type text

                    // ii starts at the data fields; the earlier fields label the row
                    g_Level = 15;
                    for (ii = 5; ii <= 11; ii++)
                    {
                        // Fields 5 to 11 go to columns 2 to 8. Example: field 5 is at GX + 2.1 and
                        // field 11 at GX + 8.1.
                        dXPos = GX + (ii - 4) + 1.1;
                        // Fields 5 to 10 may be numbers or text; field 11 must be a boxed double.
                        if (ii < 11)
                        {
                            // Compared as a boxed double, so only a stored double 1.0 matches.
                            object missing = 1.0;
                            // A value equal to 1.0 is printed 0.02 further left than other
                            // numbers.
                            if (alData[ii].Equals(missing))
                            {
                                listElements.Add(CreateNumericString(dXPos + 0.83, g_dSOILYTOP, 0.128, (double)alData[ii], 0, -1, MsdTextJustification.msdTextJustificationRightCenter));
                            }
                            else
                            {
                                double dTemp;
                                // Other values that parse as numbers are printed with no decimals;
                                // anything else is printed as left-justified text at the column
                                // start.
                                if (double.TryParse(alData[ii].ToString(), out dTemp))
                                    listElements.Add(CreateNumericString(dXPos + 0.85, g_dSOILYTOP, 0.128, dTemp, 0, -1, MsdTextJustification.msdTextJustificationRightCenter));
                                else
                                    listElements.Add(CreateText(dXPos, g_dSOILYTOP, 0.128, alData[ii].ToString(), 0, false));
                            }
                        }
                        else
                        {
                            // The last field is unboxed as a double directly and throws if it
                            // holds another type.
                            listElements.Add(CreateNumericString(dXPos + 0.85, g_dSOILYTOP, 0.128, (double)alData[ii], 0, -1, MsdTextJustification.msdTextJustificationRightCenter));
                        }
                    }

                    // row separator
                    g_Level = 13;
                    g_Color = 6;
                    // Row separator 0.1 below each row's baseline, across the full 9-unit width.
                    dArray = new double[4]{
                        GX+9, g_dSOILYTOP-0.1,
                        GX, g_dSOILYTOP-0.1
                    };
                    listElements.Add(CreateLineString(dArray, 2, true));
                }

                // After the rows this equals the last separator's Y, the table's bottom edge.
                g_dSOILYTOP = g_dSOILYTOP - 0.1;
                // Column lines are drawn in pairs from X = GX to GX + 9.
                ii = 0;
                // Five passes draw lines at offsets 0 to 9, ten vertical lines from the bottom
                // edge to the header's bottom; each pair alternates direction.
                do
                {
                    // column lines
                    g_Level = 13;
                    // Left line of each pair, drawn upward from the bottom edge.
                    dArray = new double[4]{
                        (double)GX+ii, g_dSOILYTOP, 
                        (double)GX+ii, MYSOILYTOP
                    };
                    listElements.Add(CreateLineString(dArray, 2, true));// draw the line
                    ii++;
                    dArray = new double[4]{
                        (double)GX+ii, MYSOILYTOP,  
                        (double)GX+ii, g_dSOILYTOP
                    };
                    listElements.Add(CreateLineString(dArray, 2, true));// draw the line
                    ii++;
                } while (ii - 9 < 0);
            }
            catch (Exception er)
            {
            }
            // build the cell
            Element[] array = new Element[listElements.Count];

            // The cell origin is the table's top-left corner at the header's bottom edge.
            Point3d Origin;
            Origin.X = GX;
            Origin.Y = MYSOILYTOP;
            Origin.Z = 0;

            for (int z = 0; z < listElements.Count; z++)
            {
                array[z] = listElements[z];
            }

            Array list = (Array)array;
            // An exception before this point still produces a cell from the elements made so far.
            CellElement SOILBLOCK = RangeScanPlot.MSApp.CreateCellElement1("SOILTABLE", ref list, ref Origin, false);

            return SOILBLOCK;
        }        
        #endregion
    }
}
