/*
 * A modal dialog that gathers a seed design file, a cell library, an output file and a choice of
 * how soil properties are shown, then hands them to the caller through public fields read after
 * the form closes. The constructor fills the fields from its argument and the application
 * settings, and the Load handler copies them into the text boxes. The browse buttons write only
 * into those boxes. The OK handler checks the boxes, maps the radio buttons onto the two soil
 * flags, asks before overwriting, and only then copies the boxes back and sets CreatePlot.
 */
using System;
using System.IO;
using System.Windows.Forms;
namespace GeotechPlotLibrary
{
    public class StabilityPlotDialog : Form
    {
        private static string g_sStatusLabel = string.Empty;

        public delegate void AddItemDelegate(string sText);
        public string SeedFile;
        public string CellLibrary;
        public string OutputFileName;
        public bool SoilPropertiesInTable;
        public bool SoilPropertiesInStrata;
        /// <summary>
        /// Set true only by the OK handler just before Close, so after the dialog returns the
        /// caller can tell a confirmed run from Cancel or from closing the window.
        /// </summary>
        public bool CreatePlot;
        public string DefaultOutputFolder;
        private System.ComponentModel.IContainer components;
        private System.Windows.Forms.Label label2;
        private System.Windows.Forms.TextBox textBoxSeedFile;
        private System.Windows.Forms.Label label3;
        private System.Windows.Forms.TextBox textBoxCellLibrary;
        private System.Windows.Forms.Button buttonBrowseSeedFile;
        private System.Windows.Forms.Button buttonBrowseCellLibrary;
        private System.Windows.Forms.Button buttonProcess;
        private System.Windows.Forms.Button button1;
        private System.Windows.Forms.Label label4;
        private System.Windows.Forms.TextBox textBoxOutputFile;
        private System.Windows.Forms.Button buttonCancel;
		private System.Windows.Forms.GroupBox gbSoilProperties;
		private System.Windows.Forms.RadioButton rbSoilPropertiesBoth;
		private System.Windows.Forms.RadioButton rbSoilPropertiesUseTable;
		private System.Windows.Forms.RadioButton rbSoilPropertiesInStrata;

        public StabilityPlotDialog(string defaultOutputFilename)
        {
            InitializeComponent();
            OutputFileName = defaultOutputFilename;
            // A null or empty argument falls back to StabilityWithUplift_Plot.dgn in the user's
            // Personal (Documents) folder, joined with a literal backslash.
            if (string.IsNullOrEmpty(OutputFileName))
            {
                OutputFileName = Environment.GetFolderPath(Environment.SpecialFolder.Personal) + @"\StabilityWithUplift_Plot.dgn";
            }
            SoilPropertiesInTable = true;
            SoilPropertiesInStrata = false;
            CreatePlot = false;

            // A missing key gives null here, which leaves the text box empty, so OK then stops at
            // the fill-in message until a path is entered or browsed.
            SeedFile = System.Configuration.ConfigurationManager.AppSettings["SeedFile"];
            CellLibrary = System.Configuration.ConfigurationManager.AppSettings["CellLibrary"];
        }

        private void DgnPlotOptions_Load(object sender, EventArgs e)
        {
            textBoxSeedFile.Text = SeedFile;
            textBoxCellLibrary.Text = CellLibrary;
            textBoxOutputFile.Text = OutputFileName;
            // The dialog always opens in Table mode, whatever the soil flags held before it was
            // shown.
            rbSoilPropertiesUseTable.Checked = true;
        }

