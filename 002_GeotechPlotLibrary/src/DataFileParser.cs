/*
 * Reads a fixed-width plot data file into a list of records and gives each record a drawing
 * operation. OpenAndReadFile loads every line, parses the first as a header and then walks the
 * rest with ParseLine, using the pattern that matches each field layout. Some record codes pull in
 * the lines that follow them: wedge data, text strings and boring entries. Each record is an
 * ArrayList whose slot 0 holds the operation and whose slots 1 and 2 hold the operation and type
 * codes. Those two codes are turned into a DrawingOperation in a final pass, after every line has
 * been read.
 */
using System;
using System.Linq;
using System.Text;
using System.IO;
using System.Collections;
using System.Windows.Forms;

namespace GeotechPlotLibrary
{
    class DataFileParser
    {
        /// <summary>
        /// Enum values are the codes stored in slot 0 of each record. UndeterminedOperation is the
        /// placeholder that ParseLine writes there before the final mapping pass, and Error (0) is
        /// what the mapping returns for any code pair it does not recognise.
        /// </summary>
        public enum DrawingOperation
        {
            FlowSlideProfile = 101, FlowSlideBorder = 102,
            TitleText1 = 103, TitleText2 = 104,

            Header = 99, BoringEntry = 98, Profiles = 97, Border = 96,
            PhreaticSurface = 95, GeneralNotesAndLocation = 94,
            HorizontalScale = 93, RightVerticalScale = 92,
            LeftVerticalScale = 91, WedgesAndCircles = 90,
            LocationOfDataBoxAndData = 89,
            BoringLogLocationAndPlotVertical = 88,
            SoilPropertiesInStrata = 87, StandardNotes = 86,
            CrossOverPoints = 85, GeneralNotes = 84, Arrowheads = 83,
            SoilPropertiesTable = 82, WedgeData = 81, TextString = 80,
            WedgeDataLine = 79, SkipLine = 78, EndProgram = 77,
            UndeterminedOperation = 76,
            Error = 0
        };

        /// <summary>
        /// Joins the values with the delimiter between them, never before the first or after the
        /// last; for example {1, 2, 3} with "," gives "1,2,3". An empty array gives an empty
        /// string.
        /// </summary>
        static string ArrayToString(int[] oArray, string sDelimiter)
        {
            System.Text.StringBuilder sb = new System.Text.StringBuilder();
            for (int i = 0; i < oArray.Length; i++)
            {
                if (i == 0)
                {
                    sb.Append(oArray[i].ToString());
                }
                else
                {
                    sb.Append(string.Format("{0}{1}", sDelimiter, oArray[i].ToString()));
                }
            }

            return sb.ToString();
        }
        /// <summary>
        /// Same joining as the int overload, applied to strings.
        /// </summary>
        static string ArrayToString(string[] oArray, string sDelimiter)
        {
            System.Text.StringBuilder sb = new System.Text.StringBuilder();
            for (int i = 0; i < oArray.Length; i++)
            {
                if (i == 0)
                {
                    sb.Append(oArray[i].ToString());
                }
                else
                {
                    sb.Append(string.Format("{0}{1}", sDelimiter, oArray[i].ToString()));
                }
            }

            return sb.ToString();
        }
        /// <summary>
        /// Same joining for doubles; ToString here uses the current culture, while the parser reads
        /// numbers with the invariant culture.
        /// </summary>
        public static string ArrayToString(double[] oArray, string sDelimiter)
        {
            System.Text.StringBuilder sb = new System.Text.StringBuilder();
            for (int i = 0; i < oArray.Length; i++)
            {
                if (i == 0)
                {
                    sb.Append(oArray[i].ToString());
                }
                else
                {
                    sb.Append(string.Format("{0}{1}", sDelimiter, oArray[i].ToString()));
                }
            }

            return sb.ToString();
        }
        /// <summary>
        /// Same joining for an ArrayList, calling each element's own ToString.
        /// </summary>
        public static string ArrayListToString(ArrayList alArray, string sDelimiter)
        {
            System.Text.StringBuilder sb = new System.Text.StringBuilder();
            for (int i = 0; i < alArray.Count; i++)
            {
                if (i == 0)
                {
                    sb.Append(alArray[i].ToString());
                }
                else
                {
                    sb.Append(string.Format("{0}{1}", sDelimiter, alArray[i].ToString()));
                }
            }

            return sb.ToString();
        }

