/*
 * Turns a list of parsed plot records into a MicroStation design file. MakeDrawing copies a seed
 * DGN to the temp folder, opens it and attaches a cell library. It then walks the records in
 * order, switching on each record's type to draw profiles, the border and title block, scales,
 * wedges, the results table and the soil tables into named models. All drawing goes through a
 * pen-plotter layer: WriteLineOrMove collects points, a pen-3 move or BuildLineFromList turns the
 * pending points into one line element, and WriteElement applies the current LEVEL, WEIGHT and
 * COLOR before adding the element to g_ActiveModelRef. Those settings, the text justification, the
 * origin and the pending point list are shared static fields, so every step sets them before it
 * writes and records that feed later ones must come first. When the hang-point flag is set, the
 * default model is mirrored about x = 0 and its attachments shifted before the result is saved as
 * a V8 file.
 */
using System;
using System.Collections;
using System.Diagnostics;
using System.IO;
using System.Windows.Forms;
using System.Collections.Generic;
using MicroStationDGN;

namespace GeotechPlotLibrary
{
    public class DrawingRoutines
    {
        /// <summary>
        /// Indexed by the LEVEL number: WriteElement takes entry LEVEL as the level name, so LEVEL
        /// 6 maps to "B-SECT-MCUT" and LEVEL 13 to "B-TABT-GRID". Empty entries (0, 1, 10 and 24 to
        /// 30) and any LEVEL of 31 or more keep only the level found by number.
        /// </summary>
        static private String[] g_sLevels ={"",
 "", "B-ANNO-TEXT", "B-ANNO-TEXT", "G-ANNO-TTLB",
 "B-DETL-GRPH", "B-SECT-MCUT", "C-GRAD-WATR", "B-SECT-MCUT", "B-SECT-IDEN",
 "", "G-ANNO-LEGN", "B-ANNO-KEYN", "B-TABT-GRID", "B-TABT-DATA-TEXT",
 "B-TABT-DATA", "B-TABT-GRID", "B-TABT-GRID", "B-TABT-DATA-TEXT", "B-TABT-DATA",
 "B-TABT-DATA", "B-ANNO-SYMB", "G-ANNO-TEXT", "B-ANNO-SYMB",
 "", "", "", "", "", "", ""};

        /// <summary>
        /// Index 0 is a placeholder so that wedge counter 1 maps to "A", 26 to "Z" and 27 to "Aa".
        /// Callers clamp the index to Length - 1 = 53, so any counter above 52 prints "ERR".
        /// </summary>
        static private String[] g_sArrayLetters = {"NotUsed",
 "A", "B", "C", "D", "E", "F", "G", "H", "I", "J", "K", "L", "M",
 "N", "O", "P", "Q", "R", "S", "T", "U", "V", "W", "X", "Y", "Z",
 "Aa", "Ba", "Ca", "Da", "Ea", "Fa", "Ga", "Ha", "Ia", "Ja", "Ka", "La", "Ma",
 "Na", "Oa", "Pa", "Qa", "Ra", "Sa", "Ta", "Ua", "Va", "Wa", "Xa", "Ya", "Za",
 "ERR"};

        /// <summary>
        /// Gap between the horizontal axis and its tick labels; the axis caption sits 1.4 + (2 *
        /// 1.4 + 1.54) = 5.74 units above the axis line.
        /// </summary>
        static private double g_TextYSpace = 1.4;
        /// <summary>
        /// Nominal text height for scale labels; the text writers turn it into (1.54 + 0.01) *
        /// 1.0638 ≈ 1.649 drawing units.
        /// </summary>
        static private double g_TextHeight = 1.54;
        static private double g_TextRotation = 0.0;
        /// <summary>
        /// Length of each axis tick; twice this value is also the gap kept between the rounded data
        /// extents and the axis lines and frame.
        /// </summary>
        static private double g_TicMarkLength = 2.5;
        /// <summary>
        /// Set by the TitleText1 and TitleText2 records and read only when the Border record draws
        /// the title block. MakeDrawing never clears these fields, so a run with no title records
        /// reuses the titles of the previous run in the same process.
        /// </summary>
        static private String g_Title_1 = String.Empty;
        static private String g_Title_2 = String.Empty;
        /// <summary>
        /// Name of the model that holds the cross-section; it is reactivated by name before most
        /// drawing records.
        /// </summary>
        static private String g_DefaultModel = "Default";
        /// <summary>
        /// X shift applied to the "Plot" model attachments after mirroring; the Border record sets
        /// it to the raw Xmax, or to 0 when the hang-point flag is off.
        /// </summary>
        static private double g_HangPtX = 0.0;
        /// <summary>
        /// Justification read by WriteNumber and WriteTextString when they build text;
        /// WriteRightJustifiedNumber ignores it. Code must set this field before writing text,
        /// because the last value stays in force.
        /// </summary>
        static private MsdTextJustification g_TextJustification = MsdTextJustification.msdTextJustificationLeftCenter;
        
        /// <summary>
        /// Keep the missing-font message to one showing per process run, however many text elements
        /// fail to find their font.
        /// </summary>
        static private bool FontMessageShown = false;
        static private bool GreekFontMessageShown = false;
        static private readonly TraceSource trace1 = new TraceSource("StabilityWithUplift");

        /// <summary>
        /// Offset added to every drawn coordinate; only pen codes -2 and -3 in WriteLineOrMove
        /// change it, by adding the given x and y.
        /// </summary>
        static double g_dOriginX = 0;
        static double g_dOriginY = 0;
        /// <summary>
        /// Last point passed to WriteLineOrMove, kept without the origin offset and read by LastXY
        /// and LastXYPlusOrg.
        /// </summary>
        static double g_dLastX = 0;
        static double g_dLastY = 0;
        /// <summary>
        /// Current element settings that WriteElement copies onto each element it adds; a COLOR of
        /// -1 leaves the element's own color in place.
        /// </summary>
        static int LEVEL = 0;
        static int WEIGHT = 0;
        static int COLOR = 0;

        /// <summary>
        /// Point of the most recent wedge with stratum ID 1; later wedges of other strata draw a
        /// connector line back to it.
        /// </summary>
        static private double xAW;
        static private double yAW;
        /// <summary>
        /// Color of the current wedge record, restored before the connector line so that label
        /// colors set in between do not leak into it.
        /// </summary>
        static private int color_saved;

        // Overall approach
        // Cells have been created and saved as a cell library
        // Routines called from the main program will retrieve then
        // from the cell library and write them out to a DGN file

