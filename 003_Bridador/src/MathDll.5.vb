Partial Friend Class MathDll
    <System.Runtime.InteropServices.DllImport("mecwayd.dll", EntryPoint:="PardisoSymmetric", CallingConvention:=System.Runtime.InteropServices.CallingConvention.Cdecl)>
    Private Shared Sub PardisoSymmetric64(ByRef n As Integer, <System.Runtime.InteropServices.In()> ByVal a() As Double, <System.Runtime.InteropServices.In()> ByVal ia() As Integer, <System.Runtime.InteropServices.In()> ByVal ja() As Integer, ByRef nrhs As Integer, <System.Runtime.InteropServices.In()> ByVal b(,) As Double, <System.Runtime.InteropServices.Out()> ByVal x(,) As Double, ByRef error1 As Integer)
    End Sub

    Public Shared Sub PardisoSymmetric(ByRef n As Integer, ByVal a() As Double, ByVal ia() As Integer, ByVal ja() As Integer, ByRef nrhs As Integer, ByVal b(,) As Double, ByVal x(,) As Double, ByRef error1 As Integer)
        ' When n is zero or less nothing is solved, x is left as it was, and no exception is
        ' thrown.
        If n > 0 Then
            ' This sentinel is written into x(0, 0) first. If it is still there after the solve,
            ' the solver wrote nothing to x.
            Dim obscure_x_value As Double = 1.23456987654321E+248
            x(0, 0) = obscure_x_value
            SetPardisoRamLimitEnvVars()
            PardisoSymmetric64(n, a, ia, ja, nrhs, b, x, error1)
            ' This case is logged and then thrown here, because ThrowPardisoError does not
            ' throw for error1 = 0.
            If x(0, 0) = obscure_x_value And error1 = 0 Then
                'safeguard against pardiso failing to write values to x, but still returning 0 for error, which does occur
                DebugLog.GetInstance.AppendLine("Pardiso failed." & n & ".", DebugLog.LogLevel.Error)
                Throw New Exception("P" & error1 & " Matrix solver returned no solution")
            End If
            ' Any nonzero code throws here, after the sentinel check has run.
            ThrowPardisoError(error1)
        End If

    End Sub

    ''' <summary>
    ''' Code 0 returns silently and every other code throws. The "P" prefix shows which solver
    ''' raised the code.
    ''' </summary>
    Public Shared Sub ThrowPardisoError(ByVal errorCode As Integer)
        Select Case errorCode
            Case 0
            Case -2, -9
                'max num of equations is unknown, it seems to be well over 20M
                Throw New Exception("P" & errorCode & " Insufficient memory for matrix solver")
            Case -4
                'happens when all elements connect to the same node (probably usually happens due to a bug, but it also occurs if the user puts a zero density and young's modulus for some elements)
                Throw New Exception("P" & errorCode & " May be underconstrained or have zero material property values.")
            Case -10
                'no permission to create/open files. This may also be the error if all the disk space is used up
                Throw New Exception("Problem opening temporary files")
            Case -11
                'can occur if we run out of disk space
                Throw New Exception("Read/write problems with temporary file")
            Case Else
                Throw New Exception("P" & errorCode)
        End Select
    End Sub

    ''' <summary>
    ''' Code 0 returns silently and every other code throws, prefixed "A".
    ''' </summary>
    Public Shared Sub ThrowArpackError(ByVal errorCode As Integer)
        Select Case errorCode
            Case 0
            Case -9 'density is zero
                Throw New Exception("A" & errorCode & " Material density may be zero.")
            Case Else
                Throw New Exception("A" & errorCode)
        End Select
    End Sub

    ''' <summary>
    ''' Any nonzero LAPACK info throws, prefixed "L". There are no specific messages.
    ''' </summary>
    Public Shared Sub ThrowLapackError(ByVal errorCode As Integer)
        Select Case errorCode
            Case 0
            Case Else
                Throw New Exception("L" & errorCode)
        End Select
    End Sub

    ''' <summary>
    ''' Result is in megabytes of 1,000,000 bytes, reduced to 90%. For example, 16,000,000,000 bytes
    ''' available gives 16000, then 14400.
    ''' </summary>
    Public Shared Function PardisoRamLimit0() As Integer
        Dim ramLimit As Integer = My.Computer.Info.AvailablePhysicalMemory \ (1000 * 1000)
        ramLimit = CInt(ramLimit * 0.9)
        Return ramLimit
    End Function

    'takes about 0.1 seconds, so only call when necessary
    Private Shared Sub SetPardisoRamLimitEnvVars()
        'see pardiso manual section 4 for description of max core size
        'see pardiso manual section 8.1 for more info about out-of-core operation
        'Setting max core size higher than necessary causes the pardiso peak memory usage to exceed what is necessary for the out of core threshhold in solving the matrix. However, having a larger max core size does speed up pardiso file operations.
        '=============================================================================================================
        'We can assume that as long as the max core size used is less than the available ram space, everything
        'will operate fine for the solve step and return an accurate result. 90% of pc memory is chosen so
        'that pardiso will not use all ram even when this much is allocated.
        System.Environment.SetEnvironmentVariable("MKL_PARDISO_OOC_MAX_CORE_SIZE", CStr(PardisoRamLimit0()))
        '=============================================================================================================
        'The data in MKL_PARDISO_OOC_MAX_SWAP_SIZE is not compressed, so it takes up just as much space as keeping 
        'the derived matrices in RAM would take up. MKL_PARDISO_OOC_MAX_SWAP_SIZE's default value is so small that
        'it would be more efficient to just set it to zero and make pardiso's behaviour only dependant on
        'MKL_PARDISO_OOC_MAX_CORE_SIZE
        System.Environment.SetEnvironmentVariable("MKL_PARDISO_OOC_MAX_SWAP_SIZE", "0")
    End Sub

End Class
