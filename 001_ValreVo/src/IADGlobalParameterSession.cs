/*
 * Specializes IADSession for a global-parameter workspace by adding configuration selection.
 * Configurations lists what is available, and ActiveConfiguration reads or switches which one the
 * session uses. A caller usually picks an element from Configurations and assigns it to
 * ActiveConfiguration.
 */
using System;
using System.Runtime.InteropServices;
using System.Runtime.InteropServices.CustomMarshalers;
using System.ComponentModel;
using Attributes;
namespace ValreVo
{    
	/// <summary>
	/// IADGlobalParameterSession interface represents an instance of a Global Parameters workspace.
	/// </summary>
    /// <include file='RenvonixAxDocs.xml' path='docs/members[@name="IADGlobalParameterSession"]/IADGlobalParameterSession/*'/>
    [Guid("236CD82C-3B01-4A01-A704-46D974255C02"),
	 InterfaceType(ComInterfaceType.InterfaceIsDual), ComVisible(true),
	 Description("IADGlobalParameterSession interface represents an instance of a Global Parameters workspace.")]
	public interface IADGlobalParameterSession : IADSession
	{

		#region Properties
		#region Property get/set ActiveConfiguration

		/// <include file='RenvonixAxDocs.xml' path='docs/members[@name="IADGlobalParameterSession"]/ActiveConfiguration/*'/>
		[DispId(1), Description("Gets/sets the Active Configuration for this session")]
		IADConfiguration ActiveConfiguration
		{
			// The getter is declared before the setter, which fixes the order of their two vtable
			// slots. Swapping them would break early-bound clients.
			get;
			// Takes an IADConfiguration, normally one read from the Configurations collection of
			// this same session.
			set;
		}
		#endregion

		#region Property get Configurations

		/// <include file='RenvonixAxDocs.xml' path='docs/members[@name="IADGlobalParameterSession"]/Configurations/*'/>
		[DispId(2), Description("Returns collection of configurations present in this session")]
		IADConfigurations Configurations
		{
			// Read-only collection. New configurations are not added through this property; it
			// only supplies candidates for ActiveConfiguration.
			get;
		}
		#endregion
		#endregion
	}
}