        static public bool MakeDrawing(String sSeedFileName,
                                            String sCellLibraryName,
                                            Boolean IncludeSoilPropertiesInStrata,
                                            Boolean IncludeSoilPropertiesTable,
                                            ArrayList alRecords,
                                            String sOutputDGNFile)
        {
            // Returns false with a message when there are no records, and also when any exception
            // escapes the drawing steps. Returns true only after the output file has been saved.
            if (alRecords.Count == 0)
            {
                MessageBox.Show("MakeDrawing: No Data to Plot");
                return false;
            }

            try
            {
                // Clearing the origin and last point stops pen offsets left by a previous run from
                // shifting this drawing.
                g_dLastX = g_dLastY = g_dOriginY = g_dOriginX = 0;

                // COLOR -1 makes WriteElement keep the color each writer sets on its element,
                // until a record sets a real color.
                COLOR = -1;
                WEIGHT = 2;
                LEVEL = 4;

                double Ymin = 99999.0;
                double Ymax = -99999.0;
                // Record 0 is a header whose columns 3 to 11 hold plot parameters; TH and TV are
                // the horizontal and vertical tick spacings used with RoundLo and RoundHi. A
                // column that is missing or not a double reads as -99.0.
                double AA = GetDoubleFromRecord(alRecords, 0, 3);
                double BA = GetDoubleFromRecord(alRecords, 0, 4);
                double VM = GetDoubleFromRecord(alRecords, 0, 5);
                double TM = GetDoubleFromRecord(alRecords, 0, 6);
                double TL = GetDoubleFromRecord(alRecords, 0, 7);
                double TD = GetDoubleFromRecord(alRecords, 0, 8);
                double TV = GetDoubleFromRecord(alRecords, 0, 9);
                double TH = GetDoubleFromRecord(alRecords, 0, 10);
                double AV = GetDoubleFromRecord(alRecords, 0, 11);
                // A value of 1 turns on the mirroring and attachment shift at the end of the run;
                // a missing value reads as -99 and leaves them off.
                int PrintHangPt = GetIntegerFromRecord(alRecords, 0, 12);
            
                g_DefaultModel = "Default";

                // Set by the LocationOfDataBoxAndData record and used by later WedgeData records;
                // Col_5 is the table's left edge and RowY the top of the next row.
                double DataBox_UpperLeftX = 0.0;
                double DataBox_UpperLeftY = 0.0;

                double DataRows_UpperLeftX = 0.0;
                double DataRows_UpperLeftY = 0.0;

                double Col_5 = 0;
                double RowY = 0;
                // Letter counter shared by two record types: WedgesAndCircles increments it for
                // each stratum-1 wedge, and WedgeData overwrites it with the wedge ID from its
                // data line.
                int CAPstar_WedgeID = 0;
                int CAP_Alpha_WedgeID = 0;
                int NumberOfStrataThisFrame = 0;

                // copy the seedfile to a temp dir
                // open the tempdir file to avoid hangs when
                // multiple DGN's are being created
                String sSCRATCH = Path.Combine(Path.GetTempPath(), Path.GetFileName(sSeedFileName));
                // The scratch path is recorded in the shared temporary-file list so it can be
                // found again; the fallback name below is recorded too.
                StabilityPlot.TemporaryFiles.Add(sSCRATCH);

                g_alElements.Clear();

                try
                {
                    // A same-named copy still held open by another drawing makes this copy throw
                    // IOException. The retry then uses a name made from the current tick count
                    // plus the seed file's extension.
                    File.Copy(sSeedFileName, sSCRATCH, true);
                }
                catch (IOException)
                {
                    sSCRATCH = Path.Combine(Path.GetTempPath(), String.Concat(DateTime.Now.Ticks.ToString(), Path.GetExtension(sSeedFileName)));
                    File.Copy(sSeedFileName, sSCRATCH, true);
                    StabilityPlot.TemporaryFiles.Add(sSCRATCH);
                }

                DesignFile oSeedFile = null;

                try
                {
                    StabilityPlot.MSApp.Visible = false;
                    // Opens the scratch copy, not the seed, so the seed is never modified. On
                    // failure KillUstn runs and the open is tried once more; a second failure goes
                    // to the outer catch and the method returns false.
                    oSeedFile = StabilityPlot.MSApp.OpenDesignFile(sSCRATCH, false, MsdV7Action.msdV7ActionWorkmode);
                }
                catch (Exception)
                {
                    StabilityPlot.KillUstn();
                    StabilityPlot.MSApp.Visible = false;
                    oSeedFile = StabilityPlot.MSApp.OpenDesignFile(sSCRATCH, false, MsdV7Action.msdV7ActionWorkmode);
                }

                // A missing library path falls back to a file of the same name beside the
                // executable. If that is missing too, the user is told and drawing goes on without
                // the library, and arrowhead cells are then silently skipped.
                if (!File.Exists(sCellLibraryName))
                {
                    sCellLibraryName = Path.Combine(Path.GetDirectoryName(System.Windows.Forms.Application.ExecutablePath), Path.GetFileName(sCellLibraryName));
                    if (!File.Exists(sCellLibraryName)) {
                        StabilityPlot.UpdateOutput(String.Format("Cell library '{0}' not found.", sCellLibraryName));
                        MessageBox.Show("Cell library not found.");
                    }
                }

                // A failure to attach only shows a message; the run continues.
                if (File.Exists(sCellLibraryName))
                {
                    try
                    {
                        StabilityPlot.MSApp.AttachCellLibrary(sCellLibraryName, MsdConversionMode.msdConversionModeAlways);
                    } catch
                    {
                        MessageBox.Show("Error attaching cell library.");
                    }
                }

                // Writers add elements to g_ActiveModelRef, so it is refreshed after every model
                // Activate below; otherwise elements would land in the previously active model.
                g_ActiveModelRef = StabilityPlot.MSApp.ActiveModelReference;

                DateTime StartTime = DateTime.Now;
                // Records are handled strictly in list order, because later records depend on
                // state left by earlier ones: titles before Border, the data box before WedgeData,
                // and the model activated by one record for records that do not activate their
                // own.
                for (int I = 0; I < alRecords.Count; I++)
                {
                    DataFileParser.DrawingOperation vRecordType = GetRecordType(alRecords, I);

                    // These two values are what AddXDataToElement attaches to an element to tie it
                    // back to its source record.
                    g_iCurrentRecord = I;
                    g_sCurrentOperation = vRecordType.ToString();

                    // Four point slots for records read through GetArraysFromRecord, which fills
                    // them from column triples 3 to 14.
                    double[] dX = new double[4];
                    double[] dY = new double[4];

                    int[] iPen = new int[4];
                    // Profile records hold the color in column 1 and then (x, y, pen) triples from
                    // column 3; the pen code decides whether each point draws or starts a new
                    // line.
                    if (DataFileParser.DrawingOperation.Profiles == vRecordType)
                    {
                        ((ModelReference)((ModelReferences)StabilityPlot.MSApp.ActiveDesignFile.Models)[g_DefaultModel]).Activate();
                        g_ActiveModelRef = StabilityPlot.MSApp.ActiveModelReference;
                        LEVEL = 6;
                        WEIGHT = 2;
                        ArrayList ar = (ArrayList)alRecords[I];
                        COLOR = (int)ar[1];

                        // Only whole triples after the first are used: a record of 12 items gives
                        // num_elements 4, so J runs 1 to 3 and reads items 3 to 11. Extra trailing
                        // items are ignored.
                        int num_elements = ar.Count / 3;

                        for (int J = 1; J < num_elements; J++)
                        {
                            int x = J * 3;
                            double xx = (double)ar[x];
                            double yy = (double)ar[x + 1];
                            int iPenValue = (int)ar[x + 2];
                            WriteLineOrMove(xx, yy, iPenValue);

                            if (iPenValue == 2 || iPenValue == 25)
                            {
                                Ymax = Math.Max(Ymax, xx);
                                Ymin = Math.Min(Ymin, yy);
                            }
                        }
                        // Flushes the last pending polyline; the Clear that follows matters only
                        // when a lone move point is left, since BuildLineFromList clears only
                        // after building a line.
                        BuildLineFromList();
                        g_linePtArray.Clear();

                    }
                    else if (DataFileParser.DrawingOperation.FlowSlideProfile == vRecordType)
                    {
                        // This branch activates no model, so the line goes into whichever model
                        // the preceding record left active.
                        LEVEL = 6;
                        WEIGHT = 1;

                        ArrayList ar = (ArrayList)alRecords[I];
                        COLOR = (int)ar[1];

                        int num_elements = ar.Count / 3;
                        for (int J = 1; J < num_elements; J++)
                        {
                            int x = J * 3;
                            double xx = (double)ar[x];
                            double yy = (double)ar[x + 1];
                            int iPenValue = (int)ar[x + 2];
                            WriteLineOrMove(xx, yy, iPenValue);

                            if (iPenValue == 2 || iPenValue == 25)
                            {
                                Ymax = Math.Max(Ymax, xx);
                                Ymin = Math.Min(Ymin, yy);
                            }
                        }
                        BuildLineFromList();
                        g_linePtArray.Clear();
                    }
                    else if (DataFileParser.DrawingOperation.FlowSlideBorder == vRecordType)
                    {
                        // The coordinates are unboxed as int before widening, so this record's x
                        // and y entries must be stored as integers; a boxed double here throws and
                        // ends the run through the outer catch.
                        LEVEL = 4;
                        WEIGHT = 2;

                        ArrayList ar = (ArrayList)alRecords[I];
                        COLOR = (int)ar[1];

                        int num_elements = ar.Count / 3;
                        for (int J = 1; J < num_elements; J++)
                        {
                            int x = J * 3;
                            double xx = (int)ar[x];
                            double yy = (int)ar[x + 1];
                            int iPenValue = (int)ar[x + 2];

                            WriteLineOrMove(xx, yy, iPenValue);
                        }
                        BuildLineFromList();
                        g_linePtArray.Clear();
                    }
                    else if (DataFileParser.DrawingOperation.Border == vRecordType)
                    {
                        ((ModelReference)((ModelReferences)StabilityPlot.MSApp.ActiveDesignFile.Models)["Border"]).Activate();
                        // The border lives in its own "Border" model. Column 2 is not used for
                        // drawing; columns 3 to 6 give the data extents that size the frame.
                        g_ActiveModelRef = StabilityPlot.MSApp.ActiveModelReference;
                        LEVEL = 4;

                        ArrayList ar = (ArrayList)alRecords[I];
                        COLOR = (int)ar[1];
                        int num_elements = (int)ar[2];
                        double Xmin = (double)ar[3];
                        double Xmax = (double)ar[4];
                        double dYmin = (double)ar[5];
                        double dYmax = (double)ar[6];

                        // With the hang-point flag the later attachment shift uses the unrounded
                        // Xmax taken here.
                        if (PrintHangPt == 1)
                        {
                            g_HangPtX = Xmax;
                        }
                        else
                        {
                            g_HangPtX = 0;
                        }
                        // Rounding outward to whole tick spacings gives the frame and axes clean
                        // limits. For example, with x from 13 to 187 and TH 20, the limits become
                        // 0 and 200; with y from 52 to 118 and TV 10, they become 50 and 120.
                        Xmin = RoundLo(Xmin, TH);
                        Xmax = RoundHi(Xmax, TH);
                        dYmin = RoundLo(dYmin, TV);
                        dYmax = RoundHi(dYmax, TV);
                        double dY1 = dYmin;
                        double dY2 = dYmax + 2 * g_TicMarkLength;

                        double dX1 = Xmin - 2 * g_TicMarkLength;
                        double dX2 = Xmax + 2 * g_TicMarkLength;

                        WEIGHT = 2;
                        // Frame margins are fixed offsets from the rounded extents. With the
                        // numbers above, dX1 = -5, dX2 = 205, dY1 = 50 and dY2 = 130, so the outer
                        // frame spans x -55 to 315 and y -30 to 150.
                        double dYDB = dY2 + 20;
                        double dXLL = dX1 - 50;
                        double dYLL = dY1 - 50 - 30;
                        double dXUR = dX2 + 50 + 60;
                        double dYUR = dYDB;

                        // Each rectangle starts with pen 3, which flushes the previous rectangle,
                        // so the three rectangles become three separate line elements.
                        WriteLineOrMove(dXLL, dYLL, 3);
                        WriteLineOrMove(dXUR, dYLL, 2);
                        WriteLineOrMove(dXUR, dYUR, 2);
                        WriteLineOrMove(dXLL, dYUR, 2);
                        WriteLineOrMove(dXLL, dYLL, 2);

                        // The inner frame is inset 10 units on three sides and 25 on the left; in
                        // the example it spans x -30 to 305 and y -20 to 140.
                        dYUR = dYUR - 10;
                        dYLL = dYLL + 10;
                        dXLL = dXLL + 25;
                        dXUR = dXUR - 10;
                        WriteLineOrMove(dXLL, dYLL, 3);
                        WriteLineOrMove(dXUR, dYLL, 2);
                        WriteLineOrMove(dXUR, dYUR, 2);
                        WriteLineOrMove(dXLL, dYUR, 2);
                        WriteLineOrMove(dXLL, dYLL, 2);


                        // The title block is 60 wide and 30 tall in the inner frame's lower-right
                        // corner: x 245 to 305 and y -20 to 10 in the example, with XX = 275 as
                        // the text center.
                        dXLL = dXUR - 60;
                        dYUR = dYLL + 30;
                        double XX = (dXLL + dXUR) / 2;

                        WriteLineOrMove(dXLL, dYLL, 3);
                        WriteLineOrMove(dXUR, dYLL, 2);
                        WriteLineOrMove(dXUR, dYUR, 2);
                        WriteLineOrMove(dXLL, dYUR, 2);
                        WriteLineOrMove(dXLL, dYLL, 2);

                        // Flushes the title-block rectangle, which the last move left pending.
                        BuildLineFromList();
                        g_linePtArray.Clear();

                        // Title text goes on level 22 ("G-ANNO-TEXT") in color 4, centered on XX.
                        double dT = 1.25;
                        LEVEL = 22;
                        COLOR = 4;
                        g_TextJustification = MsdTextJustification.msdTextJustificationCenterCenter;

                        // Five title lines step down 5 units each from the block's top edge, at y
                        // 5, 0, -5, -10 and -15 in the example.
                        dYUR = dYUR - 5;
                        WriteTextString(XX, dYUR, dT, g_Title_1, 0.0, false);

                        dYUR = dYUR - 5;
                        WriteTextString(XX, dYUR, dT, g_Title_2, 0.0, false);

                        dYUR = dYUR - 5;
                        WriteTextString(XX, dYUR, dT, "EXAMPLE REGIONAL OFFICE     SAMPLE CITY", 0.0, false);

                        dYUR = dYUR - 5;
                        // The date is formatted as day, abbreviated month and two-digit year, then
                        // upper-cased, and written after the fixed text.
                        string TS = String.Format("SAMPLE AGENCY                  {0}", DateTime.Today.ToString("d-MMM-yy").ToUpper());
                        WriteTextString(XX, dYUR, dT, TS, 0.0, false);

                        dYUR = dYUR - 5;
                        WriteTextString(XX, dYUR, dT, "STABILITY WITH UPLIFT VERSION 1.1", 0.0, false);
                    }

                    else if (DataFileParser.DrawingOperation.TitleText1 == vRecordType)
                    {
                        // Only stored here; it appears on the drawing when a later Border record
                        // draws the title block.
                        g_Title_1 = GetStringFromRecord(alRecords, I, 2);
                    }
                    else if (DataFileParser.DrawingOperation.TitleText2 == vRecordType)
                    {
                        g_Title_2 = GetStringFromRecord(alRecords, I, 2);
                    }


                    else if (DataFileParser.DrawingOperation.PhreaticSurface == vRecordType)
                    {
                        ((ModelReference)((ModelReferences)StabilityPlot.MSApp.ActiveDesignFile.Models)[g_DefaultModel]).Activate();
                        g_ActiveModelRef = StabilityPlot.MSApp.ActiveModelReference;
                        // The phreatic line goes on level 7 ("C-GRAD-WATR") in color 7 and draws
                        // no pen codes from the record.
                        LEVEL = 7;
                        WEIGHT = 2;
                        ArrayList ar = (ArrayList)alRecords[I];
                        COLOR = 7;
                        int num_elements = ar.Count / 3;

                        for (int J = 1; J < num_elements; J++)
                        {
                            int x = J * 3;
                            double xx = (double)ar[x];
                            double yy = (double)ar[x + 1];

                            // The first point is a move and the rest use pen 25, so
                            // BuildLineFromList gives the whole line the dashed style.
                            if (J == 1)
                            {
                                WriteLineOrMove(xx, yy, 3);
                            }
                            else
                            {
                                WriteLineOrMove(xx, yy, 25);
                            }

                            Ymax = Math.Max(Ymax, xx);
                            Ymin = Math.Min(Ymin, yy);
                        }
                        BuildLineFromList();
                        g_linePtArray.Clear();
                    }
                    else if (DataFileParser.DrawingOperation.HorizontalScale == vRecordType)
                    {
                        ((ModelReference)((ModelReferences)StabilityPlot.MSApp.ActiveDesignFile.Models)[g_DefaultModel]).Activate();
                        g_ActiveModelRef = StabilityPlot.MSApp.ActiveModelReference;
                        // Draws the distance axis above the section: a line across the rounded x
                        // extent, with ticks every TH.
                        LEVEL = 5;
                        WEIGHT = 2;

                        ArrayList ar = (ArrayList)alRecords[I];
                        COLOR = (int)ar[1];
                        int num_elements = (int)ar[2];
                        double Xmin = (double)ar[3];
                        double Xmax = (double)ar[4];
                        double dYmax = (double)ar[6];

                        Xmin = RoundLo(Xmin, TH);
                        Xmax = RoundHi(Xmax, TH);
                        dYmax = RoundHi(dYmax, TV);

                        // The axis sits two tick lengths above the rounded top elevation, for
                        // example 120 + 5 = 125.
                        double dY1 = dYmax + 2 * g_TicMarkLength;
                        COLOR = 4;

                        double XX = (Xmin + Xmax) / 2;
                        g_TextJustification = MsdTextJustification.msdTextJustificationCenterCenter;
                        // Centered over the axis, 5.74 units above it.
                        WriteText(XX, dY1 + g_TextYSpace + (2 * g_TextYSpace + g_TextHeight), g_TextHeight, "DISTANCE IN FEET", g_TextRotation, false);

                        COLOR = (int)ar[1];
                        WriteLineOrMove(Xmin, dY1, 3);
                        WriteSolidLine(Xmax, dY1);
                        BuildLineFromList();
                        g_linePtArray.Clear();

                        // plot tick marks and numbers
                        for (double v = Xmin; v <= Xmax; v += TH)
                        {
                            // One tick and one label per TH step from Xmin to Xmax inclusive; 0 to
                            // 200 at TH 20 gives 11 ticks. Each tick hangs down from the axis and
                            // is flushed at once, and each label goes on level 3 in color 2.
                            LEVEL = 5;
                            COLOR = (int)ar[1];
                            WriteLineOrMove(v, dY1 - g_TicMarkLength, 3);
                            WriteSolidLine(v, dY1);
                            BuildLineFromList();
                            g_linePtArray.Clear();

                            LEVEL = 3;
                            COLOR = 2;
                            // The label takes the center-center justification set for the caption
                            // above, since nothing resets it inside the loop.
                            WriteInteger(v, dY1 + g_TextYSpace, g_TextHeight, (int)v, g_TextRotation);
                        }
                    }
                    else if (DataFileParser.DrawingOperation.RightVerticalScale == vRecordType)
                    {
                        ((ModelReference)((ModelReferences)StabilityPlot.MSApp.ActiveDesignFile.Models)[g_DefaultModel]).Activate();
                        g_ActiveModelRef = StabilityPlot.MSApp.ActiveModelReference;
                        // Draws a vertical elevation axis to the right of the section, with ticks
                        // pointing left and labels to their right.
                        WEIGHT = 2;
                        LEVEL = 5;

                        ArrayList ar = (ArrayList)alRecords[I];
                        COLOR = (int)ar[1];
                        int num_elements = (int)ar[2];
                        double dYmin = (double)ar[4];
                        double dYmax = (double)ar[5];
                        double Ymax2 = (double)ar[6];

                        // The axis x position comes from column 4 rounded up to a multiple of TH,
                        // plus two tick lengths.
                        dYmin = RoundHi(dYmin, TH);
                        double dX1 = dYmin + 2 * g_TicMarkLength;

                        // The axis runs from column 5 rounded down to TV up to column 6 rounded up
                        // to TV; for example 52 and 118 at TV 10 give 50 and 120.
                        double dy2 = RoundLo(dYmax, TV);
                        double dy3 = RoundHi(Ymax2, TV);

                        WriteLineOrMove(dX1, dy3, 3);
                        WriteSolidLine(dX1, dy2);
                        BuildLineFromList();
                        g_linePtArray.Clear();

                        LEVEL = 2;
                        COLOR = 4;
                        g_TextJustification = MsdTextJustification.msdTextJustificationCenterCenter;
                        // The caption is rotated 90, which WriteTextString converts from degrees
                        // to radians, and centered 10 units right of the axis.
                        WriteText(dX1 + 10, (dy2 + dy3) * 0.5, g_TextHeight, "ELEVATIONS IN FEET N.A.V.D. 88", 90, false);

                        // With the hang-point flag the label justification is swapped, because
                        // mirroring later moves text origins to the other side without reversing
                        // the text.
                        double YY2 = dy2;
                        if (PrintHangPt != 1)
                            g_TextJustification = MsdTextJustification.msdTextJustificationLeftCenter;
                        else
                            g_TextJustification = MsdTextJustification.msdTextJustificationRightCenter;

                        // yy and YY2 both start at dy2 and step by TV, so each label shows the
                        // truncated elevation of its own tick; 50 to 120 at TV 10 gives 8 ticks.
                        for (double yy = dy2; yy <= dy3; yy += TV)
                        {
                            LEVEL = 5;
                            COLOR = (int)ar[1];
                            WriteLineOrMove(dX1, YY2, 3);
                            WriteSolidLine(dX1 - g_TicMarkLength, YY2);
                            BuildLineFromList();
                            g_linePtArray.Clear();

                            LEVEL = 3;
                            COLOR = 2;
                            WriteInteger(dX1 + .8, YY2, g_TextHeight, (int)yy, 0.0);

                            YY2 += TV;
                        }
                    }
                    else if (DataFileParser.DrawingOperation.LeftVerticalScale == vRecordType)
                    {
                        ((ModelReference)((ModelReferences)StabilityPlot.MSApp.ActiveDesignFile.Models)[g_DefaultModel]).Activate();
                        g_ActiveModelRef = StabilityPlot.MSApp.ActiveModelReference;
                        // Mirror image of the right scale: the axis sits two tick lengths left of
                        // column 3 rounded down to TH, ticks point right, and labels go 0.8 units
                        // left of the axis.
                        WEIGHT = 2;
                        LEVEL = 5;

                        ArrayList ar = (ArrayList)alRecords[I];
                        COLOR = (int)ar[1];
                        int num_elements = (int)ar[2];
                        double Xmax = (double)ar[3];
                        double dYmin = (double)ar[5];
                        double Ymax2 = (double)ar[6];

                        Xmax = RoundLo(Xmax, TH);
                        double dX1 = Xmax - 2 * g_TicMarkLength;

                        double dy2 = RoundLo(dYmin, TV);
                        double dy3 = RoundHi(Ymax2, TV);

                        WriteLineOrMove(dX1, dy3, 3);
                        WriteSolidLine(dX1, dy2);
                        BuildLineFromList();
                        g_linePtArray.Clear();

                        LEVEL = 2;
                        COLOR = 4;
                        g_TextJustification = MsdTextJustification.msdTextJustificationCenterCenter;
                        WriteText(dX1 - 10, (dy2 + dy3) * 0.5, g_TextHeight, "ELEVATIONS IN FEET N.A.V.D. 88", 90, false);

                        double YY2 = dy2;
                        if (PrintHangPt != 1)
                            g_TextJustification = MsdTextJustification.msdTextJustificationRightCenter;
                        else
                            g_TextJustification = MsdTextJustification.msdTextJustificationLeftCenter;

                        for (double yy = dy2; yy <= dy3; yy += TV)
                        {
                            LEVEL = 5;
                            COLOR = (int)ar[1];
                            WriteLineOrMove(dX1, YY2, 3);
                            WriteSolidLine(dX1 + g_TicMarkLength, YY2);
                            BuildLineFromList();
                            g_linePtArray.Clear();

                            LEVEL = 3;
                            COLOR = 2;
                            WriteInteger(dX1 - .8, YY2, g_TextHeight, (int)yy, 0.0);

                            YY2 += TV;
                        }
                    }

                    else if (DataFileParser.DrawingOperation.LocationOfDataBoxAndData == vRecordType)
                    {
                        ((ModelReference)((ModelReferences)StabilityPlot.MSApp.ActiveDesignFile.Models)["Results"]).Activate();
                        // The results table is drawn in the "Results" model; columns 2 and 3 give
                        // the table's upper-left corner, and DataBox draws the header there.
                        g_ActiveModelRef = StabilityPlot.MSApp.ActiveModelReference;

                        ArrayList ar = (ArrayList)alRecords[I];
                        DataBox_UpperLeftX = (double)ar[2];
                        DataBox_UpperLeftY = (double)ar[3];

                        DataBox(DataBox_UpperLeftX, DataBox_UpperLeftY);

                        DataRows_UpperLeftX = DataBox_UpperLeftX;
                        // Wedge rows start 1 unit below the table's top, at the bottom of the
                        // 1-unit-tall header.
                        DataRows_UpperLeftY = DataBox_UpperLeftY - 1.0;

                        Col_5 = DataRows_UpperLeftX;
                        RowY = DataRows_UpperLeftY;
                        NumberOfStrataThisFrame = iPen[1];
                    }

                    else if (DataFileParser.DrawingOperation.WedgeData == vRecordType)
                    {
                        // A WedgeData record draws only when the very next record is a
                        // WedgeDataLine; its values come from that next record.
                        GetArraysFromRecord(alRecords, I, ref dX, ref dY, ref iPen, 4);

                        if (DataFileParser.DrawingOperation.WedgeDataLine == GetRecordType(alRecords, I + 1))
                        {
                            CAPstar_WedgeID = GetIntegerFromRecord(alRecords, I + 1, 1);
                            int iMethodID = GetIntegerFromRecord(alRecords, I + 1, 2);
                            double[] dWedgeData = new double[9];

                            // Columns 6 to 11 of the data line fill slots 0 to 5; from the header
                            // layout these are the elevation, R_A, R_B, R_P, D_A and D_P columns.
                            for (int J = 0; J < 6; J++)
                            {
                                dWedgeData[J] = GetDoubleFromRecord(alRecords, I + 1, 6 + J);
                            }

                            // Slot 6 is the resisting total and slot 7 the driving total: R values
                            // 100, 200 and 50 give 350, and D_A 300 with D_P 40 gives 260. Slot 8
                            // comes from column 12 and goes in the last column.
                            dWedgeData[6] = dWedgeData[1] + dWedgeData[2] + dWedgeData[3];
                            dWedgeData[7] = dWedgeData[4] - dWedgeData[5];
                            dWedgeData[8] = GetDoubleFromRecord(alRecords, I + 1, 12);

                            // The row geometry nets one step of 0.31 down per row. From RowY = R,
                            // the separator runs from R to R - 0.30, the two circles sit near R -
                            // 0.025, and RowY ends at R - 0.31, the baseline used by the columns
                            // below.
                            LEVEL = 17;   // vertical lines
                            COLOR = 3;
                            double x = Col_5;
                            WriteLineOrMove(x, RowY, 3);
                            RowY = RowY - 0.35;
                            WriteSolidLine(x, RowY + 0.05);
                            x = x + 0.25;
                            RowY = RowY + 0.25;
                            BuildLineFromList();
                            g_linePtArray.Clear();

                            LEVEL = 20;    // cell numbers
                            COLOR = 3;
                            double yyy = RowY + 0.075;
                            // The circle in the first column holds the wedge letter, and the
                            // second circle, 0.75 to the right, holds the method ID as an integer.
                            WriteCircle(x, yyy, 0.128);
                            RowY = RowY - 0.23;
                            LEVEL = 18;  // cell type - word A, B or P
                            COLOR = 4;
                            // Clamping stops an out-of-range ID from indexing past the table; any
                            // ID above 52 shows "ERR".
                            CAPstar_WedgeID = Math.Min(CAPstar_WedgeID, g_sArrayLetters.Length - 1);
                            g_TextJustification = MsdTextJustification.msdTextJustificationCenterCenter;
                            double yy = RowY + 0.192;
                            WriteText(x, yy, 0.128, g_sArrayLetters[CAPstar_WedgeID], 0.0, false);

                            x = Col_5 + 0.75;
                            RowY = RowY + 0.25;
                            LEVEL = 20;  // cell numbers
                            COLOR = 3;
                            WriteCircle(x, yyy, 0.128);
                            x = x - 0.03;
                            RowY = RowY - 0.23;
                            LEVEL = 19;  // cell results
                            COLOR = 2;
                            WriteInteger(x, yy, 0.128, iMethodID, 0.0);

                            x = Col_5 + 1.0;

                            // 8 "frames" or "columns"
                            for (int iFrame = 0; iFrame < 8; iFrame++)
                            {
                                LEVEL = 17;  // vert line
                                COLOR = 3;
                                WriteLineOrMove(x, RowY, 3);
                                WriteSolidLine(x, RowY + 0.3);
                                BuildLineFromList();
                                g_linePtArray.Clear();

                                LEVEL = 19;  // cell - results
                                COLOR = 2;
                                // Slot 0 (the elevation) is shown with one decimal and the others
                                // with none; the test string uses the same precision as the
                                // printed value.
                                if (iFrame == 0)
                                {
                                    String testString = String.Format("{0:F2}", dWedgeData[iFrame]);
                                    // A value whose printed form ends in the digit 1, such as
                                    // 12.31 shown as "12.3" or 271, is placed at 0.89 into the
                                    // column instead of 0.93.
                                    if (testString.EndsWith("1"))
                                    {
                                        WriteRightJustifiedNumber(x + 0.89, RowY + 0.192, 0.13, dWedgeData[iFrame], 0.0, 1);  // one decimal
                                    }
                                    else
                                    {
                                        WriteRightJustifiedNumber(x + 0.93, RowY + 0.192, 0.13, dWedgeData[iFrame], 0.0, 1);  // one decimal
                                    }
                                }
                                else
                                {
                                    String testString = String.Format("{0:F0}", dWedgeData[iFrame]);
                                    if (testString.EndsWith("1"))
                                    {
                                        WriteRightJustifiedNumber(x + 0.89, RowY + 0.192, 0.13, dWedgeData[iFrame], 0.0, -1);   // no decimals
                                    }
                                    else
                                    {
                                        WriteRightJustifiedNumber(x + 0.93, RowY + 0.192, 0.13, dWedgeData[iFrame], 0.0, -1);   // no decimals
                                    }
                                }
                                x += 1;
                            }
                            LEVEL = 17;
                            COLOR = 3;
                            // Vertical line at Col_5 + 9, the left edge of the factor-of-safety
                            // column.
                            WriteLineOrMove(Col_5 + 9.0, RowY + 0.36, 3);
                            WriteSolidLine(Col_5 + 9.0, RowY);
                            BuildLineFromList();
                            g_linePtArray.Clear();

                            LEVEL = 19;
                            COLOR = 2;
                            g_TextJustification = MsdTextJustification.msdTextJustificationRightCenter;
                            // Slot 8 is printed with two decimals, right-justified at Col_5 + 9.9.
                            WriteNumber(Col_5 + 9.9, RowY + 0.192, 0.13, dWedgeData[8], 0.0, 2);

                            LEVEL = 17;
                            COLOR = 3;
                            // The right border line stays pending, so the bottom line added below
                            // continues it as one polyline.
                            WriteLineOrMove(Col_5 + 10.0, RowY + 0.36, 3);
                            WriteSolidLine(Col_5 + 10.0, RowY);

                            // When the counter reaches zero or below, the pending line is extended
                            // left along the row's baseline, closing the table under this row.
                            NumberOfStrataThisFrame = NumberOfStrataThisFrame - 1;
                            if (NumberOfStrataThisFrame <= 0)
                            {
                                WriteSolidLine(Col_5, RowY);
                            }

                            BuildLineFromList();
                            g_linePtArray.Clear();
                        }
                    }
                    else if (DataFileParser.DrawingOperation.WedgesAndCircles == vRecordType)
                    {
                        ((ModelReference)((ModelReferences)StabilityPlot.MSApp.ActiveDesignFile.Models)[g_DefaultModel]).Activate();
                        // Wedge records hold color (1), stratum ID (2), a center point (3 and 4)
                        // and then x, y pairs from column 5. Each record draws a polyline from the
                        // center through every pair.
                        g_ActiveModelRef = StabilityPlot.MSApp.ActiveModelReference;

                        double XAverage = 0.0;
                        double YAverage = 0.0;

                        LEVEL = 8;
                        WEIGHT = 2;

                        ArrayList ar = (ArrayList)alRecords[I];
                        COLOR = (int)ar[1];
                        color_saved = COLOR;
                        int iStratumID = (int)ar[2];

                        // Pairs are read two at a time from column 5, so the record must hold an
                        // even number of items after the center point.
                        WriteLineOrMove((double)ar[3], (double)ar[4], 3);  //center

                        for (int K = 5; K < ar.Count; K += 2)
                        {
                            double dWedgeLineX = (double)ar[K];
                            double dWedgeLineY = (double)ar[K + 1];
                            WriteSolidLine(dWedgeLineX, dWedgeLineY);
                        }

                        BuildLineFromList();
                        g_linePtArray.Clear();

                        XAverage = (double)ar[3];
                        YAverage = (double)ar[4];

                        WriteLineOrMove(XAverage, YAverage, 3);
                        // A 2-unit vertical stub above the center marks the point where the circle
                        // label hangs.
                        WriteLineOrMove(XAverage, YAverage + 2.0, 2);  //additional line
                        BuildLineFromList();
                        g_linePtArray.Clear();

                        LEVEL = 9;
                        // WriteCircle places its circle dRadius below the given y, so this
                        // circle's center is 1.38 below the wedge point, close to the label
                        // written at 1.4 below.
                        WriteCircle(XAverage, YAverage - 0.1, 1.28);

                        // A stratum-1 wedge starts a new lettered group and resets the numbered
                        // count, so later wedges in the group are labelled 1, 2 and so on.
                        if (iStratumID == 1)
                        {
                            CAPstar_WedgeID = CAPstar_WedgeID + 1;
                            CAP_Alpha_WedgeID = 0;
                            LEVEL = 2;
                            COLOR = 4;
                            CAPstar_WedgeID = Math.Min(CAPstar_WedgeID, g_sArrayLetters.Length - 1);
                            g_TextJustification = MsdTextJustification.msdTextJustificationCenterCenter;
                            WriteText(XAverage, YAverage - 1.4, 1.28, g_sArrayLetters[CAPstar_WedgeID], 0.0, false);
                            xAW = XAverage;
                            yAW = YAverage;
                        }
                        else
                        {
                            CAP_Alpha_WedgeID = CAP_Alpha_WedgeID + 1;
                            LEVEL = 3;
                            COLOR = 2;
                            g_TextJustification = MsdTextJustification.msdTextJustificationCenterCenter;
                            WriteInteger(XAverage, YAverage - 1.4, 1.28, CAP_Alpha_WedgeID, 0.0);
                            LEVEL = 8;
                            WEIGHT = 2;
                            COLOR = color_saved;
                            // The connector from the group's lettered wedge stays pending and
                            // becomes an element when the next move or flush happens, with the
                            // level and color current at that time.
                            WriteLineOrMove(xAW, yAW, 3);
                            WriteSolidLine(XAverage, YAverage);
                        }
                    }
                    else if (DataFileParser.DrawingOperation.BoringLogLocationAndPlotVertical == vRecordType)
                    {
                        ((ModelReference)((ModelReferences)StabilityPlot.MSApp.ActiveDesignFile.Models)[g_DefaultModel]).Activate();
                        // Each column from 5 on is the x of one vertical marker; markers are
                        // numbered from 1 in column order, so column 5 becomes "VERT 1".
                        g_ActiveModelRef = StabilityPlot.MSApp.ActiveModelReference;

                        ArrayList ar = (ArrayList)alRecords[I];
                        COLOR = (int)ar[1];
                        int num_borings = (int)ar[2];
                        double dYBeg = (double)ar[4];

                        // Markers sit just below the top axis: the column-4 elevation is rounded
                        // up to TV, raised two tick lengths, then lowered 6. For example 118 at TV
                        // 10 gives 120 + 5 - 6 = 119 for the base.
                        dYBeg = RoundHi(dYBeg, TV);
                        dYBeg = dYBeg + 2 * g_TicMarkLength;

                        double dYEnd = dYBeg - 6.0;

                        for (int J = 5; J < ar.Count; J += 1)
                        {
                            COLOR = (int)ar[1];
                            double BAX = (double)ar[J];
                            WriteLineOrMove(BAX, dYEnd, 3);
                            WriteSolidLine(BAX, dYEnd + 2.75);
                            BuildLineFromList();
                            g_linePtArray.Clear();

                            COLOR = 4;
                            String S2 = "VERT " + (J - 4);
                            g_TextJustification = MsdTextJustification.msdTextJustificationCenterBottom;
                            WriteText(BAX, dYEnd + 3, g_TextHeight, S2, 0.0, false);
                        }

                        // The soil-property records, when present, must directly follow this
                        // record; the helper returns at once otherwise.
                        Plot_SoilProperties_In_Strata(alRecords, I + 1, IncludeSoilPropertiesInStrata, PrintHangPt);
                    }

                    else if (DataFileParser.DrawingOperation.CrossOverPoints == vRecordType)
                    {
                        // Only the first point and its pen value are used; the pen value serves as
                        // the horizontal sign of the symbol.
                        GetArraysFromRecord(alRecords, I, ref dX, ref dY, ref iPen, 4);

                        int dSIGN = iPen[0];

                        CrossOver(dX[0], dY[0], dSIGN);
                    }

                    else if (DataFileParser.DrawingOperation.Arrowheads == vRecordType)
                    {
                        // Uses the first two points as the line ends, the third point's x as the
                        // cell size, and the first two pen values as on or off switches.
                        GetArraysFromRecord(alRecords, I, ref dX, ref dY, ref iPen, 4);

                        ArrowHeads(dX, dY, iPen);
                    }

                    else if (DataFileParser.DrawingOperation.SoilPropertiesTable == vRecordType)
                    {
                        // Column 5 is the stratum count and column 6 the boring count; the stratum
                        // records follow at I + 1. The soil-type check runs even when the table
                        // itself is not drawn.
                        CheckSoilTypes(GetIntegerFromRecord(alRecords, I, 5), GetIntegerFromRecord(alRecords, I, 6), alRecords, I + 1);

                        if (IncludeSoilPropertiesTable)
                        {
                            ((ModelReference)((ModelReferences)StabilityPlot.MSApp.ActiveDesignFile.Models)["Soil_Properties"]).Activate();
                            g_ActiveModelRef = StabilityPlot.MSApp.ActiveModelReference;
                            SoilClassificationTable(GetDoubleFromRecord(alRecords, I, 3), GetDoubleFromRecord(alRecords, I, 4),
                                    GetIntegerFromRecord(alRecords, I, 5), GetIntegerFromRecord(alRecords, I, 6), alRecords, I + 1);
                        }
                    }
                }

                // Mirrors the section left to right after all records are drawn, so x values in
                // the default model become their negatives.
                if (PrintHangPt == 1)
                {
                    Point3d pt1_3d = PointXYZ(0.0, -1000.0, 0.0);
                    Point3d pt2_3d = PointXYZ(0.0, 1000.0, 0.0);

                    // Only lines, line strings, text and ellipses are rescanned; other element
                    // types such as cells keep their positions.
                    ElementScanCriteria elementScanCriteria = (ElementScanCriteria)StabilityPlot.MSApp.CreateObjectInMicroStation("MicroStationDGN.ElementScanCriteria");
                    elementScanCriteria.ExcludeNonGraphical();
                    elementScanCriteria.ExcludeAllTypes();
                    elementScanCriteria.IncludeType(MsdElementType.msdElementTypeLine);
                    elementScanCriteria.IncludeType(MsdElementType.msdElementTypeLineString);
                    elementScanCriteria.IncludeType(MsdElementType.msdElementTypeText);
                    elementScanCriteria.IncludeType(MsdElementType.msdElementTypeEllipse);

                    g_ActiveModelRef = ((ModelReferences)StabilityPlot.MSApp.ActiveDesignFile.Models)[g_DefaultModel];
                    ElementEnumerator ListElements = g_ActiveModelRef.Scan(elementScanCriteria);

                    Point3d XYZ = new Point3d();
                    XYZ.Y = 0;
                    XYZ.Z = 0;

                    while (ListElements.MoveNext())
                    {
                        Element CurrentElement = ListElements.Current;
                        // Shapes are mirrored across the vertical line through (0, -1000) and (0,
                        // 1000), that is x = 0. Text is moved instead, so its characters stay
                        // readable.
                        if (CurrentElement.Type != MsdElementType.msdElementTypeText)
                        {
                            CurrentElement.Mirror(ref pt1_3d, ref pt2_3d);
                        }
                        else
                        {
                            // Moving by -2X puts the text origin at -X: text at x 150 moves by
                            // -300 and lands at -150.
                            XYZ.X = -2.0 * CurrentElement.AsTextElement.Origin.X;
                            CurrentElement.Move(ref XYZ);
                        }
                        // Each changed element must be rewritten to the file for the change to be
                        // saved.
                        CurrentElement.Rewrite();
                        CurrentElement.Redraw(MsdDrawingMode.msdDrawingModeNormal);
                    }

                    ((ModelReference)((ModelReferences)StabilityPlot.MSApp.ActiveDesignFile.Models)["Plot"]).Activate();
                    g_ActiveModelRef = StabilityPlot.MSApp.ActiveModelReference;

                    // The attachments named after the default model and
                    // "Soil_Properties_in_Strata" in the "Plot" model are shifted right by
                    // g_HangPtX, bringing the mirrored section back into view.
                    Attachment anAttachment = (Attachment)g_ActiveModelRef.Attachments[g_DefaultModel];
                    Point3d point = new Point3d();
                    point.X = g_HangPtX;
                    point.Y = 0;
                    point.Z = 0;

                    anAttachment.Move(ref point, false);
                    anAttachment.Redraw(MsdDrawingMode.msdDrawingModeNormal);
                    anAttachment.Rewrite();

                    anAttachment = (Attachment)g_ActiveModelRef.Attachments["Soil_Properties_in_Strata"];
                    anAttachment.Move(ref point, false);
                    anAttachment.Redraw(MsdDrawingMode.msdDrawingModeNormal);
                    anAttachment.Rewrite();
                }

                String filePath = sOutputDGNFile;
                // The scratch copy is saved under the output name in V8 format; the earlier
                // overwrite flag is also passed as true.
                oSeedFile.SaveAs(filePath, true, MsdDesignFileFormat.msdDesignFileFormatV8);
                StabilityPlot.UpdateOutput(String.Format("Wrote file {0}", filePath));

                // The library is detached after saving, and the reported time covers the record
                // loop through the save.
                StabilityPlot.MSApp.DetachCellLibrary();
                StabilityPlot.UpdateOutput(String.Format("Processing time {0:F0} seconds", (DateTime.Now - StartTime).TotalSeconds));

                // The scratch copy is opened again and closed, so MicroStation is no longer
                // working in the file just saved before its timestamps are changed.
                oSeedFile = StabilityPlot.MSApp.OpenDesignFile(sSCRATCH, false, MsdV7Action.msdV7ActionWorkmode);
                oSeedFile.Close();
                oSeedFile = null;

                // Set file times to current time
                DateTime dt = DateTime.Now;
                // All three timestamps are set to the same moment, after MicroStation has released
                // the output.
                File.SetLastWriteTime(filePath, dt);
                File.SetLastAccessTime(filePath, dt);
                File.SetCreationTime(filePath, dt);
            }
            catch (Exception ex)
            {
                // Any failure in the steps above is reported to the output pane and in a message
                // box, and ends the run with false.
                StabilityPlot.UpdateOutput(String.Concat("Error: ", ex.Message));
                MessageBox.Show(String.Concat("Error: ", ex.Message));
                return false;
            }

            return true;
        }
        static ArrayList g_alElements = new ArrayList();

