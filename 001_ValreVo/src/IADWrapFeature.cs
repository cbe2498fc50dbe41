using System;
using System.Runtime.InteropServices;
using System.ComponentModel;

namespace ValreVo
{
	/// <summary>
	/// Renvonix Design Wrap Feature interface pointer wrapper 
	/// <para>generated from IADWrapFeature</para>
	/// </summary>
	[Guid("1FAC0595-E136-4EDA-8AD0-50BD3C23F90B")]
	[ComVisible(true)]
	[InterfaceType(ComInterfaceType.InterfaceIsDual)]
	[Description("IADWrapFeature interface")]
	public interface IADWrapFeature : IADPartFeature
	{
		/// <summary>
		/// Get
		/// </summary>
		[DispId(1)]
		bool IsCutout
		{
			// When this is true the wrap removes material; when false it adds material at the
			// depth.
			[Description("Returns True if wrap is a cutout")]
			get;
		}

		/// <summary>
		/// Get
		/// </summary>
		[DispId(2)]
		IADSketch Sketch
		{
			[Description("Returns the sketch used to create wrap")]
			get;
		}

        /// <summary>
        ///  Add ability to get Parameter for the Depth
        /// </summary>
        [DispId(3)]
        IADParameter DepthParameter
        {
            // Depth goes through a parameter object, so changing it edits the feature rather than
            // a local copy.
            [Description("Returns the parameter driving the wrap depth")]
            get;
        }

        /// <summary>
        /// Get parameter to gompute the target face 
        /// </summary>
        [DispId(4)]
        IADTargetProxy TargetFace
        {
            // TargetFace is a proxy; FocusType decides how it resolves to an actual face.
            [Description("Gets the target face")]
            get;
        }

        /// <summary>
        /// Get the type to compute the target face
        /// </summary>
        [DispId(5)]
        ADWrapFocusType FocusType
        {
            // Read this with TargetFace, since the same proxy can resolve to different faces under
            // a different focus type.
            [Description("Gets the focus type")]
            get;
        }

    }
}
