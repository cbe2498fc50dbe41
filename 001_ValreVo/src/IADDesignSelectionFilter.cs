/*
 * Declares the COM dual interface for the selection filter of a design session. Solids and
 * surfaces take an ADSelectionFilterOption value, so they allow more than on or off. All the other
 * entity kinds are simple read-write booleans that turn selectability on or off.
 */
namespace ValreVo
{
	using ValreVo;
	using System;
	using System.ComponentModel;
	using System.Runtime.InteropServices;

	/// <summary>
	///    The IADDesignSelectionFilter interface
	/// </summary>
	[Guid("9190EF5B-4110-46ab-9F52-9FC1BB350C5C"),
	ComVisible(true),
	InterfaceType(ComInterfaceType.InterfaceIsDual),
	Description("IADDesignSelectionFilter interface")]
	public interface IADDesignSelectionFilter
	{
		/// <summary>
		/// Solid and Surface use an enum rather than a bool, so callers must set them with an
		/// ADSelectionFilterOption member instead of true or false.
		/// </summary>
		[DispId(1)]
		[Description("Gets/sets the current selection filter setting for Solids.")]
		ADSelectionFilterOption Solid { get; set;}

		[DispId(2)]
		[Description("Gets/sets the current selection filter setting for Surfaces.")]
		ADSelectionFilterOption Surface { get; set; }

		/// <summary>
		/// A true value makes reference planes selectable. The axes, points, sketches, dimensions,
		/// annotations and redlines flags that follow work the same way.
		/// </summary>
		[DispId(3)]
		[Description("If true, reference planes are selectable.")]
		bool Planes { get; set;}

		[DispId(4)]
		[Description("If true, reference axes are selectable.")]
		bool Axes { get; set;}

		[DispId(5)]
		[Description("If true, reference points are selectable.")]
		bool Points { get; set;}

		[DispId(6)]
		[Description("If true, 2D sketches are selectable.")]
		bool Sketches2D { get; set;}

		[DispId(7)]
		[Description("If true, 3D sketches are selectable.")]
		bool Sketches3D { get; set;}

		[DispId(8)]
		[Description("If true, dimensions are selectable.")]
		bool Dimensions { get; set;}

		[DispId(9)]
		[Description("If true, annotations are selectable.")]
		bool Annotations { get; set;}

		[DispId(10)]
		[Description("If true, redlines are selectable.")]
		bool Redlines { get; set;}
	
	}
}