        /// <summary>
        /// Pending polyline vertices, already offset by the origin; BuildLineFromList empties it
        /// after building a line of two or more points.
        /// </summary>
        static List<Point3d> g_linePtArray = new List<Point3d>();

        /// <summary>
        /// Pen code of the last drawn point; it alone picks solid or dashed style for the whole
        /// pending polyline.
        /// </summary>
        static private int g_iLastPen = 0;

        /// <summary>
        /// Pen codes used by the record data: 2 draws solid, 25 draws dashed, 3 moves and starts a
        /// new line, and -2 or -3 shift the drawing origin.
        /// </summary>
        private enum PenOp
        {
            DrawSolid2=2,
            DrawDashed25=25,
            Move3=3,
            SetOriginMinus2=-2,
            SetOriginMinus3=-3,
        }

        static Point3d PointXY(double dX, double dY)
        {
            Point3d pt3d = new Point3d();
            pt3d.X = dX;
            pt3d.Y = dY;
            pt3d.Z = 0;
            return pt3d;
        }
 
        static Point3d PointXYZ(double dX, double dY, double dZ)
        {
            Point3d pt3d = new Point3d();
            pt3d.X = dX; pt3d.Y = dY; pt3d.Z = dZ;
            return pt3d;
        }

        /// <summary>
        /// Adds the current origin to a point, as the point writers do when they build it inline.
        /// </summary>
        static Point3d PointXYPlusOrg(double dx, double dy)
        {
            return PointXY(dx + g_dOriginX, dy + g_dOriginY);
        }

