' Parses a text results listing into in-memory tables keyed by node, packed element position, mode
' number or vector number. The constructor reads the whole file, then walks it with GetNextLine
' and tests each line against section banners. Each branch skips a fixed number of header lines
' and reads rows until its terminator, taking values from fixed 1-based columns through Number,
' which relies on Substring. Shell results are keyed by ElemNodePos, which packs element, corner
' and fiber into one integer. Tables are created on first use, and later rows with the same key
' overwrite earlier ones.
Imports System.IO
Imports System.Collections.Generic

Friend Class f06Reader

    ''' <summary>
    ''' Nodal results keyed by node id. Each pair (displacement and rotation, SPC force and moment,
    ''' MPC force and moment) is created together and filled from the same row, and it stays Nothing
    ''' if its section never appears.
    ''' </summary>
    Public Displacements As Dictionary(Of Integer, VectorDouble)
    Public Rotations As Dictionary(Of Integer, VectorDouble)
    Public SpcForces As Dictionary(Of Integer, VectorDouble)
    Public SpcMoments As Dictionary(Of Integer, VectorDouble)
    Public MpcForces As Dictionary(Of Integer, VectorDouble)
    Public MpcMoments As Dictionary(Of Integer, VectorDouble)

    ''' <summary>
    ''' Shell stress and strain per element, corner and fiber; fiber -1 holds the first row of each
    ''' pair and fiber 1 the line after it.
    ''' </summary>
    Public ShellStress As Dictionary(Of ElemNodePos, Vector6)
    Public ShellStrain As Dictionary(Of ElemNodePos, Vector6)

    ''' <summary>
    ''' Shell forces and moments always use fiber 0 in their keys, since each row gives one set per
    ''' element or corner.
    ''' </summary>
    Public ShellForces As Dictionary(Of ElemNodePos, Vector6)
    Public ShellMoments As Dictionary(Of ElemNodePos, Vector6)

    ''' <summary>
    ''' Solid results per element: list index 0 is an empty placeholder for the center row, and
    ''' index n holds the n-th GRD row.
    ''' </summary>
    Public SolidStress As Dictionary(Of Integer, List(Of Vector6))
    Public SolidStrain As Dictionary(Of Integer, List(Of Vector6))

    ''' <summary>
    ''' Mode number to eigenvalue; Buckling reflects the most recent eigenvalue section and also
    ''' decides which columns were read.
    ''' </summary>
    Public EigenValues As Dictionary(Of Integer, Double)
    Public Buckling As Boolean = False

    ''' <summary>
    ''' Vector number to a node-id table; a repeated vector number replaces its tables rather than
    ''' merging into them.
    ''' </summary>
    Public EigenVectorDisplacements As Dictionary(Of Integer, Dictionary(Of Integer, VectorDouble))
    Public EigenVectorRotations As Dictionary(Of Integer, Dictionary(Of Integer, VectorDouble))


    ''' <summary>
    ''' Packs element id, corner and fiber into one integer, so as a dictionary key it compares by
    ''' that single value.
    ''' </summary>
    Structure ElemNodePos
        Private Value As Integer
        Public Sub New(ByVal elemId As Integer, ByVal corner As Integer, ByVal bottomTop As Integer)
            ' Fiber -1 to 1 maps to 0 to 2 and corner takes steps of 3, so decoding is exact only
            ' for corner 0 to 9 and fiber -1 to 1; element 100, corner 2, fiber 1 gives 3000 + 6 +
            ' 2 = 3008.
            Me.Value = 30 * elemId + 3 * corner + (bottomTop + 1)
        End Sub
        Public ReadOnly Property ElemId As Integer
            Get
                ' Integer division drops the corner and fiber part, which stays below 30; 3008
                ' gives 100.
                Return Me.Value \ 30
            End Get
        End Property
        Public ReadOnly Property Corner As Integer
            Get
                ' Removes the element part and divides by the corner step; 3008 - 3000 = 8, and 8
                ' \ 3 = 2.
                Return (Me.Value - Me.ElemId * 30) \ 3
            End Get
        End Property
        Public ReadOnly Property BottomTop As Integer
            Get
                ' What remains after the element and corner parts is fiber plus 1; 3008 - 3000 - 6
                ' - 1 = 1. A default ElemNodePos with Value 0 decodes as element 0, corner 0,
                ' fiber -1.
                Return Me.Value - Me.ElemId * 30 - Me.Corner * 3 - 1
            End Get
        End Property
    End Structure


    ''' <summary>
    ''' The whole file is held in memory; LineNo counts the lines already consumed, so Lines(LineNo)
    ''' is the next one to read.
    ''' </summary>
    Private Lines As String()
    Private LineNo As Integer

    ''' <summary>
    ''' All parsing happens here. Every branch shares the LineNo cursor, so each GetNextLine call,
    ''' including those that discard headers, shifts all later reads.
    ''' </summary>
    Public Sub New(ByVal fileName As String)
        Me.Lines = File.ReadAllLines(fileName)
        Me.LineNo = 0
        ' Runs until every line is consumed. A branch that reads a block leaves the cursor after
        ' its terminating line, so that line is never tested as a banner.
        While (Me.LineNo <= Me.Lines.Length - 1)
            Dim line = Me.GetNextLine()
            If (line.Contains("D I S P L A C E M E N T S")) Then

                ' Read lines
                ' "                                             D I S P L A C E M E N T S"

                '  PRESSURE VECTOR = 0

                '  LOAD VECTOR = 0

                '    POINT ID.   TYPE        T1             T2             T3             R1             R2             R3
                '            7      G     0.000000E+00   3.007205E-17   1.000000E+00  -3.007205E-17   1.000000E+00   0.000000E+00
                '            8      G     1.000000E+00   3.007205E-17   1.000000E+00   0.000000E+00  -3.007205E-17   0.000000E+00

                Me.GetNextLine()
                ' Together with the call above, three lines after the banner are discarded before
                ' the first data row.
                Me.GetNextLine()
                Me.GetNextLine()
                ' If either table is missing, both are created new; otherwise a later displacement
                ' section adds to the existing entries and overwrites them.
                If (Me.Displacements Is Nothing Or Me.Rotations Is Nothing) Then
                    Me.Displacements = New Dictionary(Of Integer, VectorDouble)
                    Me.Rotations = New Dictionary(Of Integer, VectorDouble)
                End If
                Do
                    line = Me.GetNextLine()
                    ' A separator or a blank line ends the block and has already been consumed
                    ' here.
                    If (line.Trim.StartsWith("---") Or line.Trim.Length = 0) Then
                        Exit Do
                    End If
                    ' Node id comes from columns 8 to 15, translations from columns 26, 40 and 54,
                    ' and rotations from columns 68, 82 and 96, each 13 wide. A line too short for
                    ' a field yields an empty string, and Number then throws.
                    Dim nodeId As Integer = Me.Number(line, 8, 8)
                    Me.Displacements(nodeId) = New VectorDouble(Me.Number(line, 26, 13), Me.Number(line, 40, 13), Me.Number(line, 54, 13))
                    Me.Rotations(nodeId) = New VectorDouble(Me.Number(line, 68, 13), Me.Number(line, 82, 13), Me.Number(line, 96, 13))
                Loop
            ElseIf (line.Contains("S P C   F O R C E S")) Then

                ' Same layout and column positions as the displacement block, stored as SPC forces
                ' and moments.
                Me.GetNextLine()
                Me.GetNextLine()
                Me.GetNextLine()
                If (Me.SpcForces Is Nothing Or Me.SpcMoments Is Nothing) Then
                    Me.SpcForces = New Dictionary(Of Integer, VectorDouble)
                    Me.SpcMoments = New Dictionary(Of Integer, VectorDouble)
                End If
                Do
                    line = Me.GetNextLine()
                    If (line.Trim.StartsWith("---") Or line.Trim.Length = 0) Then
                        Exit Do
                    End If
                    Dim nodeId As Integer = Me.Number(line, 8, 8)
                    Me.SpcForces(nodeId) = New VectorDouble(Me.Number(line, 26, 13), Me.Number(line, 40, 13), Me.Number(line, 54, 13))
                    Me.SpcMoments(nodeId) = New VectorDouble(Me.Number(line, 68, 13), Me.Number(line, 82, 13), Me.Number(line, 96, 13))
                Loop

            ElseIf (line.Contains("M P C   F O R C E S")) Then

                ' Same layout again, stored as MPC forces and moments.
                Me.GetNextLine()
                Me.GetNextLine()
                Me.GetNextLine()
                If (Me.MpcForces Is Nothing Or Me.MpcMoments Is Nothing) Then
                    Me.MpcForces = New Dictionary(Of Integer, VectorDouble)
                    Me.MpcMoments = New Dictionary(Of Integer, VectorDouble)
                End If
                Do
                    line = Me.GetNextLine()
                    If (line.Trim.StartsWith("---") Or line.Trim.Length = 0) Then
                        Exit Do
                    End If
                    Dim nodeId As Integer = Me.Number(line, 8, 8)
                    Me.MpcForces(nodeId) = New VectorDouble(Me.Number(line, 26, 13), Me.Number(line, 40, 13), Me.Number(line, 54, 13))
                    Me.MpcMoments(nodeId) = New VectorDouble(Me.Number(line, 68, 13), Me.Number(line, 82, 13), Me.Number(line, 96, 13))
                Loop

            ElseIf (Me.Substring(line, 2, 22) = "OUTPUT FOR EIGENVECTOR") Then

                ' This branch is chosen when columns 2 to 23 hold the eigenvector output marker;
                ' the vector number is read from columns 25 to 32.
                Dim vectorNumber As Integer = Me.Number(line, 25, 8)

                Me.GetNextLine()

                ' The second line after the marker must carry the eigenvector banner; otherwise
                ' nothing is stored and scanning resumes after that line.
                line = Me.GetNextLine()
                If (line.Contains("E I G E N V E C T O R")) Then

                    Me.GetNextLine()
                    Me.GetNextLine()
                    Me.GetNextLine()
                    If (Me.EigenVectorDisplacements Is Nothing Or Me.EigenVectorRotations Is Nothing) Then
                        Me.EigenVectorDisplacements = New Dictionary(Of Integer, Dictionary(Of Integer, VectorDouble))
                        Me.EigenVectorRotations = New Dictionary(Of Integer, Dictionary(Of Integer, VectorDouble))
                    End If
                    ' Each vector number gets fresh tables, so a vector listed twice keeps only
                    ' its last block; its rows use the displacement columns.
                    Me.EigenVectorDisplacements(vectorNumber) = New Dictionary(Of Integer, VectorDouble)
                    Me.EigenVectorRotations(vectorNumber) = New Dictionary(Of Integer, VectorDouble)
                    Do
                        line = Me.GetNextLine()
                        If (line.Trim.StartsWith("---") Or line.Trim.Length = 0) Then
                            Exit Do
                        End If
                        Dim nodeId As Integer = Me.Number(line, 8, 8)
                        Me.EigenVectorDisplacements(vectorNumber)(nodeId) = New VectorDouble(Me.Number(line, 26, 13), Me.Number(line, 40, 13), Me.Number(line, 54, 13))
                        Me.EigenVectorRotations(vectorNumber)(nodeId) = New VectorDouble(Me.Number(line, 68, 13), Me.Number(line, 82, 13), Me.Number(line, 96, 13))
                    Loop

                End If


            ElseIf (line.Contains("E L E M E N T   S T R E S S E S   I N   L O C A L   E L E M E N T   C O O R D I N A T E   S Y S T E M") Or
                    line.Contains("E L E M E N T   S T R E S S E S   I N   M A T E R I A L   C O O R D I N A T E   S Y S T E M")) Then


                ' The line after the banner names the element type and picks the row layout; for
                ' any other type, the following rows go back to the banner scan.
                line = Me.GetNextLine()

                If (line.Contains("F O R   E L E M E N T   T Y P E   H E X A") Or
                    line.Contains("F O R   E L E M E N T   T Y P E   P E N T A") Or
                    line.Contains("F O R   E L E M E N T   T Y P E   T E T R A")) Then

                    ' Solid stress output

                    ' Example lines:
                    '0                                            E L E M E N T   S T R E S S E S   I N   L O C A L   E L E M E N T   C O O R D I N A T E   S Y S T E M
                    '0ELEMENT-ID   GRID OR CENTER  NORMAL-X       NORMAL-Y       NORMAL-Z       SHEAR-XY       SHEAR-YZ       SHEAR-ZX
                    '-------------------------------------------------------------------------------------------------------------------------------
                    '        100        CENTER       1.000000       1.000000       1.000000    0.000000E+00   0.000000E+00   0.000000E+00
                    '-------------------------------------------------------------------------------------------------------------------------------

                    Me.GetNextLine()
                    ' Only two header lines are skipped here, one fewer than in the shell layouts.
                    Me.GetNextLine()
                    If (Me.SolidStress Is Nothing) Then
                        Me.SolidStress = New Dictionary(Of Integer, List(Of Vector6))
                    End If

                    Dim elemId As Integer = 0
                    Dim cornerNodeNumber As Integer = 0
                    Do
                        line = Me.GetNextLine()
                        If (line.Trim.StartsWith("---") Or line.Trim.Length = 0) Then
                            Exit Do
                        End If
                        ' A CENTER row at columns 12 to 17 starts an element. Its id comes from
                        ' columns 2 to 9, and its list begins with an empty placeholder, so the
                        ' center values are not kept.
                        If (Me.Substring(line, 12, 6) = "CENTER") Then
                            elemId = Me.Number(line, 2, 8)
                            Me.SolidStress(elemId) = New List(Of Vector6) From {
                                New Vector6()
                            }
                            cornerNodeNumber = 0
                        ElseIf (Me.Substring(line, 12, 3) = "GRD") Then
                            cornerNodeNumber += 1
                            ' GRD rows are appended in order, so list index 1 is the first corner
                            ' row. The leading 0 fills index 0 of the 1-based array, and the six
                            ' values come from columns 29 to 111, 14 apart. Rows that are neither
                            ' CENTER nor GRD add nothing.
                            Me.SolidStress(elemId).Add(CType(Vector6.From1BasedArray(New Double() {0, Me.Number(line, 29, 13), Me.Number(line, 43, 13), Me.Number(line, 57, 13), Me.Number(line, 71, 13), Me.Number(line, 85, 13), Me.Number(line, 99, 13)}), Vector6))
                        End If
                    Loop

                ElseIf (line.Contains("F O R   E L E M E N T   T Y P E   Q U A D 4") Or
                    line.Contains("F O R   E L E M E N T   T Y P E   Q U A D 8")) Then

                    ' Shell stress output

                    ' Example lines:
                    '                                           E L E M E N T   S T R E S S E S   I N   L O C A L   E L E M E N T   C O O R D I N A T E   S Y S T E M
                    'F O R   E L E M E N T   T Y P E   Q U A D 4
                    '0 ELEMENT-ID  GRID/   NORMAL-X      NORMAL-Y      SHEAR-XY      NORMAL-X       NORMAL-Y       SHEAR-XY      X-AXIS FIBER-DIST SHEAR-XZ FIBER-DIST SHEAR-YZ       MAX-SHEAR
                    '                CENTER                                 MAJOR                         MINOR       ANGLE           Z1                    Z2                     ANGLE
                    '-------------------------------------------------------------------------------------------------------------------------------
                    '        100        CENTER    0.000000E+00               0.000000E+00              0.000000E+00 -9.000000E+01   -5.000000E+00           5.000000E+00            0.000000E+00
                    '                      1    0.000000E+00   0.000000E+00   0.000000E+00               0.000000E+00               0.000000E+00  -9.000000E+01   -5.000000E+00           5.000000E+00


                    Me.GetNextLine()
                    Me.GetNextLine()
                    Me.GetNextLine()
                    If (Me.ShellStress Is Nothing) Then
                        Me.ShellStress = New Dictionary(Of ElemNodePos, Vector6)
                    End If

                    Dim elemId As Integer = 0
                    Dim cornerNodeNumber As Integer = 0
                    Do
                        line = Me.GetNextLine()
                        ' Only a separator ends this block. Blank or unrecognised lines fall
                        ' through to Continue Do below, since Substring returns an empty string
                        ' for short lines.
                        If (line.Trim.StartsWith("---")) Then
                            Exit Do
                        End If
                        ' CENTER gives corner 0 and each GRD row the next corner number, so the
                        ' n-th GRD row of an element is corner n.
                        If (Me.Substring(line, 12, 6) = "CENTER") Then
                            elemId = Me.Number(line, 2, 8)
                            cornerNodeNumber = 0
                        ElseIf (Me.Substring(line, 12, 3) = "GRD") Then
                            cornerNodeNumber += 1
                        Else
                            Continue Do
                        End If

                        ' The values at columns 121 and 134 are read from the first row of the
                        ' pair only, then copied into both entries.
                        Dim t As Double = Me.Number(line, 121, 12)
                        Dim b As Double = Me.Number(line, 134, 12)

                        ' The first row is stored with fiber -1 as: normal x, normal y, a zero
                        ' third slot, shear xy from columns 35, 48 and 61, then b and t. Element
                        ' 100 at its center gives key 3000.
                        Me.ShellStress(New ElemNodePos(elemId, cornerNodeNumber, -1)) = CType(Vector6.From1BasedArray(New Double() {0, Me.Number(line, 35, 12), Me.Number(line, 48, 12), 0, Me.Number(line, 61, 12), b, t}), Vector6)

                        ' The very next line is taken as the second row of the pair without any
                        ' check and stored with fiber 1, which is key 3002 in the same example.
                        line = Me.GetNextLine()
                        Me.ShellStress(New ElemNodePos(elemId, cornerNodeNumber, 1)) = CType(Vector6.From1BasedArray(New Double() {0, Me.Number(line, 35, 12), Me.Number(line, 48, 12), 0, Me.Number(line, 61, 12), b, t}), Vector6)

                    Loop

                ElseIf (line.Contains("F O R   E L E M E N T   T Y P E   T R I A 3")) Then

                    ' Shell stress output

                    ' Example lines:
                    '                                           E L E M E N T   S T R E S S E S   I N   L O C A L   E L E M E N T   C O O R D I N A T E   S Y S T E M
                    'F O R   E L E M E N T   T Y P E   T R I A 3
                    '0 ELEMENT-ID  GRID/   NORMAL-X      NORMAL-Y      SHEAR-XY      NORMAL-X       NORMAL-Y       SHEAR-XY       Z0           SHEAR-XZ       SHEAR-YZ       MAX-SHEAR
                    '                CENTER                                 MAJOR                         MINOR        ANGLE           Z1                     Z2                     ANGLE
                    '-------------------------------------------------------------------------------------------------------------------------------
                    '             2       1   0.000000E+00   0.000000E+00   0.000000E+00               0.000000E+00               0.000000E+00   0.000000E+00   5.000000E-01           5.000000E-01   0.000000E+00 
                    '             2Anywhere    0.000000E+00   0.000000E+00   0.000000E+00               0.000000E+00               0.000000E+00   0.000000E+00  -5.000000E-01          -5.000000E-01   0.000000E+00 


                    Me.GetNextLine()
                    Me.GetNextLine()
                    Me.GetNextLine()
                    If (Me.ShellStress Is Nothing) Then
                        Me.ShellStress = New Dictionary(Of ElemNodePos, Vector6)
                    End If

                    Dim elemId As Integer
                    Do
                        line = Me.GetNextLine()
                        If (line.Trim.StartsWith("---")) Then
                            Exit Do
                        End If
                        ' Only a row with Anywhere at columns 14 to 21 starts a pair; every other
                        ' row is skipped.
                        If (Me.Substring(line, 14, 8) <> "Anywhere") Then
                            Continue Do
                        End If
                        elemId = Me.Number(line, 2, 8)
                        ' Corner is always 0, so each element keeps one pair of entries, and a
                        ' later pair for the same element overwrites it.
                        Dim cornerNodeNumber As Integer = 0
                        ' Columns sit three further right than in the quad layout: 125 and 138 for
                        ' the extra values, and 38, 51 and 64 for the stresses.
                        Dim t As Double = Me.Number(line, 125, 12)
                        Dim b As Double = Me.Number(line, 138, 12)

                        Me.ShellStress(New ElemNodePos(elemId, cornerNodeNumber, -1)) = CType(Vector6.From1BasedArray(New Double() {0, Me.Number(line, 38, 12), Me.Number(line, 51, 12), 0, Me.Number(line, 64, 12), b, t}), Vector6)

                        line = Me.GetNextLine()
                        Me.ShellStress(New ElemNodePos(elemId, cornerNodeNumber, 1)) = CType(Vector6.From1BasedArray(New Double() {0, Me.Number(line, 38, 12), Me.Number(line, 51, 12), 0, Me.Number(line, 64, 12), b, t}), Vector6)

                    Loop

                End If


            ElseIf (line.Contains("E L E M E N T   S T R A I N S   I N   L O C A L   E L E M E N T   C O O R D I N A T E   S Y S T E M") Or
                    line.Contains("E L E M E N T   S T R A I N S   I N   M A T E R I A L   C O O R D I N A T E   S Y S T E M")) Then

                ' Strain sections reuse the stress branches' layouts and columns but write to the
                ' strain tables.
                line = Me.GetNextLine()

                If (line.Contains("F O R   E L E M E N T   T Y P E   H E X A") Or
                    line.Contains("F O R   E L E M E N T   T Y P E   P E N T A") Or
                    line.Contains("F O R   E L E M E N T   T Y P E   T E T R A")) Then

                    ' similar to solid stress

                    Me.GetNextLine()
                    Me.GetNextLine()
                    If (Me.SolidStrain Is Nothing) Then
                        Me.SolidStrain = New Dictionary(Of Integer, List(Of Vector6))
                    End If

                    Dim elemId As Integer = 0
                    Dim cornerNodeNumber As Integer = 0
                    Do
                        line = Me.GetNextLine()
                        If (line.Trim.StartsWith("---") Or line.Trim.Length = 0) Then
                            Exit Do
                        End If
                        If (Me.Substring(line, 12, 6) = "CENTER") Then
                            elemId = Me.Number(line, 2, 8)
                            Me.SolidStrain(elemId) = New List(Of Vector6) From {
                                New Vector6()
                            }
                            cornerNodeNumber = 0
                        ElseIf (Me.Substring(line, 12, 3) = "GRD") Then
                            cornerNodeNumber += 1
                            Me.SolidStrain(elemId).Add(CType(Vector6.From1BasedArray(New Double() {0, Me.Number(line, 29, 13), Me.Number(line, 43, 13), Me.Number(line, 57, 13), Me.Number(line, 71, 13), Me.Number(line, 85, 13), Me.Number(line, 99, 13)}), Vector6))
                        End If

                    Loop

                ElseIf (line.Contains("F O R   E L E M E N T   T Y P E   Q U A D 4") Or
                    line.Contains("F O R   E L E M E N T   T Y P E   Q U A D 8")) Then

                    ' Similar to shell stress

                    Me.GetNextLine()
                    Me.GetNextLine()
                    Me.GetNextLine()
                    If (Me.ShellStrain Is Nothing) Then
                        Me.ShellStrain = New Dictionary(Of ElemNodePos, Vector6)
                    End If

                    Dim elemId As Integer = 0
                    Dim cornerNodeNumber As Integer = 0
                    Do
                        line = Me.GetNextLine()
                        ' As in the quad stress block, only a separator ends the rows; rows that
                        ' are neither CENTER nor GRD are skipped.
                        If (line.Trim.StartsWith("---")) Then
                            Exit Do
                        End If
                        If (Me.Substring(line, 12, 6) = "CENTER") Then
                            elemId = Me.Number(line, 2, 8)
                            cornerNodeNumber = 0
                        ElseIf (Me.Substring(line, 12, 3) = "GRD") Then
                            cornerNodeNumber += 1
                        Else
                            Continue Do
                        End If

                        Dim t As Double = Me.Number(line, 121, 12)
                        Dim b As Double = Me.Number(line, 134, 12)

                        Me.ShellStrain(New ElemNodePos(elemId, cornerNodeNumber, -1)) = CType(Vector6.From1BasedArray(New Double() {0, Me.Number(line, 35, 12), Me.Number(line, 48, 12), 0, Me.Number(line, 61, 12), b, t}), Vector6)

                        line = Me.GetNextLine()
                        Me.ShellStrain(New ElemNodePos(elemId, cornerNodeNumber, 1)) = CType(Vector6.From1BasedArray(New Double() {0, Me.Number(line, 35, 12), Me.Number(line, 48, 12), 0, Me.Number(line, 61, 12), b, t}), Vector6)

                    Loop

                ElseIf (line.Contains("F O R   E L E M E N T   T Y P E   T R I A 3")) Then

                    ' Similar to ShellStress

                    Me.GetNextLine()
                    Me.GetNextLine()
                    Me.GetNextLine()
                    If (Me.ShellStrain Is Nothing) Then
                        Me.ShellStrain = New Dictionary(Of ElemNodePos, Vector6)
                    End If

                    Dim elemId As Integer
                    Do
                        line = Me.GetNextLine()
                        If (line.Trim.StartsWith("---")) Then
                            Exit Do
                        End If
                        ' As for stress, each element contributes only its Anywhere row and the
                        ' line after it.
                        If (Me.Substring(line, 14, 8) <> "Anywhere") Then
                            Continue Do
                        End If
                        elemId = Me.Number(line, 2, 8)
                        Dim cornerNodeNumber As Integer = 0
                        Dim t As Double = Me.Number(line, 125, 12)
                        Dim b As Double = Me.Number(line, 138, 12)

                        Me.ShellStrain(New ElemNodePos(elemId, cornerNodeNumber, -1)) = CType(Vector6.From1BasedArray(New Double() {0, Me.Number(line, 38, 12), Me.Number(line, 51, 12), 0, Me.Number(line, 64, 12), b, t}), Vector6)

                        line = Me.GetNextLine()
                        Me.ShellStrain(New ElemNodePos(elemId, cornerNodeNumber, 1)) = CType(Vector6.From1BasedArray(New Double() {0, Me.Number(line, 38, 12), Me.Number(line, 51, 12), 0, Me.Number(line, 64, 12), b, t}), Vector6)

                    Loop

                End If

            ElseIf (line.Contains("E L E M E N T   E N G I N E E R I N G   F O R C E S")) Then

                ' After trimming, the type line must equal one of the listed titles exactly; any
                ' other type sends the rows back to the banner scan.
                line = Me.GetNextLine()

                If (line.Trim = "F O R   E L E M E N T   T Y P E   Q U A D 4" Or
                  line.Trim = "F O R   E L E M E N T   T Y P E   Q U A D 4 K" Or
                  line.Trim = "F O R   E L E M E N T   T Y P E   Q U A D 8" Or
                  line.Trim = "F O R   E L E M E N T   T Y P E   T R I A 3" Or
                  line.Trim = "F O R   E L E M E N T   T Y P E   T R I A 3 K") Then
                    ' Titles ending in K turn off the transverse shear reads below.
                    Dim nastranStyle As Boolean = line.Trim.EndsWith("K")

                    ' Example lines:
                    '                                           E L E M E N T   E N G I N E E R I N G   F O R C E S   I N   T H E   E L E M E N T   C O O R D I N A T E   S Y S T E M
                    '                                           EXPRESSED IN TERMS OF ENGINEERING UNITS (FORCE/LENGTH)
                    'F O R   E L E M E N T   T Y P E   Q U A D 4
                    '0 ELEMENT-ID  GRID/   FORCE-PX      FORCE-PY      FORCE-PXY     FORCE-PX      FORCE-PY      FORCE-PXY     FORCE-QX      FORCE-QY      VON-MISES
                    '                CENTER                                MOMENT-MX                   MOMENT-MY                   MOMENT-MXY                  VON-MISES
                    '-------------------------------------------------------------------------------------------------------------------------------
                    '             1   5.000000E-01   5.000000E-01   0.000000E+00  -5.000000E-01  -5.000000E-01   0.000000E+00   5.000000E+00   5.000000E+00   0.000000E+00 

                    Me.GetNextLine()
                    Me.GetNextLine()
                    Me.GetNextLine()
                    If (Me.ShellForces Is Nothing Or Me.ShellMoments Is Nothing) Then
                        Me.ShellForces = New Dictionary(Of ElemNodePos, Vector6)
                        Me.ShellMoments = New Dictionary(Of ElemNodePos, Vector6)
                    End If

                    Dim elemId As Integer = 0
                    Dim cornerNodeNumber As Integer = 0
                    Do
                        line = Me.GetNextLine()
                        If (line.Trim.StartsWith("---") Or line.Trim.Length = 0) Then
                            Exit Do
                        End If
                        ' Unlike the stress layouts, any row that is not GRD starts a new element,
                        ' reading its id from columns 2 to 9.
                        If (Me.Substring(line, 12, 3) = "GRD") Then
                            cornerNodeNumber += 1
                        Else
                            elemId = Me.Number(line, 2, 8)
                            cornerNodeNumber = 0
                        End If

                        Dim f As New Vector6
                        f.XX = Me.Number(line, 26, 13)
                        f.YY = Me.Number(line, 40, 13)
                        f.XY = Me.Number(line, 54, 13)
                        ' Transverse shear YZ comes from column 124 and ZX from column 110; in the
                        ' K layout both keep their Vector6 default.
                        If (Not nastranStyle) Then
                            f.YZ = Me.Number(line, 124, 13)
                            f.ZX = Me.Number(line, 110, 13)
                        End If
                        ' Fiber 0 keys hold whole-section values; element 1 at its center gives 30
                        ' + 0 + 1 = 31.
                        Me.ShellForces(New ElemNodePos(elemId, cornerNodeNumber, 0)) = f

                        Dim m As New Vector6
                        ' Moments come from the same row at columns 68, 82 and 96, under the same
                        ' key as the forces.
                        m.XX = Me.Number(line, 68, 13)
                        m.YY = Me.Number(line, 82, 13)
                        m.XY = Me.Number(line, 96, 13)
                        Me.ShellMoments(New ElemNodePos(elemId, cornerNodeNumber, 0)) = m

                    Loop

                End If

            ElseIf (line.Contains("R E A L   E I G E N V A L U E S")) Then

                line = Me.GetNextLine()
                ' A case-sensitive test for lowercase buckling on the line after the banner. Its
                ' result sets how many header lines are skipped (four instead of two) and which
                ' columns hold mode and value.
                Me.Buckling = line.Contains("buckling")
                Me.GetNextLine()
                Me.GetNextLine()
                If (Me.Buckling) Then
                    GetNextLine()
                    GetNextLine()
                End If
                Do
                    line = Me.GetNextLine()
                    ' Only a zero-length line ends the table; a line holding only spaces does not.
                    If (String.IsNullOrEmpty(line)) Then
                        Exit Do
                    End If
                    Dim modeId As Integer
                    If (Me.Buckling) Then
                        ' Buckling rows have the mode number at columns 39 to 46 and the value at
                        ' columns 62 to 74.
                        modeId = Me.Number(line, 39, 8)
                        Dim value As Double = Me.Number(line, 62, 13)
                        If (Me.EigenValues Is Nothing) Then
                            Me.EigenValues = New Dictionary(Of Integer, Double)
                        End If
                        Me.EigenValues(modeId) = value
                    Else
                        ' Other rows have the mode number at columns 2 to 9 and the value at
                        ' columns 65 to 77.
                        modeId = Me.Number(line, 2, 8)
                        Dim value As Double = Me.Number(line, 65, 13)
                        If (Me.EigenValues Is Nothing) Then
                            Me.EigenValues = New Dictionary(Of Integer, Double)
                        End If
                        Me.EigenValues(modeId) = value
                    End If
                Loop

            End If
        End While
    End Sub

    ''' <summary>
    ''' Reads a field starting at 1-based column startIndex1. Exponents written without an E are
    ''' accepted: the first minus after the decimal point, or failing that the first plus, gets an E
    ''' inserted before it. So 1.5-03 becomes 1.5E-03, which is 0.0015. A sign before the point is
    ''' untouched because the search starts at the point.
    ''' </summary>
    Private Function Number(ByVal line As String, ByVal startIndex1 As Integer, ByVal length As Integer) As Double
        Dim numberString = Substring(line, startIndex1, length)
        If (Not numberString.Contains("E") And Not numberString.Contains("e")) Then
            Dim dotPos = numberString.IndexOf(".")
            If (dotPos >= 0) Then
                Dim signPos = numberString.IndexOf("-", dotPos)
                If (signPos = -1) Then
                    signPos = numberString.IndexOf("+", dotPos)
                End If
                If (signPos >= 0) Then
                    numberString = numberString.Insert(signPos, "E")
                End If
            End If
        End If
        Dim parsedNumber As Double
        ' Invariant culture keeps the point as the decimal separator whatever the system locale,
        ' and Float allows surrounding spaces, a sign and an exponent. An empty or unparsable
        ' field throws with the column and the whole line.
        If (Not Double.TryParse(numberString, System.Globalization.NumberStyles.Float, System.Globalization.CultureInfo.InvariantCulture, parsedNumber)) Then
            Throw New Exception("Cannot parse number at position " & startIndex1 & " of line" & vbCrLf & line)
        End If
        Return parsedNumber
    End Function

    ''' <summary>
    ''' Takes a 1-based column and a length, and returns an empty string instead of throwing when
    ''' the line is too short. Start 12 with length 6 needs at least 17 characters and returns
    ''' indices 11 to 16.
    ''' </summary>
    Private Function Substring(ByVal theString As String, ByVal startIndex1 As Integer, ByVal length As Integer) As String
        If (theString.Length >= startIndex1 + length - 1) Then
            Return theString.Substring(startIndex1 - 1, length)
        Else
            Return ""
        End If
    End Function

    ''' <summary>
    ''' Returns the next unread line and moves the cursor past it.
    ''' </summary>
    Private Function GetNextLine() As String
        Me.LineNo += 1
        Return Me.Lines(Me.LineNo - 1)
    End Function
End Class
