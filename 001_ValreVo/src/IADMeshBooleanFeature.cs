using System;
using System.Runtime.InteropServices;
using System.ComponentModel;

namespace ValreVo
{
	/// <summary>
	/// Renvonix Design Mesh Boolean Feature interface pointer wrapper
	/// <para>generated from IADMeshBooleanFeature</para>
	/// </summary>
	[Guid("6B0E5C3A-2F41-4D8B-9A7E-3C1D5F20B8A4")]
	[ComVisible(true)]
	[InterfaceType(ComInterfaceType.InterfaceIsDual)]
	[Description("IADMeshBooleanFeature interface")]
	public interface IADMeshBooleanFeature : IADPartFeature
	{
	}
}