        /// <summary>
        /// Returns the last point without the origin; LastXYPlusOrg below returns it with the
        /// origin added.
        /// </summary>
        static Point3d LastXY()
        {
            return PointXY(g_dLastX, g_dLastY);
        }
        static Point3d LastXYPlusOrg()
        {
            return PointXY(g_dLastX + g_dOriginX, g_dLastY + g_dOriginY);
        }
        static Point3d Origin()
        {
            return PointXY(g_dOriginX, g_dOriginY);
        }
        /// <summary>
        /// Builds a rotation about axis index 2, the Z axis, so rotated text and cells stay in the
        /// drawing plane; the angle must be in radians.
        /// </summary>
        static Matrix3d RotationMatrix(double dRadians)
        {
            return StabilityPlot.MSApp.Matrix3dFromAxisAndRotationAngle(2, dRadians);
        }

        static Matrix3d IdentityMatrix()
        {
            return StabilityPlot.MSApp.Matrix3dIdentity();
        }

        /// <summary>
        /// Current record index and operation name, set by MakeDrawing and the soil-strata helper
        /// and read by AddXDataToElement.
        /// </summary>
        static int g_iCurrentRecord = 0;
        static String g_sCurrentOperation = String.Empty;

        /// <summary>
        /// Tags an element with two XData fields under "UpliftPlot": the operation name and the
        /// record index. It skips elements when no operation is set or the index is negative.
        /// </summary>
        static void AddXDataToElement(ref Element elm)
        {
            if (g_iCurrentRecord > -1 && !String.IsNullOrEmpty(g_sCurrentOperation))
            {
                try
                {
                    XDataObject xadd = elm.GetXData1("UpliftPlot");

                    // Existing entries are removed first, so the element ends up with exactly
                    // these two fields.
                    while (xadd.Count > 0)
                    {
                        xadd.DeleteEntry(0);
                    }

                    // first field A String value with the XData subtype of MsdXDatumTypeString
                    xadd.AppendXDatum(MsdXDatumType.msdXDatumTypeString, g_sCurrentOperation);

                    // second field an int value with a subtype of msdXDatumTypeInt32
                    xadd.AppendXDatum(MsdXDatumType.msdXDatumTypeInt32, g_iCurrentRecord);

                    elm.SetXData1("UpliftPlot", xadd);
                }
                catch (Exception chr)
                {
                    Console.WriteLine(chr.Message);
                    Console.WriteLine(chr.StackTrace);
                }
            }
        }

        /// <summary>
        /// Model that WriteElement adds to and looks up levels in; it must be reassigned after
        /// every Activate.
        /// </summary>
        static ModelReference g_ActiveModelRef = null;

        /// <summary>
        /// Applies the shared settings and adds the element. The level is first found by number,
        /// then replaced by the named level from g_sLevels when that entry is not empty, creating
        /// the level if the file lacks it.
        /// </summary>
        static void WriteElement(Element elm)
        {
            elm.LineWeight = WEIGHT;
            elm.Level = ((Levels)g_ActiveModelRef.Levels).FindByNumber(LEVEL);
 
            String sLevelName;
            if (LEVEL < g_sLevels.Length)
            {
                sLevelName = g_sLevels[LEVEL];
                if (!String.IsNullOrEmpty(sLevelName))
                {
                    // If the named level is missing, it is created and the level table rewritten,
                    // then looked up again; a failure to create leaves the numeric level in place.
                    Level myLev = ((Levels)g_ActiveModelRef.Levels).Find(sLevelName);
                    if (null == myLev)
                    {
                        try
                        {
                            MicroStationDGN.Level NewLevel = g_ActiveModelRef.DesignFile.AddNewLevel(sLevelName);
                            g_ActiveModelRef.DesignFile.Levels.Rewrite();
                        }
                        catch
                        {
                        }
                        myLev = g_ActiveModelRef.Levels.Find(sLevelName);
                    }

                    if (null != myLev)
                    {
                        elm.Level = myLev;
                    }
                }
            }

            // A COLOR of -1 keeps the color the caller put on the element; any other value
            // replaces it, including the fixed colors set by BuildLineFromList and the text
            // writers.
            if (COLOR > -1)
            {
                elm.Color = COLOR;
            }

            Point3d v3 = new Point3d();
            v3.X = g_dOriginX;
            v3.Y = g_dOriginY;
            v3.Z = 0;

            // If the model refuses the element, it is dropped without notice and drawing
            // continues.
            try
            {
                g_ActiveModelRef.AddElement(elm);
            }
            catch (Exception) { }
        }

        /// <summary>
        /// Adds a solid-pen point to the pending polyline.
        /// </summary>
        static void WriteSolidLine(double dX, double dY)
        {
            WriteLineOrMove(dX, dY, (int)PenOp.DrawSolid2);
        }

        /// <summary>
        /// The third argument is ignored; the point is always drawn solid, never moved.
        /// </summary>
        static void WriteSolidLine(double dX, double dY, int iIgnore)
        {
            WriteLineOrMove(dX, dY, (int)PenOp.DrawSolid2);
        }

        static void WriteDashedLine(double dX, double dY)
        {
            WriteLineOrMove(dX, dY, (int)PenOp.DrawDashed25);
        }

