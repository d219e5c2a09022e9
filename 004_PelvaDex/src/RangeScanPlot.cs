/*
 * Drives a hidden MicroStation through COM automation to turn paired .P01/.P03 data files into one
 * design file, and tracks which ustation processes it may kill. ShowDialog comes first: it
 * snapshots the ustation processes already running, starts a hidden instance, hooks KillUstn to
 * application exit and opens MainDlg. MainDlg's Process button calls ProcessFiles, which pairs the
 * files by name, connects to MicroStation, hands each pair to DataFileParser and DrawingRoutines,
 * and saves once. Afterwards it kills every ustation process missing from the snapshot. All shared
 * state sits in static fields.
 */
using System;
using System.Collections;
using System.Collections.Generic;
using System.Collections.Specialized;
using System.Diagnostics;
using System.IO;
using System.Windows.Forms;
using MicroStationDGN;
using System.Configuration;
using Microsoft.Win32;



namespace PelvaDex
{
    /// <summary>
    /// Keeps a per-instance count but a static point list, so AddProfilePoints and ProfilePoints on
    /// any instance read and write the same list.
    /// </summary>
    class ProfileInfo
    {
        int nProfileCount = 0;

        public int ProfileCount
        {
            get { return nProfileCount; }
            set { nProfileCount = value; }
        }
        public static List<ProfilePoints> lstProfilePoints = new List<ProfilePoints>();


        public List<ProfilePoints> ProfilePoints
        {
            get { return lstProfilePoints; } 
        }

        public void AddProfilePoints(ProfilePoints pointsObj)
        {

           lstProfilePoints.Add(pointsObj);
        }
        
     }

    class WedgeInfo
    {
        int iPW_STRATUM = 0;
        public int PW_STRATUM
        {
            get { return iPW_STRATUM; }
            set { iPW_STRATUM = value; }
        }


        double dPASS = 0.0;
        public double PASS
        {
            get { return dPASS; }
            set { dPASS = value; }
        }

        public List<Point3d> WedgePoints = new List<Point3d>();
        public ArrayList lstWedgeBox = new ArrayList();
        public ArrayList WedgeBoxList
        {
            get { return lstWedgeBox; }
            set { lstWedgeBox = value; }
        }
    }

    class ProfilePoints
    {

        double dPCXX;
        public double PCXX
        {
            get { return dPCXX; }
            set { dPCXX = value; }
        }

        double dPCY;
        public double PCY
        {
            get { return dPCY; }
            set { dPCY = value; }
        }

        double dPCX;
        public double PCX
        {
            get { return dPCX; }
            set { dPCX = value; }
        }


    }
    public static class RangeScanPlot
    {
        public static ApplicationObjectConnectorClass MSAppConClass = null;
        public static MicroStationDGN.Application MSApp = null;
        public static Process MSProcess = null;
        /// <summary>
        /// Holds the process ids seen by GetAllUstnInstances, stored as both key and value;
        /// KillAllUstnInstances spares exactly these.
        /// </summary>
        static Hashtable htUstnProcesses = new Hashtable();

        public static List<string> TemporaryFiles = new List<string>();

        public static double g_dSpaceOut = 0.0;

        /// <summary>
        /// Base name handed to DrawingRoutines.SaveDrawing, together with the output folder, at the
        /// end of ProcessFiles.
        /// </summary>
        public static string dgnOutputFile = "RSMPLATE";



        /// <summary>
        /// Finds the MicroStation executable and launches it hidden as an automation server.
        /// Because this process is not in the snapshot, a later KillUstn ends it. A failure to
        /// start is swallowed and leaves MSProcess as it was.
        /// </summary>
        public static void OpenWithStartInfo()
        {
            string sMicroPath = "";            
                        
             RegistryKey lockey = Registry.ClassesRoot.OpenSubKey("TypeLib\\{CF9F97BF-39F2-4B8E-835C-8BE9E99DAF5B}\\8.0\\0\\win32");
            if (lockey != null)
            {
                sMicroPath = lockey.GetValue("").ToString().Trim();
                sMicroPath = sMicroPath.ToLower().Replace("-automation", "");
                sMicroPath = sMicroPath.Replace("/automation", "");
                sMicroPath = sMicroPath.Trim();
                sMicroPath = sMicroPath.ToLower();


            }

            // When the key is missing the path is still empty, so this test also covers that case,
            // and the MicroStationPath app setting is then used as is.
            if (!sMicroPath.Contains("ustation"))
            {
                NameValueCollection appSettings = ConfigurationManager.AppSettings;
                sMicroPath = appSettings["MicroStationPath"];
            }

            //need to get location of ustation from registry
            ProcessStartInfo ProcessInfo = new ProcessStartInfo(sMicroPath);
            ProcessInfo.CreateNoWindow = true;
            ProcessInfo.UseShellExecute = true;
            ProcessInfo.WindowStyle = ProcessWindowStyle.Hidden;
            ProcessInfo.Arguments = "-automation";
            ProcessInfo.Arguments += " -wuuntitled";


            //method starts a process resource by specifying the name of a document or application file. Associates the process resource with a  Process instance, and adds the 
            //instance to the system process table.
            // param fileName --> The name of a document or application file to run in the process. 

            //Return Values
            //A new Process that is associated with the process resource, or null if no process resource is started For example, if the fileName refers to a document file (not an executable file) and no process resource is started. 

            try
            {
                MSProcess = Process.Start(ProcessInfo);             

            }
            catch (Exception)
            {
                //Process error
            }
        }

