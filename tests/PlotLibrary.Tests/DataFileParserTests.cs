/*
 * Checks how DataFileParser.OpenAndReadFiles reads a pair of plot files taken from the shared
 * data/plot folder. A valid .P03-then-.P01 pair returns true and leaves its results in static
 * members of DataFileParser and DrawingRoutines, which the asserts read right after the call.
 * Wrong order, an unmatched second file or a cut-short line returns false. Tests that alter a file
 * first copy the pair into a fresh temp folder, so the shared samples stay unchanged.
 */
using System.Collections.Generic;
using System.IO;
using System.Linq;
using PelvaDex;
using Xunit;

namespace PlotLibrary.Tests
{
    /// <summary>The rules by which PelvaDex reads a pair of plot files.</summary>
    public class DataFileParserTests
    {
        /// <summary>
        /// Builds the path to a sample file by climbing four directory levels from the folder
        /// holding the test assembly, then descending into data/plot.
        /// </summary>
        static string Data(string name)
        {
            return Path.Combine(Path.GetDirectoryName(typeof(DataFileParserTests).Assembly.Location), "..", "..", "..", "..", "data", "plot", name);
        }

        [Fact]
        public void APairIsReadP03FirstAndSetsTheScales()
        {
            // The .P03 file comes first; the reversed order is refused in the next test.
            Assert.True(DataFileParser.OpenAndReadFiles(new[] { Data("R20.P03"), Data("R20.P01") }));
            Assert.Equal(120.0, DrawingRoutines.g_dSTH);
            Assert.Equal(40.0, DrawingRoutines.g_dSTL);
            Assert.Equal(10.0, DrawingRoutines.g_dScaleFactor);
            // Index 2 of the title labels holds the range title read from the pair.
            Assert.Equal("SAMPLE RANGE R20", DataFileParser.TitleBlockLabels[2]);
            // three profiles; with JSIDE 0 the ground's first X of 100 is mirrored about 500
            Assert.Equal(3, DataFileParser.GetProfileInfo.Count);
            Assert.Equal(400.0, DataFileParser.GetProfileInfo[0][0].X);
        }

        [Fact]
        public void FilesInTheWrongOrderOrMissingAreRefused()
        {
            // Same two files with the .P01 first, so order alone causes the refusal.
            Assert.False(DataFileParser.OpenAndReadFiles(new[] { Data("R20.P01"), Data("R20.P03") }));
            // The second file belongs to another range, R99 against R20, or is absent.
            Assert.False(DataFileParser.OpenAndReadFiles(new[] { Data("R20.P03"), Data("R99.P01") }));
        }

        [Fact]
        public void ABoringLineWithOneBoringIsRefused()
        {
            // A new GUID-named folder per test keeps edits off the shared samples and apart from
            // other runs.
            string folder = Path.Combine(Path.GetTempPath(), System.Guid.NewGuid().ToString());
            Directory.CreateDirectory(folder);
            string[] lines = File.ReadAllLines(Data("R20.P01"));
            // Cuts the ninth line (index 8) to its first 20 characters, leaving what the test name
            // calls a boring line with a single boring.
            lines[8] = lines[8].Substring(0, 20);
            File.WriteAllLines(Path.Combine(folder, "R20.P01"), lines);
            // The .P03 is copied unchanged, so only the .P01 edit can cause the refusal.
            File.Copy(Data("R20.P03"), Path.Combine(folder, "R20.P03"));
            Assert.False(DataFileParser.OpenAndReadFiles(new[] { Path.Combine(folder, "R20.P03"), Path.Combine(folder, "R20.P01") }));
        }

        [Fact]
        public void AShortLineAmongTheDataIsPassedOver()
        {
            string folder = Path.Combine(Path.GetTempPath(), System.Guid.NewGuid().ToString());
            Directory.CreateDirectory(folder);
            List<string> lines = File.ReadAllLines(Data("R20.P01")).ToList();
            // An empty line at index 31 pushes every later line down by one, yet the read must
            // still succeed.
            lines.Insert(31, "");
            File.WriteAllLines(Path.Combine(folder, "R20.P01"), lines);
            File.Copy(Data("R20.P03"), Path.Combine(folder, "R20.P03"));
            Assert.True(DataFileParser.OpenAndReadFiles(new[] { Path.Combine(folder, "R20.P03"), Path.Combine(folder, "R20.P01") }));
            // the crossover points after it are read
            Assert.NotEmpty(DataFileParser.CrossOverPoints);
        }
    }
}