        /// <summary>
        /// Turns the pending points into one line element; one point or none builds nothing and
        /// leaves the list as it is.
        /// </summary>
        static void BuildLineFromList()
        {
            if (g_linePtArray.Count > 1)
            {
                Array ar = g_linePtArray.ToArray();
                LineElement aLine = StabilityPlot.MSApp.CreateLineElement1(null, ref ar);

                g_linePtArray.Clear();

                // Dashed lines are forced to color 7 and style 3 and set the shared LEVEL to 7,
                // which stays in effect for later elements until a caller sets LEVEL again. Solid
                // lines use color 3 and style 1. In both cases WriteElement then applies COLOR
                // when it is not -1.
                if (g_iLastPen == (int)PenOp.DrawDashed25)
                {
                    // Dashed line
                    LEVEL = 7;
                    aLine.Color = 7;
                    aLine.LineStyle = StabilityPlot.MSApp.ActiveDesignFile.LineStyles[3];
                }
                else
                {
                    // Solid line
                    aLine.Color = 3;
                    aLine.LineStyle = StabilityPlot.MSApp.ActiveDesignFile.LineStyles[1];
                }

                WriteElement(aLine);
            }
        }



        /// <summary>
        /// Interprets one plotter-style pen step. Every point is stored with the current origin
        /// added, and an exception is logged to the console instead of raised.
        /// </summary>
        static void WriteLineOrMove(double dX, double dY, int iPen)
        {
            try
            {
                // Any x or y above 9998 is skipped without updating the last point.
                if (dX > 9998 || dY > 9998) { return; }

                Point3d ptXY;
                switch ((PenOp)iPen)
                {
                    // Draw steps extend the pending polyline and record which style the line will
                    // take.
                    case PenOp.DrawSolid2:
                        ptXY = PointXY(dX + g_dOriginX, dY + g_dOriginY);
                        g_iLastPen = iPen;
                        g_linePtArray.Add(ptXY);
                        break;
                    case PenOp.DrawDashed25:
                        ptXY = PointXY(dX + g_dOriginX, dY + g_dOriginY);
                        g_iLastPen = iPen;
                        g_linePtArray.Add(ptXY);
                        break;
                    // A move closes the pending polyline as its own element and starts a new one
                    // at this point; this is what separates consecutive lines drawn through the
                    // same list.
                    case PenOp.Move3:
                        // Line ends, starts new
                        BuildLineFromList();
                        g_linePtArray.Clear();

                        Point3d ptXY3 = PointXY(dX + g_dOriginX, dY + g_dOriginY);
                        g_linePtArray.Add(ptXY3);
                        break;
                    // Origin shifts add up: steps of (10, 5) then (2, -1) leave the origin at (12,
                    // 4) for all later points.
                    case PenOp.SetOriginMinus2:
                    case PenOp.SetOriginMinus3:
                        g_dOriginX += dX;
                        g_dOriginY += dY;
                        break;
                    // An unknown pen code does nothing and leaves the last point unchanged.
                    default:
                        return;
                }

                g_dLastX = dX;
                g_dLastY = dY;
            }
            catch (Exception e)
            {
                Console.WriteLine(e.Message);
                Console.WriteLine(e.StackTrace);
            }
        }

        /// <summary>
        /// Places the "C2" cell from the attached library, scaled by dHeight in x and y, at the
        /// offset point. Any failure, such as no library attached, skips the arrowhead.
        /// </summary>
        static void WriteArrowheadCell(double dX, double dY, double dHeight, double dRotation)
        {
            Point3d OriginFor = PointXY(dX + g_dOriginX, dY + g_dOriginY);
            Matrix3d Rotation = RotationMatrix(dRotation);
            Point3d ScaleFactor = PointXYZ(dHeight, dHeight, 1);

            try
            {
                CellElement cel = StabilityPlot.MSApp.CreateCellElement2("C2", ref OriginFor, ref ScaleFactor, false, ref Rotation);
                WriteElement(cel);
            }
            catch
            {
            }
        }

        /// <summary>
        /// The ellipse origin passed is dRadius below dY, so the circle's top touches dY; it uses
        /// color 3 and line style 1 unless COLOR overrides it.
        /// </summary>
        static void WriteCircle(double dX, double dY, double dRadius)
        {
            Point3d OriginFor = PointXY(dX + g_dOriginX, dY + g_dOriginY - dRadius);
            Matrix3d Rotation = IdentityMatrix();
            EllipseElement circleElem = StabilityPlot.MSApp.CreateEllipseElement2(null, ref OriginFor, dRadius, dRadius, ref Rotation, MsdFillMode.msdFillModeNotFilled);

            circleElem.Color = 3;
            circleElem.LineStyle = StabilityPlot.MSApp.ActiveDesignFile.LineStyles[1];
            WriteElement(circleElem);
        }

        /// <summary>
        /// Writes a number right-justified at the given point in the "WORKING" font, color 2 unless
        /// COLOR overrides it. It ignores g_TextJustification.
        /// </summary>
        static void WriteRightJustifiedNumber(double dXX, double dYY, double dTextH,
                        double dValue, double dRotation, int iNumDecimalPlaces)
        {
            try
            {
                String sFormat = string.Empty;
                if (iNumDecimalPlaces == -1)
                {
                    sFormat = "F0";  // Number format with no decimal places
                }
                else
                {
                    sFormat = String.Format("F{0}", iNumDecimalPlaces);
                }

                String S = dValue.ToString(sFormat);
                // Padding to 8 characters keeps short values from shifting, since the text is
                // right-justified at the point.
                S = S.PadLeft(8);
                Point3d Pt = PointXY(dXX + g_dOriginX, dYY + g_dOriginY);
                Matrix3d TextMatrix = RotationMatrix((dRotation * Math.PI) / 180.0);

                TextElement textelm = StabilityPlot.MSApp.CreateTextElement1(null, S, ref Pt, ref TextMatrix);

                // The same size rule is used by every text writer: a height of 0.13 gives (0.14) *
                // 1.0638 ≈ 0.149.
                textelm.TextStyle.Width = textelm.TextStyle.Height = (dTextH + .01) * 1.0638;
                textelm.TextStyle.Justification = MsdTextJustification.msdTextJustificationRightCenter;

                textelm.Color = 2;
                Font myFont = null;
                try
                {
                    // If the font lookup throws, the default font stays and a message appears once
                    // per run.
                    textelm.TextStyle.Font = StabilityPlot.MSApp.ActiveDesignFile.Fonts.Find(MsdFontType.msdFontTypeMicroStation, "WORKING", myFont);
                }
                catch
                {
                    if (!FontMessageShown)
                    {
                        MessageBox.Show("Couldn't find Microstation 'WORKING' font, default font was used.");
                        FontMessageShown = true;
                    }
                }

                // View-independent text keeps facing the viewer when the view is rotated.
                textelm.IsViewIndependent = true;

                WriteElement(textelm);
            }
            catch (Exception e)
            {
                Console.WriteLine(e.Message);
                Console.WriteLine(e.StackTrace);
            }
        }

        /// <summary>
        /// Rounds up to a multiple of RoundTo, with a 0.01 tolerance so exact multiples stay put.
        /// For example, 47 at 10 gives 50, 50 gives 50, -7 gives 0 and -17 gives -10. A RoundTo of
        /// 0 or a quotient past the int range makes the checked cast throw; the user then sees a
        /// message and the value comes back unrounded.
        /// </summary>
        public static double RoundHi(double Value, double RoundTo)
        {
            double X;

            double myValue = 0.01;
            try
            {
                X = checked((int)Math.Truncate((Value - myValue) / RoundTo));
                double tmp = X * RoundTo;

                if (Value > myValue)
                {
                    tmp = tmp + RoundTo;
                }

                return tmp;
            }
            catch
            {
                //Error routine
                MessageBox.Show("Error in RoundHi when computing staff upper limit value.");
                return Value;
            }
        }

        /// <summary>
        /// Rounds down to a multiple of RoundTo with a -0.01 tolerance. For example, 47 at 10 gives
        /// 40, -7 gives -10 and -20 gives -20. The same checked cast returns the value unrounded,
        /// after a message, when RoundTo is 0 or the quotient overflows.
        /// </summary>
        public static double RoundLo(double Value, double RoundTo)
        {
            double X;

            double myValue = -0.01;
            try
            {
                X = checked((int)Math.Truncate((Value - myValue) / RoundTo));
                double tmp = X * RoundTo;

                if (Value < myValue)
                {
                    tmp = tmp - RoundTo;
                }
                return tmp;
            }
            catch
            {
                //Error routine
                MessageBox.Show("Error in RoundLo when computing staff lower limit value.");
                return Value;
            }
        }

        /// <summary>
        /// Writes an integer through WriteNumber with no decimals.
        /// </summary>
        static void WriteInteger(double dXX, double dYY, double dTextH, int iValue, double dRotation)
        {
            WriteNumber(dXX, dYY, dTextH, iValue, dRotation, -1);
        }

        /// <summary>
        /// Writes a number using the current g_TextJustification, with no decimals when
        /// iNumDecimalPlaces is -1 and that many decimals otherwise. Any error leaves the number
        /// out.
        /// </summary>
        static void WriteNumber(double dXX, double dYY, double dTextH, double dValue, double dRotation, int iNumDecimalPlaces)
        {
            try
            {

                String sFormat = string.Empty;
                if (iNumDecimalPlaces == -1)
                {
                    sFormat = "F0";  // Number format with no decimal places
                }
                else
                {
                    sFormat = String.Format("F{0}", iNumDecimalPlaces);
                }

                String S = dValue.ToString(sFormat);

                // A positive value below 1 whose text starts with "." gets a leading "0".
                if (dValue < 1.0
                   && dValue > 0
                   && S.StartsWith("."))
                    S = "0" + S;

                Point3d Pt = PointXY(dXX + g_dOriginX, dYY + g_dOriginY);
                Matrix3d TextMatrix = RotationMatrix((dRotation * Math.PI) / 180.0);

                TextElement textelm = StabilityPlot.MSApp.CreateTextElement1(null, S, ref Pt, ref TextMatrix);
                
                textelm.TextStyle.Width = textelm.TextStyle.Height = (dTextH + .01) * 1.0638;
                textelm.TextStyle.Justification = g_TextJustification;

                textelm.Color = 2;

                Font myFont = null;
                try
                {
                    textelm.TextStyle.Font = StabilityPlot.MSApp.ActiveDesignFile.Fonts.Find(MsdFontType.msdFontTypeMicroStation, "WORKING", myFont);
                }
                catch
                {
                    if (!FontMessageShown)
                    {
                        MessageBox.Show("Couldn't find Microstation 'WORKING' font, default font was used.");
                        FontMessageShown = true;
                    }
                }
                textelm.IsViewIndependent = true;

                WriteElement(textelm);
            }
            catch (Exception)
            {

            }
        }

        /// <summary>
        /// Builds and writes one text element at the offset point, rotated by dRotation degrees,
        /// using the current justification.
        /// </summary>
        static void WriteTextString(double dXX, double dYY, double dTextH, String sValue,
                                       double dRotation, bool bIsGreek)
        {
            try
            {
                Point3d Pt = PointXYPlusOrg(dXX, dYY);
                Matrix3d TextMatrix = RotationMatrix((dRotation * Math.PI) / 180.0);

                TextElement textelm = StabilityPlot.MSApp.CreateTextElement1(null, sValue, ref Pt, ref TextMatrix);

                Font myFont = null;
                // Greek text tries the "GREEK" font, then "font026", and otherwise keeps the
                // default font with a one-time message.
                if (bIsGreek)
                {
                    try
                    {
                        textelm.TextStyle.Font = StabilityPlot.MSApp.ActiveDesignFile.Fonts.Find(MsdFontType.msdFontTypeMicroStation, "GREEK", myFont);
                    }
                    catch
                    {
                        try
                        {
                            textelm.TextStyle.Font = StabilityPlot.MSApp.ActiveDesignFile.Fonts.Find(MsdFontType.msdFontTypeMicroStation, "font026", myFont);
                        }
                        catch (Exception)
                        {
                            if (!GreekFontMessageShown)
                            {
                                MessageBox.Show("Couldn't find GREEK font or font026 font, default font was used.");
                                GreekFontMessageShown = true;
                            }
                        }
                    }
                }
                else
                {
                    try
                    {
                        textelm.TextStyle.Font = StabilityPlot.MSApp.ActiveDesignFile.Fonts.Find(MsdFontType.msdFontTypeMicroStation, "WORKING", myFont);
                    }
                    catch
                    {
                        if (!FontMessageShown)
                        {
                            MessageBox.Show("Couldn't find Microstation 'WORKING' font, default font was used.");
                            FontMessageShown = true;
                        }
                    }
                }

                textelm.TextStyle.Width = textelm.TextStyle.Height = (dTextH + .01) * 1.0638;
                textelm.TextStyle.Justification = g_TextJustification;

                // Color 4 stays only while COLOR is -1, because WriteElement applies any other
                // COLOR value.
                textelm.Color = 4;
                textelm.IsViewIndependent = true;

                WriteElement(textelm);
            }
            catch (Exception)
            {
            }
        }

        /// <summary>
        /// Passes straight through to WriteTextString.
        /// </summary>
        static void WriteText(double dXX, double dYY, double dTextH, String sValue,
                                       double dRotation, bool bIsGreek)
        {
            WriteTextString(dXX, dYY, dTextH, sValue, dRotation, bIsGreek);
        }

        /// <summary>
        /// The integer argument is ignored; the text is always written in the normal font.
        /// </summary>
        static void WriteText(double dXX, double dYY, double dTextH, String sValue,
                                            double dRotation, int iIgnore)
        {
            WriteTextString(dXX, dYY, dTextH, sValue, dRotation, false);
        }

        /// <summary>
        /// Writes text in the Greek font.
        /// </summary>
        static void GreekLetter(double dXX, double dYY, double dTextH, String sValue,
                                           double dRotation)
        {
            WriteTextString(dXX, dYY, dTextH, sValue, dRotation, true);
        }

