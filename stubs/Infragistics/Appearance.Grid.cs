// STAND-IN (rest of Misc.cs's Appearance) for the Infragistics.Win.Appearance members 015's designer
// code sets and the grid's print preview reads: alpha levels and the horizontal text alignment.
namespace Infragistics.Win
{
    public partial class Appearance
    {
        public Alpha BackColorAlpha { get; set; }
        public Alpha BorderAlpha { get; set; }
        public HAlign TextHAlign { get; set; }
    }
}
