' Reads a whole F06-style result listing in the constructor and fills the IF06Reader dictionaries
' in one top-to-bottom pass. These cover nodal displacements and rotations, SPC and MPC reactions,
' spring (ELAS) forces, shell and solid stresses and strains, shell forces and moments,
' eigenvalues and eigenvector tables. The main loop and every table branch share one cursor,
' LineNo, through GetNextLine. Each branch recognises a spaced-letter header, skips a fixed number
' of heading lines and reads fixed-column rows with Number until its terminating line; the main
' loop then resumes after the last line consumed. Dictionaries are created only when their table
' is met, so a result absent from the file leaves its property Nothing.
Imports Bridador.F06Common

Friend Class F06ReaderMystran

    Implements IF06Reader

    ''' <summary>
    ''' The dictionary properties below stay Nothing until the constructor meets the matching table.
    ''' Keys are grid or element ids taken from the rows, and a later row with the same id
    ''' overwrites the earlier value.
    ''' </summary>
    Public Property Displacements As Dictionary(Of Integer, VectorDouble) Implements IF06Reader.Displacements
    Public Property Rotations As Dictionary(Of Integer, VectorDouble) Implements IF06Reader.Rotations
    Public Property SpcForces As Dictionary(Of Integer, VectorDouble) Implements IF06Reader.SpcForces
    Public Property SpcMoments As Dictionary(Of Integer, VectorDouble) Implements IF06Reader.SpcMoments
    Public Property MpcForces As Dictionary(Of Integer, VectorDouble) Implements IF06Reader.MpcForces
    Public Property MpcMoments As Dictionary(Of Integer, VectorDouble) Implements IF06Reader.MpcMoments
    Public Property CelasForces As Dictionary(Of Integer, Double) Implements IF06Reader.CelasForces

    ''' <summary>
    ''' Shell keys combine the element id, a per-element row counter and a third part. The counter
    ''' is 0 for a CENTER or single row and 1, 2, ... for successive GRD rows. The third part is -1
    ''' or 1 for the two rows of a stress or strain pair and 0 for forces and moments.
    ''' </summary>
    Public Property ShellStress As Dictionary(Of ElemNodePos, Vector6) Implements IF06Reader.ShellStress
    Public Property ShellStrain As Dictionary(Of ElemNodePos, Vector6) Implements IF06Reader.ShellStrain
    Public Property ShellForces As Dictionary(Of ElemNodePos, Vector6) Implements IF06Reader.ShellForces
    Public Property ShellMoments As Dictionary(Of ElemNodePos, Vector6) Implements IF06Reader.ShellMoments

    ''' <summary>
    ''' Solid lists are indexed by the same counter: index 0 holds a default Vector6 for the CENTER
    ''' row and index n holds the nth GRD row.
    ''' </summary>
    Public Property SolidStress As Dictionary(Of Integer, List(Of Vector6)) Implements IF06Reader.SolidStress
    Public Property SolidStrain As Dictionary(Of Integer, List(Of Vector6)) Implements IF06Reader.SolidStrain

    ''' <summary>
    ''' EigenValues is keyed by the mode id read from each row. The eigenvector dictionaries are
    ''' keyed first by the set number from the "OUTPUT FOR EIGENVECTOR" line and then by grid or
    ''' element id.
    ''' </summary>
    Public Property EigenValues As Dictionary(Of Integer, Double) Implements IF06Reader.EigenValues
    ''' <summary>
    ''' Reassigned by every eigenvalue table found, so after parsing it reflects the last such table
    ''' in the file.
    ''' </summary>
    Public Property Buckling As Boolean = False Implements IF06Reader.Buckling
    Public Property EigenVectorDisplacements As Dictionary(Of Integer, Dictionary(Of Integer, VectorDouble)) Implements IF06Reader.EigenVectorDisplacements
    Public Property EigenVectorRotations As Dictionary(Of Integer, Dictionary(Of Integer, VectorDouble)) Implements IF06Reader.EigenVectorRotations
    Public Property EigenVectorCelasForces As Dictionary(Of Integer, Dictionary(Of Integer, Double)) Implements IF06Reader.EigenVectorCelasForces

    ''' <summary>
    ''' All lines of the file, loaded once in the constructor and only read afterwards.
    ''' </summary>
    Private Lines As String()
    ''' <summary>
    ''' Counts lines already consumed; the next GetNextLine call returns Lines(LineNo), so LineNo
    ''' also equals the 1-based number of the line last returned.
    ''' </summary>
    Private LineNo As Integer      'first line is numbered 1

    ''' <summary>
    ''' All parsing happens here. The eigenvector branch consumes the header that follows its
    ''' "OUTPUT FOR EIGENVECTOR" line, so spring forces under that header go to
    ''' EigenVectorCelasForces and never reach the general engineering-forces branch.
    ''' </summary>
    Sub New(fileName As String)
        ' The whole file is held in memory; a missing or unreadable file makes the constructor
        ' throw.
        Lines = IO.File.ReadAllLines(fileName)
        LineNo = 0
        ' This guard only stops the scan between tables; inside a table, GetNextLine throws
        ' instead if the file ends before a terminating line.
        Do While LineNo <= Lines.Length - 1
            Dim line = GetNextLine()

            ' Static displacement table: after three heading lines, each row gives a grid id and
            ' six values, split into translations and rotations.
            If line.Contains("D I S P L A C E M E N T S") Then
                GetNextLine()
                GetNextLine()
                GetNextLine()
                ' Both dictionaries are created together and only when one is missing, so a second
                ' displacement table adds to the first and overwrites the ids it repeats.
                If Displacements Is Nothing Or Rotations Is Nothing Then
                    Displacements = New Dictionary(Of Integer, VectorDouble)
                    Rotations = New Dictionary(Of Integer, VectorDouble)
                End If
                Do
                    line = GetNextLine()
                    ' A dashed line or a blank or whitespace-only line ends the table, and the
                    ' outer loop continues after it.
                    If line.Trim.StartsWith("---") Or line.Trim.Length = 0 Then
                        Exit Do
                    End If
                    ' The id field starts at column 8, width 8; the six components follow in
                    ' 13-wide fields 14 columns apart, from 26 to 96.
                    Dim id = CInt(Number(line, 8, 8))
                    Displacements(id) = New VectorDouble(Number(line, 26, 13), Number(line, 40, 13), Number(line, 54, 13))
                    Rotations(id) = New VectorDouble(Number(line, 68, 13), Number(line, 82, 13), Number(line, 96, 13))
                Loop

            ElseIf line.Contains("S P C   F O R C E S") Then
                ' Same row layout as displacements: the first three values are forces and the last
                ' three are moments for each constrained grid.
                GetNextLine()
                GetNextLine()
                GetNextLine()
                ' Same pairing and accumulation rule as the displacement dictionaries.
                If SpcForces Is Nothing Or SpcMoments Is Nothing Then
                    SpcForces = New Dictionary(Of Integer, VectorDouble)
                    SpcMoments = New Dictionary(Of Integer, VectorDouble)
                End If
                Do
                    line = GetNextLine()
                    If line.Trim.StartsWith("---") Or line.Trim.Length = 0 Then
                        Exit Do
                    End If
                    Dim id = CInt(Number(line, 8, 8))
                    SpcForces(id) = New VectorDouble(Number(line, 26, 13), Number(line, 40, 13), Number(line, 54, 13))
                    SpcMoments(id) = New VectorDouble(Number(line, 68, 13), Number(line, 82, 13), Number(line, 96, 13))
                Loop

            ElseIf line.Contains("M P C   F O R C E S") Then
                ' MPC reactions use the same layout, pairing and termination as the SPC table.
                GetNextLine()
                GetNextLine()
                GetNextLine()
                If MpcForces Is Nothing Or MpcMoments Is Nothing Then
                    MpcForces = New Dictionary(Of Integer, VectorDouble)
                    MpcMoments = New Dictionary(Of Integer, VectorDouble)
                End If
                Do
                    line = GetNextLine()
                    If line.Trim.StartsWith("---") Or line.Trim.Length = 0 Then
                        Exit Do
                    End If
                    Dim id = CInt(Number(line, 8, 8))
                    MpcForces(id) = New VectorDouble(Number(line, 26, 13), Number(line, 40, 13), Number(line, 54, 13))
                    MpcMoments(id) = New VectorDouble(Number(line, 68, 13), Number(line, 82, 13), Number(line, 96, 13))
                Loop

            ElseIf Substring(line, 2, 22) = "OUTPUT FOR EIGENVECTOR" Then
                ' The set number follows the 22-character heading at column 25. One line is
                ' skipped, and the next one decides which table kind follows.
                Dim setNo = CInt(Number(line, 25, 8))
                GetNextLine()
                line = GetNextLine()

                If line.Contains("E I G E N V E C T O R") Then
                    GetNextLine()
                    GetNextLine()
                    GetNextLine()

                    ' The outer dictionaries are shared across all sets, but each set gets fresh
                    ' inner dictionaries, so a repeated set number discards the earlier set's
                    ' rows.
                    If EigenVectorDisplacements Is Nothing Or EigenVectorRotations Is Nothing Then
                        EigenVectorDisplacements = New Dictionary(Of Integer, Dictionary(Of Integer, VectorDouble))
                        EigenVectorRotations = New Dictionary(Of Integer, Dictionary(Of Integer, VectorDouble))
                    End If
                    EigenVectorDisplacements(setNo) = New Dictionary(Of Integer, VectorDouble)
                    EigenVectorRotations(setNo) = New Dictionary(Of Integer, VectorDouble)

                    Do
                        line = GetNextLine()
                        If line.Trim.StartsWith("---") Or line.Trim.Length = 0 Then
                            Exit Do
                        End If
                        Dim id = CInt(Number(line, 8, 8))
                        EigenVectorDisplacements(setNo)(id) = New VectorDouble(Number(line, 26, 13), Number(line, 40, 13), Number(line, 54, 13))
                        EigenVectorRotations(setNo)(id) = New VectorDouble(Number(line, 68, 13), Number(line, 82, 13), Number(line, 96, 13))
                    Loop

                ElseIf line.Contains("E L E M E N T   E N G I N E E R I N G   F O R C E S") Then
                    ' Only spring element types are parsed here. For any other type the branch
                    ' ends, and the outer loop carries on from the type line, scanning those rows
                    ' as ordinary lines.
                    line = GetNextLine()
                    If line.Trim = "F O R   E L E M E N T   T Y P E   E L A S 1" _
                    Or line.Trim = "F O R   E L E M E N T   T Y P E   E L A S 2" _
                    Or line.Trim = "F O R   E L E M E N T   T Y P E   E L A S 3" _
                    Or line.Trim = "F O R   E L E M E N T   T Y P E   E L A S 4" Then
                        ' Spring tables have two heading lines rather than three.
                        GetNextLine()
                        GetNextLine()
                        If EigenVectorCelasForces Is Nothing Then
                            EigenVectorCelasForces = New Dictionary(Of Integer, Dictionary(Of Integer, Double))
                        End If
                        ' A repeated set number replaces its earlier spring results, as with
                        ' eigenvectors.
                        EigenVectorCelasForces(setNo) = New Dictionary(Of Integer, Double)
                        Do
                            line = GetNextLine()
                            If line.Trim.StartsWith("---") Or line.Trim.Length = 0 Then
                                Exit Do
                            End If
                            ' A row holds up to five id/value slots, 22 columns apart. For column
                            ' 2, i = 60: the slot is used only if the line is longer than 68
                            ' characters and the character at 0-based index 67 is not a space. The
                            ' id then comes from Number(line, 61, 8) and the force from
                            ' Number(line, 70, 13), so short or empty trailing slots are skipped.
                            For column As Integer = 0 To 4 'ELAS1 and ELAS2 can contain multiple elements per line
                                Dim i = 16 + column * 22
                                If line.Length > i + 8 AndAlso line(i + 7) <> " " Then
                                    Dim id = CInt(Number(line, i + 1, 8))
                                    EigenVectorCelasForces(setNo)(id) = Number(line, i + 10, 13)
                                End If
                            Next
                        Loop
                    End If
                End If

            ElseIf line.Contains("E L E M E N T   S T R E S S E S   I N   L O C A L   E L E M E N T   C O O R D I N A T E   S Y S T E M") _
            Or line.Contains("E L E M E N T   S T R E S S E S   I N   M A T E R I A L   C O O R D I N A T E   S Y S T E M") Then

                ' Stress tables come in local or material coordinates. Solid stresses are taken
                ' only from the material-coordinate table, while shell stresses are taken from
                ' either.
                Dim isMaterialCoords = line.Contains("M A T E R I A L   C O O R D I N A T E   S Y S T E M")
                line = GetNextLine()
                ' The element type is on the line directly after the stress header.
                If line.Contains("F O R   E L E M E N T   T Y P E   H E X A") _
                Or line.Contains("F O R   E L E M E N T   T Y P E   P E N T A") _
                Or line.Contains("F O R   E L E M E N T   T Y P E   T E T R A") Then

                    ' For solids in local coordinates nothing is read here, and the outer loop
                    ' passes over those rows.
                    If isMaterialCoords Then
                        ' Solid tables have two heading lines before the rows.
                        GetNextLine()
                        GetNextLine()
                        If SolidStress Is Nothing Then
                            SolidStress = New Dictionary(Of Integer, List(Of Vector6))
                        End If
                        Dim elemCode As Integer = 0
                        Dim gridNo As Integer = 0
                        Do
                            line = GetNextLine()
                            If line.Trim.StartsWith("---") Or line.Trim.Length = 0 Then
                                Exit Do
                            End If
                            ' A CENTER row starts a new element and restarts its list with a
                            ' default Vector6 at index 0; the CENTER values themselves are not
                            ' read. Following GRD rows are appended in order, and any other row
                            ' kind is ignored.
                            If Substring(line, 12, 6) = "CENTER" Then
                                elemCode = CInt(Number(line, 2, 8))
                                SolidStress(elemCode) = New List(Of Vector6)
                                SolidStress(elemCode).Add(New Vector6)
                                gridNo = 0
                            ElseIf Substring(line, 12, 3) = "GRD" Then
                                gridNo += 1
                                ' The leading 0 fills index 0 of the array passed to
                                ' From1BasedArray; the six 13-wide fields from column 29 follow in
                                ' file order.
                                SolidStress(elemCode).Add(Vector6.From1BasedArray({0, Number(line, 29, 13), Number(line, 43, 13), Number(line, 57, 13), Number(line, 71, 13), Number(line, 85, 13), Number(line, 99, 13)}))
                                'entries on each line are sig_xx, sig_yy, sig_zz, tau_xy, tau_yz, tau_zx
                            End If
                        Loop
                    End If

                ElseIf line.Contains("F O R   E L E M E N T   T Y P E   Q U A D 4") _
                Or line.Contains("F O R   E L E M E N T   T Y P E   Q U A D 8") Then
                    ' Shell stress tables have three heading lines.
                    GetNextLine()
                    GetNextLine()
                    GetNextLine()
                    If ShellStress Is Nothing Then
                        ShellStress = New Dictionary(Of ElemNodePos, Vector6)
                    End If
                    Dim elemCode As Integer = 0
                    Dim gridNo As Integer = 0
                    Do
                        line = GetNextLine()
                        ' Only a dashed line ends this table. Blank and unrecognised rows reach
                        ' Continue Do, so the loop reads on until a dashed line, or until
                        ' GetNextLine throws at end of file.
                        If line.Trim.StartsWith("---") Then
                            Exit Do
                        End If

                        ' CENTER sets the counter to 0 and each GRD row raises it by one. The line
                        ' after each CENTER or GRD row is consumed below as its partner row.
                        If Substring(line, 12, 6) = "CENTER" Then
                            elemCode = CInt(Number(line, 2, 8))
                            gridNo = 0
                        ElseIf Substring(line, 12, 3) = "GRD" Then
                            gridNo += 1
                        Else
                            Continue Do
                        End If

                        ' pr1 and pr2 are read from the first row only and reused in both vectors
                        ' of the pair.
                        Dim pr1 As Double = Number(line, 121, 12)
                        Dim pr2 As Double = Number(line, 134, 12)
                        ' Fields 35, 48 and 61 fill slots 1, 2 and 4, slot 3 is set to 0, and
                        ' slots 5 and 6 take pr2 then pr1. This first row is stored under third
                        ' key part -1.
                        ShellStress(New ElemNodePos(elemCode, gridNo, -1)) = Vector6.From1BasedArray({0, Number(line, 35, 12), Number(line, 48, 12), 0, Number(line, 61, 12), pr2, pr1})

                        ' The partner row is read unconditionally and stored under +1 with the
                        ' same counter, so rows must come in pairs.
                        line = GetNextLine()
                        ShellStress(New ElemNodePos(elemCode, gridNo, 1)) = Vector6.From1BasedArray({0, Number(line, 35, 12), Number(line, 48, 12), 0, Number(line, 61, 12), pr2, pr1})
                        'entries on each line are sig_xx, sig_yy, tau_xy, sig_zz, tau_yz, tau_zx
                    Loop

                ElseIf line.Contains("F O R   E L E M E N T   T Y P E   T R I A 3") Then
                    ' TRIA3 gives one row pair per element, keyed with counter 0.
                    GetNextLine()
                    GetNextLine()
                    GetNextLine()
                    If ShellStress Is Nothing Then
                        ShellStress = New Dictionary(Of ElemNodePos, Vector6)
                    End If

                    Do
                        line = GetNextLine()
                        If line.Trim.StartsWith("---") Then
                            Exit Do
                        End If

                        ' Only rows with "Anywhere" at column 14 start a pair. Their columns are
                        ' shifted from the QUAD layout: 38, 51 and 64 for the components, and 125
                        ' and 138 for pr1 and pr2.
                        If Substring(line, 14, 8) = "Anywhere" Then
                            Dim elemCode = CInt(Number(line, 2, 8))

                            Dim pr1 As Double = Number(line, 125, 12)
                            Dim pr2 As Double = Number(line, 138, 12)
                            ShellStress(New ElemNodePos(elemCode, 0, -1)) = Vector6.From1BasedArray({0, Number(line, 38, 12), Number(line, 51, 12), 0, Number(line, 64, 12), pr2, pr1})

                            ' The partner row is stored under +1 and reuses pr1 and pr2 from the
                            ' first row.
                            line = GetNextLine()
                            ShellStress(New ElemNodePos(elemCode, 0, 1)) = Vector6.From1BasedArray({0, Number(line, 38, 12), Number(line, 51, 12), 0, Number(line, 64, 12), pr2, pr1})
                            'entries on each line are sig_xx, sig_yy, tau_xy, sig_zz, tau_yz, tau_zx
                        End If
                    Loop
                End If

            ElseIf line.Contains("E L E M E N T   S T R A I N S   I N   L O C A L   E L E M E N T   C O O R D I N A T E   S Y S T E M") _
            Or line.Contains("E L E M E N T   S T R A I N S   I N   M A T E R I A L   C O O R D I N A T E   S Y S T E M") Then

                ' Strain parsing mirrors stress parsing, with the same columns and rules, but
                ' fills the strain dictionaries.
                Dim isMaterialCoords = line.Contains("M A T E R I A L   C O O R D I N A T E   S Y S T E M")
                line = GetNextLine()
                If line.Contains("F O R   E L E M E N T   T Y P E   H E X A") _
                Or line.Contains("F O R   E L E M E N T   T Y P E   P E N T A") _
                Or line.Contains("F O R   E L E M E N T   T Y P E   T E T R A") Then

                    ' As with stresses, solid strains are taken only from the material-coordinate
                    ' table.
                    If isMaterialCoords Then
                        GetNextLine()
                        GetNextLine()
                        If SolidStrain Is Nothing Then
                            SolidStrain = New Dictionary(Of Integer, List(Of Vector6))
                        End If
                        Dim elemCode As Integer = 0
                        Dim gridNo As Integer = 0
                        Do
                            line = GetNextLine()
                            If line.Trim.StartsWith("---") Or line.Trim.Length = 0 Then
                                Exit Do
                            End If
                            ' Same CENTER/GRD list rule as solid stresses: index 0 is a default
                            ' Vector6, and each GRD row is appended.
                            If Substring(line, 12, 6) = "CENTER" Then
                                elemCode = CInt(Number(line, 2, 8))
                                SolidStrain(elemCode) = New List(Of Vector6)
                                SolidStrain(elemCode).Add(New Vector6)
                                gridNo = 0
                            ElseIf Substring(line, 12, 3) = "GRD" Then
                                gridNo += 1
                                SolidStrain(elemCode).Add(Vector6.From1BasedArray({0, Number(line, 29, 13), Number(line, 43, 13), Number(line, 57, 13), Number(line, 71, 13), Number(line, 85, 13), Number(line, 99, 13)}))
                                'entries on each line are eps_xx, eps_yy, eps_zz, gamma_xy, gamma_yz, gamma_zx
                            End If
                        Loop
                    End If

                ElseIf line.Contains("F O R   E L E M E N T   T Y P E   Q U A D 4") _
                Or line.Contains("F O R   E L E M E N T   T Y P E   Q U A D 8") Then
                    GetNextLine()
                    GetNextLine()
                    GetNextLine()
                    If ShellStrain Is Nothing Then
                        ShellStrain = New Dictionary(Of ElemNodePos, Vector6)
                    End If
                    Dim elemCode As Integer = 0
                    Dim gridNo As Integer = 0
                    Do
                        line = GetNextLine()
                        ' Only a dashed line ends the table; other non-CENTER, non-GRD rows are
                        ' skipped.
                        If line.Trim.StartsWith("---") Then
                            Exit Do
                        End If
                        If Substring(line, 12, 6) = "CENTER" Then
                            elemCode = CInt(Number(line, 2, 8))
                            gridNo = 0
                        ElseIf Substring(line, 12, 3) = "GRD" Then
                            gridNo += 1
                        Else
                            Continue Do
                        End If

                        ' pr1 and pr2 come from the first row and are reused for the partner row.
                        Dim pr1 As Double = Number(line, 121, 12)
                        Dim pr2 As Double = Number(line, 134, 12)
                        ShellStrain(New ElemNodePos(elemCode, gridNo, -1)) = Vector6.From1BasedArray({0, Number(line, 35, 12), Number(line, 48, 12), 0, Number(line, 61, 12), pr2, pr1})

                        line = GetNextLine()
                        ShellStrain(New ElemNodePos(elemCode, gridNo, 1)) = Vector6.From1BasedArray({0, Number(line, 35, 12), Number(line, 48, 12), 0, Number(line, 61, 12), pr2, pr1})
                        'entries on each line are eps_xx, eps_yy, gamma_xy, eps_zz, gamma_yz, gamma_zx
                    Loop

                ElseIf line.Contains("F O R   E L E M E N T   T Y P E   T R I A 3") Then
                    GetNextLine()
                    GetNextLine()
                    GetNextLine()
                    If ShellStrain Is Nothing Then
                        ShellStrain = New Dictionary(Of ElemNodePos, Vector6)
                    End If
                    Do
                        line = GetNextLine()
                        If line.Trim.StartsWith("---") Then
                            Exit Do
                        End If
                        ' TRIA3 strain pairs use the shifted TRIA3 columns and counter 0.
                        If Substring(line, 14, 8) = "Anywhere" Then
                            Dim elemCode As Integer = CInt(Number(line, 2, 8))
                            Dim pr1 As Double = Number(line, 125, 12)
                            Dim pr2 As Double = Number(line, 138, 12)
                            ShellStrain(New ElemNodePos(elemCode, 0, -1)) = Vector6.From1BasedArray({0, Number(line, 38, 12), Number(line, 51, 12), 0, Number(line, 64, 12), pr2, pr1})

                            line = GetNextLine()
                            ShellStrain(New ElemNodePos(elemCode, 0, 1)) = Vector6.From1BasedArray({0, Number(line, 38, 12), Number(line, 51, 12), 0, Number(line, 64, 12), pr2, pr1})
                            'entries on each line are eps_xx, eps_yy, gamma_xy, eps_zz, gamma_yz, gamma_zx
                        End If
                    Loop
                End If

            ElseIf line.Contains("E L E M E N T   E N G I N E E R I N G   F O R C E S") Then
                ' The element type is on the next line: shell types are handled first, spring
                ' types below.
                line = GetNextLine()

                ' These are exact comparisons after Trim, so any extra text on the type line skips
                ' the table.
                If line.Trim = "F O R   E L E M E N T   T Y P E   Q U A D 4" _
                Or line.Trim = "F O R   E L E M E N T   T Y P E   Q U A D 8" _
                Or line.Trim = "F O R   E L E M E N T   T Y P E   T R I A 3" Then
                    ' Shell force tables have three heading lines.
                    GetNextLine()
                    GetNextLine()
                    GetNextLine()
                    ' Forces and moments are created as a pair and accumulate across tables.
                    If ShellForces Is Nothing Or ShellMoments Is Nothing Then
                        ShellForces = New Dictionary(Of ElemNodePos, Vector6)
                        ShellMoments = New Dictionary(Of ElemNodePos, Vector6)
                    End If
                    Dim elemCode As Integer = 0
                    Dim gridNo As Integer = 0
                    Do
                        line = GetNextLine()
                        If line.Trim.StartsWith("---") Or line.Trim.Length = 0 Then
                            Exit Do
                        End If
                        ' Any row that is not GRD is taken as an element's first row and resets
                        ' the counter. For example, an element row followed by two GRD rows gives
                        ' the keys (id,0,0), (id,1,0) and (id,2,0).
                        If Substring(line, 12, 3) = "GRD" Then
                            gridNo += 1
                        Else
                            elemCode = CInt(Number(line, 2, 8))     'on VERY rare occassions, Mystren puts a different element on a new line instead of a new quadrature.
                            gridNo = 0
                        End If

                        ' XX, YY and XY come from columns 26, 40 and 54. YZ is read from column
                        ' 124 and ZX from 110, so the later field in the file goes to YZ; the
                        ' remaining slots keep their default values.
                        Dim transverseForces As New Vector6
                        transverseForces.XX = Number(line, 26, 13)
                        transverseForces.YY = Number(line, 40, 13)
                        transverseForces.XY = Number(line, 54, 13)
                        transverseForces.YZ = Number(line, 124, 13)
                        transverseForces.ZX = Number(line, 110, 13)
                        ShellForces(New ElemNodePos(elemCode, gridNo, 0)) = transverseForces

                        ' Moments fill only XX, YY and XY, from columns 68, 82 and 96, and use the
                        ' same key as the force entry.
                        Dim bendingMoments As New Vector6
                        bendingMoments.XX = Number(line, 68, 13)
                        bendingMoments.YY = Number(line, 82, 13)
                        bendingMoments.XY = Number(line, 96, 13)
                        ShellMoments(New ElemNodePos(elemCode, gridNo, 0)) = bendingMoments
                    Loop

                ElseIf line.Trim = "F O R   E L E M E N T   T Y P E   E L A S 1" _
                Or line.Trim = "F O R   E L E M E N T   T Y P E   E L A S 2" _
                Or line.Trim = "F O R   E L E M E N T   T Y P E   E L A S 3" _
                Or line.Trim = "F O R   E L E M E N T   T Y P E   E L A S 4" Then
                    ' Static spring tables have two heading lines.
                    GetNextLine()
                    GetNextLine()
                    ' Created once, so static spring forces from all tables accumulate, with later
                    ' ids overwriting earlier ones.
                    If CelasForces Is Nothing Then
                        CelasForces = New Dictionary(Of Integer, Double)
                    End If
                    Do
                        line = GetNextLine()
                        If line.Trim.StartsWith("---") Or line.Trim.Length = 0 Then
                            Exit Do
                        End If
                        ' Uses the same five-slot layout as the eigenvector spring rows above.
                        For column As Integer = 0 To 4 'ELAS1 and ELAS2 can contain multiple elements per line
                            Dim i = 16 + column * 22
                            If line.Length > i + 8 AndAlso line(i + 7) <> " " Then
                                Dim id = CInt(Number(line, i + 1, 8))
                                CelasForces(id) = Number(line, i + 10, 13)
                            End If
                        Next
                    Loop
                End If

            ElseIf line.Contains("R E A L   E I G E N V A L U E S") Then

                ' The line after the header names the analysis kind; the lowercase word "buckling"
                ' there selects the buckling layout.
                line = GetNextLine()
                Buckling = line.Contains("buckling")
                ' Two heading lines are skipped, plus two more for buckling tables.
                GetNextLine()
                GetNextLine()
                If Buckling Then
                    GetNextLine()
                    GetNextLine()
                End If

                ' The loop ends only at a zero-length line. ReadAllLines yields no Nothing
                ' entries, so a line holding only spaces is parsed as a row.
                Do
                    line = GetNextLine()
                    If String.IsNullOrEmpty(line) Then
                        Exit Do
                    End If
                    Dim id As Int32
                    ' Buckling rows carry the mode id at column 39 and the value at 62; other rows
                    ' carry them at 2 and 65.
                    If Buckling Then
                        id = CInt(Number(line, 39, 8))
                        Dim eigenValue As Double = Number(line, 62, 13)
                        If EigenValues Is Nothing Then
                            EigenValues = New Dictionary(Of Integer, Double)
                        End If
                        EigenValues(id) = eigenValue
                    Else
                        id = CInt(Number(line, 2, 8))
                        Dim eigenValue As Double = Number(line, 65, 13)
                        If EigenValues Is Nothing Then
                            EigenValues = New Dictionary(Of Integer, Double)
                        End If
                        EigenValues(id) = eigenValue
                    End If
                Loop

            End If
        Loop
    End Sub

    ''' <summary>
    ''' Returns the next line and advances the shared cursor, so every call anywhere in the
    ''' constructor shifts where later parsing starts. Running past the last line raises a plain
    ''' Exception, which is how a table that runs to end of file surfaces.
    ''' </summary>
    Private Function GetNextLine() As String
        If LineNo > Lines.Length - 1 Then
            Throw New Exception("Unexpected end of file.")
        End If
        ' The cursor is incremented before indexing: with LineNo 0 it becomes 1 and Lines(0) is
        ' returned.
        LineNo += 1
        Return Lines(LineNo - 1)
    End Function

End Class