        /// <summary>
        /// Places arrowhead cells at either end of the segment from point 0 to point 1, each pulled
        /// back along the line by half the cell size dX[2]. For (0, 0) to (10, 0) with size 2,
        /// point 0 gets a cell at (1, 0) with rotation argument 90, and point 1 gets one at (9, 0)
        /// with rotation argument -90.
        /// </summary>
        static void ArrowHeads(double[] dX, double[] dY, int[] iPen)
        {
            double[] Angle = new double[2];
            double[] Angle1 = new double[2];
            double[] Angle_deg = new double[2];
            double[] dXx = new double[2];
            double[] dYy = new double[2];

            for (int iI = 0; iI < 2; iI++)
            {
                // iJ is the other end of the segment, so each angle points from the opposite end
                // toward this one.
                int iJ = iI != 0 ? 0 : 1;

                // Equal x values give an angle of PI/2, whichever end is higher.
                if (dX[iI] == dX[iJ])
                {
                    Angle[iI] = Math.PI / 2;
                }
                else
                {
                    Angle[iI] = Math.Atan2(dY[iI] - dY[iJ], dX[iI] - dX[iJ]);
                }

                Angle1[iI] = (Angle[iI] + Math.PI);
                Angle_deg[iI] = (Angle[iI] - Math.PI / 2) * (180 / Math.PI);

                // Angle1 points back along the segment, so the offset moves the cell half its size
                // inward from the end point.
                dXx[iI] = 0.5 * dX[2] * Math.Cos(Angle1[iI]);
                dYy[iI] = 0.5 * dX[2] * Math.Sin(Angle1[iI]);

                // A pen value of zero or below leaves that end without an arrowhead.
                if (iPen[iI] > 0)
                {
                    // dX(2) is the cell size
                    WriteArrowheadCell(dX[iI] + dXx[iI], dY[iI] + dYy[iI], dX[2], Angle_deg[iI]);
                }
            }
        }

        /// <summary>
        /// Compares each stratum's soil type from the input file with the type computed from its
        /// properties, and shows a message for each mismatch. Only records whose first item is 98
        /// are checked, among the iNumStrata records starting at iIndex.
        /// </summary>
        static void CheckSoilTypes(int iNumStrata, int NumBorings, ArrayList alRecords, int iIndex)
        {
            try
            {
                String theComputedSoilType = String.Empty;
                String sInputFileSoilType = String.Empty;
                for (int J = 0; J < iNumStrata; J++)
                {
                    ArrayList ar = (ArrayList)alRecords[iIndex + J];

                    // stratum data record
                    if ((int)ar[0] == 98)
                    {
                        // A stratum record holds 3 * NumBorings + 1 values from column 5 and then
                        // the soil type. With 2 borings, values are in columns 5 to 11 and the
                        // type in column 12.
                        ArrayList Values = new ArrayList();

                        for (int M = 0; M < NumBorings * 3 + 1; M++)
                        {
                            Values.Add((double)ar[5 + M]);
                        }

                        sInputFileSoilType = (String)ar[5 + NumBorings * 3 + 1];
 
                        Process_InputFile_SoilType(ref sInputFileSoilType);

                        // G is the first unit weight, C the first center cohesion
                        // (Values[NumBorings]) and P the friction angle (the last value). With 2
                        // borings these are Values[0], Values[2] and Values[6].
                        double G = (double)Values[0];
                        double C = (double)Values[NumBorings];
                        double P = (double)Values[NumBorings * 3];

                        theComputedSoilType = ComputeSoilType(G, C, P);
                        String sStratumID = (J + 1).ToString();
                        
                        // The message names the stratum by its position in the list, counting from
                        // 1.
                        Determine_Plotted_Soil_Type(sInputFileSoilType, theComputedSoilType, sStratumID, true);
                    }
                }

            }
            catch (Exception)
            {
                MessageBox.Show("An error occurred in CheckSoilTypes, catch block entered.");
            }
        }


        /// <summary>
        /// Draws the soil-properties table with its lower-left header corner at (dX, dY). The
        /// columns are stratum number, soil type, unit weight per boring, cohesion at center and at
        /// bottom per boring, and friction angle; one row is added for each stratum record.
        /// </summary>
        static void SoilClassificationTable(double dX, double dY, int iNumStrata, int NumBorings, ArrayList alRecords, int iIndex)
        {
            try
            {
                double X = dX;
                double Y = dY;

                // A single boring is given a width of 2, so its unit-weight and cohesion columns
                // are two units wide. With 2 or more borings each column is one unit.
                int W = NumBorings;
                if (W == 1)
                    W = 2;

                COLOR = -1;
                LEVEL = 13;
                WEIGHT = 2;

                // The header box is 1 unit tall and 3 + 3W wide: 9 units for 1 or 2 borings and 12
                // for 3.
                WriteLineOrMove(X, Y, 3);
                WriteLineOrMove(X, Y + 1, 2);
                WriteLineOrMove(X + 3 + W * 3, Y + 1, 2);
                WriteLineOrMove(X + 3 + W * 3, Y, 2);
                WriteLineOrMove(X, Y, 2);

                BuildLineFromList();
                g_linePtArray.Clear();

                LEVEL = 14;
                WEIGHT = 3;
                g_TextJustification = MsdTextJustification.msdTextJustificationCenterCenter;

                String S1 = "STRATUM";
                WriteTextString(X + 0.5, Y + 0.7, 0.102, S1, 0, false);
                S1 = "NO.";
                WriteTextString(X + 0.5, Y + 0.3, 0.102, S1, 0, false);

                LEVEL = 13;
                WEIGHT = 2;
                WriteLineOrMove(X + 1, Y, 3);
                WriteLineOrMove(X + 1, Y + 1, 2);
                BuildLineFromList();
                g_linePtArray.Clear();

                WEIGHT = 3;
                LEVEL = 14;
                g_TextJustification = MsdTextJustification.msdTextJustificationCenterCenter;
                WriteTextString(X + 1.5, Y + 0.7, 0.102, "SOIL", 0, false);
                WriteTextString(X + 1.5, Y + 0.3, 0.102, "TYPE", 0, false);

                WEIGHT = 2;
                LEVEL = 13;
                WriteLineOrMove(X + 2, Y, 3);
                WriteLineOrMove(X + 2, Y + 1, 2);
                BuildLineFromList();
                g_linePtArray.Clear();

                WEIGHT = 3;
                LEVEL = 14;
                // The unit-weight columns start 2 units in, after the stratum-number and soil-type
                // columns.
                double HG = 2.0;
                g_TextJustification = MsdTextJustification.msdTextJustificationCenterCenter;
                WriteTextString(X + HG + (W / 2.0), Y + 0.8, 0.102, "TOTAL", 0, false);
                WriteTextString(X + HG + (W / 2.0), Y + 0.48, 0.102, "UNIT WEIGHT P.C.F.", 0, false);

                g_TextJustification = MsdTextJustification.msdTextJustificationLeftCenter;

                double VR;
                // Each boring gets a short divider in the header's bottom third and a "VERT. n"
                // label. A single boring uses one label centered at X + 3.
                for (int J = 0; J < NumBorings; J++)
                {
                    VR = NumBorings == 1 ? 2.0 : 1.0 + J;
                    WEIGHT = 2;
                    LEVEL = 13;
                    WriteLineOrMove(X + HG + VR, Y + 0.333333, 3);
                    WriteLineOrMove(X + HG + VR, Y, 2);
                    BuildLineFromList();
                    g_linePtArray.Clear();

                    WEIGHT = 3;
                    LEVEL = 14;
                    g_TextJustification = MsdTextJustification.msdTextJustificationCenterCenter;
                    String S2 = "VERT. " + (J + 1);
                    double WOX = (NumBorings == 1) ? 1.0 : 0.5;
                    WriteTextString(X + HG + VR - WOX, Y + 0.16, 0.102, S2, 0, false);
                }

                WEIGHT = 2;
                LEVEL = 13;
                // The cohesion columns start at 2 + NumBorings, or at 4 for a single boring, which
                // always equals 2 + W.
                HG = (NumBorings == 1) ? 4.0 : (2.0 + NumBorings);

                WriteLineOrMove(X + HG, Y, 3);
                WriteLineOrMove(X + HG, Y + 1, 2);
                BuildLineFromList();
                g_linePtArray.Clear();

                WEIGHT = 3;
                LEVEL = 14;
                g_TextJustification = MsdTextJustification.msdTextJustificationCenterCenter;
                WriteTextString(X + HG + W, Y + 0.79, 0.102, "C - UNIT COHESION - P.S.F.", 0, false);
                WriteTextString(X + HG + W / 2.0, Y + 0.48, 0.096, "CENTER OF STRATUM", 0, false);
                WriteTextString(X + HG + W + W / 2.0, Y + 0.48, 0.096, "BOTTOM OF STRATUM", 0, false);

                WEIGHT = 2;
                LEVEL = 13;
                WriteLineOrMove(X + HG + W, Y + 0.333333, 3);
                WriteLineOrMove(X + HG + W, Y + 0.666666, 2);
                BuildLineFromList();
                g_linePtArray.Clear();

                int tbl_record_pos = 2 + NumBorings;
                double offset = HG + W;

                for (int J = 0; J < NumBorings; J++)
                {
                    tbl_record_pos += 2;
                    VR = NumBorings == 1 ? 2.0 : J + 1.0;

                    WEIGHT = 2;
                    LEVEL = 13;
                    WriteLineOrMove(X + HG + VR, Y + 0.333333, 3);
                    WriteLineOrMove(X + HG + VR, Y, 2);
                    BuildLineFromList();
                    g_linePtArray.Clear();

                    WriteLineOrMove(X + offset + VR, Y + 0.333333, 3);
                    WriteLineOrMove(X + offset + VR, Y, 2);
                    BuildLineFromList();
                    g_linePtArray.Clear();

                    WEIGHT = 3;
                    LEVEL = 14;
                    g_TextJustification = MsdTextJustification.msdTextJustificationCenterCenter;

                    String S2 = "VERT. " + (J + 1);
                    double WOX = (NumBorings == 1) ? 1.0 : 0.5;
                    WriteTextString(X + HG + VR - WOX, Y + 0.16, 0.102, S2, 0, false);
                    WriteTextString(X + offset + VR - WOX, Y + 0.16, 0.102, S2, 0, false);
                }

                WEIGHT = 2;
                LEVEL = 13;
                WriteLineOrMove(X + HG, Y + 0.666666, 3);
                WriteLineOrMove(X + HG + 2 * W, Y + 0.666666, 2);
                BuildLineFromList();
                g_linePtArray.Clear();

                WriteLineOrMove(X + HG + 2 * W, Y + 0.333333, 3);
                WriteLineOrMove(X + 2, Y + 0.333333, 2);
                BuildLineFromList();
                g_linePtArray.Clear();

                WEIGHT = 3;
                LEVEL = 14;
                g_TextJustification = MsdTextJustification.msdTextJustificationCenterCenter;

                // Friction takes the last one-unit column, at 2 + 3W, after the two cohesion
                // groups.
                HG = 2.0 + (W * 3.0);
                WriteTextString(X + HG + 0.5, Y + 0.8, 0.102, "FRICTION", 0, false);
                WriteTextString(X + HG + .5, Y + 0.48, 0.102, "ANGLE", 0, false);
                WriteTextString(X + HG + .5, Y + 0.16, 0.102, "DEGREES", 0, false);

                WEIGHT = 2;
                LEVEL = 13;
                WriteLineOrMove(X + HG, Y + 1, 3);
                WriteLineOrMove(X + HG, Y, 2);
                BuildLineFromList();
                g_linePtArray.Clear();

                g_TextJustification = MsdTextJustification.msdTextJustificationLeftCenter;

                // 2nd to last row
                double Y2 = Y + 0.1;

                // ITEM is the table's full width, 9 for up to 2 borings and 9 + 3 per extra
                // boring, and matches the header width 3 + 3W.
                double ITEM = (NumBorings > 2) ? (9.0 + (NumBorings - 2) * 3.0) : 9.0;

                String S = String.Empty;
                String soil_type_computed = String.Empty;
                String soil_type_inputs = String.Empty;
                String soil_type_plotted = String.Empty;

                // Each stratum record adds a row 0.333333 tall below the header, in record order.
                for (int I = 0; I < iNumStrata; I++)
                {
                    ArrayList ar = (ArrayList)alRecords[iIndex + I];

                    // stratum data record
                    if ((int)ar[0] == 98)
                    {

                        double myValue = 0.0;
                        S = String.Empty;

                        ArrayList Values = new ArrayList();

                        // Column 3 holds the stratum number, drawn inside a hexagon in the first
                        // column.
                        myValue = (double)ar[3];

                        // Bulk Unit Weight N collected but not used.
                        ar[4].ToString();

                        for (int irowPtr = 0; irowPtr < NumBorings * 3 + 1; irowPtr++)
                        {
                            Values.Add((double)ar[5 + irowPtr]);
                        }
                        soil_type_inputs = (String)ar[5 + NumBorings * 3 + 1];

                        Process_InputFile_SoilType(ref soil_type_inputs);

                        // The first row's baseline is Y + 0.1 - 0.333333, about 0.233 below the
                        // header bottom, and each later row drops another 0.333333.
                        Y2 -= 0.333333;
                        double XX = X + 0.45;
                        LEVEL = 15;
                        g_TextJustification = MsdTextJustification.msdTextJustificationCenterCenter;
                        WriteNumber(XX + 0.03, Y2 + 0.07, 0.128, myValue, 0, -1); // stratum number

                        double YY = Y2 + 0.064;
                        LEVEL = 16;
                        // Outline of the hexagon around the stratum number, centered near X +
                        // 0.48.
                        WriteLineOrMove(X + 0.652, YY + 0.01, 3);
                        WriteLineOrMove(X + 0.552, YY + 0.142, 2);
                        WriteLineOrMove(X + 0.408, YY + 0.142, 2);
                        WriteLineOrMove(X + 0.308, YY + 0.01, 2);
                        WriteLineOrMove(X + 0.408, YY - 0.122, 2);
                        WriteLineOrMove(X + 0.552, YY - 0.122, 2);
                        WriteLineOrMove(X + 0.652, YY + 0.01, 2);
                        BuildLineFromList();
                        g_linePtArray.Clear();

                        // The plotted type is the input file's type when one is given, otherwise
                        // the type computed from the first unit weight, first center cohesion and
                        // friction angle. No message is shown here.
                        soil_type_computed = ComputeSoilType((double)Values[0], (double)Values[NumBorings], (double)Values[NumBorings * 3]);
                        soil_type_plotted = Determine_Plotted_Soil_Type(soil_type_inputs, soil_type_computed, "not used", false);
                        LEVEL = 14;
                        g_TextJustification = MsdTextJustification.msdTextJustificationCenterCenter;
                        WriteTextString(X + 1.5, Y2 + 0.02, 0.128, soil_type_plotted, 0, false);

                        // One value per column. With several borings, value I2 is right-justified
                        // at X + I2 + 2.77. With one boring, WHERE = X + 2(I2 + 1) - 0.2, so the
                        // four values end at about X + 3.29, 5.29, 7.29 and 8.75 (friction),
                        // inside columns 2-4, 4-6, 6-8 and 8-9.
                        int k = 1 + 3 * NumBorings;
                        for (int I2 = 0; I2 < k; I2++)
                        {

                            double WHERE = 0.0;
                            if (NumBorings > 1)
                            {
                                WHERE = X + (I2 + 1) + 1.1;
                            }
                            else
                            {
                                WHERE = X + 2.0 * (I2 + 1) - 0.2;
                                if (I2 == 3)
                                {
                                    WHERE -= 0.2;
                                }
                            }
                            LEVEL = 15;
                            if (NumBorings == 1)
                            {
                                // A value of exactly 62.5 is shown with one decimal; all other
                                // values are shown with none.
                                if ((double)Values[I2] == 62.5)
                                {
                                    WriteRightJustifiedNumber(WHERE + .99 + .5, Y2 + 0.02, 0.14, (double)Values[I2], 0, 1);  /*1 = decimals */
                                }
                                else if ((I2 + 1) % 4 == 0)
                                {
                                    WriteRightJustifiedNumber(WHERE + 1.15, Y2 + 0.02, 0.14, (double)Values[I2], 0, -1);  /*-1 = no decimals */
                                }
                                else if (I2 == 6)
                                    // this is the G column, which does not have decimal places.
                                {
                                    WriteRightJustifiedNumber(WHERE + .99 + .5, Y2 + 0.02, 0.14, Math.Floor((double)Values[I2]), 0, -1);  /*-1 = no decimals */
                                }
                                else
                                {
                                    WriteRightJustifiedNumber(WHERE + .99 + .5, Y2 + 0.02, 0.14, (double)Values[I2], 0, -1);  /*-1 = no decimals */
                                }
                            }                                   
                            else
                            {
                                if ((double)Values[I2] == 62.5)
                                {
                                    WriteRightJustifiedNumber(WHERE + .666666, Y2 + 0.02, 0.14, (double)Values[I2], 0, 1);  /*1 = decimals */
                                }
                                else if (I2 == 6)
                                    // this is the G column, which does not have decimal places.
                                {
                                    WriteRightJustifiedNumber(WHERE + .666666, Y2 + 0.02, 0.14, Math.Floor((double)Values[I2]), 0, -1);  /*-1 = no decimals */
                                }
                                else
                                {
                                    WriteRightJustifiedNumber(WHERE + .666666, Y2 + 0.02, 0.14, (double)Values[I2], 0, -1);  /*-1 = no decimals */
                                }
                            }
                        }

                        LEVEL = 13;
                        // A full-width separator is drawn 0.1 below each row's baseline.
                        WriteLineOrMove(X + ITEM, Y2 - 0.1, 3);
                        WriteLineOrMove(X, Y2 - 0.1, 2);
                        BuildLineFromList();
                        g_linePtArray.Clear();
                    }
                }
            
                Y2 -= 0.1;

                LEVEL = 13;
                HG = 0;
                // The loop steps HG by two and draws up to two verticals per step. With several
                // borings every whole unit from 0 to ITEM gets a divider; for ITEM 9 that is x 0
                // to 9. With one boring only 0, 1 and the even positions are drawn, and each line
                // stays pending until the next move flushes it.
                for (HG = 0; HG < ITEM; HG++)
                {
                    WriteLineOrMove(X + HG, Y2, 3);
                    WriteLineOrMove(X + HG, Y, 2);

                    HG = HG + 1;
                    if (NumBorings > 1 || (NumBorings == 1 && HG < 2))
                    {
                        WriteLineOrMove(X + HG, Y2, 3);
                        WriteLineOrMove(X + HG, Y, 2);
                        BuildLineFromList();
                        g_linePtArray.Clear();
                    }
                }


                // With one boring the loop ends at HG 10, so x 9 closes the right edge and flushes
                // the pending line at 8. With an odd boring count above 1 the loop ends at ITEM
                // itself, which still needs its edge line.
                if (NumBorings == 1)
                {
                    // bump the last value to the line 
                    WriteLineOrMove(X + HG-1.0, Y, 3);
                    WriteLineOrMove(X + HG-1.0, Y2, 2);
                    BuildLineFromList();
                    g_linePtArray.Clear();
                } else if (NumBorings % 2 == 1)
                {
                    WriteLineOrMove(X + HG, Y, 3);
                    WriteLineOrMove(X + HG, Y2, 2);
                    BuildLineFromList();
                    g_linePtArray.Clear();
                }


            } catch (Exception)
            {

            }
        }