        /// <summary>
        /// Busy-waits for 3000 ms on a Stopwatch, holding the calling thread. ProcessFiles calls it
        /// on the UI thread just before connecting to MicroStation.
        /// </summary>
        public static void Insert_time_delay()
        {
            Stopwatch sw1 = new Stopwatch();
            sw1.Start();
            while (sw1.ElapsedMilliseconds < 3000) { };
            sw1.Stop();

        }

        /// <summary>
        /// Clears the snapshot and refills it with every running process named ustation. Clearing
        /// first keeps Add from meeting a duplicate id.
        /// </summary>
        public static void GetAllUstnInstances()
        {
            htUstnProcesses.Clear();

            Process[] microstationprocesses = Process.GetProcessesByName("ustation");

            foreach (Process microstationprocess in microstationprocesses)
            {
                htUstnProcesses.Add(microstationprocess.Id, microstationprocess.Id);

            }

        }
        /// <summary>
        /// Kills each ustation process whose id is not in the snapshot, which means every one when
        /// the snapshot is empty. A failure on one process shows a warning, and the loop moves on.
        /// </summary>
        public static void KillAllUstnInstances()
        {
            Process[] microstationprocesses = Process.GetProcessesByName("ustation");

            foreach (Process microstationprocess in microstationprocesses)
            {
                try
                {
                    if (!htUstnProcesses.ContainsKey(microstationprocess.Id))
                        microstationprocess.Kill();
                }
                catch (Exception ex)
                {
                    //unable to kill
                    MessageBox.Show(ThisForm, string.Format("Could not terminate ustation.exe with error: {0}", ex.Message), "Error", MessageBoxButtons.OK, MessageBoxIcon.Warning);
                }

            }

        }

        /// <summary>
        /// Asks the connected instance to quit and releases the Process handle; Close does not end
        /// the process. It then kills any ustation left outside the snapshot. Exceptions go only to
        /// the console, so callers never see a failure here.
        /// </summary>
        public static void KillUstn()
        {
            try
            {
                if (MSApp != null)
                {
                    MSApp.Quit();
                    if (MSProcess != null)
                    {
                        MSProcess.Close();
                    }
                }
                KillAllUstnInstances();
            }
            catch (Exception e)
            {
                Console.WriteLine(e.Message);
            }


        }

        static void OnApplicationExit(object sender, EventArgs e)
        {
            KillUstn();
        }

        public static string GetSetting (string sSettingName)
        {
            
                NameValueCollection appSettings = ConfigurationManager.AppSettings;
                 if (appSettings[sSettingName] != null)
                        return appSettings[sSettingName];
                    else
                        return string.Empty;
        }

        /// <summary>
        /// Returns 0 both for a missing key and for text TryParse rejects: "12a" gives 0 and " 12 "
        /// gives 12.
        /// </summary>
        public static int GetIntSetting(string sSettingName)
        {
            int n = 0;
            NameValueCollection appSettings = ConfigurationManager.AppSettings;
            if (appSettings[sSettingName] != null)
                Int32.TryParse(appSettings[sSettingName], out n);
            
            return n;
        }

        /// <summary>
        /// Boolean.TryParse accepts true and false in any case. Failing that, yes and no in any
        /// case and exactly 1 and 0 are accepted. Anything else, or a missing key, gives false; for
        /// example, "YES" gives true and "Y" gives false.
        /// </summary>
        public static bool GetBooleanSetting(string sSettingName)
        {
            bool b = false;
            NameValueCollection appSettings = ConfigurationManager.AppSettings;
            if (appSettings[sSettingName] != null)
                if (!Boolean.TryParse(appSettings[sSettingName], out b))
                {
                    if (appSettings[sSettingName].ToLower()=="true")
                        b = true;                            
                    else if (appSettings[sSettingName].ToLower() == "false")
                        b = false;
                    else if (appSettings[sSettingName].ToLower() == "yes")
                        b = true;
                    else if (appSettings[sSettingName].ToLower() == "no")
                        b = false;
                    else if (appSettings[sSettingName] == "1")
                        b = true;
                    else if (appSettings[sSettingName] == "0")
                        b = false;
                }
            return b;
        }


