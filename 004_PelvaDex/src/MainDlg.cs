/*
 * Collects four paths in a fixed dialog, checks that each one exists, and gathers the .P01 and
 * .P03 files from the top level of the data folder. It then passes those files and the other paths
 * to RangeScanPlot.ProcessFiles. The browse buttons fill the text boxes through two shared dialog
 * helpers. RangeScanPlot writes progress back through UpdateOutput. Processing runs on the UI
 * thread inside the click handler, so the window does not respond until it returns.
 */
using System;
using System.Collections;
using System.IO;
using System.Windows.Forms;
namespace PelvaDex
{
    /// <summary>
    /// The Range Scan Plot window: takes a folder of .P01/.P03 plot files, a seed file, a cell
    /// library and an output folder, and hands them to RangeScanPlot.ProcessFiles. Progress
    /// messages arrive through UpdateOutput.
    /// </summary>
    public class MainDlg : Form
    {
        private System.ComponentModel.IContainer components = null;
        private System.Windows.Forms.Label labelDataFolder;
        private System.Windows.Forms.TextBox textBoxDataFolder;
        private System.Windows.Forms.Button buttonBrowseDataFolder;
        private System.Windows.Forms.Label labelSeedFile;
        private System.Windows.Forms.TextBox textBoxSeedFile;
        private System.Windows.Forms.Button buttonBrowseSeedFile;
        private System.Windows.Forms.Label labelCellLibrary;
        private System.Windows.Forms.TextBox textBoxCellLibrary;
        private System.Windows.Forms.Button buttonBrowseCellLibrary;
        private System.Windows.Forms.Label labelOutputFolder;
        private System.Windows.Forms.TextBox textBoxOutputFolder;
        private System.Windows.Forms.Button buttonBrowseOutputFolder;
        private System.Windows.Forms.Button buttonProcess;
        private System.Windows.Forms.Button buttonExit;
        private System.Windows.Forms.ListBox listBoxOutput;

        /// <summary>
        /// The title comes from RangeScanPlot. The seed file and cell library boxes start with the
        /// SeedFile and CellLibrary app settings; a missing key gives null, which leaves the box
        /// empty.
        /// </summary>
        public MainDlg()
        {
            InitializeComponent();
            Text = RangeScanPlot.strProgramNameAndVersion;
            textBoxSeedFile.Text = System.Configuration.ConfigurationManager.AppSettings["SeedFile"];
            textBoxCellLibrary.Text = System.Configuration.ConfigurationManager.AppSettings["CellLibrary"];
        }

        /// <summary>
        /// Appends a line, scrolls so the last line is visible, and repaints at once. The explicit
        /// Refresh matters because ProcessFiles runs on the UI thread, and no paint messages are
        /// handled until it returns.
        /// </summary>
        public void UpdateOutput(string sMessage)
        {
            listBoxOutput.Items.Add(sMessage);
            listBoxOutput.TopIndex = listBoxOutput.Items.Count - 1;
            listBoxOutput.Refresh();
        }

        private void buttonProcess_Click(object sender, EventArgs e)
        {
            // The checks run in order and stop at the first failure with a single message box, so
            // nothing is processed unless all four paths are filled in and exist.
            if (string.IsNullOrEmpty(textBoxDataFolder.Text) ||
                string.IsNullOrEmpty(textBoxSeedFile.Text) ||
                string.IsNullOrEmpty(textBoxCellLibrary.Text) ||
                string.IsNullOrEmpty(textBoxOutputFolder.Text))
            {
                MessageBox.Show("Fill in all input fields before processing");
                return;
            }
            if (!Directory.Exists(textBoxDataFolder.Text))
            {
                MessageBox.Show("Data folder does not exist");
                return;
            }
            if (!File.Exists(textBoxSeedFile.Text))
            {
                MessageBox.Show("Seed file does not exist");
                return;
            }
            if (!File.Exists(textBoxCellLibrary.Text))
            {
                MessageBox.Show("Cell library does not exist");
                return;
            }
            if (!Directory.Exists(textBoxOutputFolder.Text))
            {
                MessageBox.Show("Output folder does not exist");
                return;
            }
            ArrayList alFiles = new ArrayList();
            // GetFiles lists only the top level of the folder, in no promised order; ProcessFiles
            // sorts the list before pairing.
            foreach (string sFile in Directory.GetFiles(textBoxDataFolder.Text))
            {
                // Upper-casing makes the test case-insensitive, so a.p01 and A.P01 are both kept,
                // while other extensions such as .P02 are dropped.
                string sExtension = Path.GetExtension(sFile).ToUpper();
                if (sExtension == ".P01" || sExtension == ".P03")
                    alFiles.Add(sFile);
            }
            // Runs synchronously, and an empty list is still passed on when the folder has no
            // matching files.
            RangeScanPlot.ProcessFiles(alFiles, textBoxSeedFile.Text, textBoxCellLibrary.Text, textBoxOutputFolder.Text);
        }

