using System;
using System.Runtime.InteropServices;
using System.ComponentModel;

namespace ValreVo
{
	/// <summary>
	/// ADTopology Summary interface pointer wrapper 
	/// <para>generated from IADTopologySummary</para>
	/// </summary>
	[Guid("00C1B023-8B4B-4836-8721-3658F2901BEA")]
	[ComVisible(true)]
	[InterfaceType(ComInterfaceType.InterfaceIsDual)]
	[Description("IADTopologySummary interface")]
	public interface IADTopologySummary
	{
		/// <summary>
		/// Get
		/// </summary>
		[DispId(1)]
		int FacesCount
		{
			// The count comes from the application at each read, so it can change between reads as
			// the model is edited.
			[Description("Returns the number of faces in the source object")]
			get;
		}

		/// <summary>
		/// Get
		/// </summary>
		[DispId(2)]
		int EdgesCount
		{
			// Each edge is one entity here, while a face boundary uses it again through a coedge,
			// so this count can be lower than CoedgesCount.
			[Description("Returns the number of edges in the source object")]
			get;
		}

		/// <summary>
		/// Get
		/// </summary>
		[DispId(3)]
		int VerticesCount
		{
			[Description("Returns the number of vertices in the source object")]
			get;
		}

		/// <summary>
		/// Get
		/// </summary>
		[DispId(4)]
		int LumpsCount
		{
			// A value of zero means the source object holds no solid lumps, for example a
			// wire-only body.
			[Description("Returns the number of lumps in the source object")]
			get;
		}

		/// <summary>
		/// Get
		/// </summary>
		[DispId(5)]
		int ShellsCount
		{
			[Description("Returns the number of shells in the source object")]
			get;
		}

		/// <summary>
		/// Get
		/// </summary>
		[DispId(6)]
		int CoedgesCount
		{
			// Coedges are counted per face boundary use, so an edge shared by two faces adds two
			// here.
			[Description("Returns the number of coedges in the source object")]
			get;
		}

		/// <summary>
		/// Get
		/// </summary>
		[DispId(7)]
		int LoopsCount
		{
			[Description("Returns the number of loops in the source object")]
			get;
		}

		/// <summary>
		/// Get
		/// </summary>
		[DispId(8)]
		int WiresCount
		{
			// Wires are counted apart from faces, so a body can report wires with a face count of
			// zero.
			[Description("Returns the number of wires in the source object.")]
			get;
		}
	}
}
