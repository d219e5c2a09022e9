/*
 * Loads two fixed-width text files, a P01 file and a P03 file, and turns their lines into static
 * collections and into static settings on DrawingRoutines that later drawing code reads.
 * OpenAndReadFiles sets the order. ReadP01File caches the raw lines, and BuildDrawingInfo walks
 * them by position to fill border values, title labels, boring locations, the store offset, wedge
 * boxes, soil rows and crossover points. BuildListOfProfiles and BuildWedgeInfo then turn later
 * lines into point arrays, and ReadP03Files with BuildPlotParamsInfo takes plot parameters from
 * the P03 file. ParseLine cuts out every field; its output lists carry a marker and an
 * operation/type pair in slots 0–2, with parsed fields from slot 3 on. Profile and wedge points
 * use g_dSTORE, g_dDISTB, _iIFL and g_dScaleFactor, so BuildDrawingInfo must run before either
 * point builder.
 */
using System;
using System.Collections.Generic;
using System.Collections;
using System.Text;
using System.IO;
using System.Diagnostics;
using System.Windows.Forms;
using MicroStationDGN;

namespace PelvaDex
{
    /// <summary>
    /// All members are static, so parsed data stays for the life of the process and is replaced
    /// only when the clearing steps in the Read and Build methods run again.
    /// </summary>
    class DataFileParser
    {
        /// <summary>
        /// Drawing record kinds, numbered downward from 99 with Error as 0. Only Header,
        /// BoringEntry, TextString and WedgeDataLine share their number with the file operation
        /// code that selects them (99, 98, 80, 79). Casting a raw operation code to this enum
        /// therefore gives the wrong kind for the rest; DrawingOperationFromOpAndType holds the
        /// real mapping.
        /// </summary>
        public enum DrawingOperation
        {
            // P03File
            Header = 99,
            BoringEntry = 98,
            Profiles = 97,
            Border = 96,
            PhreaticSurface = 95,
            GeneralNotesAndLocation = 94,
            HorizontalScale = 93,
            RightVerticalScale = 92,
            LeftVerticalScale = 91,
            WedgesAndCircles = 90,
            LocationOfDataBoxAndData = 89,
            BoringLogLocationAndPlotVertical = 88,
            SoilPropertiesInStrata = 87,
            StandardNotes = 86,
            CrossOverPoints = 85,
            GeneralNotes = 84,
            Arrowheads = 83,
            SoilPropertiesTable = 82,

            // P01File
            WedgeData = 81,
            TextString = 80,
            WedgeDataLine = 79,
            SkipLine = 78,
            EndProgram = 77,

            /// <summary>
            /// ParseLine puts this value in slot 0 of every list it fills, as a placeholder ahead
            /// of the operation, type and field values.
            /// </summary>
            UndeterminedOperation = 76,

            // Error
            Error = 0
        }

        /// <summary>
        /// Non-empty P01 lines from zero-based indexes 2 through 7, kept verbatim in file order, so
        /// this holds at most six labels.
        /// </summary>
        private static List<string> g_lstTitleBlockLabels = new List<string>();
        /// <summary>
        /// One Point3d array per profile, filled by BuildListOfProfiles, with Y already reduced by
        /// g_dSTORE and X mirrored when _iIFL is below 3.
        /// </summary>
        private static List<MicroStationDGN.Point3d[]> g_listOfProfiles = new List<MicroStationDGN.Point3d[]>();
        /// <summary>
        /// Filled by BuildWedgeInfo and BuildForcesInfo but cleared only in BuildDrawingInfo, so
        /// running a wedge builder twice without BuildDrawingInfo in between appends the same
        /// wedges again.
        /// </summary>
        private static List<WedgeInfo> g_lstWedgeObjs = new List<WedgeInfo>();
        /// <summary>
        /// One ArrayList per 67-character P01 line: slot 3 a double, slot 4 the raw three-character
        /// text, slots 5–11 doubles.
        /// </summary>
        private static ArrayList g_lstSoilInfo = new ArrayList();
        /// <summary>
        /// Crossover X/Y pairs built at the end of BuildDrawingInfo from the doubles in
        /// g_lstCrossOverPoints; Z is left at its default.
        /// </summary>
        public static List<MicroStationDGN.Point3d> CrossOverPoints = new List<MicroStationDGN.Point3d>();
        private static ArrayList g_lstCrossOverPoints = new ArrayList();
        /// <summary>
        /// ParseLine clears and refills this list in place, so after a failed border parse it holds
        /// only partial output.
        /// </summary>
        private static ArrayList g_lstBorderValues = new ArrayList();
        private static ArrayList g_lstBoringLoc = new ArrayList();
        private static ArrayList g_lstPlotParams = new ArrayList();
        /// <summary>
        /// Each entry is the ParseLine list of one wedge-box line: slot 3 an int from the first
        /// three characters, slots 4–12 doubles.
        /// </summary>
        private static ArrayList g_alWBListOfList = new ArrayList();
        public static ArrayList g_alListOfListsWBox = new ArrayList();
        private static ArrayList g_arrlstP03FileLines = new ArrayList();
        /// <summary>
        /// Raw P01 lines in file order; every P01 builder works from this cache and finds records
        /// by their zero-based position in it.
        /// </summary>
        private static ArrayList g_arrlstP01FileLines = new ArrayList();

        /// <summary>
        /// Joins the values with the delimiter between them and none at the ends; an empty array
        /// gives an empty string. Example: {1, 2, 3} with ", " gives "1, 2, 3".
        /// </summary>
        private static string ArrayToString(int[] oArray, string sDelimiter)
        {
            StringBuilder sbString = new StringBuilder();

            for (int iX = 0; iX < oArray.Length; iX++)
            {
                if (iX == 0)
                    sbString.Append(oArray[iX].ToString());
                else
                    sbString.Append(string.Format("{0}{1}", sDelimiter, oArray[iX].ToString()));
            }

            return sbString.ToString();
        }

