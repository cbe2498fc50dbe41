using System;
using System.Runtime.InteropServices;
using System.ComponentModel;

namespace ValreVo
{
	/// <summary>
	/// Renvonix Design User interface pointer wrapper 
	/// <para>generated from IADUser</para>
	/// </summary>
	[Guid("C47AA15A-6B48-4a00-B8D8-4F3FD9E4674A")]
	[ComVisible(true)]
	[InterfaceType(ComInterfaceType.InterfaceIsDual)]
	[Description("IADUser interface")]
	public interface IADUser
	{
		/// <summary>
		/// Get
		/// </summary>
		[DispId(1)]
		ADObjectType Type
		{
			// Callers that take objects from mixed collections can check this value before casting
			// to IADUser.
			[Description("Returns a pre-defined constant that identifies the type of this object")]
			get;
		}

		/// <summary>
		/// Get
		/// </summary>
		[DispId(2)]
		string Name
		{
			[Description("Returns this user's name")]
			get;
		}

		/// <summary>
		/// Get
		/// </summary>
		[DispId(3)]
		IADRoot Root
		{
			// Root lets a caller reach the rest of the automation model from a single user object.
			[Description("Returns the automation root")]
			get;
		}
	}
}
