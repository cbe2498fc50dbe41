using System;
using System.Runtime.InteropServices;
using System.ComponentModel;

namespace ValreVo
{
	/// <summary>
	/// Dual interface, please see IDispatch in MSDN
	/// </summary>
	[ComVisible(true), Guid("C6427A08-343F-4a13-AE23-B11D97E0A4D3"),Description("IADParameter interface"),InterfaceType(System.Runtime.InteropServices.ComInterfaceType.InterfaceIsDual)]
	public interface IADParameter 
	{
		/// <summary>Returns a pre-defined constant that identifies the type of this object (r/o)</summary>
		[DispId(1)]
		ADObjectType Type {[Description("Returns a pre-defined constant that identifies the type of this object")] get;}

		/// <summary>Returns the type of the parameter</summary>
		[DispId(2)]
        ADParameterType ParameterType {[Description("Returns the type of the parameter")] get;}

		/// <summary>Returns the automation root (r/o)</summary>
		[DispId(3)]
		IADRoot Root {[Description("Returns the automation root")] get;}

		/// <summary>Sets/Returns the name of the parameter (r/w)</summary>
		[DispId(4)]
		string Name {[Description("Sets/Returns the name of the parameter")] get;set;}

		/// <summary>Sets/Returns the value of the parameter (r/w)</summary>
		[DispId(5)]
		double Value {[Description("Sets/Returns the value of the parameter")] get;set;}

		/// <summary>Sets/Returns current equation (r/w)</summary>
		[DispId(6)]
		string Equation {[Description("Sets/Returns current equation of the parameter")] get;set;}

		/// <summary>Sets/Returns the 'externally driven' property for the parameter (r/w)</summary>
		[DispId(7)]
		bool ExternallyDriven {[Description("Sets/Returns the 'externally driven' property for the parameter")] get;set;}

		/// <summary>Sets/Returns the units for the parameter's value (r/w)</summary>
		[DispId(8)]
		ADUnits Units {[Description("Sets/Returns the units for the parameter's value")] get;set;}

		/// <summary>Sets/Returns the comment for the parameter (r/w)</summary>
		[DispId(9)]
		string comment {[Description("Sets/Returns the comment for the parameter")] get;set;}

		/// <summary>Sets/Returns the source Document ID for an externally driven parameter (r/w)</summary>
		[DispId(10)]
		string SourceDocumentID {[Description("Sets/Returns the source Document ID for an externally driven parameter")] get;set;}

		/// <summary>Sets/Returns the source Item ID for an externally driven parameter (r/w)</summary>
		[DispId(11)]
		string SourceItemID {[Description("Sets/Returns the source Item ID for an externally driven parameter")] get;set;}

        /// <summary>Removes the parameter</summary>
        [DispId(12)]
        [Description("Removes the parameter")]
        void Remove();

		/// <summary>Returns true if the file defining the global parameters is missing. (r/o)</summary>
		[DispId(13)]
		bool IsMissingGlobal {[Description("Returns true if the file defining the global parameters is missing.")] get;}

		/// <summary>Returns true if there is a conflicting global and local parameter. (r/o)</summary>
		[DispId(14)]
		bool IsConflictingGlobal {[Description("Returns true if there is a conflicting global and local parameter.")] get;}
	}
}