        /// <summary>
        /// Same joining rule as the int overload; a null element throws NullReferenceException
        /// because ToString is called on each element.
        /// </summary>
        private static string ArrayToString(string[] oArray, string sDelimiter)
        {
            StringBuilder sbString = new StringBuilder();

            for (int iX = 0; iX < oArray.Length; iX++)
            {
                if (iX == 0)
                    sbString.Append(oArray[iX].ToString());
                else
                    sbString.Append(string.Format("{0}{1}", sDelimiter, oArray[iX].ToString()));
            }

            return sbString.ToString();
        }

        /// <summary>
        /// Each double is formatted with the current culture's default ToString, so the decimal
        /// separator follows the machine's settings.
        /// </summary>
        public static string ArrayToString(double[] oArray, string sDelimiter)
        {
            StringBuilder sbString = new StringBuilder();

            for (int iX = 0; iX < oArray.Length; iX++)
            {
                if (iX == 0)
                    sbString.Append(oArray[iX].ToString());
                else
                    sbString.Append(string.Format("{0}{1}", sDelimiter, oArray[iX].ToString()));
            }

            return sbString.ToString();
        }

        /// <summary>
        /// Calls ToString on each element, so a null entry throws; nested ArrayLists print their
        /// type name rather than their contents.
        /// </summary>
        public static string ArrayListToString(ArrayList alArray, string sDelimiter)
        {
            StringBuilder sbString = new StringBuilder();

            for (int iX = 0; iX < alArray.Count; iX++)
            {
                if (iX == 0)
                    sbString.Append(alArray[iX].ToString());
                else
                    sbString.Append(string.Format("{0}{1}", sDelimiter, alArray[iX].ToString()));
            }

            return sbString.ToString();
        }

        /// <summary>
        /// Properties to expose data
        /// </summary>
        public static ArrayList WedgeBoxData { get { return g_alWBListOfList; } }
        /// <summary>
        /// These properties return the live static lists, not copies, so changes made by a caller
        /// show up in the parser's state.
        /// </summary>
        public static List<WedgeInfo> WedgeInfoList { get { return g_lstWedgeObjs; } }
        public static ArrayList SoilInfo { get { return g_lstSoilInfo; } }
        public static List<string> TitleBlockLabels { get { return g_lstTitleBlockLabels; } }
        public static ArrayList BorderValues { get { return g_lstBorderValues; } }
        public static ArrayList BoringLocations { get { return g_lstBoringLoc; } }
        /// <summary>
        /// Filled by BuildListOfProfiles, which OpenAndReadFiles calls only after BuildDrawingInfo
        /// succeeds.
        /// </summary>
        public static List<MicroStationDGN.Point3d[]> GetProfileInfo { get { return g_listOfProfiles; } }
        /// <summary>
        /// Raw P03 lines; BuildPlotParamsInfo reads only the first one.
        /// </summary>
        public static ArrayList GetarrlstP03FileLines { get { return g_arrlstP03FileLines; } }

        private static bool ParseLine(string sDataLine, int iLineNumber, int[] iLengths, string[] sTypes, ref ArrayList alValues, 
                                      bool bErrorOnOverRun, int iOperation, int iType)
        {
            int iParsingFlag = 0;

            // Each width needs a matching type code; mismatched arrays fail before alValues is
            // touched.
            if (iLengths.Length != sTypes.Length)
            {
                return false;
            }
            else
            {
                // The caller's list is reused, so any earlier contents are lost even when parsing
                // later fails.
                alValues.Clear();

                alValues.Add(DrawingOperation.UndeterminedOperation);

                // Every caller in this class passes positive values, so parsed fields start at
                // slot 3; with no pair they would start at slot 1.
                if (iOperation > 0 && iType > 0)
                {
                    alValues.Add(iOperation);
                    alValues.Add(iType);
                }

                // Running start offset of the next field, advanced by each field's width whether
                // or not that field converted.
                int iPosition = 0;

                for (int iIndex = 0; iIndex < iLengths.Length; iIndex++)
                {
                    string sValue = string.Empty;

                    try
                    {
                        // When overrun is allowed, a field starting at or past the end of the line
                        // reads as "0". With bErrorOnOverRun true, as every caller passes,
                        // Substring throws here and the method returns false, so a line must be at
                        // least as long as the sum of its widths.
                        if (iPosition >= sDataLine.Length && bErrorOnOverRun == false)
                        {
                            sValue = "0";   // Long lines were giving errors on the last few numbers.
                        }
                        else
                        {
                            sValue = sDataLine.Substring(iPosition, iLengths[iIndex]);
                        }
                    }
                    catch
                    {
                        // A field that starts inside the line but runs past its end also lands
                        // here; with overrun allowed the whole field becomes "0", dropping its
                        // partial text. Example: widths {5,5} on "12345678" give 12345 and 0, not
                        // 678.
                        if (bErrorOnOverRun == false)
                            sValue = "0";
                        else
                        {
                            return false;
                        }
                    }

                    iPosition += iLengths[iIndex];
                    double dValue = 0;
                    int iValue = 0;

                    // An unknown type code adds nothing, so the count check below fails the line.
                    switch (sTypes[iIndex])
                    {
                        case "F":
                            // double.TryParse accepts surrounding blanks and uses the current
                            // culture; an all-blank or non-numeric field is skipped and later
                            // fails the count check.
                            if (double.TryParse(sValue, out dValue))
                                alValues.Add(dValue);
                            break;
                        // int.TryParse also accepts surrounding blanks, so "  7" gives 7, but
                        // "7.0" fails.
                        case "I":
                            if (int.TryParse(sValue, out iValue))
                                alValues.Add(iValue);
                            break;
                        // Text fields keep their padding; trimming is left to whoever reads them.
                        case "A":
                            alValues.Add(sValue);
                            break;
                    }
                }

                if (iOperation > 0 && iType > 0)
                {
                    // A field dropped by a failed conversion shows up here as a short list.
                    // Example: widths {10,10,10} on a valid line give six entries (marker, op,
                    // type, three values) and pass; one bad field gives five and fails.
                    if (iLengths.Length + 3 != alValues.Count)
                    {
                        return false;
                    }
                }
                else
                {
                    if (iLengths.Length + 1 != alValues.Count)
                    {
                        return false;
                    }
                }

                return true;
            }
        }

