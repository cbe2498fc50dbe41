using System;
using System.Collections;
using System.Runtime.InteropServices;
using System.ComponentModel;

namespace ValreVo
{
	/// <summary>
	/// Dual interface, please see IDispatch in MSDN
	/// </summary>
	[ComVisible(true), Guid("D7D87458-500F-4e0d-AB8C-B496C5DDF5E5"), Description("IADParameters Interface"), InterfaceType(System.Runtime.InteropServices.ComInterfaceType.InterfaceIsDual)]
	public interface IADParameters 
	{
		/// <summary>Returns an enumerator for the collection</summary>
		[DispId(-4)]
		[Description("Returns an enumerator for the collection")]
		IEnumerator GetEnumerator();

		/// <summary>Given a name or numerical index into the collection, returns the corresponding parameter</summary>
		[DispId(0)]
		[Description("Given a name or numerical index into the collection, returns the corresponding parameter")]
		IADParameter Item(object index);
		
        /// <summary>Returns the number of parameters in this collection (r/o)</summary>
		[DispId(1)]
		int Count {[Description("Returns the number of parameters in this collection")] get;}
		
		/// <summary>Returns an enumerator for the collection (r/o)</summary>
		[DispId(2)]
		DIEnum Enum {[Description("Returns an enumerator for the collection")] get;}

        /// <summary>Creates a new parameter and returns its interface</summary>
        [DispId(3)]
        [Description("Creates a new parameter and returns its interface")]
        IADParameter NewParameter([In]string name, [In]ADParameterType type);

		/// <summary>Open a parameter transaction</summary>
		[DispId(4)]
		[Description("Open a parameter transaction")]
		void OpenParameterTransaction();

		/// <summary>Close a parameter transaction</summary>
		[DispId(5)]
		[Description("Close a parameter transaction")]
		void CloseParameterTransaction();

		/// <summary>Cancel a parameter transaction</summary>
		[DispId(6)]
		[Description("Cancel a parameter transaction")]
		void CancelParameterTransaction();
	}
}