        private void buttonBrowseDataFolder_Click(object sender, EventArgs e)
        {
            BrowseFolder(textBoxDataFolder, "Select Folder with .P01 and .P03 Files");
        }

        private void buttonBrowseOutputFolder_Click(object sender, EventArgs e)
        {
            BrowseFolder(textBoxOutputFolder, "Select Output Folder");
        }

        /// <summary>
        /// Opens the folder picker at the box's current path; Cancel leaves the box unchanged.
        /// </summary>
        private void BrowseFolder(TextBox textBox, string sDescription)
        {
            FolderBrowserDialog folderDialog = new FolderBrowserDialog();
            folderDialog.Description = sDescription;
            folderDialog.SelectedPath = textBox.Text;
            if (folderDialog.ShowDialog() == DialogResult.OK)
            {
                textBox.Text = folderDialog.SelectedPath;
            }
        }

        private void buttonBrowseSeedFile_Click(object sender, EventArgs e)
        {
            BrowseFile(textBoxSeedFile, "Design Files (*.dgn)|*.dgn|All files (*.*)|*.*", "Select Seed File");
        }

        private void buttonBrowseCellLibrary_Click(object sender, EventArgs e)
        {
            BrowseFile(textBoxCellLibrary, "Cell Libraries (*.cel)|*.cel|All files (*.*)|*.*", "Select Cell Library");
        }

        /// <summary>
        /// RestoreDirectory puts the working directory back after the dialog closes, so picking a
        /// file does not move the folder that later dialogs start in. Cancel leaves the box
        /// unchanged.
        /// </summary>
        private void BrowseFile(TextBox textBox, string sFilter, string sTitle)
        {
            OpenFileDialog open = new OpenFileDialog();
            open.Filter = sFilter;
            open.FilterIndex = 0;
            open.RestoreDirectory = true;
            open.Title = sTitle;
            open.InitialDirectory = Directory.GetCurrentDirectory();
            if (open.ShowDialog() == DialogResult.OK)
            {
                textBox.Text = open.FileName;
            }
        }

        private void buttonExit_Click(object sender, EventArgs e)
        {
            Close();
        }

        /// <summary>
        /// Clean up any resources being used.
        /// </summary>
        protected override void Dispose(bool disposing)
        {
            // components is never assigned in this class, so it stays null and only the base
            // disposal runs.
            if (disposing && (components != null))
            {
                components.Dispose();
            }
            base.Dispose(disposing);
        }