        /// <summary>
        /// Maps an operation/type pair from the data files to a DrawingOperation. For operations
        /// 99, 98, 80 and 79 the type is ignored, and any unlisted pair gives Error. Example: (6,
        /// 4) gives CrossOverPoints, and (99, 7) gives Header.
        /// </summary>
        public static DrawingOperation DrawingOperationFromOpAndType(int iOperation, int iType)
        {
            // iOperation - iType

            if (iOperation == 1 && iType == 1)
                return DrawingOperation.Profiles;
            else if (iOperation == 1 && iType == 3)
                return DrawingOperation.Border;
            else if (iOperation == 2 && iType == 1)
                return DrawingOperation.PhreaticSurface;
            else if (iOperation == 5 && iType == 2)
                return DrawingOperation.GeneralNotesAndLocation;
            else if (iOperation == 5 && iType == 3)
                return DrawingOperation.HorizontalScale;
            else if (iOperation == 5 && iType == 4)
                return DrawingOperation.RightVerticalScale;
            else if (iOperation == 5 && iType == 5)
                return DrawingOperation.LeftVerticalScale;
            else if (iOperation == 5 && iType == 6)
                return DrawingOperation.WedgesAndCircles;
            else if (iOperation == 5 && iType == 7)
                return DrawingOperation.LocationOfDataBoxAndData;
            else if (iOperation == 5 && iType == 8)
                return DrawingOperation.WedgeData;
            else if (iOperation == 6 && iType == 1)
                return DrawingOperation.BoringLogLocationAndPlotVertical;
            else if (iOperation == 6 && iType == 2)
                return DrawingOperation.SoilPropertiesInStrata;
            else if (iOperation == 6 && iType == 3)
                return DrawingOperation.StandardNotes;
            else if (iOperation == 6 && iType == 4)
                return DrawingOperation.CrossOverPoints;
            else if (iOperation == 6 && iType == 5)
                return DrawingOperation.GeneralNotes;
            else if (iOperation == 6 && iType == 6)
                return DrawingOperation.Arrowheads;
            else if (iOperation == 6 && iType == 7)
                return DrawingOperation.SoilPropertiesTable;
            else if (iOperation == 99)
                return DrawingOperation.Header;
            else if (iOperation == 98)
                return DrawingOperation.BoringEntry;
            else if (iOperation == 80)
                return DrawingOperation.TextString;
            else if (iOperation == 79)
                return DrawingOperation.WedgeDataLine;
            else if (iOperation == 9 && iType == 8)
                return DrawingOperation.SkipLine;
            else if (iOperation == 9 && iType == 9)
                return DrawingOperation.EndProgram;
            else
                return DrawingOperation.Error;
        }

        /// <summary>
        /// Returns a display label for each kind; labels differ from the enum names in places, for
        /// example BoringLogLocationAndPlotVertical becomes "Boring Log Location".
        /// </summary>
        public static string GetOperationName(DrawingOperation doType)
        {
            // iOperation - iType

            switch (doType)
            {
                case DrawingOperation.Arrowheads:
                    return "Arrowheads";
                case DrawingOperation.Border:
                    return "Border";
                case DrawingOperation.BoringEntry:
                    return "Boring Entry";
                case DrawingOperation.BoringLogLocationAndPlotVertical:
                    return "Boring Log Location";
                case DrawingOperation.CrossOverPoints:
                    return "Crossover Points";
                case DrawingOperation.Error:
                    return "Error";
                case DrawingOperation.GeneralNotes:
                    return "General Notes";
                case DrawingOperation.GeneralNotesAndLocation:
                    return "General Notes and Location";
                case DrawingOperation.Header:
                    return "Header";
                case DrawingOperation.HorizontalScale:
                    return "Horizontal Scale";
                case DrawingOperation.LeftVerticalScale:
                    return "Left Vertical Scale";
                case DrawingOperation.LocationOfDataBoxAndData:
                    return "Location of Data Box and Data";
                case DrawingOperation.PhreaticSurface:
                    return "Phreatic Surface";
                case DrawingOperation.SoilPropertiesInStrata:
                    return "Soil Properties in Strata";
                case DrawingOperation.StandardNotes:
                    return "Standard Notes";
                case DrawingOperation.WedgesAndCircles:
                    return "Wedges and Circles";
                case DrawingOperation.SoilPropertiesTable:
                    return "Soil Properties Table";
                case DrawingOperation.WedgeData:
                    return "Wedge Data";
                case DrawingOperation.WedgeDataLine:
                    return "Wedge Data Line";
                case DrawingOperation.TextString:
                    return "Text String";
                case DrawingOperation.Profiles:
                    return "Profile";
                case DrawingOperation.RightVerticalScale:
                    return "Right Vertical Scale";
                case DrawingOperation.SkipLine:
                    return "Skip Line";
                case DrawingOperation.EndProgram:
                    return "End RangeScanPlot";
                case DrawingOperation.UndeterminedOperation:
                    return "Undetermined";
                default:
                    // Every named member has its own case, so only integers cast to the enum
                    // without a name reach here, and they print as numbers, for example "No
                    // string: 5".
                    return string.Format("No string: {0}", doType);
            }
        }

        /// <summary>
        /// Unknown pairs map to Error and so read "Error".
        /// </summary>
        public static string GetOperationName(int iOperation, int iType)
        {
            return GetOperationName(DrawingOperationFromOpAndType(iOperation, iType));
        }