        /// <summary>
        /// Draws a small cross-over symbol: a circle just above the point and two hooked strokes on
        /// opposite diagonals; a dSIGN of -1 flips the strokes left to right.
        /// </summary>
        static void CrossOver(double dXAP, double dYAP, double dSIGN)
        {
            LEVEL = 21;
            WriteCircle(dXAP, dYAP + 0.06, 0.0610);

            WriteLineOrMove(dXAP + dSIGN * 0.0431, dYAP + 0.0431, 3);
            WriteSolidLine(dXAP + dSIGN * 0.1141, dYAP + 0.1141);
            WriteSolidLine(dXAP + dSIGN * 0.1741, dYAP + 0.1141);
            BuildLineFromList();
            g_linePtArray.Clear();

            WriteLineOrMove(dXAP - dSIGN * 0.0431, dYAP - 0.0431, 3);
            WriteSolidLine(dXAP - dSIGN * 0.1141, dYAP - 0.1141);
            WriteSolidLine(dXAP - dSIGN * 0.1741, dYAP - 0.1141);
            BuildLineFromList();
            g_linePtArray.Clear();
        }




        /// <summary>
        /// Writes "g" in the Greek font, nudged 0.051 right and 0.01 up from the point.
        /// </summary>
        static void WriteGamma(double dXG, double dYG, double dTextH, double dRotation)
        {
            GreekLetter(dXG + 0.051, dYG + 0.01, dTextH, "g", dRotation);
        }

        /// <summary>
        /// Writes "V" in the Greek font with the same nudge as WriteGamma.
        /// </summary>
        static void WritePhi(double dXG, double dYG, double dTextH, double dRotation)
        {
            GreekLetter(dXG + 0.051, dYG + 0.01, dTextH, "V", dRotation);
        }


        /// <summary>
        /// Writes "V" at a fixed size of 0.154, unrotated, 0.025 right of the point.
        /// </summary>
        static void WritePhi(double dXG, double dYG)
        {
            GreekLetter(dXG + 0.025, dYG, 0.154, "V", 0);
        }

        /// <summary>
        /// Draws a water-surface marker as one polyline: a downward-pointing triangle 0.14 wide
        /// with its tip at dYN - 0.12, then a base stroke through the tip from dXP - 0.03 to dXP +
        /// 0.17.
        /// </summary>
        static void WaterSurface(double dXP, double dYN)
        {
            WriteLineOrMove(dXP + 0.07, dYN - 0.12, 3);
            WriteSolidLine(dXP, dYN + 0.14 - 0.12, 2);
            WriteSolidLine(dXP + 0.14, dYN + 0.14 - 0.12, 2);
            WriteSolidLine(dXP + 0.07, dYN - 0.12, 2);
            WriteSolidLine(dXP - 0.03, dYN - 0.12, 2);
            WriteSolidLine(dXP + 0.17, dYN - 0.12, 2);
            BuildLineFromList();
            g_linePtArray.Clear();
        }

        /// <summary>
        /// Draws the 10 by 1 results-table header at upper-left (dXB, dYB). From the left its
        /// columns are wedge number (0-1), elevation (1-2), resisting forces R_A, R_B, R_P (2-5),
        /// driving forces D_A and D_P (5-7), totals of resisting and driving forces (7-9), and
        /// factor of safety (9-10).
        /// </summary>
        static void DataBox(double dXB, double dYB)
        {
            double dTextH = 0.1;
            double dSubTextH = 0.09;

            g_TextJustification = MsdTextJustification.msdTextJustificationLeftCenter;

            // outer box
            WEIGHT = 2;
            LEVEL = 17;
            COLOR = 3;
            WriteLineOrMove(dXB, dYB, 3);
            WriteSolidLine(dXB + 10.0, dYB, 2);
            WriteSolidLine(dXB + 10.0, dYB - 1.0, 2);
            WriteSolidLine(dXB, dYB - 1.0, 2);
            WriteSolidLine(dXB, dYB, 2);
            BuildLineFromList();
            g_linePtArray.Clear();

            // Header text is 0.125 high; the subscript letters stay at 0.09 and sit slightly lower
            // than their main letters.
            dTextH += 0.025;

            WEIGHT = 3;
            LEVEL = 18;
            COLOR = 4;
            WriteText(dXB + 0.56, dYB - 0.2, dTextH, "ASSUMED", 0.0, false);
            WriteText(dXB + 0.06, dYB - 0.5, dTextH, "FAILURE", 0.0, false);
            WriteText(dXB + 1.06, dYB - 0.5, dTextH, "SURFACE", 0.0, false);

            WEIGHT = 2;
            LEVEL = 17;
            COLOR = 3;
            WriteLineOrMove(dXB + 2.0, dYB - 0.62, 3);
            WriteSolidLine(dXB, dYB - 0.62, 2);
            BuildLineFromList();
            g_linePtArray.Clear();

            WEIGHT = 3;
            LEVEL = 18;
            COLOR = 4;
            WriteText(dXB + 0.35, dYB - 0.81, dTextH, "NO.", 0.0, 3);

            WEIGHT = 2;
            LEVEL = 17;
            COLOR = 3;
            WriteLineOrMove(dXB + 1.0, dYB - 0.62, 3);
            WriteSolidLine(dXB + 1.0, dYB - 1.0, 2);
            BuildLineFromList();
            g_linePtArray.Clear();

            WEIGHT = 3;
            LEVEL = 18;
            COLOR = 4;
            WriteText(dXB + 1.24, dYB - 0.81, dTextH, "ELEV.", 0.0, 5);

            WEIGHT = 2;
            LEVEL = 17;
            COLOR = 3;
            WriteLineOrMove(dXB + 2.0, dYB, 3);
            WriteSolidLine(dXB + 2.0, dYB - 1.0);
            BuildLineFromList();
            g_linePtArray.Clear();

            // resisting forces
            WEIGHT = 3;
            LEVEL = 18;
            COLOR = 4;
            // Only the first five arguments position the text; the trailing integer is ignored by
            // this WriteText overload.
            WriteText(dXB + 2.53, dYB - 0.25, dTextH, "RESISTING FORCES", 0.0, 16);
            WriteText(dXB + 2.39, dYB - 0.81, dTextH, "R", 0.0, 1);
            WriteText(dXB + 2.55, dYB - 0.85, dSubTextH, "A", 0.0, 1);
            WriteText(dXB + 3.39, dYB - 0.81, dTextH, "R", 0.0, 1);
            WriteText(dXB + 3.55, dYB - 0.85, dSubTextH, "B", 0.0, 1);
            WriteText(dXB + 4.39, dYB - 0.81, dTextH, "R", 0.0, 1);
            WriteText(dXB + 4.55, dYB - 0.85, dSubTextH, "P", 0.0, 1);

            WEIGHT = 2;
            LEVEL = 17;
            COLOR = 3;
            WriteLineOrMove(dXB + 5.0, dYB, 3);
            WriteSolidLine(dXB + 5.0, dYB - 1.0, 2);
            WriteSolidLine(dXB + 3.0, dYB - 1.0, 3);
            WriteSolidLine(dXB + 3.0, dYB - 0.5, 2);
            WriteLineOrMove(dXB + 4.0, dYB - 0.5, 3);
            WriteSolidLine(dXB + 4.0, dYB - 1.0, 2);
            BuildLineFromList();
            g_linePtArray.Clear();

            // driving forces
            WEIGHT = 3;
            LEVEL = 18;
            COLOR = 4;
            WriteText(dXB + 5.38, dYB - 0.81, dTextH, "D", 0.0, 1);
            WriteText(dXB + 5.53, dYB - 0.85, dSubTextH, "A", 0.0, 1);

            WEIGHT = 2;
            LEVEL = 18;
            COLOR = 4;
            WriteLineOrMove(dXB + 6.24, dYB - 0.8, 3);
            WriteSolidLine(dXB + 6.34, dYB - 0.8, 2);
            BuildLineFromList();
            g_linePtArray.Clear();

            WEIGHT = 3;
            LEVEL = 18;
            COLOR = 4;
            WriteText(dXB + 6.44, dYB - 0.81, dTextH, "D", 0.0, 1);
            WriteText(dXB + 6.6, dYB - 0.85, dSubTextH, "P", 0.0, 1);

            WEIGHT = 2;
            LEVEL = 17;
            COLOR = 3;
            WriteLineOrMove(dXB + 7.0, dYB, 3);
            WriteSolidLine(dXB + 7.0, dYB - 1.0, 2);
            WriteLineOrMove(dXB + 6.0, dYB - 1.0, 3);
            WriteSolidLine(dXB + 6.0, dYB - 0.5, 2);
            BuildLineFromList();
            g_linePtArray.Clear();

            // summation of forces
            WEIGHT = 3;
            LEVEL = 18;
            COLOR = 4;
            WriteText(dXB + 5.1, dYB - 0.25, dTextH, "DRIVING FORCES", 0.0, 14);
            WriteText(dXB + 7.44, dYB - 0.125, dTextH, "SUMMATION", 0.0, 9);
            WriteText(dXB + 7.44, dYB - 0.375, dTextH, "OF FORCES", 0.0, 9);
            WriteText(dXB + 8.14, dYB - 0.81, dTextH - 0.015, "DRIVING", 0.0, 7);
            WriteText(dXB + 7.03, dYB - 0.81, dTextH - 0.015, "RESISTING", 0.0, 9);

            WEIGHT = 2;
            LEVEL = 17;
            COLOR = 3;
            WriteLineOrMove(dXB + 8.0, dYB - 0.5, 3);
            WriteSolidLine(dXB + 8.0, dYB - 1.0, 2);
            WriteLineOrMove(dXB + 9.0, dYB, 3);
            WriteSolidLine(dXB + 9.0, dYB - 1.0, 2);
            BuildLineFromList();
            g_linePtArray.Clear();

            // factor of safety
            WEIGHT = 3;
            LEVEL = 18;
            COLOR = 4;
            WriteText(dXB + 9.12, dYB - 0.18, dTextH, "FACTOR", 0.0, 6);
            WriteText(dXB + 9.39, dYB - 0.48, dTextH, "OF", 0.0, 2);
            WriteText(dXB + 9.12, dYB - 0.78, dTextH, "SAFETY", 0.0, 6);

            WEIGHT = 2;
            LEVEL = 17;
            COLOR = 3;
            // Redraws the 9-unit divider, then runs the half-height line from x 9 back to x 2,
            // separating the group captions from the column headings.
            WriteLineOrMove(dXB + 9.0, dYB, 3);
            WriteSolidLine(dXB + 9.0, dYB - 1.0, 2);
            WriteLineOrMove(dXB + 9.0, dYB - 0.5, 3);
            WriteSolidLine(dXB + 2.0, dYB - 0.5, 2);
            BuildLineFromList();
            g_linePtArray.Clear();
        }

