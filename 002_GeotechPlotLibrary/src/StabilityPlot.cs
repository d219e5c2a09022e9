/*
 * Drives one plot run end to end from the constructor. It starts the drawing program with the
 * -automation switch and waits, then asks the user for files and options through
 * StabilityPlotDialog. Next it connects through MicroStationDGN's application connector and hands
 * the records to DrawingRoutines.MakeDrawing. The process handle and application object are kept
 * in static fields, so KillUstn can quit the program and delete the recorded temporary files from
 * outside a run.
 */
using System;
using System.Collections.Generic;
using System.Linq;
using System.Windows.Forms;
using System.Collections;
using System.Collections.Specialized;
using System.IO;
using System.Diagnostics;
using System.Configuration;
using Microsoft.Win32;



namespace GeotechPlotLibrary
{
    public class StabilityPlot
    {
        /// <summary>
        /// Static so that KillUstn can reach the running application after the constructor returns.
        /// </summary>
        static public MicroStationDGN.ApplicationObjectConnectorClass MSAppConClass = null;

        static public MicroStationDGN.Application MSApp = null;
        static public Process MSProcess = null;
        private string SeedFile;
        private string CellLibrary;
        private string OutputFileName;
        public bool IncludeSoilPropertiesTable;
        public bool IncludeSoilPropertiesInStrata;
        /// <summary>
        /// Paths listed here are deleted by CleanUpTempFiles, which KillUstn calls.
        /// </summary>
        public static List<string> TemporaryFiles = new List<string>();
        public static StabilityPlotDialog plotDialog = null;
        private string DefaultOutputFilename;
        /// <summary>
        /// Set only from MakeDrawing's result; it stays false on every early return.
        /// </summary>
        public bool DGN_Created;

        /// <summary>
        /// The whole run happens in the constructor: empty records, a failed process start or a
        /// cancelled dialog each return early.
        /// </summary>
        public StabilityPlot(ArrayList alRecords, string defaultOutputFilename)
        {
            DGN_Created = false;

            DefaultOutputFilename = defaultOutputFilename;

            if (alRecords.Count == 0)
            {
                MessageBox.Show("No Data to Plot");
                return;
            }
            string microstationKeyResult = "";
            // The executable path is taken from the default value of this type-library
            // registration key. A missing key leaves the result empty.
            RegistryKey microstationKey = Registry.ClassesRoot.OpenSubKey(
                "TypeLib\\{CF9F97BF-39F2-4B8E-835C-8BE9E99DAF5B}\\8.0\\0\\win32");

            if (microstationKey != null)
            {
                microstationKeyResult = microstationKey.GetValue("").ToString().Trim();

                // The stored value can carry an automation switch after the path. That switch is
                // stripped here so that only the program path remains.
                microstationKeyResult = microstationKeyResult.ToLower().Replace("-automation", "");
                microstationKeyResult = microstationKeyResult.Replace("/automation", "");
                microstationKeyResult = microstationKeyResult.Trim();
                microstationKeyResult = microstationKeyResult.ToLower();               
            }
            // When the registry value does not name a ustation program, the MicroStationPath
            // application setting is used instead.
            if (!microstationKeyResult.Contains("ustation")) // Not ustation.exe
            {
                NameValueCollection appSettings = ConfigurationManager.AppSettings;
                microstationKeyResult = appSettings["MicroStationPath"];
                
            }

            ProcessStartInfo startInfo = new ProcessStartInfo(microstationKeyResult);
            startInfo.CreateNoWindow = true;
            startInfo.WindowStyle = ProcessWindowStyle.Hidden;
            startInfo.Arguments = "-automation";
            try
            {
                MSProcess = Process.Start(startInfo);
            }
            catch (Exception E)
            {
                MessageBox.Show(E.Message);
                MessageBox.Show(E.StackTrace);
                return;
            }
            // The constructor holds for 3000 ms between starting the process and opening the
            // dialog and the COM connection.
            Insert_time_delay();

            plotDialog = new StabilityPlotDialog(DefaultOutputFilename);

            plotDialog.ShowDialog();

            // On cancel, the started process is killed if it is still running; no drawing is
            // attempted.
            if (plotDialog.CreatePlot == false)
            {
                plotDialog.Dispose();
                if (MSProcess != null && !MSProcess.HasExited)
                    MSProcess.Kill();
                return;
            }
            UpdateOutput("Processing ");

            SeedFile = plotDialog.SeedFile;
            CellLibrary = plotDialog.CellLibrary;
            OutputFileName = plotDialog.OutputFileName;
            IncludeSoilPropertiesTable = plotDialog.SoilPropertiesInTable;
            IncludeSoilPropertiesInStrata = plotDialog.SoilPropertiesInStrata;
            MSApp = new MicroStationDGN.ApplicationClass();
            MSAppConClass = new MicroStationDGN.ApplicationObjectConnectorClass();
            // The Application obtained through the connector replaces the one created on the
            // previous line, and it is the one that Quit acts on later.
            MSApp = (MicroStationDGN.ApplicationClass)MSAppConClass.Application;

            // This is always true at this point, because an empty list returned at the start.
            if (alRecords.Count > 0)
            {
                DGN_Created = DrawingRoutines.MakeDrawing(SeedFile, CellLibrary,
                    IncludeSoilPropertiesInStrata, IncludeSoilPropertiesTable,
                    alRecords, OutputFileName);
            }

            UpdateOutput("Processing complete");

            plotDialog.Dispose();

            // Quit asks the application to end, and Process.Close only releases the Process
            // object's handle. Failures here are ignored.
            try
            {
                if (MSApp != null)
                {
                    MSApp.Quit();
                    if (MSProcess != null)
                        MSProcess.Close();
                }
            }
            catch { }
        }

        /// <summary>
        /// Kills every process named "ustation", not only the one this class started, and ignores
        /// any failure.
        /// </summary>
        private static void KillAllUstnInstances()
        {
            Process[] MSProcs = Process.GetProcessesByName("ustation");

            foreach (Process ustn in MSProcs)
            {
                // try to kill it
                try
                {
                    ustn.Kill();
                }
                catch { }  // ignore exceptions (if ustation exists and we can't kill it we have much larger problems)
            }
        }

        /// <summary>
        /// Deletion errors are ignored per file. The list is cleared whatever the outcome, so
        /// failed paths are not retried.
        /// </summary>
        private static void CleanUpTempFiles()
        {
            foreach (string filename in TemporaryFiles)
            {
                try
                {
                    File.Delete(filename);
                }
                catch { }
            }
            TemporaryFiles.Clear();
        }

        /// <summary>
        /// Tries a normal Quit first, then force-kills any remaining ustation processes, then
        /// deletes the temporary files.
        /// </summary>
        public static void KillUstn()
        {
            try
            {
                if (MSApp != null)
                {
                    MSApp.Quit();
                    if (MSProcess != null)
                        MSProcess.Close();
                }
            }
            catch { }

            KillAllUstnInstances();
            CleanUpTempFiles();
        }

        public static void UpdateOutput(string sMessage)
        {
            Console.WriteLine(sMessage);
        }

        /// <summary>
        /// Spins on a Stopwatch until 3000 ms have passed, keeping the calling thread busy rather
        /// than sleeping.
        /// </summary>
        public static void Insert_time_delay()
        {
            Stopwatch watch = new Stopwatch();
            watch.Start();
            do { }
            while (watch.ElapsedMilliseconds < 3000);
            watch.Stop();
        }
    }
}