        /// <summary>
        /// Used to open the files passed from the Microstation interface.  The files
        /// that will be passed at run time are the P01 and P03 files. This routine is
        /// used if developing, debugging outside of MicroStation.
        /// </summary>
        /// <returns></returns>
        public static bool OpenAndReadFiles(string[] sFileNames)
        {
            // Index 0 must name the P03 file and index 1 the P01 file. Any exception, including an
            // array with fewer than two names, is written to the console and turns into false.
            try
            {
                if (!System.IO.File.Exists(sFileNames[0]) || !System.IO.File.Exists(sFileNames[1]))
                {
                    Console.WriteLine(string.Format("'{0}' or '{1}' does not exist.", sFileNames[0], sFileNames[1]));
                    return false;
                }

                // The P01 file is processed first because the P03 step and the point builders
                // depend on settings it loads.
                if (sFileNames[1].ToUpper().EndsWith("P01"))
                {
                    ReadP01File(sFileNames[1]);

                    // BuildDrawingInfo sets g_dSTORE, g_dDISTB, _iIFL and g_dScaleFactor, which
                    // the profile and wedge builders use to place points, so it must succeed
                    // first.
                    if (BuildDrawingInfo() == false)
                        return false;

                    // The returned index is the last line the profile scan reached; wedge parsing
                    // starts just after it. Zero means no profile header was found, so wedges are
                    // skipped.
                    int iIndex = BuildListOfProfiles();

                    if(iIndex > 0)
                        BuildWedgeInfo(iIndex);
                }
                else
                {
                    return false;
                }

                // This extension check runs after all P01 data is loaded, so a wrong P03 name
                // returns false with the P01 results still in place.
                if (sFileNames[0].ToUpper().EndsWith("P03"))
                {
                    ReadP03Files(sFileNames[0]);
                    BuildPlotParamsInfo();
                }
                else
                {
                    return false;
                }
            }
            catch (Exception ex)
            {
                Console.WriteLine(ex.Message);
                Console.WriteLine(ex.StackTrace);
                return false;
            }
            return true;
        }

        /// <summary>
        /// Builds lines from input file.
        /// </summary>
        /// <param name="sFileName">File to parse</param>
        /// <returns></returns>
        public static void ReadP03Files(string sFileName)
        {
            // The cache is cleared before reading, so a read that fails partway leaves only the
            // lines read so far.
            g_arrlstP03FileLines.Clear();
            if (!File.Exists(sFileName))
            {
            }
            try
            {
                using (StreamReader sr = new StreamReader(sFileName))
                {
                    String line = string.Empty;
                    // ReadLine strips line endings, so stored lines hold only their characters;
                    // their lengths are what the P01 layout tests compare against.
                    while ((line = sr.ReadLine()) != null)
                    {
                        g_arrlstP03FileLines.Add(line);
                    }
                }
            }
            catch (Exception e)
            {
                // Read errors are only written to the console; the caller still goes on to parse
                // whatever was cached.
                Console.WriteLine(e.Message + "while reading file " + sFileName);
                Console.WriteLine(e.StackTrace);
            }
        }

        /// <summary>
        /// Builds the plot parameters that are stored in the first record of the P03 file.
        /// </summary>
        public static void BuildPlotParamsInfo()
        {
            g_lstPlotParams.Clear();
            // This indexing sits outside the try, so an empty P03 cache throws to the caller,
            // where OpenAndReadFiles catches it and returns false.
            string sLine = g_arrlstP03FileLines[0].ToString();
            try
            {
                // Layout of the first P03 line: three 5-character ints, then a 10-character
                // double, for 25 characters in all.
                int[] intlengths = { 5, 5, 5, 10 };
                string[] strDataTypes = { "I", "I", "I", "F" };
                int iLine = 0;
                if (ParseLine(sLine, iLine, intlengths, strDataTypes, ref g_lstPlotParams, true, 99, 1))
                {
                    // Load some main variables that are used globally.
                    DrawingRoutines._iNSS2 = (int)g_lstPlotParams[3];
                    // Slots 3 and 4 are the first two ints and slot 6 is the double; the third int
                    // in slot 5 is parsed but not stored.
                    DrawingRoutines._iNSS3 = (int)g_lstPlotParams[4];
                    DrawingRoutines.g_dSIZE = 1.0;          // Assume size of 1"
                    DrawingRoutines.g_dXNN = (double)g_lstPlotParams[6];
                }
            }
            catch(Exception e)
            {
                Console.WriteLine("Failed to build plot information " + e.Message);
            }
        }

        /// <summary>
        /// Called to build the border data from a specific row found in the P01 file
        /// </summary>
        /// <param name="sLine"></param>
        /// <param name="iLine"></param>
        /// <returns></returns>
        public static bool BuildBorderValues(string sLine, int iLine)
        {
            try
            {
                int[] intlengths = { 9, 9, 9, 9, 9, 9, 5, 4, 4, 4 };
                string[] strDataTypes = { "F", "F", "F", "F", "F", "F", "I", "I", "I", "I" };

                if (ParseLine(sLine, iLine, intlengths, strDataTypes, ref g_lstBorderValues, true, 99, 1))
                {
                    // Slots 3–8 hold the six doubles and slots 9–12 the four ints, in field order.
                    // _iIFL and g_dDISTB set here later decide whether profile and wedge X values
                    // are mirrored.
                    DrawingRoutines.g_dDISTB = (double)g_lstBorderValues[3];
                    DrawingRoutines.g_dXNS = (double)g_lstBorderValues[4];
                    DrawingRoutines.g_dSTH = (double)g_lstBorderValues[5];
                    DrawingRoutines.g_dSTL = (double)g_lstBorderValues[6];
                    DrawingRoutines.g_dScaleFactor = (double)g_lstBorderValues[7];
                    DrawingRoutines.g_dASCL = (double)g_lstBorderValues[8];
                    DrawingRoutines._iIW = (int)g_lstBorderValues[9];
                    DrawingRoutines._iIFL = (int)g_lstBorderValues[10];
                    DrawingRoutines._iNF = (int)g_lstBorderValues[11];
                    DrawingRoutines._iNL = (int)g_lstBorderValues[12];
                }
                else
                    return false;
            }
            catch (Exception e)
            {
                Console.WriteLine("Failed to build border information " + e.Message);
                return false;
            }
            return true;
        }