        private void buttonProcess_Click(object sender, EventArgs e)
        {
            // Checks run in order: every box is filled, the seed file exists, the cell library
            // exists. The output file need not exist yet.
            if (string.IsNullOrEmpty(textBoxSeedFile.Text) ||
                string.IsNullOrEmpty(textBoxCellLibrary.Text) ||
                string.IsNullOrEmpty(textBoxOutputFile.Text))
            {
                MessageBox.Show("Fill in all input fields before processing");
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
            // Table gives (true, false) and Strata gives (false, true). The else branch is Both,
            // giving (true, true), and it also takes the case where no button is checked.
            if (rbSoilPropertiesUseTable.Checked)
			{
                SoilPropertiesInTable = true;
                SoilPropertiesInStrata = false;
			}
            else if (rbSoilPropertiesInStrata.Checked)
			{
                SoilPropertiesInTable = false;
                SoilPropertiesInStrata = true;
            }
            else
			{
                SoilPropertiesInTable = true;
                SoilPropertiesInStrata = true;
            }
            // The soil flags are already updated at this point. Answering No returns with the
            // dialog still open and CreatePlot unchanged.
            if (File.Exists(textBoxOutputFile.Text))
            {
                if (MessageBox.Show(string.Format("'{0}' exists.  Overwrite?", textBoxOutputFile.Text), "Plot", MessageBoxButtons.YesNo) != DialogResult.Yes)
                {
                    return;
                }
            }
            // Paths are copied back only after every check passes, so Cancel keeps the
            // constructor's values.
            SeedFile = textBoxSeedFile.Text;
            CellLibrary = textBoxCellLibrary.Text;
            OutputFileName = textBoxOutputFile.Text;
            CreatePlot = true;
            Close();
        }

        private void button1_Click(object sender, EventArgs e)
        {
            SaveFileDialog save = new SaveFileDialog();
            save.Filter = "Design Files (*.dgn)|*.dgn|All files (*.*)|*.*";
            save.RestoreDirectory = true;
            save.Title = "Select Output File";
            save.OverwritePrompt = false; // Process asks before it overwrites
            DialogResult saveStatus = save.ShowDialog();
            if (saveStatus == DialogResult.OK)
            {
                textBoxOutputFile.Text = save.FileName;
            }
        }

        private void buttonBrowseCellLibrary_Click(object sender, EventArgs e)
        {
            OpenFileDialog open = new OpenFileDialog();
            open.Filter = "Cell Libraries (*.cel)|*.cel|All files (*.*)|*.*";
            open.FilterIndex = 0;
            open.RestoreDirectory = true;
            open.Title = "Select Cell Library";
            // The dialog starts in the process's current directory, and RestoreDirectory puts that
            // directory back afterwards, so each browse starts from the same place.
            open.InitialDirectory = Directory.GetCurrentDirectory();
            DialogResult openStatus = open.ShowDialog();
            // Process input if the user clicked OK.
            if (openStatus == DialogResult.OK)
            {
                textBoxCellLibrary.Text = open.FileName;
            }
        }

        private void buttonBrowseSeedFile_Click(object sender, EventArgs e)
        {
            OpenFileDialog open = new OpenFileDialog();
            open.Filter = "Design Files (*.dgn)|*.dgn|All files (*.*)|*.*";
            open.FilterIndex = 0;
            open.RestoreDirectory = true;
            open.Title = "Select Seed File";
            open.InitialDirectory = Directory.GetCurrentDirectory();

            DialogResult openStatus = open.ShowDialog();
            // Process input if the user clicked OK.
            if (openStatus == DialogResult.OK)
            {
                textBoxSeedFile.Text = open.FileName;
            }
        }

        private void buttonCancel_Click(object sender, EventArgs e)
        {
            // Reset explicitly so a Cancel leaves CreatePlot false.
            CreatePlot = false;
            Close();
        }

        /// <summary>
        /// Clean up any resources being used.
        /// </summary>
        protected override void Dispose(bool disposing)
        {
            // InitializeComponent never assigns components, so the null check keeps Dispose from
            // failing.
            if (disposing && (components != null))
            {
                components.Dispose();
            }
            base.Dispose(disposing);
        }

        /// <summary>
        /// Tab order runs seed box and browse (1 to 2), cell library (3 to 4), output (5 to 6), the
        /// radios (7 to 9), then OK (10) and Cancel (11). The three radios share the group box, so
        /// checking one clears the others.
        /// </summary>
        private void InitializeComponent()
        {
            this.label2 = new System.Windows.Forms.Label();
            this.textBoxSeedFile = new System.Windows.Forms.TextBox();
            this.label3 = new System.Windows.Forms.Label();
            this.textBoxCellLibrary = new System.Windows.Forms.TextBox();
            this.buttonBrowseSeedFile = new System.Windows.Forms.Button();
            this.buttonBrowseCellLibrary = new System.Windows.Forms.Button();
            this.buttonProcess = new System.Windows.Forms.Button();
            this.button1 = new System.Windows.Forms.Button();
            this.label4 = new System.Windows.Forms.Label();
            this.textBoxOutputFile = new System.Windows.Forms.TextBox();
            this.buttonCancel = new System.Windows.Forms.Button();
            this.gbSoilProperties = new System.Windows.Forms.GroupBox();
            this.rbSoilPropertiesBoth = new System.Windows.Forms.RadioButton();
            this.rbSoilPropertiesUseTable = new System.Windows.Forms.RadioButton();
            this.rbSoilPropertiesInStrata = new System.Windows.Forms.RadioButton();
            this.gbSoilProperties.SuspendLayout();
            this.SuspendLayout();
            // 
            // label2
            // 
            this.label2.AutoSize = true;
            this.label2.Location = new System.Drawing.Point(25, 27);
            this.label2.Name = "label2";
            this.label2.Size = new System.Drawing.Size(54, 13);
            this.label2.TabIndex = 3;
            this.label2.Text = "Seed File:";
            // 
            // textBoxSeedFile
            // 
            this.textBoxSeedFile.Location = new System.Drawing.Point(85, 23);
            this.textBoxSeedFile.Name = "textBoxSeedFile";
            this.textBoxSeedFile.Size = new System.Drawing.Size(437, 20);
            this.textBoxSeedFile.TabIndex = 1;
            // 
            // label3
            // 
            this.label3.AutoSize = true;
            this.label3.Location = new System.Drawing.Point(18, 53);
            this.label3.Name = "label3";
            this.label3.Size = new System.Drawing.Size(61, 13);
            this.label3.TabIndex = 5;
            this.label3.Text = "Cell Library:";
            // 
            // textBoxCellLibrary
            // 
            this.textBoxCellLibrary.Location = new System.Drawing.Point(85, 49);
            this.textBoxCellLibrary.Name = "textBoxCellLibrary";
            this.textBoxCellLibrary.Size = new System.Drawing.Size(437, 20);
            this.textBoxCellLibrary.TabIndex = 3;
            // 
            // buttonBrowseSeedFile
            // 
            this.buttonBrowseSeedFile.Location = new System.Drawing.Point(528, 22);
            this.buttonBrowseSeedFile.Name = "buttonBrowseSeedFile";
            this.buttonBrowseSeedFile.Size = new System.Drawing.Size(29, 23);
            this.buttonBrowseSeedFile.TabIndex = 2;
            this.buttonBrowseSeedFile.Text = "...";
            this.buttonBrowseSeedFile.UseVisualStyleBackColor = true;
            this.buttonBrowseSeedFile.Click += new System.EventHandler(this.buttonBrowseSeedFile_Click);
            // 
            // buttonBrowseCellLibrary
            // 
            this.buttonBrowseCellLibrary.Location = new System.Drawing.Point(528, 48);
            this.buttonBrowseCellLibrary.Name = "buttonBrowseCellLibrary";
            this.buttonBrowseCellLibrary.Size = new System.Drawing.Size(29, 23);
            this.buttonBrowseCellLibrary.TabIndex = 4;
            this.buttonBrowseCellLibrary.Text = "...";
            this.buttonBrowseCellLibrary.UseVisualStyleBackColor = true;
            this.buttonBrowseCellLibrary.Click += new System.EventHandler(this.buttonBrowseCellLibrary_Click);
            // 
            // buttonProcess
            // 
            this.buttonProcess.Location = new System.Drawing.Point(176, 244);
            this.buttonProcess.Name = "buttonProcess";
            this.buttonProcess.Size = new System.Drawing.Size(75, 24);
            this.buttonProcess.TabIndex = 10;
            this.buttonProcess.Text = "OK";
            this.buttonProcess.UseVisualStyleBackColor = true;
            this.buttonProcess.Click += new System.EventHandler(this.buttonProcess_Click);
            // 
            // button1
            // 
            this.button1.Location = new System.Drawing.Point(528, 74);
            this.button1.Name = "button1";
            this.button1.Size = new System.Drawing.Size(29, 23);
            this.button1.TabIndex = 6;
            this.button1.Text = "...";
            this.button1.UseVisualStyleBackColor = true;
            this.button1.Click += new System.EventHandler(this.button1_Click);
            // 
            // label4
            // 
            this.label4.AutoSize = true;
            this.label4.Location = new System.Drawing.Point(18, 79);
            this.label4.Name = "label4";
            this.label4.Size = new System.Drawing.Size(61, 13);
            this.label4.TabIndex = 13;
            this.label4.Text = "Output File:";
            // 
            // textBoxOutputFile
            // 
            this.textBoxOutputFile.Location = new System.Drawing.Point(85, 75);
            this.textBoxOutputFile.Name = "textBoxOutputFile";
            this.textBoxOutputFile.Size = new System.Drawing.Size(437, 20);
            this.textBoxOutputFile.TabIndex = 5;
            // 
            // buttonCancel
            // 
            this.buttonCancel.Location = new System.Drawing.Point(322, 244);
            this.buttonCancel.Name = "buttonCancel";
            this.buttonCancel.Size = new System.Drawing.Size(75, 24);
            this.buttonCancel.TabIndex = 11;
            this.buttonCancel.Text = "Cancel";
            this.buttonCancel.UseVisualStyleBackColor = true;
            this.buttonCancel.Click += new System.EventHandler(this.buttonCancel_Click);
            // 
            // gbSoilProperties
            // 
            this.gbSoilProperties.Controls.Add(this.rbSoilPropertiesBoth);
            this.gbSoilProperties.Controls.Add(this.rbSoilPropertiesUseTable);
            this.gbSoilProperties.Controls.Add(this.rbSoilPropertiesInStrata);
            this.gbSoilProperties.Location = new System.Drawing.Point(38, 122);
            this.gbSoilProperties.Margin = new System.Windows.Forms.Padding(2, 2, 2, 2);
            this.gbSoilProperties.Name = "gbSoilProperties";
            this.gbSoilProperties.Padding = new System.Windows.Forms.Padding(2, 2, 2, 2);
            this.gbSoilProperties.Size = new System.Drawing.Size(499, 61);
            this.gbSoilProperties.TabIndex = 16;
            this.gbSoilProperties.TabStop = false;
            this.gbSoilProperties.Text = "Soil Properties";
            // 
            // rbSoilPropertiesBoth
            // 
            this.rbSoilPropertiesBoth.AutoSize = true;
            this.rbSoilPropertiesBoth.Location = new System.Drawing.Point(356, 28);
            this.rbSoilPropertiesBoth.Margin = new System.Windows.Forms.Padding(2, 2, 2, 2);
            this.rbSoilPropertiesBoth.Name = "rbSoilPropertiesBoth";
            this.rbSoilPropertiesBoth.Size = new System.Drawing.Size(35, 14);
            this.rbSoilPropertiesBoth.TabIndex = 9;
            this.rbSoilPropertiesBoth.TabStop = true;
            this.rbSoilPropertiesBoth.Text = "Both";
            this.rbSoilPropertiesBoth.UseVisualStyleBackColor = true;
            // 
            // rbSoilPropertiesUseTable
            // 
            this.rbSoilPropertiesUseTable.AutoSize = true;
            this.rbSoilPropertiesUseTable.Location = new System.Drawing.Point(56, 28);
            this.rbSoilPropertiesUseTable.Margin = new System.Windows.Forms.Padding(2, 2, 2, 2);
            this.rbSoilPropertiesUseTable.Name = "rbSoilPropertiesUseTable";
            this.rbSoilPropertiesUseTable.Size = new System.Drawing.Size(78, 14);
            this.rbSoilPropertiesUseTable.TabIndex = 7;
            this.rbSoilPropertiesUseTable.TabStop = true;
            this.rbSoilPropertiesUseTable.Text = "Include as Table";
            this.rbSoilPropertiesUseTable.UseVisualStyleBackColor = true;
            // 
            // rbSoilPropertiesInStrata
            // 
            this.rbSoilPropertiesInStrata.AutoSize = true;
            this.rbSoilPropertiesInStrata.Location = new System.Drawing.Point(206, 28);
            this.rbSoilPropertiesInStrata.Margin = new System.Windows.Forms.Padding(2, 2, 2, 2);
            this.rbSoilPropertiesInStrata.Name = "rbSoilPropertiesInStrata";
            this.rbSoilPropertiesInStrata.Size = new System.Drawing.Size(76, 14);
            this.rbSoilPropertiesInStrata.TabIndex = 8;
            this.rbSoilPropertiesInStrata.TabStop = true;
            this.rbSoilPropertiesInStrata.Text = "Include in Strata";
            this.rbSoilPropertiesInStrata.UseVisualStyleBackColor = true;
            // 
            // StabilityPlotDialog
            // 
            this.AutoScaleDimensions = new System.Drawing.SizeF(6F, 13F);
            this.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font;
            this.ClientSize = new System.Drawing.Size(569, 278);
            this.Controls.Add(this.gbSoilProperties);
            this.Controls.Add(this.buttonCancel);
            this.Controls.Add(this.button1);
            this.Controls.Add(this.label4);
            this.Controls.Add(this.textBoxOutputFile);
            this.Controls.Add(this.buttonProcess);
            this.Controls.Add(this.buttonBrowseCellLibrary);
            this.Controls.Add(this.buttonBrowseSeedFile);
            this.Controls.Add(this.label3);
            this.Controls.Add(this.textBoxCellLibrary);
            this.Controls.Add(this.label2);
            this.Controls.Add(this.textBoxSeedFile);
            this.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog;
            this.MaximizeBox = false;
            this.MinimizeBox = false;
            this.Name = "StabilityPlotDialog";
            this.Text = "Stability Plot";
            this.Load += new System.EventHandler(this.DgnPlotOptions_Load);
            this.gbSoilProperties.ResumeLayout(false);
            this.gbSoilProperties.PerformLayout();
            this.ResumeLayout(false);
            this.PerformLayout();

        }
    }
}
