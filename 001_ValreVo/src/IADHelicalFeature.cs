/*
 * Defines the read-only view of a helix feature, extending IADPartFeature. It returns the profile
 * Sketch and the Axis line, orientation flags, dimensions as IADParameter objects, and enum
 * selectors for helix, pitch and end-condition types. DispIds run from 1 to 20 in declaration
 * order. Several angles are described as meaningful only when the start or end condition is Flat,
 * so callers read StartConditionType and EndConditionType before interpreting those values.
 */
using System;
using System.Runtime.InteropServices;
using System.Runtime.InteropServices.CustomMarshalers;
using System.ComponentModel;
using Attributes;
namespace ValreVo
{
	#region IADHelicalFeature interface
	/// <summary>
	/// IADHelicalFeature interface
	/// </summary>
    /// <include file='RenvonixAxDocs.xml' path='docs/members[@name="IADHelicalFeature"]/IADHelicalFeature/*'/>
    [Guid("B14308C1-72A8-4520-B535-CFD8B04C5D51"),
	 InterfaceType(ComInterfaceType.InterfaceIsDual), ComVisible(true),
	 Description("IADHelicalFeature interface")]
	public interface IADHelicalFeature : IADPartFeature
	{
		#region Functions


		#region Property get IsCutout

		/// <include file='RenvonixAxDocs.xml' path='docs/members[@name="IADHelicalFeature"]/IsCutout/*'/>
		[DispId(1), Description("Returns True if extrusion is a cutout")]
		bool IsCutout
		{
			// One interface covers both added and removed material, so callers must read this flag
			// rather than infer a cut from the feature's type.
			get;
		}


		#endregion

		#region Property get Sketch

		/// <include file='RenvonixAxDocs.xml' path='docs/members[@name="IADHelicalFeature"]/Sketch/*'/>
		[DispId(2), Description("Returns the sketch used to create Helical boss")]
		IADSketch Sketch
		{
			get;
		}


		#endregion

		#region Property get Axis

		/// <include file='RenvonixAxDocs.xml' path='docs/members[@name="IADHelicalFeature"]/Axis/*'/>
		[DispId(3), Description("Returns the reference axis used for Helical boss")]
		IADSketchLine Axis
		{
			// The axis is returned as an IADSketchLine, a line within a sketch, rather than as a
			// separate datum object.
			get;
		}


		#endregion

		#region Property get IsClockwise

		/// <include file='RenvonixAxDocs.xml' path='docs/members[@name="IADHelicalFeature"]/IsClockwise/*'/>
		[DispId(4), Description("Returns true if the helix is clockwise")]
		bool IsClockwise
		{
			// IsClockwise and IsReverse are independent booleans, so all four combinations can
			// occur, and callers should test each one separately.
			get;
		}


		#endregion

		#region Property get IsReverse

		/// <include file='RenvonixAxDocs.xml' path='docs/members[@name="IADHelicalFeature"]/IsReverse/*'/>
		[DispId(5), Description("Returns true if the helix is reverse")]
		bool IsReverse
		{
			get;
		}


		#endregion

		#region Property get IsParallelOriented

		/// <include file='RenvonixAxDocs.xml' path='docs/members[@name="IADHelicalFeature"]/IsParallelOriented/*'/>
		[DispId(6), Description("Returns true if the helix's profile is parallel oriented")]
		bool IsParallelOriented
		{
			get;
		}


		#endregion

		#region Property get Height

		/// <include file='RenvonixAxDocs.xml' path='docs/members[@name="IADHelicalFeature"]/Height/*'/>
		[System.Runtime.InteropServices.DispId(7), Description("Returns the height of the helix")]
		IADParameter Height
		{
			// Unlike IADHoleFeature, which returns plain doubles, helix dimensions come back as
			// IADParameter objects. Geometrically, a constant-pitch helix has height equal to
			// pitch × revolutions; for example, pitch 2.5 with 8 revolutions gives height 20.
			get;
		}


		#endregion

		#region Property get Pitch

		/// <include file='RenvonixAxDocs.xml' path='docs/members[@name="IADHelicalFeature"]/Pitch/*'/>
		[DispId(8), Description("Returns the pitch of the helix")]
		IADParameter Pitch
		{
			// The pitch, one of the values linked by height = pitch × revolutions.
			get;
		}


		#endregion

		#region Property get Revolutions

		/// <include file='RenvonixAxDocs.xml' path='docs/members[@name="IADHelicalFeature"]/Revolutions/*'/>
		[DispId(9), Description("Returns the number of revolutions of the helix")]
		IADParameter Revolutions
		{
			// Revolutions is a parameter, not an int, so fractional turns such as 7.5 can be
			// represented.
			get;
		}


