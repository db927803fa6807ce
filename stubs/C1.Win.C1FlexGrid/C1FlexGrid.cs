// Stand-in for ComponentOne C1FlexGrid written for this project (not the vendor's code):
// the grid control the forms place, and the small helper types the callers name.
using System;
using System.ComponentModel;

namespace C1.Win.C1FlexGrid
{
    /// <summary>The grid control (all of its work is in <see cref="C1FlexGridBase"/>).</summary>
    public class C1FlexGrid : C1FlexGridBase
    {
        public C1FlexGrid() { }
    }

    /// <summary>
    /// Design-time component that the forms keep in their component container; the grids it
    /// served compute their own totals, so it only holds its container place.
    /// </summary>
    public class C1AutoCalc : Component
    {
        public C1AutoCalc() { }
        public C1AutoCalc(IContainer container) { container?.Add(this); }
    }
}
