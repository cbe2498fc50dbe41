/*
 * Holds the options used when exporting IGES files: eight independent boolean flags, the export
 * Units, and EOLLength. Every property is a get/set pair with DispIds 1 to 10 in declaration
 * order. A caller sets the wanted values before an export uses them.
 */
using System;
using System.Runtime.InteropServices;
using System.Runtime.InteropServices.CustomMarshalers;
using System.ComponentModel;
using Attributes;
namespace ValreVo
{
	#region IADIGESOptions interface
	/// <summary>
	/// IADIGESOptions interface
	/// </summary>
    /// <include file='RenvonixAxDocs.xml' path='docs/members[@name="IADIGESOptions"]/IADIGESOptions/*'/>
    [Guid("F0F76EB3-4904-4e7a-8E15-B13D7BCB572C"),
	 InterfaceType(ComInterfaceType.InterfaceIsDual), ComVisible(true),
	 Description("IADIGESOptions interface")]
	public interface IADIGESOptions
	{
		#region Functions


		#region Property get/set IsMSBO

		/// <include file='RenvonixAxDocs.xml' path='docs/members[@name="IADIGESOptions"]/IsMSBO/*'/>
		[DispId(1), Description("Gets/sets the flag indicating if the MSBO IGES option is enabled")]
		bool IsMSBO
		{
			// In each pair the getter is declared before the setter, which fixes the order of
			// their vtable slots. Keep that order when editing.
			get;
			// A plain boolean switch. Setting it does not touch any other flag in this interface.
			set;
		}


		#endregion

		#region Property get/set IsAutoCAD

		/// <include file='RenvonixAxDocs.xml' path='docs/members[@name="IADIGESOptions"]/IsAutoCAD/*'/>
		[DispId(2), Description("Gets/sets the flag indicating if the AutoCAD IGES option is enabled")]
		bool IsAutoCAD
		{
			get;
			set;
		}


		#endregion

		#region Property get/set IsJAMA

		/// <include file='RenvonixAxDocs.xml' path='docs/members[@name="IADIGESOptions"]/IsJAMA/*'/>
		[DispId(3), Description("Gets/sets the flag indicating if the JAMA IGES option is enabled")]
		bool IsJAMA
		{
			get;
			set;
		}


		#endregion

		#region Property get/set HasWireAsCopiousData

		/// <include file='RenvonixAxDocs.xml' path='docs/members[@name="IADIGESOptions"]/HasWireAsCopiousData/*'/>
		[DispId(4), Description("Gets/sets the flag indicating if the \"Wire as Copious data\" IGES option is enabled")]
		bool HasWireAsCopiousData
		{
			get;
			set;
		}


		#endregion

		#region Property get/set HasTrimmedCurves

		/// <include file='RenvonixAxDocs.xml' path='docs/members[@name="IADIGESOptions"]/HasTrimmedCurves/*'/>
		[DispId(5), Description("Gets/sets the flag indicating if the \"Trimmed Curves\" IGES option is enabled")]
		bool HasTrimmedCurves
		{
			get;
			set;
		}


		#endregion

		#region Property get/set HasTrimSurfacesAsNURBS

		/// <include file='RenvonixAxDocs.xml' path='docs/members[@name="IADIGESOptions"]/HasTrimSurfacesAsNURBS/*'/>
		[DispId(6), Description("Gets/sets the flag indicating if the \"Trim Surfaces as NURBS\" IGES option is enabled")]
		bool HasTrimSurfacesAsNURBS
		{
			get;
			set;
		}


		#endregion

		#region Property get/set HasEllipsesAsNURBS

		/// <include file='RenvonixAxDocs.xml' path='docs/members[@name="IADIGESOptions"]/HasEllipsesAsNURBS/*'/>
		[DispId(7), Description("Gets/sets the flag indicating if the \"Ellipses as NURBS\" IGES option is enabled")]
		bool HasEllipsesAsNURBS
		{
			get;
			set;
		}


		#endregion

		#region Property get/set HasBoundedSurfaces

		/// <include file='RenvonixAxDocs.xml' path='docs/members[@name="IADIGESOptions"]/HasBoundedSurfaces/*'/>
		[DispId(8), Description("Gets/sets the flag indicating if the \"Bounded Surfaces\" IGES option is enabled")]
		bool HasBoundedSurfaces
		{
			get;
			set;
		}


		#endregion

		#region Property get/set Units

		/// <include file='RenvonixAxDocs.xml' path='docs/members[@name="IADIGESOptions"]/Units/*'/>
		[DispId(9), Description("Gets/sets the units used when exporting IGES files")]
		ADUnits Units
		{
			// Uses the ADUnits enum, so only values defined by that enum can be assigned.
			get;
			set;
		}


		#endregion

		#region Property get/set EOLLength

		/// <include file='RenvonixAxDocs.xml' path='docs/members[@name="IADIGESOptions"]/EOLLength/*'/>
		[DispId(10), Description("Gets/sets the EOL length IGES option.  Value must be between 1 through 4")]
		int EOLLength
		{
			// The description limits this value to 1 through 4. The interface itself does not
			// check the range, so a value such as 0 or 5 must be rejected by whatever implements
			// or calls it.
			get;
			// Validate before assigning. For example, 4 is accepted and 5 is outside the stated
			// range.
			set;
		}


        #endregion

        #endregion
    }
	#endregion
}
