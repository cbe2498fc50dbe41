using System;
using System.Runtime.InteropServices;
using System.ComponentModel;

namespace ValreVo
{
	/// <summary>
	/// Decomposed transformation interface pointer wrapper 
	/// <para>generated from IDecomposedTransformData</para>
	/// </summary>
	[Guid("2ED34425-032B-4708-B5FC-409FAEAFC5A5")]
	[ComVisible(true)]
	[InterfaceType(ComInterfaceType.InterfaceIsDual)]
	[Description("IDecomposedTransformData interface")]
	public interface IDecomposedTransformData
	{
		/// <summary>
		/// Returns the scale component of the decomposed transform in X direction
		/// </summary>
		[DispId(1)]
		double ScaleX
		{
			// The scale, shear, translate and rotate values together describe the same transform
			// that Decompose was called on.
			[Description("Returns the scale component of the decomposed transform in X direction")]
			get;
		}

		/// <summary>
		/// Returns the scale component of the decomposed transform in Y direction
		/// </summary>
		[DispId(2)]
		double ScaleY
		{
			[Description("Returns the scale component of the decomposed transform in Y direction")]
			get;
		}

		/// <summary>
		/// Returns the scale component of the decomposed transform in Z direction
		/// </summary>
		[DispId(3)]
		double ScaleZ
		{
			[Description("Returns the scale component of the decomposed transform in Z direction")]
			get;
		}

		/// <summary>
		/// Returns the shearXY component of the decomposed transform
		/// </summary>
		[DispId(4)]
		double ShearXY
		{
			// Shear values are given in pairs of axes; a pure rotation or translation gives zero
			// for all three.
			[Description("Returns the shearXY component of the decomposed transform")]
			get;
		}

		/// <summary>
		/// Returns the shearYZ component of the decomposed transform
		/// </summary>
		[DispId(5)]
		double ShearYZ
		{
			[Description("Returns the shearYZ component of the decomposed transform")]
			get;
		}
		
		/// <summary>
		/// Returns the shearZX component of the decomposed transform
		/// </summary>
		[DispId(6)]
		double ShearZX
		{
			[Description("Returns the shearZX component of the decomposed transform")]
			get;
		}

		/// <summary>
		/// Returns the translate component of the decomposed transform in the X direction
		/// </summary>
		[DispId(7)]
		double TranslateX
		{
			// The translate components match the translation part of the 16-element array from
			// IADTransformation.Array.
			[Description("Returns the translate component of the decomposed transform in the X direction")]
			get;
		}

		/// <summary>
		/// Returns the translate component of the decomposed transform in the Y direction
		/// </summary>
		[DispId(8)]
		double TranslateY
		{
			[Description("Returns the translate component of the decomposed transform in the Y direction")]
			get;
		}

		/// <summary>
		/// Returns the translate component of the decomposed transform in the Z direction
		/// </summary>
		[DispId(9)]
		double TranslateZ
		{
			[Description("Returns the translate component of the decomposed transform in the Z direction")]
			get;
		}

		/// <summary>
		/// Returns the rotation angle component in radians about the X-axis for the decomposed transform
		/// </summary>
		[DispId(10)]
		double RotateX
		{
			// All angles are in radians: a quarter turn about Z gives RotateZ of about 1.5708.
			[Description("Returns the rotation angle component in radians about the X-axis for the decomposed transform")]
			get;
		}

		/// <summary>
		/// Returns the rotation angle component in radians about the Y-axis for the decomposed transform
		/// </summary>
		[DispId(11)]
		double RotateY
		{
			[Description("Returns the rotation angle component in radians about the Y-axis for the decomposed transform")]
			get;
		}

		/// <summary>
		/// Returns the rotation angle component in radians about the Z-axis for the decomposed transform
		/// </summary>
		[DispId(12)]
		double RotateZ
		{
			[Description("Returns the rotation angle component in radians about the Z-axis for the decomposed transform")]
			get;
		}

		/// <summary>
		/// Returns the vector around which the rotation component was decomposed for the transform
		/// </summary>
		[DispId(13)]
		IADVector RotateVector
		{
			// RotateVector and RotateAngle give a second, axis-angle form of the same rotation as
			// RotateX, RotateY and RotateZ.
			[Description("Returns the vector around which the rotation component was decomposed for the transform")]
			get;
		}

		/// <summary>
		/// Returns the rotation angle component in radians about the rotation vector for the decomposed transform
		/// </summary>
		[DispId(14)]
		double RotateAngle
		{
			// For a rotation of pi/2 about Z, RotateVector points along Z and RotateAngle is about
			// 1.5708.
			[Description("Returns the rotation angle component in radians about the rotation vector for the decomposed transform")]
			get;
		}
	}
}