        // end of subroutines
        //****************************************************

        static double GetDoubleFromRecord(ArrayList alRecords, int iRecordIndex, int iColumnIndex)
        {
            // Reads one double from a record; a missing column or a non-double value returns
            // -99.0. The record index is read outside the try, so an index past the end of the
            // list throws to the caller.
            ArrayList alRecord = (ArrayList)alRecords[iRecordIndex];

            try
            {
                return (double)alRecord[iColumnIndex];
            }
            catch
            {
            }
            return -99.0;
        }

        /// <summary>
        /// Reads the record type from column 0, returning Error if the cast fails. An out-of-range
        /// record index still throws.
        /// </summary>
        static DataFileParser.DrawingOperation GetRecordType(ArrayList alRecords, int iRecordIndex)
        {
            ArrayList alRecord = (ArrayList)alRecords[iRecordIndex];
            try
            {
                return (DataFileParser.DrawingOperation)alRecord[0];
            }
            catch
            {
            }
            return DataFileParser.DrawingOperation.Error;
        }

        /// <summary>
        /// Reads one int from a record, returning -99 when the column is missing or not a boxed
        /// int.
        /// </summary>
        static int GetIntegerFromRecord(ArrayList alRecords, int iRecordIndex, int iColumnIndex)
        {
            ArrayList alRecord = (ArrayList)alRecords[iRecordIndex];
            try
            {
                return (int)alRecord[iColumnIndex];
            }
            catch
            {
            }

            return -99;
        }

        /// <summary>
        /// Returns the column as text, or an empty string when the column is missing or null.
        /// </summary>
        static String GetStringFromRecord(ArrayList alRecords, int iRecordIndex, int iColumnIndex)
        {
            ArrayList alRecord = (ArrayList)alRecords[iRecordIndex];
            try
            {
                return alRecord[iColumnIndex].ToString();
            }
            catch
            {
            }

            return string.Empty;
        }

        static void GetArraysFromRecord(ArrayList alRecords, int iRecordIndex, ref double[] dX, ref double[] dY, ref int[] iPen, int iArrayLength)
        {
            try
            {
                for (int I = 0; I < iArrayLength; I++)
                {
                    dX[I] = GetDoubleFromRecord(alRecords, iRecordIndex, (I + 1) * 3);
                    dY[I] = GetDoubleFromRecord(alRecords, iRecordIndex, (I + 1) * 3 + 1);
                    iPen[I] = GetIntegerFromRecord(alRecords, iRecordIndex, (I + 1) * 3 + 2);
                }
            }
            catch
            {
            }

            return;
        }

        /// <summary>
        /// Draws a label for each soil-properties-in-strata record: a zig-zag box holding the
        /// stratum number, the soil type and, when requested, the friction angle, unit weight and
        /// cohesion values. Nothing is drawn unless the record at iStartIndex is of this type.
        /// </summary>
        static void Plot_SoilProperties_In_Strata(ArrayList alRecords, int iStartIndex, bool IncludeSoilPropertiesInStrata, int iMPLOT)
        {
            // The ratio AA / BA, from header columns 11 and 9, scales the stratum thickness into
            // xAW, which sets the label size and placement below.
            double AA = GetDoubleFromRecord(alRecords, 0, 11);
            double BA = GetDoubleFromRecord(alRecords, 0, 9);

            if (DataFileParser.DrawingOperation.SoilPropertiesInStrata != GetRecordType(alRecords, iStartIndex))
            {
                return;
            }
            
            ((ModelReference)((ModelReferences)StabilityPlot.MSApp.ActiveDesignFile.Models)["Soil_Properties_in_Strata"]).Activate();
            g_ActiveModelRef = StabilityPlot.MSApp.ActiveModelReference;

            // All later records of this type are processed, not only the ones directly after the
            // boring record.
            for (int I = iStartIndex; I < alRecords.Count; I++)
            {
                if (DataFileParser.DrawingOperation.SoilPropertiesInStrata == GetRecordType(alRecords, I))
                {
                    g_iCurrentRecord = I;
                    g_sCurrentOperation = DataFileParser.DrawingOperation.SoilPropertiesInStrata.ToString();
                    double[] dX = new double[4];
                    double[] dY = new double[4];
                    int[] iPen = new int[4];

                    ArrayList athisRecord = (ArrayList)alRecords[I];

                    COLOR = 3;
                    // Columns 4 to 14 give a base y (lowered by 0.25), the stratum number as
                    // iPen[1], unit weight, cohesion and friction angle, bottom cohesion, and a
                    // bottom y in dY[3]. Column 15 is the input soil type.
                    dY[0] = (double)athisRecord[4] - 0.25;
                    iPen[0] = (int)athisRecord[5];
                    dX[1] = (double)athisRecord[6];
                    dY[1] = (double)athisRecord[7];
                    iPen[1] = (int)athisRecord[8];
                    dX[2] = (double)athisRecord[9];
                    dY[2] = (double)athisRecord[10];
                    iPen[2] = (int)athisRecord[11];
                    dX[3] = (double)athisRecord[12];
                    dY[3] = (double)athisRecord[13];
                    iPen[3] = (int)athisRecord[14];

                    // The record's x offset is negated for a hang-point plot to match the mirrored
                    // section.
                    double gamma = (double)athisRecord[3];
                    if (iMPLOT == 1)
                    {
                        // plot x offset values negative
                        gamma = -gamma;
                    }

                    if (IncludeSoilPropertiesInStrata)
                    {
                        // The label starts 21 units left of the offset when properties are shown,
                        // to make room for them, and 5 units left otherwise.
                        dX[0] = gamma - 21.0;
                    }
                    else
                    {
                        dX[0] = gamma - 5.0;
                    }

                    // xAW is the stratum thickness scaled by AA / BA: a thickness of 10 with AA 1
                    // and BA 100 gives 0.1, keeping the full size 1.35. At or below 0.0135 the
                    // label shrinks to 1.15, and below 0.0115 it moves to 1.25 below the bottom y.
                    double xAW = (dY[0] - dY[3]) * AA / BA;
                    double SMX = 1.35;
                    if (xAW <= 0.0135)
                        SMX = 1.15;

                    dY[0] = xAW < 0.0115 ? dY[3] - 1.25 : dY[0];

                    // BOX WITH ZIG ZAG LINES
                    COLOR = 3;
                    LEVEL = 23;
                    // The zig-zag outline is 3.44 wide and about 2.64 tall around boxY.
                    double boxX = dX[0] + 0.75 * SMX;
                    double boxY = dY[0] + 0.25 * SMX + 0.015;
                    WriteLineOrMove(boxX + 3.44, boxY + 0.1, 3);
                    WriteSolidLine(boxX + 2.44, boxY + 1.42);
                    WriteSolidLine(boxX + 1.00, boxY + 1.42);
                    WriteSolidLine(boxX + 0.00, boxY + 0.10);
                    WriteSolidLine(boxX + 1.00, boxY - 1.22);
                    WriteSolidLine(boxX + 2.44, boxY - 1.22);
                    WriteSolidLine(boxX + 3.44, boxY + 0.10);
                    BuildLineFromList();
                    g_linePtArray.Clear();
                    
                    LEVEL = 3;
                    COLOR = 2;
                    g_TextJustification = MsdTextJustification.msdTextJustificationCenterCenter;
                    double numberY = dY[0] + 0.25 * SMX + 0.030;

                    // stratum number
                    WriteInteger(boxX + 1.700, numberY, 1.28, iPen[1], 0);

                    g_TextJustification = MsdTextJustification.msdTextJustificationLeftCenter;

                    String WHAT_SOIL = String.Empty;
                    String S3 = String.Empty;
                    String sInputSoilType = String.Empty;

                    sInputSoilType = (String)athisRecord[15];
                    Process_InputFile_SoilType(ref sInputSoilType);
                    // The soil type is computed from unit weight, cohesion and friction angle, and
                    // the input type wins when present; no message is shown here.
                    S3 = ComputeSoilType(dX[1], dX[2], dY[1]);
                    WHAT_SOIL = Determine_Plotted_Soil_Type(sInputSoilType, S3, "not used", false);

                    LEVEL = 2;
                    COLOR = 4;
                    WriteText(dX[0] + 0.75 * SMX + 5.0, dY[0] + 0.25 * SMX, 0.9 * SMX, WHAT_SOIL, 0, false);

                    // IncludeSoilPropertiesInStrata is really "Print Soil Properties at bottom of stratum"
                    if (IncludeSoilPropertiesInStrata)
                    {
                        // The property values line up about 13 units right of the box, spaced by
                        // multiples of SMX so they scale with the label.
                        WritePhi(dX[0] + 0.75 * SMX + 1.0 + 13.0, dY[0] + 0.25 * SMX + 0.15, 0.9 * SMX, 0);
                        WriteText(dX[0] + 0.75 * SMX + 1.6 + 13.0, dY[0] + 0.5, 0.9 * SMX, " = ", 0, false);

                        LEVEL = 3;
                        COLOR = 2;
                        WriteInteger(dX[0] + 4.1 * SMX + 13.0, dY[0] + 0.5, SMX, (int)dY[1], 0);

                        LEVEL = 2;
                        COLOR = 4;
                        WriteGamma(dX[0] + 6.8 * SMX + 13.8, dY[0] + 0.6, 1.0, 0);
                        WriteText(dX[0] + 8.5 * SMX + 13.0, dY[0] + 0.5, SMX, "=", 0, false);

                        LEVEL = 3;
                        COLOR = 2;
                        WriteInteger(dX[0] + 9.5 * SMX + 13.0, dY[0] + 0.5, SMX, (int)dX[1], 0);

                        LEVEL = 2;
                        COLOR = 4;
                        WriteText(dX[0] + 15.0 * SMX + 13.0, dY[0] + 0.5, SMX, "C", 0, false);
                        WriteText(dX[0] + 15.0 * SMX + 1.8 + 13.0, dY[0] + 0.5, SMX, "=", 0, false);

                        LEVEL = 3;
                        COLOR = 2;
                        WriteInteger(dX[0] + 19.0 * SMX - 2.1 + 13.0, dY[0] + 0.5, SMX, (int)dX[2], 0);

                        // cohesion at the bottom of the stratum
                        dY[3] += 0.3 * SMX;
                        // The bottom-cohesion line sits 0.3 * SMX above the bottom y, or on the
                        // main line when the scaled thickness is below 0.0027.
                        dY[3] = xAW < 0.0027 ? dY[0] : dY[3];

                        LEVEL = 2;
                        COLOR = 4;
                        WriteText(dX[0] + 15.0 * SMX + 13.0, dY[3] + 0.05, SMX, "C", 0, false);
                        WriteText(dX[0] + 15.0 * SMX + 1.8 + 13.0, dY[3] + 0.05, SMX, "=", 0, false);

                        LEVEL = 3;
                        COLOR = 2;
                        WriteInteger(dX[0] + 19.0 * SMX - 2.1 + 13.0, dY[3] + 0.05, SMX, (int)dY[2], 0);
                    }
                }
            }
        }       

        /// <summary>
        /// Infers a soil type from unit weight, cohesion and friction angle by testing the rules in
        /// order, so the first rule that matches wins. For example, 62.4/0/0 gives WATER; 120/500/0
        /// gives CH; 60/100/0 gives ML; cohesion 0 with friction 25 gives SM; friction 40 gives SL
        /// below 110 unit weight and RIPRAP at 110 or above; cohesion 0 with friction 10 gives a
        /// single space.
        /// </summary>
        public static String ComputeSoilType(double dGAMMA, double dC, double dPHI)
        {
            String InferredSoilType;
            if (dGAMMA <= 64 && dGAMMA >= 62 && dC == 0 && dPHI == 0)
            {
                InferredSoilType = "WATER";
            }
            else if (dGAMMA > 64 && dC > 0 && dPHI == 0)
            {
                InferredSoilType = "CH";
            }
            else if (dC > 0 && dPHI >= 0 && dPHI <= 25)
            {
                InferredSoilType = "ML";
            }
            else if (dPHI >= 25 && dPHI <= 31)
            {
                InferredSoilType = "SM";
            }
            else if (dPHI > 31 && dPHI <= 36)
            {
                InferredSoilType = "SP";
            }
            else if (dGAMMA < 110 && dPHI > 36)
            {
                InferredSoilType = "SL";
            }
            else if (dGAMMA >= 110 && dPHI > 36)
            {
                InferredSoilType = "RIPRAP";
            }
            else
            {
                InferredSoilType = " ";
            }

            return InferredSoilType;
        }

        /// <summary>
        /// Strips double quotes, single quotes and spaces from both ends of the input soil type in
        /// place, so "'CH' " becomes CH.
        /// </summary>
        public static void Process_InputFile_SoilType(ref String sSoilType_FromInputFile)
        {
            char[] charsToTrim = { '"', '\'', ' ' };  // remove single quote from ET3 program abbreviation
            sSoilType_FromInputFile = sSoilType_FromInputFile.Trim(charsToTrim);
        }

        /// <summary>
        /// Returns the input file's soil type whenever it is not empty, and the computed type
        /// otherwise. A mismatch raises a message only when ShowMessage is true, and input "WA"
        /// (any case) with computed "WATER" counts as a match.
        /// </summary>
        public static String Determine_Plotted_Soil_Type(String sSoilType_FromInputFile, 
                String sSoilType_Computed, String stratum, bool ShowMessage)
        {
            // use the soil type provided if there is a value
            if (sSoilType_FromInputFile != string.Empty)
            {
                if (sSoilType_FromInputFile != sSoilType_Computed)
                {
                    // an input type of WA matches a computed type of WATER
                    if (ShowMessage && (sSoilType_FromInputFile.ToUpper() != "WA" || sSoilType_Computed != "WATER"))
                    {
                        MessageBox.Show("Input file soil type doesn't match computed soil type,"
                            + Environment.NewLine + "Input file: " + sSoilType_FromInputFile + ", computed: " + sSoilType_Computed
                            + Environment.NewLine + "Stratum number:  " + stratum
                            + Environment.NewLine + "Input file soil type is always used if entered.");
                    }
                }

                // use file soil type if there is one assigned
                return sSoilType_FromInputFile;
            }
            
            // no soil type in the file
            return sSoilType_Computed;
        }
    }
}