        /// <summary>
        /// This routine loops over the p01 lines, checks for the wedge stratum value
        /// and counts it plus 1 when encoutered.
        /// </summary>
        /// <returns></returns>
        public static int GetWedgeCount()
        {
            int iCount = 0; int iIndex = 1;

            try
            {
                string sLine = string.Empty;
                foreach (string line in g_arrlstP01FileLines)
                {
                    iIndex++;
                    if (iIndex > 8)
                    {
                        // A line counts when its first three characters are not all blank; shorter
                        // lines are tested on what they have.
                        sLine = line.Substring(0, Math.Min(3, line.Length)).Trim();

                        if (sLine != null && !sLine.Equals(string.Empty))
                            iCount++;
                    }
                }
            }
            catch (Exception ex)
            {
                Console.WriteLine(ex.Message);
                Console.WriteLine(ex.StackTrace);
            }
            return iCount;
        }

        /// <summary>
        /// Builds lines from input file.
        /// </summary>
        /// <param name="sFileName">File to parse</param>
        /// <returns></returns>
        public static void ReadP01File(string sFileName)
        {
            // Same caching rule as ReadP03Files: cleared first, and read errors are only logged.
            g_arrlstP01FileLines.Clear();
            if (!File.Exists(sFileName))
            {
            }
            try
            {
                using (StreamReader sr = new StreamReader(sFileName))
                {
                    String line = string.Empty;
                    while ((line = sr.ReadLine()) != null)
                    {
                        g_arrlstP01FileLines.Add(line);
                    }
                }
            }
            catch (Exception e)
            {
                Console.WriteLine(e.Message + "while reading file " + sFileName);
                Console.WriteLine(e.StackTrace);
            }
        }

        /// <summary>
        /// Called to build the boring locations
        /// </summary>
        /// <param name="sLine"></param>
        /// <param name="iLine"></param>
        /// <returns></returns>
        public static bool BuildBoringLocations(string sLine, int iLine)
        {
            try
            {
                // Layout of the boring-location line: a 10-character int and two 10-character
                // doubles, 30 characters in all. BuildListOfProfiles looks for the same layout
                // when it hunts for the profile header.
                int[] intlengths = { 10, 10, 10 };
                string[] strDataTypes = { "I", "F", "F" };

                // Slot 3 is the int and slots 4 and 5 the doubles.
                if (ParseLine(sLine, iLine, intlengths, strDataTypes, ref g_lstBoringLoc, true, 99, 1))
                {
                    DrawingRoutines._iLSTNO = (int)g_lstBoringLoc[3];
                    DrawingRoutines.g_dBoringLocation1 = (double)g_lstBoringLoc[4];
                    DrawingRoutines.g_dBoringLocation2 = (double)g_lstBoringLoc[5];
                }
                else
                {
                    return false;
                }
            }
            catch (Exception e)
            {
                Console.WriteLine("Failed to build border information " + e.Message);
                return false;
            }
            return true;
        }

        /// <summary>
        /// This routine will parse a single line from the P01 file and build an 
        /// array called WedgeBoxData
        /// </summary>
        /// <param name="sLine"></param>
        /// <param name="iLine"></param>
        /// <returns></returns>
        public static bool BuildWedgeBoxData(string sLine, int iLine)
        {
            try
            {
                // Layout: a 3-character int, eight 8-character doubles and a 5-character double,
                // so a wedge-box line needs at least 72 characters or it fails the whole P01
                // build.
                int[] intlengths = { 3, 8, 8, 8, 8, 8, 8, 8, 8, 5 };
                string[] strDataTypes = { "I", "F", "F", "F", "F", "F", "F", "F", "F", "F" };
                ArrayList alWedgeBox = new ArrayList();

                // A line containing either of these patterns is treated as handled and adds
                // nothing, so it never reaches the parser.
                if (sLine.Contains("        .0090000000") || sLine.Contains("       0.0090000000"))
                    return true;

                if (ParseLine(sLine, iLine, intlengths, strDataTypes, ref alWedgeBox, true, 99, 1))
                {
                    // Each accepted line adds its own list, so the order of g_alWBListOfList
                    // follows file order.
                    g_alWBListOfList.Add(alWedgeBox);
                }
                else
                {
                    Console.WriteLine("Invalid Wedge Data Encountered.");
                    return false;
                }
            }
            catch (Exception e)
            {
                Console.WriteLine("Failed to build wedge box information " + e.Message);
                return false;
            }
            return true;
        }

        /// <summary>
        /// This routine will parse a single line from the P01 file and build an 
        /// array called 
        /// </summary>
        /// <param name="sLine"></param>
        /// <param name="iLine"></param>
        /// <returns></returns>
        public static bool BuildSoilInfo(string sLine, int iLine)
        {
            try
            {
                // Widths sum to exactly 67, matching the line-length test in BuildDrawingInfo that
                // selects soil rows. The 3-character text field sits between the first and second
                // doubles.
                int[] intlengths = { 8, 3, 8, 8, 8, 8, 8, 8, 8 };
                string[] strDataTypes = { "F", "A", "F", "F", "F", "F", "F", "F", "F" };
                ArrayList alSoilInfo = new ArrayList();

                if (ParseLine(sLine, iLine, intlengths, strDataTypes, ref alSoilInfo, true, 99, 1))
                {
                    g_lstSoilInfo.Add(alSoilInfo);
                }
                else
                    return false;
            }
            catch (Exception e)
            {
                Console.WriteLine("Failed to build soil information " + e.Message);
                return false;
            }
            return true;
        }

        /// <summary>
        /// This routine will parse a single line from the P01 file and build an 
        /// array called 
        /// </summary>
        /// <param name="sLine"></param>
        /// <param name="iLine"></param>
        /// <returns></returns>
        public static bool BuildCrossOverPoints(string sLine, int iLine)
        {
            try
            {
                // Seven 11-character doubles sum to 77, the length BuildDrawingInfo uses to pick
                // crossover lines; the operation slot here holds 85 rather than 99.
                int[] intlengths = { 11, 11, 11, 11, 11, 11, 11 };
                string[] strDataTypes = { "F", "F", "F", "F", "F", "F", "F" };
                ArrayList alCrossOverPoints = new ArrayList();

                if (ParseLine(sLine, iLine, intlengths, strDataTypes, ref alCrossOverPoints, true, 85, 1))
                {
                    g_lstCrossOverPoints.Add(alCrossOverPoints);
                }
                else
                    return false;
            }
            catch (Exception e)
            {
                Console.WriteLine("Fail to build cross over information " + e.Message);
                return false;
            }
            return true;
        }

