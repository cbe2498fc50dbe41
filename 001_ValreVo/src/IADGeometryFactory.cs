using System;
using System.Runtime.InteropServices;
using System.Runtime.InteropServices.CustomMarshalers;
using System.ComponentModel;
using Attributes;
namespace ValreVo
{
	#region IADGeometryFactory interface
	/// <summary>
	/// IADGeometryFactory interface
	/// </summary>
    /// <include file='RenvonixAxDocs.xml' path='docs/members[@name="IADGeometryFactory"]/IADGeometryFactory/*'/>
    [Guid("21220515-42DA-402f-9E75-DC051D5D63E2"),
	 InterfaceType(ComInterfaceType.InterfaceIsDual), ComVisible(true),
	 Description("IADGeometryFactory interface")]
	public interface IADGeometryFactory
	{
		#region Functions
		#region Function CreatePoint

		/// <include file='RenvonixAxDocs.xml' path='docs/members[@name="IADGeometryFactory"]/CreatePoint/*'/>
		[DispId(1), Description("Creates a 3D point from the given coordinates")]
		IADPoint CreatePoint([In] double X, [In] double Y, [In] double Z);
		#endregion

		#region Function CreateVector

		/// <include file='RenvonixAxDocs.xml' path='docs/members[@name="IADGeometryFactory"]/CreateVector/*'/>
		[DispId(2), Description("Creates a 3D vector from the given direction components. The direction components need not define a unit vector")]
		IADVector CreateVector([In] double I, [In] double J, [In] double K);
		#endregion

		#region Function CreateTransform

		/// <include file='RenvonixAxDocs.xml' path='docs/members[@name="IADGeometryFactory"]/CreateTransform/*'/>
		[DispId(3), Description("Creates a transformation with 4X4 double array")]
		IADTransformation CreateTransform([In, MarshalAs(UnmanagedType.SafeArray, SafeArraySubType=VarEnum.VT_R8)]ref System.Array pArray);
		#endregion

		#region Function CreateIdentityTransform

		/// <include file='RenvonixAxDocs.xml' path='docs/members[@name="IADGeometryFactory"]/CreateIdentityTransform/*'/>
		[DispId(4), Description("Create an identity Transformation")]
		IADTransformation CreateIdentityTransform();
		#endregion

		#region Function CreateRotationTransform

		/// <include file='RenvonixAxDocs.xml' path='docs/members[@name="IADGeometryFactory"]/CreateRotationTransform/*'/>
		[DispId(5), Description("Create a Rotation Transformation with around an axis (Position, Direction) and Angle")]
		IADTransformation CreateRotationTransform([In] IADVector rotationAxisDirection, [In] IADPoint rotationAxisPosition, [In] double rotationAngle);
		#endregion

		#region Function CreateTranslationTransformAlongVector

		/// <include file='RenvonixAxDocs.xml' path='docs/members[@name="IADGeometryFactory"]/CreateTranslationTransformAlongVector/*'/>	
		[DispId(6), Description("Create a Translation Transformation using a Vector")]
		IADTransformation CreateTranslationTransformAlongVector([In] IADVector translationVector);
		#endregion

		#region Function CreateTranslationTransformByXYZ

		/// <include file='RenvonixAxDocs.xml' path='docs/members[@name="IADGeometryFactory"]/CreateTranslationTransformByXYZ/*'/>	
		[DispId(7), Description("Create a Translation Transformation using components in X, Y, Z direction")]
		IADTransformation CreateTranslationTransformByXYZ([In] double translationX, [In] double translationY, [In] double translationZ);
		#endregion

		#region Function CreateUniformScalingTransform

		/// <include file='RenvonixAxDocs.xml' path='docs/members[@name="IADGeometryFactory"]/CreateUniformScalingTransform/*'/>	
		[DispId(8), Description("Create a Unifom Scaling Transformation. Scale factor has to be more than or equal to 0.000001")]
		IADTransformation CreateUniformScalingTransform([In] double scaleFactor);

		#endregion


		#region Function CreateTransformByVariantArray

		/// <include file='RenvonixAxDocs.xml' path='docs/members[@name="IADGeometryFactory"]/CreateTransformByVariantArray/*'/>	
		[DispId(9), Description("Creates a transformation with 4X4 Variant array")]
		IADTransformation CreateTransformByVariantArray([In]Object pArray);
		#endregion

		#region Function Create2DPoint

		
		/// <include file='RenvonixAxDocs.xml' path='docs/members[@name="IADGeometryFactory"]/Create2DPoint/*'/>	
		[DispId(10), Description("Creates a 2D point from the given coordinates")]
		IAD2DPoint Create2DPoint(double X, double Y);
                
                #endregion
		#endregion
	}
	#endregion
}
