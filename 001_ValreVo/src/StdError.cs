using System;

namespace ValreVo
{
	/// <summary>
	/// These errors are returned, fired or dispatched 
	/// </summary>
	public enum StdError
	{
		#region Standard 
		/// <summary>
		/// Unexpected failure
		/// </summary>
		[System.ComponentModel.Description("Unexpected failure")]
		STD_E_UNEXPECTED = -2147418113,
		/// <summary>
		/// Not implemented
		/// </summary>
		[System.ComponentModel.Description("Not implemented")]
		STD_E_NOTIMPL = -2147467263,
		/// <summary>
		/// Ran out of memory
		/// </summary>
		[System.ComponentModel.Description("Ran out of memory")]
		STD_E_OUTOFMEMORY = -2147024882,
		/// <summary>
		/// One or more arguments are invalid
		/// </summary>
		[System.ComponentModel.Description("One or more arguments are invalid")]
		STD_E_INVALIDARG = -2147024809,
		/// <summary>
		/// Operation aborted
		/// </summary>
		[System.ComponentModel.Description("Operation aborted")]
		STD_E_ABORT = -2147467260,
		/// <summary>
		/// Unspecified error
		/// </summary>
		[System.ComponentModel.Description("Unspecified error")]
		STD_E_FAIL = -2147467259,
		/// <summary>
		/// General access denied error
		/// </summary>
		[System.ComponentModel.Description("General access denied error")]
		STD_E_ACCESSDENIED = -2147024891,

		/// <summary>
		/// Type mismatch
		/// </summary>
		[System.ComponentModel.Description("Type mismatch")]
		STD_DISP_E_TYPEMISMATCH = -2147352571,
		/// <summary>
		/// Unknown name
		/// </summary>
		[System.ComponentModel.Description("Unknown name")]
		STD_DISP_E_UNKNOWNNAME = -2147352570,
		/// <summary>
		/// Exception occurred
		/// </summary>
		[System.ComponentModel.Description("Exception occurred")]
		STD_DISP_E_EXCEPTION = -2147352567,
		/// <summary>
		/// Out of present range
		/// </summary>
		[System.ComponentModel.Description("Out of present range")]
		STD_DISP_E_OVERFLOW = -2147352566,
		/// <summary>
		/// Invalid index
		/// </summary>
		[System.ComponentModel.Description("Invalid index")]
		STD_DISP_E_BADINDEX = -2147352565,
		/// <summary>
		/// Invalid number of parameters
		/// </summary>
		[System.ComponentModel.Description("Invalid number of parameters")]
		STD_DISP_E_BADPARAMCOUNT = -2147352562,
		/// <summary>
		/// Parameter not optional
		/// </summary>
		[System.ComponentModel.Description("Parameter not optional")]
		STD_DISP_E_PARAMNOTOPTIONAL = -2147352561,
        /// <summary>
        /// Invalid Pointer
        /// </summary>
        [System.ComponentModel.Description("Invalid Pointer")]
        STD_E_POINTER = -2147467261,

        #endregion
    }
}