        private void InitializeComponent()
        {
            this.labelDataFolder = new System.Windows.Forms.Label();
            this.textBoxDataFolder = new System.Windows.Forms.TextBox();
            this.buttonBrowseDataFolder = new System.Windows.Forms.Button();
            this.labelSeedFile = new System.Windows.Forms.Label();
            this.textBoxSeedFile = new System.Windows.Forms.TextBox();
            this.buttonBrowseSeedFile = new System.Windows.Forms.Button();
            this.labelCellLibrary = new System.Windows.Forms.Label();
            this.textBoxCellLibrary = new System.Windows.Forms.TextBox();
            this.buttonBrowseCellLibrary = new System.Windows.Forms.Button();
            this.labelOutputFolder = new System.Windows.Forms.Label();
            this.textBoxOutputFolder = new System.Windows.Forms.TextBox();
            this.buttonBrowseOutputFolder = new System.Windows.Forms.Button();
            this.buttonProcess = new System.Windows.Forms.Button();
            this.buttonExit = new System.Windows.Forms.Button();
            this.listBoxOutput = new System.Windows.Forms.ListBox();
            this.SuspendLayout();
            // 
            // labelDataFolder
            // 
            this.labelDataFolder.AutoSize = true;
            this.labelDataFolder.Location = new System.Drawing.Point(12, 19);
            this.labelDataFolder.Name = "labelDataFolder";
            this.labelDataFolder.Text = "Data Folder:";
            // 
            // textBoxDataFolder
            // 
            this.textBoxDataFolder.Location = new System.Drawing.Point(100, 15);
            this.textBoxDataFolder.Name = "textBoxDataFolder";
            this.textBoxDataFolder.Size = new System.Drawing.Size(400, 20);
            this.textBoxDataFolder.TabIndex = 0;
            // 
            // buttonBrowseDataFolder
            // 
            this.buttonBrowseDataFolder.Location = new System.Drawing.Point(510, 13);
            this.buttonBrowseDataFolder.Name = "buttonBrowseDataFolder";
            this.buttonBrowseDataFolder.Size = new System.Drawing.Size(30, 23);
            this.buttonBrowseDataFolder.TabIndex = 1;
            this.buttonBrowseDataFolder.Text = "...";
            this.buttonBrowseDataFolder.Click += new System.EventHandler(this.buttonBrowseDataFolder_Click);
            // 
            // labelSeedFile
            // 
            this.labelSeedFile.AutoSize = true;
            this.labelSeedFile.Location = new System.Drawing.Point(12, 49);
            this.labelSeedFile.Name = "labelSeedFile";
            this.labelSeedFile.Text = "Seed File:";
            // 
            // textBoxSeedFile
            // 
            this.textBoxSeedFile.Location = new System.Drawing.Point(100, 45);
            this.textBoxSeedFile.Name = "textBoxSeedFile";
            this.textBoxSeedFile.Size = new System.Drawing.Size(400, 20);
            this.textBoxSeedFile.TabIndex = 2;
            // 
            // buttonBrowseSeedFile
            // 
            this.buttonBrowseSeedFile.Location = new System.Drawing.Point(510, 43);
            this.buttonBrowseSeedFile.Name = "buttonBrowseSeedFile";
            this.buttonBrowseSeedFile.Size = new System.Drawing.Size(30, 23);
            this.buttonBrowseSeedFile.TabIndex = 3;
            this.buttonBrowseSeedFile.Text = "...";
            this.buttonBrowseSeedFile.Click += new System.EventHandler(this.buttonBrowseSeedFile_Click);
            // 
            // labelCellLibrary
            // 
            this.labelCellLibrary.AutoSize = true;
            this.labelCellLibrary.Location = new System.Drawing.Point(12, 79);
            this.labelCellLibrary.Name = "labelCellLibrary";
            this.labelCellLibrary.Text = "Cell Library:";
            // 
            // textBoxCellLibrary
            // 
            this.textBoxCellLibrary.Location = new System.Drawing.Point(100, 75);
            this.textBoxCellLibrary.Name = "textBoxCellLibrary";
            this.textBoxCellLibrary.Size = new System.Drawing.Size(400, 20);
            this.textBoxCellLibrary.TabIndex = 4;
            // 
            // buttonBrowseCellLibrary
            // 
            this.buttonBrowseCellLibrary.Location = new System.Drawing.Point(510, 73);
            this.buttonBrowseCellLibrary.Name = "buttonBrowseCellLibrary";
            this.buttonBrowseCellLibrary.Size = new System.Drawing.Size(30, 23);
            this.buttonBrowseCellLibrary.TabIndex = 5;
            this.buttonBrowseCellLibrary.Text = "...";
            this.buttonBrowseCellLibrary.Click += new System.EventHandler(this.buttonBrowseCellLibrary_Click);
            // 
            // labelOutputFolder
            // 
            this.labelOutputFolder.AutoSize = true;
            this.labelOutputFolder.Location = new System.Drawing.Point(12, 109);
            this.labelOutputFolder.Name = "labelOutputFolder";
            this.labelOutputFolder.Text = "Output Folder:";
            // 
            // textBoxOutputFolder
            // 
            this.textBoxOutputFolder.Location = new System.Drawing.Point(100, 105);
            this.textBoxOutputFolder.Name = "textBoxOutputFolder";
            this.textBoxOutputFolder.Size = new System.Drawing.Size(400, 20);
            this.textBoxOutputFolder.TabIndex = 6;
            // 
            // buttonBrowseOutputFolder
            // 
            this.buttonBrowseOutputFolder.Location = new System.Drawing.Point(510, 103);
            this.buttonBrowseOutputFolder.Name = "buttonBrowseOutputFolder";
            this.buttonBrowseOutputFolder.Size = new System.Drawing.Size(30, 23);
            this.buttonBrowseOutputFolder.TabIndex = 7;
            this.buttonBrowseOutputFolder.Text = "...";
            this.buttonBrowseOutputFolder.Click += new System.EventHandler(this.buttonBrowseOutputFolder_Click);
            // 
            // buttonProcess
            // 
            this.buttonProcess.Location = new System.Drawing.Point(384, 140);
            this.buttonProcess.Name = "buttonProcess";
            this.buttonProcess.Size = new System.Drawing.Size(75, 23);
            this.buttonProcess.TabIndex = 8;
            this.buttonProcess.Text = "Process";
            this.buttonProcess.Click += new System.EventHandler(this.buttonProcess_Click);
            // 
            // buttonExit
            // 
            this.buttonExit.Location = new System.Drawing.Point(465, 140);
            this.buttonExit.Name = "buttonExit";
            this.buttonExit.Size = new System.Drawing.Size(75, 23);
            this.buttonExit.TabIndex = 9;
            this.buttonExit.Text = "Exit";
            this.buttonExit.Click += new System.EventHandler(this.buttonExit_Click);
            // 
            // listBoxOutput
            // 
            this.listBoxOutput.Location = new System.Drawing.Point(15, 175);
            this.listBoxOutput.Name = "listBoxOutput";
            this.listBoxOutput.Size = new System.Drawing.Size(525, 160);
            this.listBoxOutput.TabIndex = 10;
            // 
            // MainDlg
            // 
            this.AutoScaleDimensions = new System.Drawing.SizeF(6F, 13F);
            this.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font;
            this.ClientSize = new System.Drawing.Size(554, 350);
            this.Controls.Add(this.listBoxOutput);
            this.Controls.Add(this.buttonExit);
            this.Controls.Add(this.buttonProcess);
            this.Controls.Add(this.buttonBrowseOutputFolder);
            this.Controls.Add(this.textBoxOutputFolder);
            this.Controls.Add(this.labelOutputFolder);
            this.Controls.Add(this.buttonBrowseCellLibrary);
            this.Controls.Add(this.textBoxCellLibrary);
            this.Controls.Add(this.labelCellLibrary);
            this.Controls.Add(this.buttonBrowseSeedFile);
            this.Controls.Add(this.textBoxSeedFile);
            this.Controls.Add(this.labelSeedFile);
            this.Controls.Add(this.buttonBrowseDataFolder);
            this.Controls.Add(this.textBoxDataFolder);
            this.Controls.Add(this.labelDataFolder);
            this.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog;
            this.MaximizeBox = false;
            this.MinimizeBox = false;
            this.Name = "MainDlg";
            this.ResumeLayout(false);
            this.PerformLayout();

        }
    }
}