        private static bool ParseLine(string sDataLine, int iLineNumber,
            int[] iLengths, string[] sTypes, ref ArrayList alValues,
            bool bErrorOnOverRun, int iOperation, int iType)
        {
            // The widths and the type codes must pair one to one; otherwise nothing is parsed and
            // alValues is left untouched.
            if (iLengths.Length != sTypes.Length)
            {
                return false;
            }
            alValues.Clear();

            // Slot 0 is reserved for the DrawingOperation, which is filled in later by
            // OpenAndReadFile.
            alValues.Add(DrawingOperation.UndeterminedOperation);
            // Explicit codes are inserted into slots 1 and 2 only when both are positive. Record
            // lines pass 0, 0 because their own first two fields are the codes.
            if (iOperation > 0 && iType > 0)
            {
                alValues.Add(iOperation);
                alValues.Add(iType);
            }

            int iIndex = 0;
            for (int i = 0; i < iLengths.Length; i++)
            {
                string sNewValue = string.Empty;

                try
                {
                    // When overrun is allowed, a field that starts past the end of the line
                    // becomes "0".
                    if (iIndex >= sDataLine.Length && bErrorOnOverRun == false)
                    {
                        sNewValue = "0";
                    }
                    else
                    {
                        // Substring throws if the field runs past the end of the line, so a partly
                        // present last field goes to the catch below.
                        sNewValue = sDataLine.Substring(iIndex, iLengths[i]);
                    }
                }
                catch
                {
                    if (bErrorOnOverRun == false)
                    {
                        sNewValue = "0";
                    }
                    else
                    {
                        MessageBox.Show("Error:  data line, pattern mismatch.");
                        return false;
                    }
                }

                // The offset advances by the full width even for defaulted fields, so the later
                // fields keep their column positions.
                iIndex += iLengths[i];

                double dTemp = 0.0;
                int iTemp = 0;
                switch (sTypes[i])
                {
                    case "F":
                        // Float style with the invariant culture accepts surrounding spaces, a
                        // point decimal and an exponent. An all-blank field fails to parse.
                        if (!double.TryParse(sNewValue, System.Globalization.NumberStyles.Float, System.Globalization.CultureInfo.InvariantCulture, out dTemp))
                        {
                            // A field that fails to convert is skipped rather than stored. The
                            // final count check then fails, so the line is rejected.
                            continue;
                        }
                        alValues.Add(dTemp);
                        break;
                    case "I":
                        // The default int parse allows surrounding spaces, so a field of " 5"
                        // gives 5, while a blank field fails as above.
                        if (!int.TryParse(sNewValue, out iTemp))
                        {
                            continue;
                        }
                        alValues.Add(iTemp);
                        break;
                    case "A":
                        // Text fields are kept exactly as cut, padding included.
                        alValues.Add(sNewValue);
                        break;

                    default:
                        return false;
                }
            }

            // The count check confirms that every field was stored. For example, the 14-field
            // record pattern must give 15 entries (the slot-0 placeholder plus 14), and the
            // 10-field header with codes 99 and 1 must give 13.
            if (iOperation > 0 && iType > 0)
            {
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

        /// <summary>
        /// Maps an operation and type code pair to a DrawingOperation by checking the pairs in
        /// order; for example (5, 8) gives WedgeData and (9, 9) gives EndProgram.
        /// </summary>
        public static DrawingOperation DrawingOperationFromOpAndType(int iOperation, int iType)
        {
            #region Operations

            if ((iOperation == 1) && (iType == 1))
            {
                return DrawingOperation.Profiles;
            }

            if ((iOperation == 1) && (iType == 3))
            {
                return DrawingOperation.Border;
            }

            if ((iOperation == 2) && (iType == 1))
            {
                return DrawingOperation.PhreaticSurface;
            }

            if ((iOperation == 5) && (iType == 2))
            {
                return DrawingOperation.GeneralNotesAndLocation;
            }

            if ((iOperation == 5) && (iType == 3))
            {
                return DrawingOperation.HorizontalScale;
            }

            if ((iOperation == 5) && (iType == 4))
            {
                return DrawingOperation.RightVerticalScale;
            }

            if ((iOperation == 5) && (iType == 5))
            {
                return DrawingOperation.LeftVerticalScale;
            }

            if ((iOperation == 5) && (iType == 6))
            {
                return DrawingOperation.WedgesAndCircles;
            }

            if ((iOperation == 5) && (iType == 7))
            {
                return DrawingOperation.LocationOfDataBoxAndData;
            }

            if ((iOperation == 5) && (iType == 8))
            {
                return DrawingOperation.WedgeData;
            }

            if ((iOperation == 6) && (iType == 1))
            {
                return DrawingOperation.BoringLogLocationAndPlotVertical;
            }

            if ((iOperation == 6) && (iType == 2))
            {
                return DrawingOperation.SoilPropertiesInStrata;
            }

            if ((iOperation == 6) && (iType == 3))
            {
                return DrawingOperation.StandardNotes;
            }

            if ((iOperation == 6) && (iType == 4))
            {
                return DrawingOperation.CrossOverPoints;
            }

            if ((iOperation == 6) && (iType == 5))
            {
                return DrawingOperation.GeneralNotes;
            }

            if ((iOperation == 6) && (iType == 6))
            {
                return DrawingOperation.Arrowheads;
            }

            if ((iOperation == 6) && (iType == 7))
            {
                return DrawingOperation.SoilPropertiesTable;
            }

            // Codes 99, 98, 80 and 79 match on the operation alone, so any type code is accepted
            // with them. These are the codes that OpenAndReadFile assigns to the header, boring,
            // text and wedge-data lines.
            if (iOperation == 99)
            {
                return DrawingOperation.Header;
            }

            if (iOperation == 98)
            {
                return DrawingOperation.BoringEntry;
            }

            if (iOperation == 80)
            {
                return DrawingOperation.TextString;
            }

            if (iOperation == 79)
            {
                return DrawingOperation.WedgeDataLine;
            }

            if ((iOperation == 9) && (iType == 8))
            {
                return DrawingOperation.SkipLine;
            }

            if ((iOperation == 9) && (iType == 9))
            {
                return DrawingOperation.EndProgram;
            }

            #endregion
            // Any pair not matched above, including (0, 0), maps to Error.
            return DrawingOperation.Error;
        }

        /// <summary>
        /// Returns a display name for each operation; FlowSlide and TitleText values have no case
        /// and fall to the default.
        /// </summary>
        public static string GetOperationName(DrawingOperation doType)
        {
            switch (doType)
            {
                case DrawingOperation.Arrowheads: return "Arrowheads";
                case DrawingOperation.Border: return "Border";
                case DrawingOperation.BoringEntry: return "Boring Entry";
                case DrawingOperation.BoringLogLocationAndPlotVertical:
                    return "Boring Log Location";
                case DrawingOperation.CrossOverPoints: return "Crossover Points";
                case DrawingOperation.Error: return "Error";
                case DrawingOperation.GeneralNotes: return "General Notes";
                case DrawingOperation.GeneralNotesAndLocation:
                    return "General Notes and Location";
                case DrawingOperation.Header: return "Header";
                case DrawingOperation.HorizontalScale: return "Horizontal Scale";
                case DrawingOperation.LeftVerticalScale: return "Left Vertical Scale";
                case DrawingOperation.LocationOfDataBoxAndData:
                    return "Location of Data Box and Data";
                case DrawingOperation.PhreaticSurface: return "Phreatic Surface";
                case DrawingOperation.SoilPropertiesInStrata:
                    return "Soil Properties in Strata";
                case DrawingOperation.StandardNotes: return "Standard Notes";
                case DrawingOperation.WedgesAndCircles: return "Wedges and Circles";
                case DrawingOperation.SoilPropertiesTable:
                    return "Soil Properties Table";
                case DrawingOperation.WedgeData:
                    return "Wedge Data";
                case DrawingOperation.WedgeDataLine:
                    return "Wedge Data Line";
                case DrawingOperation.TextString:
                    return "Text String";
                case DrawingOperation.Profiles: return "Profile";
                case DrawingOperation.RightVerticalScale: return "Right Vertical Scale";
                case DrawingOperation.SkipLine: return "Skip Line";
                case DrawingOperation.EndProgram: return "End Program";
                case DrawingOperation.UndeterminedOperation: return "Undetermined";
                default:
                    // Enum formatting gives the member name, so an unlisted value produces text
                    // such as "No string: FlowSlideProfile".
                    return string.Format("No string: {0}", doType);
            }
        }

        /// <summary>
        /// Convenience overload that maps the codes first, so an unknown pair gives "Error".
        /// </summary>
        public static string GetOperationName(int iOperation, int iType)
        {
            return GetOperationName(DrawingOperationFromOpAndType(iOperation, iType));
        }

        /// <summary>
        /// Returns one ArrayList per parsed record, in file order. A missing file gives an empty
        /// list with no message.
        /// </summary>
        public static ArrayList OpenAndReadFile(string sFileName)
        {
            ArrayList alValues = new ArrayList();

            if (!File.Exists(sFileName))
            {
                return alValues;
            }

            ArrayList alLines = new ArrayList();

            try
            {
                // All lines are loaded before parsing, because some records consume the lines that
                // follow them.
                using (StreamReader sr = new StreamReader(sFileName))
                {
                    string sLine = string.Empty;
                    while ((sLine = sr.ReadLine()) != null)
                    {
                        alLines.Add(sLine);
                    }
                }

                int iLineNumber = 0;
                ArrayList alVars = new ArrayList();

                // The header pattern has eight 8-wide floats, one 4-wide float and one 2-wide int,
                // for 70 columns in total.
                int[] iLengths = { 8, 8, 8, 8, 8, 8, 8, 8, 4, 2 };
                string[] sTypes = { "F", "F", "F", "F", "F", "F", "F", "F", "F", "I" };

                // The first line is always treated as the header and tagged with codes 99 and 1.
                // If the file is empty, the index access throws and the outer catch reports it.
                if (ParseLine(alLines[iLineNumber++] as string,
                    iLineNumber, iLengths, sTypes, ref alVars, true,
                    99, 1))
                {
                    // A clone is stored because alVars is cleared and refilled by every later
                    // ParseLine call.
                    alValues.Add(alVars.Clone());
                }

                // The record pattern is 72 columns wide. Its first two 2-wide int fields are the
                // operation and type codes, so they land in slots 1 and 2.
                int[] iSoilLengths = { 2, 2, 7, 7, 3, 7, 7, 3, 7, 7, 3, 7, 7, 3 };
                string[] sSoilTypes = { "I", "I", "F", "F", "I", "F", "F", "I",
                                        "F", "F", "I", "F", "F", "I" };
                // Each pass of the loop consumes one record line plus any follow-on lines that
                // belong to it, so iLineNumber can advance by more than one per pass.
                while (iLineNumber < alLines.Count)
                {
                    // Any exception inside one record is swallowed, and the loop goes on from
                    // wherever iLineNumber has reached. Reading past the last line also increments
                    // iLineNumber first, so the counter passes Count and the loop ends.
                    try
                    {
                        // Record lines must cover all 72 columns. A short line shows a message box
                        // and is skipped, along with any follow-on lines it would have claimed.
                        if (ParseLine(alLines[iLineNumber++] as string,
                                         iLineNumber, iSoilLengths,
                                         sSoilTypes, ref alVars, true, 0, 0))
                        {
                            alValues.Add(alVars.Clone());

                            // Code pair 5/8 means the next line holds wedge data. That line is
                            // parsed with its own 80-column pattern and tagged 79/1, which the
                            // mapping turns into WedgeDataLine.
                            if (((int)alVars[1] == 5) && ((int)alVars[2] == 8))
                            {
                                int[] iWedgeDataLengths = { 5, 5, 7, 7, 9, 9, 9, 9, 9, 5 };
                                string[] sWedgeDataTypes = { "I", "I", "F", "F", "F", "F", "F", "F", "F", "F" };

                                if (ParseLine(alLines[iLineNumber++] as string,
                                    iLineNumber, iWedgeDataLengths, sWedgeDataTypes,
                                    ref alVars, true, 79, 1))
                                {
                                    alValues.Add(alVars.Clone());
                                }
                            }
                            else if (((int)alVars[1] == 6) && ((int)alVars[2] == 7))
                            {
                                // For code pair 5/8's counterpart, pair 6/7, slot 5 (the record's
                                // fifth field, a 3-wide int) gives the number of boreholes, and
                                // slot 8 (its eighth field) gives the entry type. The entry type
                                // sets how many lines each borehole uses.
                                int[] iBoreHoleNumberLengths = { 8, 3, 8, 8, 8, 8, 8, 8, 8 };
                                string[] sBoreHoleNumberTypes = { "F", "A", "F", "F", "F", "F", "F", "F", "F" };
                                int[] iBoreHoleTypeLengths = { 8, 3, 8, 8 };
                                string[] sBoreHoleTypeTypes = { "F", "A", "F", "F" };
                                int iBHCount = (int)alVars[5];
                                int iEntryType = (int)alVars[8];
                                // Each borehole takes one line, a second line when the entry type
                                // exceeds 2, and a third, shorter-pattern line when it exceeds 4.
                                // For example, a count of 2 with entry type 5 consumes six lines.
                                // Every one of these lines is tagged 98/1.
                                for (int iBH = 0; iBH < iBHCount; iBH++)
                                {
                                    // Overrun is allowed here, so short borehole lines are padded
                                    // with zeros instead of being rejected. The follow-on lines
                                    // are only read when this first line parses.
                                    if (ParseLine(alLines[iLineNumber++] as string,
                                        iLineNumber, iBoreHoleNumberLengths, sBoreHoleNumberTypes, ref alVars,
                                        false, 98, 1))
                                    {
                                        alValues.Add(alVars.Clone());
                                        if (iEntryType > 2)
                                        {
                                            if (ParseLine(alLines[iLineNumber++] as string,
                                                iLineNumber, iBoreHoleNumberLengths, sBoreHoleNumberTypes, ref alVars,
                                                false, 98, 1))
                                            {
                                                alValues.Add(alVars.Clone());
                                            }
                                        }
                                        if (iEntryType > 4)
                                        {
                                            if (ParseLine(alLines[iLineNumber++] as string,
                                                iLineNumber, iBoreHoleTypeLengths, sBoreHoleTypeTypes, ref alVars,
                                                false, 98, 1))
                                            {
                                                alValues.Add(alVars.Clone());
                                            }
                                        }
                                    }
                                }
                            }
                            else if (((int)alVars[1] == 5) && ((int)alVars[2] == 2))
                            {
                                //String
                                string sText = alLines[iLineNumber++] as string;
                                // Code pair 5/2 takes the next line verbatim as text, with NUL
                                // characters removed. It is stored as [placeholder, 80, 1, text]
                                // without going through ParseLine.
                                alVars.Clear();
                                alVars.Add(DrawingOperation.UndeterminedOperation);
                                alVars.Add(80);
                                alVars.Add(1);
                                alVars.Add(sText.Replace("\0", ""));
                                alValues.Add(alVars.Clone());
                            }

                        }
                    }
                    catch (Exception)
                    {
                    }

                }
            }
            catch (Exception E)
            {
                // Read failures and header failures end parsing, but the records gathered so far
                // still get their operations below and are returned.
                Console.WriteLine(E.Message);
                Console.WriteLine(E.StackTrace);
                MessageBox.Show("Error, a file could not be read in OpenAndReadFile.");
            }

            // Every stored record carries int codes in slots 1 and 2, either parsed or inserted.
            // Slot 0 is set from those codes only here, after all parsing is done.
            foreach (ArrayList alLine in alValues)
            {
                alLine[0] = DrawingOperationFromOpAndType((int)alLine[1], (int)alLine[2]);
            }

            return alValues;
        }
    }
}
