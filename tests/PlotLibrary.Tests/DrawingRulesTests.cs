/*
 * Checks rules in GeotechPlotLibrary.DrawingRoutines that need no drawing: rounding a value to a
 * step and classing a soil from gamma, c and phi. It also checks that a soil type given in the
 * input file replaces the computed one. Each row of a theory is one case.
 */
using GeotechPlotLibrary;
using Xunit;

namespace PlotLibrary.Tests
{
    /// <summary>The rules the MicroStation drawing of one analysis rests on.</summary>
    public class DrawingRulesTests
    {
        /// <summary>
        /// RoundHi rounds toward positive infinity, not away from zero: 123 with step 10 gives 130,
        /// but -123 gives -120.
        /// </summary>
        [Theory]
        [InlineData(123.0, 10.0, 130.0)]
        [InlineData(-123.0, 10.0, -120.0)]
        public void RoundHiGoesUpToTheNextStep(double value, double step, double expected)
        {
            Assert.Equal(expected, DrawingRoutines.RoundHi(value, step));
        }

        /// <summary>
        /// RoundLo is the matching floor: 123 gives 120 and -123 gives -130.
        /// </summary>
        [Theory]
        [InlineData(123.0, 10.0, 120.0)]
        [InlineData(-123.0, 10.0, -130.0)]
        public void RoundLoGoesDownToTheStepBelow(double value, double step, double expected)
        {
            Assert.Equal(expected, DrawingRoutines.RoundLo(value, step));
        }

        /// <summary>
        /// At gamma 120 with no cohesion, phi alone picks the class: 25 gives SM, 33 gives SP and
        /// 10 matches none, giving a single space. At phi 40, gamma 100 gives SL and 130 gives
        /// RIPRAP.
        /// </summary>
        [Theory]
        [InlineData(62.5, 0, 0, "WATER")]
        [InlineData(110, 400, 0, "CH")]
        [InlineData(120, 100, 20, "ML")]
        [InlineData(120, 0, 25, "SM")]
        [InlineData(120, 0, 33, "SP")]
        [InlineData(100, 0, 40, "SL")]
        [InlineData(130, 0, 40, "RIPRAP")]
        [InlineData(120, 0, 10, " ")]
        public void TheSoilTypeFollowsWeightCohesionAndFriction(double gamma, double c, double phi, string expected)
        {
            Assert.Equal(expected, DrawingRoutines.ComputeSoilType(gamma, c, phi));
        }

        [Theory]
        [InlineData("'CLAY\"", "CH", "CLAY")]
        [InlineData("", "SM", "SM")]
        public void TheInputSoilTypeWinsWhenGiven(string input, string computed, string plotted)
        {
            // The raw text is passed by ref and rewritten in place. 'CLAY" then plots as CLAY over
            // the computed CH, while an empty input leaves the computed SM.
            DrawingRoutines.Process_InputFile_SoilType(ref input);
            Assert.Equal(plotted, DrawingRoutines.Determine_Plotted_Soil_Type(input, computed, "1", false));
        }
    }
}