        /// <summary>
        /// Cycles through file to build various informations
        /// </summary>
        /// <returns></returns>
        public static bool BuildDrawingInfo()
        {
            int iIndex = 0;

            try
            {
                // Make sure all of the collections are cleared out.
                g_lstBorderValues.Clear();
                // All P01-derived collections are emptied before the walk, so a failed rebuild
                // leaves only what was parsed up to the failing line.
                g_lstTitleBlockLabels.Clear();
                g_lstBoringLoc.Clear();
                g_alWBListOfList.Clear();
                g_lstSoilInfo.Clear();
                g_lstCrossOverPoints.Clear();
                CrossOverPoints.Clear();
                g_lstWedgeObjs.Clear();

                int iWedgeCount = 0;
                // Records are found purely by zero-based position: 0 border, 1 unused, 2–7 title
                // labels, 8 boring locations, 9 store value, and from 9 on, wedge-box, soil and
                // crossover lines. Any failing builder stops the walk with false.
                foreach (string line in g_arrlstP01FileLines)
                {
                    switch (iIndex)
                    {
                        case 0:
                            // Build Border Values
                            if (BuildBorderValues(line, iIndex) == false)
                                return false;
                            break;
                        case 2:
                        case 3:
                        case 4:
                        case 5:
                        case 6:
                        case 7:
                            // Add Title Blocks
                            if (!string.IsNullOrEmpty(line))
                            {
                                g_lstTitleBlockLabels.Add(line);
                            }
                            break;
                        // If this line cannot be parsed as int, double, double, the build fails.
                        case 8:
                            // Build Boring Locations
                            if (BuildBoringLocations(line, iIndex) == false)
                                return false;
                            break;
                        default:
                            {
                                // One line can feed more than one builder: a line whose first
                                // three characters parse as an int goes to BuildWedgeBoxData and
                                // may also match a length test below.
                                if (iIndex > 8)
                                {
                                    iWedgeCount = 0;
                                    // int.TryParse rejects an all-blank prefix, so lines that
                                    // start with three spaces never reach the wedge-box parser.
                                    if (int.TryParse(line.Substring(0, Math.Min(3, line.Length)), out iWedgeCount))
                                    {
                                        if (BuildWedgeBoxData(line, iIndex) == false)
                                            return false;
                                    }

                                    // Soil and crossover rows are told apart only by exact length:
                                    // 67 characters for soil, 77 for crossovers.
                                    if (line.Length == 67)              // Soil Info
                                    {
                                        if (BuildSoilInfo(line, iIndex) == false)
                                            return false;
                                    }
                                    else if (line.Length == 77)         // Cross Over Points Info
                                    {
                                        if (BuildCrossOverPoints(line, iIndex) == false)
                                            return false;
                                    }
                                }
                                break;
                            }
                    }

                    if (iIndex == 9)
                    {
                        if (ReadStoreInfo(line) == false)
                            return false;
                    }
                    
                    
                    iIndex++;
                }

                // Only the double values are taken; the marker and the op/type ints in slots 0–2
                // are filtered out by the type test.
                List<double> lstDblXYCoords = new List<double>();
                foreach (ArrayList alCoords in g_lstCrossOverPoints)
                {
                    foreach (object value in alCoords)
                    {
                        if (value is double)
                            lstDblXYCoords.Add((double)value);
                    }
                }

                // Doubles are paired in sequence across lines, and each crossover line holds seven
                // of them. Example: two lines give 14 doubles and 7 points, the fourth point
                // pairing the last value of line one with the first of line two. A leftover odd
                // value is dropped.
                iIndex = 0;
                for (; iIndex + 1 < lstDblXYCoords.Count; iIndex += 2)
                {
                    MicroStationDGN.Point3d new_Point3d = new MicroStationDGN.Point3d();
                    new_Point3d.X = lstDblXYCoords[iIndex];
                    new_Point3d.Y = lstDblXYCoords[iIndex + 1];
                    CrossOverPoints.Add(new_Point3d);
                }
            }
            catch (Exception e)
            {
                Console.WriteLine(e.Message + "Fail to build drawing information ");
                Console.WriteLine(e.StackTrace);
                return false;
            }
            return true;
        }

        /// <summary>
        /// This routine will parse a line in the P01 file to find the SToRE value.  The 
        /// index of this value differs from other record type and must be found using
        /// hardcoded information.
        /// </summary>
        /// <param name="sReadLine"></param>
        /// <returns></returns>
        public static bool ReadStoreInfo(string sReadLine)
        {
            // Reads the first 10 characters of the line as a double.
            int[] intlengths = { 10 };
            string[] strDataTypes = { "F" };
            ArrayList alStoreValue = new ArrayList();
            if (ParseLine(sReadLine, 0, intlengths, strDataTypes, ref alStoreValue, true, 99, 1))
            {
                if (alStoreValue.Count > 0)
                {
                    // Slot 3 holds the parsed double. g_dSTORE is subtracted from every profile
                    // and wedge Y, so this must run before those builders.
                    DrawingRoutines.g_dSTORE = (double)alStoreValue[3];
                }
            }
            else
                return false;
            return true;
        }

