' Parses slash-keyword, fixed-column text result files and loads their values into a model.
' Sty0000Reader reads the run's _0000 file, which holds element counts and maps from system
' element numbers to user element numbers. StyReader reads one numbered time-step file into
' per-name collections of node and element values. StyImporter reads the _0000 file first, then
' reads step files _0001, _0002 and so on until one fails to parse. It writes each value into the
' model's field variables, using the maps to turn system numbers into user element numbers. Both
' readers drop "#" lines, and they return Nothing on any exception or when required sections are
' missing.
Imports System.IO

''' <summary>
''' Each Sys...ToUsr... array is sized by ReDim to its count, so it holds count+1 slots. The array
''' is indexed by system number from 1, and slot 0 is never written.
''' </summary>
Public Class Sty0000Reader
    ''' <summary>
    ''' This stays Nothing until a /CONTROL block is parsed, and Read returns Nothing in that case,
    ''' so NumSol acts as the marker that the header was found.
    ''' </summary>
    Public NumSol? As Integer
    Public SysSolToUsrSol() As Integer
    Public NumShel As Integer
    Public SysShelToUsrShel() As Integer
    Public NumSh3n As Integer
    Public SysSh3nToUsrSh3n() As Integer
    Public NumShl As Integer
    ''' <summary>
    ''' This merged shell map puts the 4-node shells at 1..NumShel and the 3-node shells after them
    ''' at NumShel+1..NumShl.
    ''' </summary>
    Public SysShlToUsrShl() As Integer
    Public NumSpri? As Integer
    Public SysSpriToUsrSpri() As Integer
    Public Shared Function Read(fileName As String) As Sty0000Reader
        Try
            Dim rawLines = CommonUtilities.ReadAllLinesSharing(fileName)
            Dim lines As New List(Of String)
            ' Comment lines are removed before parsing, so every index step below counts only data
            ' lines.
            For Each line In rawLines
                If Not line.StartsWith("#") Then
                    lines.Add(line)
                End If
            Next
            Dim result As New Sty0000Reader
            Dim foundEndData = False
            Dim i = 0
            ' Each pass takes one line as a keyword. Lines that match no branch are skipped one at
            ' a time, which is how unrelated blocks are passed over.
            While i < lines.Count
                Dim keyword = lines(i)
                i += 1

                ' After the keyword, two more lines are skipped, and then the counts are read from
                ' 10-character columns: column 1 (offset 0) is solids, 3 (offset 20) is 4-node
                ' shells, 6 (offset 50) is springs and 7 (offset 60) is 3-node shells.
                If keyword.Trim = "/CONTROL" Then
                    ' Found control line
                    i += 1
                    i += 1
                    Dim numbersLine = lines(i) : i += 1
                    result.NumSol = Integer.Parse(numbersLine.Substring(0, 10))
                    ' ReDim with upper bound NumSol gives indices 0..NumSol. For example, NumSol =
                    ' 4 yields five slots, with 1..4 used.
                    ReDim result.SysSolToUsrSol(result.NumSol)
                    result.NumShel = Integer.Parse(numbersLine.Substring(20, 10))
                    ReDim result.SysShelToUsrShel(result.NumShel)
                    result.NumSpri = Integer.Parse(numbersLine.Substring(50, 10))
                    ReDim result.SysSpriToUsrSpri(result.NumSpri)
                    result.NumSh3n = Integer.Parse(numbersLine.Substring(60, 10))
                    ReDim result.SysSh3nToUsrSh3n(result.NumSh3n)
                ElseIf keyword.Trim = "/SOLIDE" Then
                    ' Found solids
                    i += 1 ' Skip keyword
                    ' The section ends at the next line that starts with "/". That line is not
                    ' consumed, so the outer loop reads it as the next keyword. If the file ends
                    ' first, lines(i) throws and Read returns Nothing.
                    Do
                        Dim line = lines(i)
                        If line.StartsWith("/") Then Exit Do
                        i += 1 ' Consume line
                        ' Empty lines are ignored. Each record has the system number in columns
                        ' 0-9 and the user number in columns 10-19.
                        If (line.Length > 0) Then
                            Dim sysNum = Integer.Parse(line.Substring(0, 10))
                            Dim userFacing = Integer.Parse(line.Substring(10, 10))
                            result.SysSolToUsrSol(sysNum) = userFacing
                            ' Solid and tetra10 records take two lines, so the second line is
                            ' consumed without being read. The shell and spring sections below use
                            ' one line per record.
                            i += 1 ' Skip a line for some reason
                        End If
                    Loop
                ElseIf keyword.Trim = "/TETRA10" Then
                    ' Found tetra10s
                    i += 1 ' Skip keyword
                    Do
                        Dim line = lines(i)
                        If line.StartsWith("/") Then Exit Do
                        i += 1 ' Consume line
                        If (line.Length > 0) Then
                            Dim sysNum = Integer.Parse(line.Substring(0, 10))
                            Dim userFacing = Integer.Parse(line.Substring(10, 10))
                            ' Tetra10 entries are written into the solid map, so their system
                            ' numbers share the solid range and must not exceed NumSol.
                            result.SysSolToUsrSol(sysNum) = userFacing
                            i += 1 ' Skip a line for some reason
                        End If
                    Loop
                ElseIf keyword.Trim = "/SHELL" Then
                    ' Found shells
                    i += 1 ' Skip keyword
                    Do
                        Dim line = lines(i)
                        If line.StartsWith("/") Then Exit Do
                        i += 1 ' Consume line
                        If (line.Length > 0) Then
                            Dim sysNum = Integer.Parse(line.Substring(0, 10))
                            Dim userFacing = Integer.Parse(line.Substring(10, 10))
                            result.SysShelToUsrShel(sysNum) = userFacing
                        End If
                    Loop
                ElseIf keyword.Trim = "/SHELL3N" Then
                    ' Found 3-noded shells
                    i += 1 ' Skip keyword
                    Do
                        Dim line = lines(i)
                        If line.StartsWith("/") Then Exit Do
                        i += 1 ' Consume line
                        If (line.Length > 0) Then
                            Dim sysNum = Integer.Parse(line.Substring(0, 10))
                            Dim userFacing = Integer.Parse(line.Substring(10, 10))
                            result.SysSh3nToUsrSh3n(sysNum) = userFacing
                        End If
                    Loop
                ElseIf keyword.Trim = "/SPRING" Then
                    ' Found springs
                    i += 1 ' Skip keyword
                    Do
                        Dim line = lines(i)
                        If line.StartsWith("/") Then Exit Do
                        i += 1 ' Consume line
                        If (line.Length > 0) Then
                            Dim sysNum = Integer.Parse(line.Substring(0, 10))
                            Dim userFacing = Integer.Parse(line.Substring(10, 10))
                            result.SysSpriToUsrSpri(sysNum) = userFacing
                        End If
                    Loop
                ElseIf keyword.Trim = "/ENDDATA" Then
                    ' Only a flag is set here; scanning continues to the last line.
                    foundEndData = True
                End If
            End While

            ' The two shell maps are concatenated. For example, NumShel = 3 and NumSh3n = 2 give
            ' NumShl = 5, with 4-node shells in 1..3 and 3-node shells in 4..5.
            result.NumShl = result.NumShel + result.NumSh3n
            ReDim result.SysShlToUsrShl(result.NumShl)
            For iel = 1 To result.NumShel
                result.SysShlToUsrShl(iel) = result.SysShelToUsrShel(iel)
            Next
            For iel = 1 To result.NumSh3n
                result.SysShlToUsrShl(result.NumShel + iel) = result.SysSh3nToUsrSh3n(iel)
            Next


            ' The result is rejected if the file had no /ENDDATA or no /CONTROL block.
            If Not foundEndData Or Not result.NumSol.HasValue Then Return Nothing
            Return result
        Catch ex As Exception
            Return Nothing
        End Try
    End Function