		#endregion

		#region Property get PitchRatio

		/// <include file='RenvonixAxDocs.xml' path='docs/members[@name="IADHelicalFeature"]/PitchRatio/*'/>
		[DispId(10), Description("Returns the pitch ratio of the helix")]
		IADParameter PitchRatio
		{
			// PitchRatio and PitchEnd are separate parameters from Pitch. Check PitchType before
			// interpreting them.
			get;
		}


		#endregion

		#region Property get PitchEnd

		/// <include file='RenvonixAxDocs.xml' path='docs/members[@name="IADHelicalFeature"]/PitchEnd/*'/>
		[DispId(11), Description("Returns the pitch end of the helix")]
		IADParameter PitchEnd
		{
			get;
		}


		#endregion

		#region Property get Taper

		/// <include file='RenvonixAxDocs.xml' path='docs/members[@name="IADHelicalFeature"]/Taper/*'/>
		[DispId(12), Description("Returns the tapered angle of the helix")]
		IADParameter Taper
		{
			// Taper is an angle parameter. Together with the other angles below, it is returned as
			// a parameter object, not a raw number.
			get;
		}


		#endregion

		#region Property get StartTransitionAngle

		/// <include file='RenvonixAxDocs.xml' path='docs/members[@name="IADHelicalFeature"]/StartTransitionAngle/*'/>
		[DispId(13), Description("Returns the transition angle at the start of the helix (if the start condition is Flat)")]
		IADParameter StartTransitionAngle
		{
			// Per its description, this angle applies only when StartConditionType is Flat. Check
			// that first.
			get;
		}


		#endregion

		#region Property get EndTransitionAngle

		/// <include file='RenvonixAxDocs.xml' path='docs/members[@name="IADHelicalFeature"]/EndTransitionAngle/*'/>
		[DispId(14), Description("Returns the transition angle at the end of the helix (if the end condition is Flat)")]
		IADParameter EndTransitionAngle
		{
			// Applies only when EndConditionType is Flat. The start and end conditions are
			// independent, so one end can be Flat while the other is not.
			get;
		}


		#endregion

		#region Property get StartFlatAngle

		/// <include file='RenvonixAxDocs.xml' path='docs/members[@name="IADHelicalFeature"]/StartFlatAngle/*'/>
		[DispId(15), Description("Returns the flat angle at the start of the helix (if the start condition is Flat)")]
		IADParameter StartFlatAngle
		{
			// Paired with StartTransitionAngle, and subject to the same start-condition rule.
			get;
		}


		#endregion

		#region Property get EndFlatAngle

		/// <include file='RenvonixAxDocs.xml' path='docs/members[@name="IADHelicalFeature"]/EndFlatAngle/*'/>
		[DispId(16), Description("Returns the flat angle at the end of the helix (if the end condition is Flat)")]
		IADParameter EndFlatAngle
		{
			// Paired with EndTransitionAngle, and subject to the same end-condition rule.
			get;
		}


		#endregion

		#region Property get HelixType

		/// <include file='RenvonixAxDocs.xml' path='docs/members[@name="IADHelicalFeature"]/HelixType/*'/>
		[DispId(17), Description("Gets the helix type")]
		ADHelixType HelixType
		{
			// An ADHelixType enum. Switch statements on it need a default branch in case values
			// are added to the enum.
			get;
		}
		#endregion

		#region Property get PitchType

		/// <include file='RenvonixAxDocs.xml' path='docs/members[@name="IADHelicalFeature"]/PitchType/*'/>
		[DispId(18), Description("Gets the pitch type")]
		ADPitchType PitchType
		{
			// An ADPitchType enum, read together with Pitch, PitchRatio and PitchEnd.
			get;
		}
		#endregion

		#region Property get StartConditionType

		/// <include file='RenvonixAxDocs.xml' path='docs/members[@name="IADHelicalFeature"]/StartConditionType/*'/>		
		[DispId(19), Description("Returns the Start condition type of the helix")]
		ADHelixConditionType StartConditionType
		{
			// Decides whether StartTransitionAngle and StartFlatAngle carry meaningful values.
			get;
		}


		#endregion

		#region Property get EndConditionType

		/// <include file='RenvonixAxDocs.xml' path='docs/members[@name="IADHelicalFeature"]/EndConditionType/*'/>
		[DispId(20), Description("Returns the End condition type of the helix")]
		ADHelixConditionType EndConditionType
		{
			// Decides whether EndTransitionAngle and EndFlatAngle carry meaningful values. Read it
			// separately from the start condition.
			get;
		}
		#endregion

		#endregion
	}
	#endregion
}