        /// <summary>
        /// Builds a list of profiles, where each profile is a number of Point3d's in an array.
        /// Each Point3d array is a number of Point3d values describing a profile.
        /// </summary>
        /// <returns></returns>
        private static int BuildListOfProfiles()
        {
            g_listOfProfiles.Clear();
            int iIndex = 0;
            int iHeader = 0;
            int iPrints = 0;
            double dTotalWedgeWeight = 0;
            double dWeightWedges = 0;
            // Find data
            string sLine;
            foreach (object obj in g_arrlstP01FileLines)
            {
                sLine = (string)obj;
                int[] intlengths = { 10, 10, 10 };
                string[] strDataTypes = { "I", "F", "F" };
                ArrayList alWedgeBox = new ArrayList();
                if (ParseLine(sLine, iIndex, intlengths, strDataTypes, ref alWedgeBox, true, 99, 1))
                {
                    if (alWedgeBox.Count == 6)
                    {
                        if (alWedgeBox[3] is int)
                        {
                            iPrints = (int)alWedgeBox[3];       // J
                            // The second pass treats this line as the first profile header.
                            iHeader = iIndex + 1;

                            if (alWedgeBox[4] is double && alWedgeBox[5] is double)
                            {
                                dTotalWedgeWeight = (double)alWedgeBox[4];
                                dWeightWedges = (double)alWedgeBox[5];
                            }
                            break;
                        }
                    }
                }
                iIndex++;
            }

            // iHeader is at least 1 once a match is found, so 0 here means no line fitted the
            // layout; a profile count of 0 also stops the build.
            if (iHeader == 0 || iPrints == 0)
            {
                return 0;
            }

            iIndex = 0;
            int iWedgesInArray = 0;
            int iWedgeCount = 0;
            List<MicroStationDGN.Point3d> listTemp = new List<MicroStationDGN.Point3d>();
            foreach (object obj in g_arrlstP01FileLines)
            {
                sLine = (string)obj;

                try
                {
                    // A header line must hold only an integer point count once trimmed; anything
                    // else ends the scan.
                    if (iIndex == iHeader)
                    {
                        if (!int.TryParse(sLine.Trim(), out iWedgesInArray))
                        {
                            break;      // No more P01 information to parse.
                        }
                        iWedgeCount = 0;
                        listTemp = new List<MicroStationDGN.Point3d>();
                    }
                    else if (iIndex > iHeader)
                    {
                        // Point lines need two 10-character doubles. Lines that fail to parse are
                        // skipped without being counted and without ending the profile.
                        int[] intlengths = { 10, 10 };
                        string[] strDataTypes = { "F", "F" };
                        ArrayList alCoords = new ArrayList();
                        if (ParseLine(sLine, iIndex, intlengths, strDataTypes, ref alCoords, true, 99, 1))
                        {
                            iWedgeCount++;
                            MicroStationDGN.Point3d newPoint = new MicroStationDGN.Point3d();
                            newPoint.X = (double)alCoords[3];
                            // Y is shifted down by g_dSTORE. When _iIFL is below 3, X becomes
                            // g_dDISTB − X; for example, with DISTB 100 a file X of 30 is drawn at
                            // 70.
                            newPoint.Y = (double)alCoords[4] - DrawingRoutines.g_dSTORE;
                            if (DrawingRoutines._iIFL < 3)
                                newPoint.X = DrawingRoutines.g_dDISTB - newPoint.X;
                            listTemp.Add(newPoint);

                            if (iWedgeCount == iWedgesInArray)
                            {
                                iHeader = iIndex + 1;
                                g_listOfProfiles.Add(listTemp.ToArray());

                                if (g_listOfProfiles.Count == iPrints + 1)  // Ends with JPrints + blank line
                                {
                                    break;  // No more P01 information to parse.
                                }
                            }
                        }
                    }
                    iIndex++;
                }
                catch(Exception)
                { }
            }

            // After the normal stop this is the index of the final profile's last point line,
            // because the break skips the increment. BuildWedgeInfo starts reading on the line
            // after it.
            return iIndex;
        }


        /// <summary>
        /// D03 Wedge basic code.  NOT A FORCE WEDGE.  D03 files do not contain Force Wedges.
        /// 
        /// Builds wedge information from P01 file.  
        /// 
        /// PW_STRATUM(X(1)):  The printwedge stratum #
        /// PASS(X(1)):        The "pass" type of printwedge, 1(concave rock side), 0(for reg scale), or other
        /// Wedge number of point, then the X and Y cordinates
        /// Centroid: XXP and YYP which are the cordinates of the first point in the wedge not the centroid.
        /// </summary>
        /// <param name="iStartIndex"></param>
        public static void BuildWedgeInfo(int iStartIndex)
        {
            // Runs a two-state scan over lines after iStartIndex. While no wedge is open, it reads
            // a header (5-character int stratum, 8-character double PASS). While a wedge is open,
            // it reads 10+10 character X/Y lines until stratum + 1 points are in. It then adds one
            // computed point and stores the wedge. Any exception ends the scan quietly, keeping
            // wedges already stored.
            int iIndex = 0;
            int iWedgeCount = 0;
            bool bWedgeInfo = false;
            WedgeInfo wi = null;
            try
            {
                foreach (string line in g_arrlstP01FileLines)
                {
                    if (iIndex > iStartIndex)
                    {
                        if (!bWedgeInfo)
                        {
                            int[] iWedgelengths = { 5, 8 };
                            string[] sWedgeDataTypes = { "I", "F" };
                            ArrayList alWedgeInfo = new ArrayList();
                            // Only header search passes over lines of 72 or more characters; once
                            // a wedge is open, every line is tried as a point.
                            if (line.Length >= 72)      // Force wedges pass this method, so I have to hack this method a little.
                                continue;
                            // Lines shorter than 13 characters or not matching int, double are
                            // skipped while searching for a header.
                            if (ParseLine(line, iIndex, iWedgelengths, sWedgeDataTypes, ref alWedgeInfo, true, 99, 1))
                            {
                                if (alWedgeInfo.Count > 0)
                                {
                                    // A stratum above 44 ends the whole scan, not just this wedge.
                                    if((int)alWedgeInfo[3] > 44) // Wedge stratum has to be less than (or equal to) 44
                                        return;
                                    // The number of points read for the wedge is the stratum value
                                    // plus one. Example: stratum 2 reads three point lines.
                                    iWedgeCount = (int)alWedgeInfo[3] + 1;
                                    bWedgeInfo = true;
                                    wi = new WedgeInfo();
                                    wi.PW_STRATUM = (int)alWedgeInfo[3];
                                    wi.PASS = (double)alWedgeInfo[4];
                                }
                            }
                        }
                        else
                        {
                            ArrayList alWedgeInfo = new ArrayList();
                            int[] iWedgelengths = { 10, 10 };
                            string[] sWedgeDataTypes = { "F", "F" };

                            // A point line that fails to parse is skipped, and the wedge stays
                            // open.
                            if (ParseLine(line, iIndex, iWedgelengths, sWedgeDataTypes, ref alWedgeInfo, true, 99, 1))
                            {
                                // JJJ XXXXXXXXX
                                MicroStationDGN.Point3d newPoint = new MicroStationDGN.Point3d();

                                newPoint.X = (double)alWedgeInfo[3];
                                newPoint.Y = (double)alWedgeInfo[4] - DrawingRoutines.g_dSTORE;

                                // Uses the same mirroring as the profiles, applied to the file X.
                                // Y has already been shifted by g_dSTORE.
                                if (DrawingRoutines._iIFL < 3)
                                    newPoint.X = DrawingRoutines.g_dDISTB - (double)alWedgeInfo[3];

                                wi.WedgePoints.Add(newPoint);

                                // The last point must be calculated.  The file does not give the last X and Y values
                                if (wi.WedgePoints.Count >= iWedgeCount)
                                {
                                    // The added point keeps the last X and raises Y by 0.3 ×
                                    // g_dScaleFactor. Example: last point (50, 10) with a scale of
                                    // 2 gives (50, 10.6).
                                    MicroStationDGN.Point3d tempPoint = DrawingRoutines.PointXY(newPoint.X, newPoint.Y + .3 * DrawingRoutines.g_dScaleFactor);
                                    wi.WedgePoints.Add(tempPoint);
                                    // Closing the wedge sends the next line back to header search.
                                    bWedgeInfo = false;
                                    g_lstWedgeObjs.Add(wi);
                                }
                            }
                        }
                    }
                    iIndex++;
                }
            }
            catch (Exception)
            { }
        }