End Class

''' <summary>
''' Holds one time step's values. Each element list gets a placeholder at index 0, so a value's list
''' position equals its system element number from Sty0000Reader.
''' </summary>
Class StyReader
    'Time
    Public Time? As Double

    ' Quantities
    Public NodalScalars As New Dictionary(Of String, Dictionary(Of Integer, Double))
    ''' <summary>
    ''' These vectors are keyed first by quantity name and then by node number.
    ''' </summary>
    Public NodalVectors As New Dictionary(Of String, Dictionary(Of Integer, VectorDouble))
    ''' <summary>
    ''' The position in each list is the system solid number, and index 0 is a placeholder.
    ''' </summary>
    Public SolidScalars As New Dictionary(Of String, List(Of Double))
    Public SolidTensors As New Dictionary(Of String, List(Of Vector6))
    ''' <summary>
    ''' This list is created only when a /STR_FUL block appears and otherwise stays Nothing. Each
    ''' entry is a 2-D array with 9 columns and one row per sub-entry plus an unused row 0.
    ''' </summary>
    Public SolidTensorsStressFull As List(Of Double(,))
    Public ShellScalars As New Dictionary(Of String, List(Of Double))
    ''' <summary>
    ''' Each data line can add two entries, one per 60-character group.
    ''' </summary>
    Public ShellTensors As New Dictionary(Of String, List(Of VectorDouble))
    Public SpringScalars As New Dictionary(Of String, List(Of Double))
    Public Shared Function Read(fileName As String) As StyReader
        Try
            Dim messageLines = CommonUtilities.ReadAllLinesSharing(fileName)
            Dim lines As New List(Of String)
            For Each line In messageLines
                If Not line.StartsWith("#") Then
                    lines.Add(line)
                End If
            Next
            Dim result As New StyReader
            Dim foundEndData = False
            Dim i = 0
            While i < lines.Count
                Dim keyword = lines(i)
                i += 1

                ' Keywords are padded to 10-character fields, so the prefix includes the trailing
                ' spaces. The time is read from the first 16 characters of the second line after
                ' the keyword.
                If keyword.StartsWith("/GLOBAL    ") Then
                    ' Found global line
                    i += 1
                    Dim numbersLine = lines(i) : i += 1
                    result.Time = Double.Parse(numbersLine.Substring(0, 16))
                ElseIf keyword.StartsWith("/NODAL     /SCALAR    ") Then
                    ' Found nodal scalar line
                    Dim name = lines(i).Trim
                    i += 1

                    ' Found nodal scalar line
                    result.NodalScalars.Add(name, New Dictionary(Of Integer, Double))
                    Do
                        Dim line = lines(i)
                        If line.StartsWith("/") Then Exit Do
                        i += 1 ' Consume line
                        ' The node number is in columns 0-9, and the value is in columns 10-29,
                        ' parsed with the invariant culture.
                        Dim nodeNum = Integer.Parse(line.Substring(0, 10))
                        Dim value = Double.Parse(line.Substring(10, 20), System.Globalization.CultureInfo.InvariantCulture)
                        result.NodalScalars(name).Add(nodeNum, value)
                    Loop

                ElseIf keyword.StartsWith("/NODAL     /VECTOR    ") Then
                    ' Found nodal vector line
                    Dim name = lines(i).Trim
                    i += 1

                    ' Found nodal vector line
                    result.NodalVectors.Add(name, New Dictionary(Of Integer, VectorDouble))
                    Do
                        Dim line = lines(i)
                        If line.StartsWith("/") Then Exit Do
                        i += 1
                        Dim nodeNum = Integer.Parse(line.Substring(0, 10))
                        ' The three components come from 20-character columns starting at offsets
                        ' 10, 30 and 50.
                        Dim value = New VectorDouble(Double.Parse(line.Substring(10, 20)), Double.Parse(line.Substring(30, 20)), Double.Parse(line.Substring(50, 20)))
                        result.NodalVectors(name).Add(nodeNum, value)
                    Loop

                ElseIf keyword.StartsWith("/SOLID     /SCALAR    ") Then
                    ' Found solid scalar line
                    Dim name = lines(i).Trim
                    i += 1

                    ' Found solid scalar line
                    result.SolidScalars.Add(name, New List(Of Double))
                    ' Each line holds up to six 20-character values, and a short last line stops
                    ' at its last full field. For example, a line of length 45 yields two values,
                    ' because a third would need length 60.
                    result.SolidScalars(name).Add(0) ' Dummy
                    Do
                        Dim line = lines(i)
                        If line.StartsWith("/") Then Exit Do
                        i += 1
                        For k = 0 To 5
                            If line.Length < k * 20 + 20 Then Exit For
                            result.SolidScalars(name).Add(Double.Parse(line.Substring(k * 20, 20)))
                        Next
                    Loop

                ElseIf keyword.StartsWith("/SOLID     /TENSOR    /STR_FUL") Then
                    ' Found solid tensor stress line
                    Dim name = lines(i).Trim
                    i += 1

                    ' Found solid tensor stress line
                    result.SolidTensorsStressFull = New List(Of Double(,))
                    result.SolidTensorsStressFull.Add(Nothing)
                    Do
                        Dim line = lines(i)
                        If line.StartsWith("/") Then Exit Do
                        ' Each entry starts with a line whose first 10 characters give a row count
                        ' n, and the array is sized (n+1, 9). When n = 1, an extra line first
                        ' fills columns 7-8, then a line fills columns 0-5, then a line fills
                        ' column 6. When n > 1, each row reads columns 0-5 from one line and then
                        ' columns 6-8 from the next line.
                        Dim tetraType = Integer.Parse(line.Substring(0, 10))
                        i += 1
                        Dim tensor(tetraType, 8) As Double
                        For j = 1 To tetraType
                            If tetraType = 1 Then
                                line = lines(i) : i += 1
                                tensor(j, 7) = Double.Parse(line.Substring(0, 20))
                                tensor(j, 8) = Double.Parse(line.Substring(20, 20))
                            End If
                            line = lines(i) : i += 1
                            For k = 0 To 5
                                tensor(j, k) = Double.Parse(line.Substring(20 * k, 20))
                            Next
                            line = lines(i) : i += 1
                            tensor(j, 6) = Double.Parse(line.Substring(0, 20))
                            If tetraType > 1 Then
                                tensor(j, 7) = Double.Parse(line.Substring(20, 20))
                                tensor(j, 8) = Double.Parse(line.Substring(40, 20))
                            End If
                        Next
                        result.SolidTensorsStressFull.Add(tensor)
                    Loop

                ElseIf keyword.StartsWith("/SOLID     /TENSOR    ") Then
                    ' Found solid tensor line
                    If keyword.Trim.EndsWith("/STRAIN_FUL") Or keyword.Trim.EndsWith("/STR_FUL") Then
                        ' Continue While leaves i on the name line. The name and the numeric data
                        ' lines are then taken as unknown keywords and skipped one by one until
                        ' the next recognised "/" line.
                        Continue While
                    End If
                    Dim name = lines(i).Trim
                    i += 1

                    ' Found solid tensor line
                    result.SolidTensors.Add(name, New List(Of Vector6))
                    ' A placeholder is added at index 0, and each line then fills a Vector6 at
                    ' indices 1-6 from six 20-character columns.
                    result.SolidTensors(name).Add(Nothing) ' Dummy
                    Do
                        Dim line = lines(i)
                        If line.StartsWith("/") Then Exit Do
                        i += 1
                        Dim value = New Vector6
                        For k = 0 To 5
                            value(k + 1) = Double.Parse(line.Substring(20 * k, 20))
                        Next
                        result.SolidTensors(name).Add(value)
                    Loop

                ElseIf keyword.StartsWith("/SHELL     /SCALAR    ") Then
                    ' Found shell scalar line
                    Dim name = lines(i).Trim
                    i += 1

                    ' Found shell scalar line
                    result.ShellScalars.Add(name, New List(Of Double))
                    ' The shell scalars use the same six-per-line layout and index-0 placeholder
                    ' as the solid scalars.
                    result.ShellScalars(name).Add(0) ' Dummy
                    Do
                        Dim line = lines(i)
                        If line.StartsWith("/") Then Exit Do
                        i += 1
                        For k = 0 To 5
                            If line.Length < k * 20 + 20 Then Exit For
                            result.ShellScalars(name).Add(Double.Parse(line.Substring(k * 20, 20)))
                        Next
                    Loop

                ElseIf keyword.StartsWith("/SHELL     /TENSOR    ") Then
                    ' Found shell tensor line
                    If keyword.Trim.EndsWith("/STRESS_FUL") Then
                        ' /STRESS_FUL shell blocks are skipped line by line, in the same way as
                        ' the solid full tensors.
                        Continue While
                    End If
                    Dim name = lines(i).Trim
                    i += 1

                    ' Found shell tensor line
                    result.ShellTensors.Add(name, New List(Of VectorDouble))
                    result.ShellTensors(name).Add(Nothing) ' Dummy
                    Do
                        Dim line = lines(i)
                        If line.StartsWith("/") Then Exit Do
                        i += 1

                        ' Each 60-character group holds three 20-character values, which fill the
                        ' AxisType components 1-3 of a VectorDouble. For example, a line of length
                        ' 120 appends two vectors, and a line of length 60 appends one.
                        For ipt = 0 To 1 ' For both Gauss points
                            If line.Length < ipt * 60 + 60 Then Exit For
                            Dim value = New VectorDouble
                            For k = 0 To 2
                                value(CType(k + 1, AxisType), 0) = Double.Parse(line.Substring(60 * ipt + 20 * k, 20))
                            Next
                            result.ShellTensors(name).Add(value)
                        Next
                    Loop

                ElseIf keyword.StartsWith("/SPRING    /SCALAR    ") Then
                    ' Found spring scalar line
                    Dim name = lines(i).Trim
                    i += 1

                    ' Found spring scalar line
                    result.SpringScalars.Add(name, New List(Of Double))
                    ' The spring scalars use the same six-per-line layout with a placeholder at
                    ' index 0.
                    result.SpringScalars(name).Add(0) ' Dummy
                    Do
                        Dim line = lines(i)
                        If line.StartsWith("/") Then Exit Do
                        i += 1
                        For k = 0 To 5
                            If line.Length < k * 20 + 20 Then Exit For
                            result.SpringScalars(name).Add(Double.Parse(line.Substring(k * 20, 20)))
                        Next
                    Loop

                ElseIf keyword.StartsWith("/ENDDATA") Then
                    foundEndData = True
                End If
            End While

            ' The step is rejected without a /GLOBAL time or without /ENDDATA.
            If Not result.Time.HasValue Or Not foundEndData Then Return Nothing
            Return result
        Catch ex As Exception
            ' Any failure gives Nothing, and the importer takes Nothing as the end of the
            ' available steps.
            Return Nothing
        End Try
    End Function
End Class
''' <summary>
''' Loads a run's result files into the model, one time step per numbered file.
''' </summary>
Class StyImporter
    ''' <summary>
    ''' Nothing is imported if the _0000 file is missing or invalid. Exceptions raised while writing
    ''' values are not caught here and reach the caller.
    ''' </summary>
    Public Shared Sub Read(directory As String, runName As String, model As ModelData)
        Dim solidSolutionInfo = Sty0000Reader.Read(Path.Combine(directory, runName & "_0000.sty"))
        If solidSolutionInfo Is Nothing Then Return

        ' Read time steps
        For i = 1 To 9999
            ' File number i maps to step i-1, so runName_0001.sty fills step 0. The "D4" format
            ' pads the number to four digits.
            Dim iStep = i - 1

            ' Steps already in the model are left unchanged, and their files are not read.
            If model.TimeSteps.HasTimeStep(iStep) Then Continue For

            Dim res = StyReader.Read(Path.Combine(directory, runName & "_" & i.ToString("D4") & ".sty"))
            ' The first missing or incomplete step file ends the import, and later files are never
            ' read.
            If res Is Nothing Then Exit For

            model.TimeSteps.NativeTimeValue(iStep) = res.Time

            ' Nodal scalars
            For Each n In res.NodalScalars.Keys
                ' Each scalar name is registered as a user-defined variable, or found if it
                ' already exists.
                Dim fvt = FieldVariableNames.GetInstance.AddOrFindUserDefinedVariable(n)
                Dim x = res.NodalScalars(n)
                For Each p In x.Keys
                    ' Node numbers above NumNodes are dropped.
                    If p <= model.NumNodes Then
                        model.TimeSteps.FieldVariables(iStep).NodeValue(fvt, p) = x(p)
                    End If
                Next
            Next

            ' Nodal vectors
            For Each n In res.NodalVectors.Keys
                Dim fvtx, fvty, fvtz As FieldVariableType
                ' Three known names map to the built-in X/Y/Z variables. "Coordinates" is not
                ' stored but is used below to orient stresses. Any other name gets "_X", "_Y" and
                ' "_Z" variables.
                If n = "Displacement" Then
                    fvtx = FieldVariableType.DisplacementX
                    fvty = FieldVariableType.DisplacementY
                    fvtz = FieldVariableType.DisplacementZ
                ElseIf n = "Velocity" Then
                    fvtx = FieldVariableType.VelocityX
                    fvty = FieldVariableType.VelocityY
                    fvtz = FieldVariableType.VelocityZ
                ElseIf n = "Acceleration" Then
                    fvtx = FieldVariableType.AccelerationX
                    fvty = FieldVariableType.AccelerationY
                    fvtz = FieldVariableType.AccelerationZ
                ElseIf n = "Coordinates" Then
                    Continue For
                Else
                    fvtx = FieldVariableNames.GetInstance().AddOrFindUserDefinedVariable(n & "_X")
                    fvty = FieldVariableNames.GetInstance().AddOrFindUserDefinedVariable(n & "_Y")
                    fvtz = FieldVariableNames.GetInstance().AddOrFindUserDefinedVariable(n & "_Z")
                End If

                Dim x = res.NodalVectors(n)
                For Each p In x.Keys
                    If p <= model.NumNodes Then
                        model.TimeSteps.FieldVariables(iStep).NodeValue(fvtx, p) = x(p).X
                        model.TimeSteps.FieldVariables(iStep).NodeValue(fvty, p) = x(p).Y
                        model.TimeSteps.FieldVariables(iStep).NodeValue(fvtz, p) = x(p).Z
                    End If
                Next
            Next

            ' Solid scalars
            For Each n In res.SolidScalars.Keys
                Dim v = res.SolidScalars(n)
                Dim fvt = FieldVariableNames.GetInstance.AddOrFindUserDefinedVariable(n)
                ' Solids are walked in system order and mapped to user element numbers. The same
                ' element-constant value is written at each of the element's Etype nodes. v(isol)
                ' lines up because of the placeholder at index 0.
                For isol = 1 To solidSolutionInfo.NumSol
                    Dim iel = solidSolutionInfo.SysSolToUsrSol(isol)
                    Dim etype = model.Element(iel).Etype
                    For jn = 1 To etype
                        model.TimeSteps.FieldVariables(iStep).ElementValue(fvt, iel, jn) = v(isol)
                    Next
                Next
            Next

            ' Solid tensors
            For Each n In res.SolidTensors.Keys
                Dim v = res.SolidTensors(n)
                If n = "Stress" Then
                    ' A step with a "Stress" solid tensor but no "Coordinates" vector makes this
                    ' lookup throw.
                    Dim coords = res.NodalVectors("Coordinates")
                    For isol = 1 To solidSolutionInfo.NumSol
                        Dim iel = solidSolutionInfo.SysSolToUsrSol(isol)
                        ' Only this branch skips user numbers outside 1..NumElements.
                        If iel < 1 Or iel > model.NumElements Then Continue For
                        Dim eW = model.Element(iel)
                        ' Index 0 stays unused, and slots 1..Etype hold the step's coordinates of
                        ' the element's nodes.
                        Dim ecoords(eW.Etype) As VectorDouble
                        For j = 1 To eW.Etype
                            ecoords(j) = coords(eW(j))
                        Next
                        ' A coordinate system is built from the element shape and these node
                        ' positions. Its indexer is applied to the stress tensor, and the six
                        ' components of the result go into the built-in stress variables at every
                        ' node of the element.
                        Dim ecs = New ElementCoordinateSystem(eW.Shape, ecoords)
                        Dim stress = ecs(v(isol), 1)
                        For j = 1 To eW.Etype
                            model.TimeSteps.FieldVariables(iStep).ElementValue(FieldVariableType.StressXX, iel, j) = stress.c11
                            model.TimeSteps.FieldVariables(iStep).ElementValue(FieldVariableType.StressYY, iel, j) = stress.c22
                            model.TimeSteps.FieldVariables(iStep).ElementValue(FieldVariableType.StressZZ, iel, j) = stress.c33
                            model.TimeSteps.FieldVariables(iStep).ElementValue(FieldVariableType.StressXY, iel, j) = stress.c12
                            model.TimeSteps.FieldVariables(iStep).ElementValue(FieldVariableType.StressYZ, iel, j) = stress.c23
                            model.TimeSteps.FieldVariables(iStep).ElementValue(FieldVariableType.StressZX, iel, j) = stress.c31
                        Next
                    Next
                Else
                    ' All other solid tensors are copied as read into six user variables with
                    ' component suffixes.
                    Dim fvt_xx = FieldVariableNames.GetInstance.AddOrFindUserDefinedVariable(n & "_xx")
                    Dim fvt_yy = FieldVariableNames.GetInstance.AddOrFindUserDefinedVariable(n & "_yy")
                    Dim fvt_zz = FieldVariableNames.GetInstance.AddOrFindUserDefinedVariable(n & "_zz")
                    Dim fvt_xy = FieldVariableNames.GetInstance.AddOrFindUserDefinedVariable(n & "_xy")
                    Dim fvt_yz = FieldVariableNames.GetInstance.AddOrFindUserDefinedVariable(n & "_yz")
                    Dim fvt_zx = FieldVariableNames.GetInstance.AddOrFindUserDefinedVariable(n & "_zx")

                    For isol = 1 To solidSolutionInfo.NumSol
                        Dim iel = solidSolutionInfo.SysSolToUsrSol(isol)
                        Dim etype = model.Element(iel).Etype
                        For jn = 1 To etype
                            model.TimeSteps.FieldVariables(iStep).ElementValue(fvt_xx, iel, jn) = v(isol).c11
                            model.TimeSteps.FieldVariables(iStep).ElementValue(fvt_yy, iel, jn) = v(isol).c22
                            model.TimeSteps.FieldVariables(iStep).ElementValue(fvt_zz, iel, jn) = v(isol).c33
                            model.TimeSteps.FieldVariables(iStep).ElementValue(fvt_xy, iel, jn) = v(isol).c12
                            model.TimeSteps.FieldVariables(iStep).ElementValue(fvt_yz, iel, jn) = v(isol).c23
                            model.TimeSteps.FieldVariables(iStep).ElementValue(fvt_zx, iel, jn) = v(isol).c31
                        Next
                    Next
                End If
            Next

            ' Shell scalars
            For Each n In res.ShellScalars.Keys
                Dim v = res.ShellScalars(n)
                Dim fvt = FieldVariableNames.GetInstance.AddOrFindUserDefinedVariable(n)
                ' Shells use the merged map, so 4-node and 3-node shells share one index range.
                For ishl = 1 To solidSolutionInfo.NumShl
                    Dim iel = solidSolutionInfo.SysShlToUsrShl(ishl)
                    Dim etype = model.Element(iel).Etype
                    For jn = 1 To etype
                        model.TimeSteps.FieldVariables(iStep).ElementValue(fvt, iel, jn) = v(ishl)
                    Next
                Next
            Next

            ' Shell tensors
            For Each n In res.ShellTensors.Keys
                Dim v = res.ShellTensors(n)
                ' The X, Y and Z components of each shell tensor go into variables with the
                ' suffixes _1, _2 and _12.
                Dim fvt_1 = FieldVariableNames.GetInstance.AddOrFindUserDefinedVariable(n & "_1")
                Dim fvt_2 = FieldVariableNames.GetInstance.AddOrFindUserDefinedVariable(n & "_2")
                Dim fvt_12 = FieldVariableNames.GetInstance.AddOrFindUserDefinedVariable(n & "_12")
                For ishl = 1 To solidSolutionInfo.NumShl
                    Dim iel = solidSolutionInfo.SysShlToUsrShl(ishl)
                    Dim etype = model.Element(iel).Etype
                    For jn = 1 To etype
                        model.TimeSteps.FieldVariables(iStep).ElementValue(fvt_1, iel, jn) = v(ishl).X
                        model.TimeSteps.FieldVariables(iStep).ElementValue(fvt_2, iel, jn) = v(ishl).Y
                        model.TimeSteps.FieldVariables(iStep).ElementValue(fvt_12, iel, jn) = v(ishl).Z
                    Next
                Next
            Next

            ' Spring scalars
            For Each n In res.SpringScalars.Keys
                Dim v = res.SpringScalars(n)
                Dim fvt = FieldVariableNames.GetInstance.AddOrFindUserDefinedVariable(n)
                ' Spring values are written at each node of the mapped element, in the same way as
                ' the solid scalars.
                For ispri = 1 To solidSolutionInfo.NumSpri
                    Dim iel = solidSolutionInfo.SysSpriToUsrSpri(ispri)
                    Dim etype = model.Element(iel).Etype
                    For jn = 1 To etype
                        model.TimeSteps.FieldVariables(iStep).ElementValue(fvt, iel, jn) = v(ispri)
                    Next
                Next
            Next
        Next


    End Sub

End Class
