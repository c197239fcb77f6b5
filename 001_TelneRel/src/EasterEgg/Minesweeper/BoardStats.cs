/*
 * Holds board counts and percentages as Double values; the class has no logic, so the percentage
 * properties are never derived from the counts automatically.
 */
using System;

namespace TelneRel.EasterEgg.Minesweeper
{
    internal class BoardStats
    {
        #region PROPERTIES
        public Double TotalPanels { get; set; }
        public Double PanelsRevealed { get; set; }
        public Double Mines { get; set; }
        public Double FlaggedMinePanels { get; set; }
        public Double PercentMinesFlagged { get; set; }
        public Double PercentPanelsRevealed { get; set; }
        #endregion
    }
}
