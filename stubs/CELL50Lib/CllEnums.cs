// Stand-in for the Cell ActiveX control (CELL50Lib), written for this project; not the vendor's code.
// Flag values the report code passes to the control.
using System;

namespace CELL50Lib
{
	/// <summary>Alignment flags of SetCellAlign: one horizontal and one vertical flag added together
	/// (the reports pass 33 = left + middle and 36 = centre + middle). 0 is "general": text left,
	/// numbers right, vertically in the middle.</summary>
	[Flags]
	public enum CllAlign
	{
		General = 0,
		Left = 1,
		Right = 2,
		Center = 4,
		Top = 8,
		Bottom = 16,
		Middle = 32,
		HorizontalMask = Left | Right | Center,
		VerticalMask = Top | Bottom | Middle
	}

	/// <summary>What ClearArea/Clear remove (flags as the report page passes them: 1, 2, 32).</summary>
	[Flags]
	public enum CllClear
	{
		/// <summary>Values (text and numbers).</summary>
		Content = 1,
		/// <summary>Formulas. The model keeps no formulas, so nothing goes with this flag alone.</summary>
		Formula = 2,
		/// <summary>Formats (font, alignment, borders, colours, digits).</summary>
		Format = 4,
		/// <summary>Everything: values, formats, links and the merges inside the area.</summary>
		All = 32
	}

	/// <summary>Result of GetCellDataType (the report page reads 1 as a number, 2 as text).</summary>
	public enum CllDataType
	{
		Empty = 0,
		Number = 1,
		Text = 2
	}

	/// <summary>Line style of one cell edge.</summary>
	public enum CllBorder
	{
		None = 0,
		Thin = 1,
		Thick = 2,
		Dashed = 3
	}
}