        /// <summary>
        /// Any exception, including one thrown by the parsing or drawing steps, ends in the same
        /// error line, and MicroStation is killed on both the success and the error path.
        /// </summary>
        internal static void ProcessFiles(ArrayList alFiles, string sSeedFile, string sCellLibrary, string sOutputFolder)
        {
            try
            {
                // each run starts on the first plate, as the program did when it ran on its own
                DrawingRoutines.g_iPlateRowCount = DrawingRoutines.g_iPlateColumnCount = 0;
                DrawingRoutines.g_dPreviousMaxXPageSize = 0;
                DrawingRoutines.g_PlateXSizeArray.Clear();

                Dictionary<string, string[]> dictFiles = new Dictionary<string, string[]>();

                // ArrayList.Sort uses the default string comparer, so A.P01 sorts before A.P03,
                // which sorts before B.P01; that is the alternation the checks below expect.
                alFiles.Sort();

                int nFiles = alFiles.Count;

                // Only a warning: processing continues with an odd count.
                if (nFiles % 2 != 0)
                    MessageBox.Show("Error, odd number of .P0n data files.", "FS011B - RANGESCAN");

                string sPath0, sPath1;

                bool bError = false;
                // Steps through sorted positions in twos, and n + 1 < nFiles skips a trailing odd
                // file. EndsWith is case-sensitive, so a lower-case .p01 that MainDlg let through
                // sets bError, though only a message follows.
                for (int n = 0; n + 1 < nFiles; n += 2)
                {
                    sPath0 = (string)alFiles[n];
                    sPath1 = (string)alFiles[n + 1];

                    if (!sPath0.EndsWith(".P01") || !sPath1.EndsWith(".P03"))
                        bError = true;

                }

                if (bError)
                    MessageBox.Show("Error, data file extensions don't alternate in expected order");

                //loop through the files to find 2 sets of files with matching pass
                string strFilePass;
                string[] stringArray;

                foreach (string sFile in alFiles)
                {
                    // The key is the upper-cased base name, so A.P01 and a.p01 count as one pass,
                    // and only the first reaches the dictionary.
                    strFilePass = Path.GetFileNameWithoutExtension(sFile).ToUpper();

                    if (!dictFiles.ContainsKey(strFilePass))
                    {
                        //find a matching file
                        if(Path.GetExtension(sFile).ToUpper() == ".P01")
                        {
                            foreach (string sFile2 in alFiles)
                            {
                                if (Path.GetFileName(sFile2).ToUpper() == string.Format("{0}.P03", strFilePass))
                                {
                                    stringArray = new string[2];
                                    stringArray[0] = sFile2;
                                    stringArray[1] = sFile;
                                    dictFiles.Add(strFilePass, stringArray);
                                    break;

                                }

                            }
                        }
                    }
                }

                Insert_time_delay();
                MSApp = new ApplicationClass();
                MSAppConClass = new ApplicationObjectConnectorClass();
                MSApp = (MicroStationDGN.Application)MSAppConClass.Application;

                string strOutputModel = string.Empty;
                // Nothing is drawn or saved unless CreateDrawing returns true. strOutputModel goes
                // in by ref and is later handed to SaveDrawing.
                if (DrawingRoutines.CreateDrawing("XXXX",sSeedFile,sCellLibrary,ref strOutputModel))
                {
                    foreach (KeyValuePair<string, string[]> file in dictFiles)
                    {
                        UpdateOutput(string.Format("Processing {0}", file.Key));

                        // A pair that DataFileParser does not accept is skipped, after its
                        // Processing line has already been shown.
                        if (DataFileParser.OpenAndReadFiles(file.Value))
                        {
                                DrawingRoutines.MakeDrawing(file.Key, sSeedFile, sCellLibrary,null,sOutputFolder,null);
                        }
                    }

                    DrawingRoutines.SaveDrawing(dgnOutputFile, sOutputFolder, strOutputModel);

                }
                

                UpdateOutput("Processing complete");

                KillUstn();

            }
            catch (Exception e)
            {
                UpdateOutput("Error starting MicroStation process." + e.Message);
                KillUstn();
            }


        }

        public static string strProgramNameAndVersion = "RangeScan V8 Plot RangeScanPlot, ver. 2012-May-17";

        static public void UpdateOutput(string sMessage)
        {
            if (ThisForm != null)
                ThisForm.UpdateOutput(sMessage);
            else
            {
                Console.WriteLine(sMessage);
            }
        }

        static public MainDlg ThisForm = null;

        /// <summary>
        /// On a first call MSApp is null, so KillUstn only kills ustation processes started since
        /// the snapshot. The new hidden instance starts after the snapshot and is therefore
        /// killable later. Show is modeless, so this method returns while the form stays open.
        /// </summary>
        public static void ShowDialog()
        {
           GetAllUstnInstances();
            KillUstn();
            OpenWithStartInfo();
            System.Windows.Forms.Application.ApplicationExit -= OnApplicationExit; // registered once
            System.Windows.Forms.Application.ApplicationExit += new EventHandler(OnApplicationExit);
            ThisForm = new MainDlg();
            ThisForm.Show();

        }
    }
}