        /// <summary>
        /// Force code.  Force wedges will fail
        /// 
        /// Builds wedge information from P01 file.  
        /// 
        /// PW_STRATUM(X(1)):  The printwedge stratum #
        /// PASS(X(1)):        The "pass" type of printwedge, 1(concave rock side), 0(for reg scale), or other
        /// Wedge number of point, then the X and Y cordinates
        /// Centroid: XXP and YYP which are the cordinates of the first point in the wedge not the centroid.
        /// </summary>
        /// <param name="iStartIndex"></param>
        public static void BuildForcesInfo(int iStartIndex)
        {
            // Uses the same header/point scan and extra final point as BuildWedgeInfo, except that
            // lines of 72 or more characters are tried as headers rather than passed over. Results
            // go into the same g_lstWedgeObjs list.
            int iIndex = 0;
            int iWedgeCount = 0;
            bool bWedgeInfo = false;
            WedgeInfo wi = null;
            try
            {
                foreach (string line in g_arrlstP01FileLines)
                {
                    if (iIndex > iStartIndex)
                    {
                        if (!bWedgeInfo)
                        {
                            int[] iWedgelengths = { 5, 8 };
                            string[] sWedgeDataTypes = { "I", "F" };
                            ArrayList alWedgeInfo = new ArrayList();
                            if (ParseLine(line, iIndex, iWedgelengths, sWedgeDataTypes, ref alWedgeInfo, true, 99, 1))
                            {
                                if (alWedgeInfo.Count > 0)
                                {
                                    // As in BuildWedgeInfo, a stratum above 44 stops the whole
                                    // scan.
                                    if ((int)alWedgeInfo[3] > 44) // Wedge stratum has to be less than (or equal to) 44
                                        return;
                                    iWedgeCount = (int)alWedgeInfo[3] + 1;
                                    bWedgeInfo = true;
                                    wi = new WedgeInfo();
                                    wi.PW_STRATUM = (int)alWedgeInfo[3];
                                    wi.PASS = (double)alWedgeInfo[4];
                                }
                            }
                        }
                        else
                        {
                            ArrayList alWedgeInfo = new ArrayList();
                            int[] iWedgelengths = { 10, 10 };
                            string[] sWedgeDataTypes = { "F", "F" };

                            if (ParseLine(line, iIndex, iWedgelengths, sWedgeDataTypes, ref alWedgeInfo, true, 99, 1))
                            {
                                // JJJ XXXXXXXXX
                                MicroStationDGN.Point3d newPoint = new MicroStationDGN.Point3d();

                                newPoint.X = (double)alWedgeInfo[3];
                                newPoint.Y = (double)alWedgeInfo[4] - DrawingRoutines.g_dSTORE;

                                if (DrawingRoutines._iIFL < 3)
                                    newPoint.X = DrawingRoutines.g_dDISTB - (double)alWedgeInfo[3];

                                wi.WedgePoints.Add(newPoint);

                                // The last point must be calculated.  The file does not give the last X and Y values
                                if (wi.WedgePoints.Count >= iWedgeCount)
                                {
                                    // The added point is built exactly as in BuildWedgeInfo: the
                                    // last X with Y raised by 0.3 × g_dScaleFactor.
                                    MicroStationDGN.Point3d tempPoint = DrawingRoutines.PointXY(newPoint.X, newPoint.Y + .3 * DrawingRoutines.g_dScaleFactor);
                                    wi.WedgePoints.Add(tempPoint);
                                    bWedgeInfo = false;
                                    g_lstWedgeObjs.Add(wi);
                                }
                            }
                        }
                    }
                    iIndex++;
                }
            }
            catch (Exception)
            { }
        }
    }

    /// <summary>
    /// Plain X/Y holder whose properties read and write two doubles without checks.
    /// </summary>
    class WedgePoints
    {
        private double dX;
        private double dY;

        public double XCord { get { return dX; } set { dX = value; } }
        public double YCord { get { return dY; } set { dY = value; } }
    }
}
