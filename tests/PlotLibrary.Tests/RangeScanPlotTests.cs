/*
 * Drives the Range Scan Plot window from code. Sample .P01/.P03 files are copied into a fresh temp
 * folder, the folder and file text boxes are filled, Process is pressed and the output list box is
 * read. The tests then check the produced RSMPLATE.dgn listing or the message boxes raised.
 * Process takes the window from the static RangeScanPlot.ThisForm and, in a finally block, presses
 * Exit and clears that field, so a failing assert still leaves no window behind for the next run.
 */
using System;
using System.IO;
using System.Linq;
using System.Text.RegularExpressions;
using System.Windows.Forms;
using PelvaDex;
using Xunit;

namespace PlotLibrary.Tests
{
    /// <summary>Range Scan > Range Scan Plot: pairs of .P01/.P03 files drawn into one drawing.</summary>
    public class RangeScanPlotTests
    {
        /// <summary>
        /// Folder of the test assembly; seed.dgn and cells.cel are read from here, and the sample
        /// data lies four levels above it.
        /// </summary>
        static string Bin => Path.GetDirectoryName(typeof(RangeScanPlotTests).Assembly.Location);

        /// <summary>
        /// With no names this returns an empty folder, used as an output folder.
        /// </summary>
        static string PlotFolder(params string[] names)
        {
            string folder = Path.Combine(Path.GetTempPath(), Guid.NewGuid().ToString());
            Directory.CreateDirectory(folder);
            foreach (string name in names)
                File.Copy(Path.Combine(Bin, "..", "..", "..", "..", "data", "plot", name), Path.Combine(folder, name));
            return folder;
        }

        /// <summary>
        /// Searches all nested controls; Single throws when the name is missing or appears twice.
        /// </summary>
        static Control Find(Control parent, string name)
        {
            return parent.Controls.Find(name, true).Single();
        }

        /// <summary>Opens the window as the menu does, fills it and presses Process.</summary>
        static string[] Process(string dataFolder, string outputFolder)
        {
            RangeScanPlot.ShowDialog();
            MainDlg dialog = RangeScanPlot.ThisForm;
            try
            {
                Find(dialog, "textBoxDataFolder").Text = dataFolder;
                Find(dialog, "textBoxSeedFile").Text = Path.Combine(Bin, "seed.dgn");
                Find(dialog, "textBoxCellLibrary").Text = Path.Combine(Bin, "cells.cel");
                Find(dialog, "textBoxOutputFolder").Text = outputFolder;
                ((Button)Find(dialog, "buttonProcess")).PerformClick();
                // The list is read right after the click, so the test relies on processing
                // finishing inside PerformClick.
                return ((ListBox)Find(dialog, "listBoxOutput")).Items.Cast<string>().ToArray();
            }
            finally
            {
                ((Button)Find(dialog, "buttonExit")).PerformClick();
                RangeScanPlot.ThisForm = null;
            }
        }

        [Fact]
        public void ProcessDrawsEachPairOfPlotFilesIntoTheDrawing()
        {
            // Two ranges, R20 and R30, each as a .P01/.P03 pair. The Replace below changes only
            // text with exactly this spacing; a file without it stays as it was.
            string data = PlotFolder("R20.P01", "R20.P03", "R30.P01", "R30.P03");
            // title flags 7 and 1: lake side and floodway side
            foreach (string p01 in Directory.GetFiles(data, "*.P01"))
                File.WriteAllText(p01, File.ReadAllText(p01).Replace("   50   0   0   0", "   50   0   7   1"));
            string output = PlotFolder();
            string[] messages = Process(data, output);
            // a second run in the same session draws the same plates
            string again = PlotFolder();
            Process(data, again);
            // The parser keeps its results in static members, so equal listings show the first run
            // left nothing that alters the second drawing.
            Assert.Equal(File.ReadAllLines(Path.Combine(output, "RSMPLATE.dgn")), File.ReadAllLines(Path.Combine(again, "RSMPLATE.dgn")));
            Assert.Contains("Processing R20", messages);
            Assert.Contains("Processing R30", messages);
            // The completion line must be the last entry, after both Processing lines.
            Assert.Equal("Processing complete", messages.Last());
            string[] listing = File.ReadAllLines(Path.Combine(output, "RSMPLATE.dgn"));
            // each range's ground profile and wedges, on its own plate, and its title
            Assert.Contains("model=Default LineString level=B-SECT-MCUT color=6 style=0 weight=0 points=(58.75,17) (38.75,17) (33.75,14.5) (23.75,14.5) (20.25,14.5)", listing);
            Assert.Contains("model=Default LineString level=B-SECT-MCUT color=6 style=0 weight=0 points=(58.75,40) (38.75,40) (33.75,37.5) (23.75,37.5) (20.25,37.5)", listing);
            // Counted across both ranges, so at least four such lines must appear in total.
            Assert.True(listing.Count(l => l.StartsWith("model=Default LineString level=B-SECT-MCUT color=6 style=1")) >= 4);
            // Single also fails if the title is drawn twice.
            Assert.Single(listing, l => l.EndsWith("text=\"SAMPLE RANGE R20\""));
            Assert.Single(listing, l => l.EndsWith("text=\"SAMPLE RANGE R30\""));
            // the title block's first two labels lie one under the other, and each side has its title
            int first = Array.FindIndex(listing, l => l.EndsWith("text=\"      * RANGE SCAN STABILITY ANALYSIS *\""));
            Assert.NotEqual(Regex.Match(listing[first], @"points=\S+").Value, Regex.Match(listing[first + 1], @"points=\S+").Value);
            Assert.Contains(listing, l => l.EndsWith("text=\"FLOODWAY SIDE\""));
            Assert.Contains(listing, l => l.EndsWith("text=\"LAKE SIDE\""));
        }

        [Fact]
        public void AnOddNumberOfFilesOrAPairOutOfOrderIsReported()
        {
            // One full pair plus a lone R30.P01, three files in all.
            string data = PlotFolder("R20.P01", "R20.P03", "R30.P01");
            using (MessageBoxes boxes = new MessageBoxes())
            {
                string[] messages = Process(data, PlotFolder());
                Assert.Equal(new[] { "Error, odd number of .P0n data files." }, boxes.Messages);
                Assert.Contains("Processing R20", messages);
                // The error stops the run at the unpaired file, while the R20 pair is still drawn.
                Assert.DoesNotContain("Processing R30", messages);
            }
            // Leaves four files, R10.P03, R20.P01, R20.P03 and R30.P01. The count is now even, so
            // only the order message can be raised; R10 has no .P01 and R30 has no .P03.
            File.Move(Path.Combine(data, "R30.P01"), Path.Combine(data, "R10.P03"));
            File.Copy(Path.Combine(data, "R20.P01"), Path.Combine(data, "R30.P01"));
            using (MessageBoxes boxes = new MessageBoxes())
            {
                Process(data, PlotFolder());
                Assert.Equal(new[] { "Error, data file extensions don't alternate in expected order" }, boxes.Messages);
            }
        }
    }
}
