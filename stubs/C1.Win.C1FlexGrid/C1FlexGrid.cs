// Stand-in for ComponentOne C1FlexGrid written for this project (not the vendor's code):
// the grid control the forms place.
namespace C1.Win.C1FlexGrid
{
    /// <summary>The grid control (all of its work is in <see cref="C1FlexGridBase"/>).</summary>
    public class C1FlexGrid : C1FlexGridBase
    {
        public C1FlexGrid() { }
    }
}
