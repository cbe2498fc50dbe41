using System;
using System.Runtime.InteropServices;
using System.ComponentModel;

namespace ValreVo
{
	/// <summary>
	/// AnalyzedSketchData interface pointer wrapper 
	/// <para>generated from IAnalyzedSketchData</para>
	/// </summary>
	[Guid("0F0DEAE9-4E23-4ac5-9EB4-009B5267BD0C")]
	[ComVisible(true)]
	[InterfaceType(ComInterfaceType.InterfaceIsDual)]
	[Description("IAnalyzedSketchData interface")]
	public interface IAnalyzedSketchData
	{
		/// <summary>
		/// Returns IObjectCollector of ISketchFigureDisjointEnd
		/// </summary>
		[DispId(1)]
		IObjectCollector DisjointEnds
		{
			// An empty collector means no disjoint ends were found; check Count before reading
			// items.
			[Description("Returns IObjectCollector of ISketchFigureDisjointEnd")]
			get;
		}

		/// <summary>
		/// Returns IObjectCollector of ISketchFigureOpenLoops
		/// </summary>
		[DispId(2)]
		IObjectCollector OpenLoops
		{
			[Description("Returns IObjectCollector of ISketchFigureOpenLoops")]
			get;
		}

		/// <summary>
		/// Returns IObjectCollector of ISketchFigureIntersection
		/// </summary>
		[DispId(3)]
		IObjectCollector OverLaps
		{
			// The Description says this returns intersections even though the property is named
			// OverLaps; the text is kept as in the source.
			[Description("Returns IObjectCollector of ISketchFigureIntersection")]
			get;
		}

		/// <summary>
		/// Returns IObjectCollector of ISketchFigureOverlap
		/// </summary>
		[DispId(4)]
		IObjectCollector Intersections
		{
			// Likewise the Description says overlaps, not intersections; trust the collected
			// element types over these descriptions.
			[Description("Returns IObjectCollector of ISketchFigureOverlap")]
			get;
		}

		/// <summary>
		/// Returns IObjectCollector of ISketchDegenerateFigure
		/// </summary>
		[DispId(5)]
		IObjectCollector DegenerateFigures
		{
			// Degenerate figures are listed apart from loop problems, so one sketch can appear in
			// several collections.
			[Description("Returns IObjectCollector of ISketchDegenerateFigure")]
			get;
		}
	}
}
