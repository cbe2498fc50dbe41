' Stand-in for SlimDX.Result and SlimDX.SlimDXException (the SlimDX library is not to be had
' here). A Result carries a Direct3D HRESULT; the stand-in device always succeeds, so its
' methods give Code 0.

''' <summary>
''' The outcome of a Direct3D call: Code 0 is success, negative codes are failures.
''' </summary>
Public Structure Result
    Public ReadOnly Property Code As Integer

    Public Sub New(code As Integer)
        _Code = code
    End Sub
End Structure

''' <summary>
''' A Direct3D call that failed, with its result code.
''' </summary>
Public Class SlimDXException
    Inherits Exception

    Public ReadOnly Property ResultCode As Result

    Public Sub New(result As Result)
        MyBase.New("Direct3D call failed with code " & result.Code & ".")
        _ResultCode = result
    End Sub
End Class
