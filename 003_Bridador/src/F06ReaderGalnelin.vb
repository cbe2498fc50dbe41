''' <summary>
''' Parses a fixed-column text results listing into dictionaries of nodal vectors, element stress,
''' strain and force values, and eigenvalue data. The constructor reads every line up front and
''' walks them with a shared cursor. Each recognised spaced-letter heading triggers a block that
''' skips a fixed number of title lines, then reads rows by column position until a line starting
''' with '0' or '1', or a blank line. Each dictionary is created on the first matching section, so
''' it stays Nothing when the listing has none. Repeated sections add to it, with later rows
''' replacing equal keys.
''' </summary>
Class F06ReaderGalnelin
  Implements IF06Reader

  Public Property Displacements As Dictionary(Of Integer, VectorDouble) Implements IF06Reader.Displacements
  Public Property Rotations As Dictionary(Of Integer, VectorDouble) Implements IF06Reader.Rotations
  Public Property SpcForces As Dictionary(Of Integer, VectorDouble) Implements IF06Reader.SpcForces
  Public Property SpcMoments As Dictionary(Of Integer, VectorDouble) Implements IF06Reader.SpcMoments
  Public Property MpcForces As Dictionary(Of Integer, VectorDouble) Implements IF06Reader.MpcForces
  Public Property MpcMoments As Dictionary(Of Integer, VectorDouble) Implements IF06Reader.MpcMoments
  Public Property CelasForces As Dictionary(Of Integer, Double) Implements IF06Reader.CelasForces
  ''' <summary>
  ''' Shell results are keyed by ElemNodePos, which packs element id, corner and bottom/top into one
  ''' integer.
  ''' </summary>
  Public Property ShellStress As Dictionary(Of F06Common.ElemNodePos, Vector6) Implements IF06Reader.ShellStress
  Public Property ShellStrain As Dictionary(Of F06Common.ElemNodePos, Vector6) Implements IF06Reader.ShellStrain
  Public Property ShellForces As Dictionary(Of F06Common.ElemNodePos, Vector6) Implements IF06Reader.ShellForces
  Public Property ShellMoments As Dictionary(Of F06Common.ElemNodePos, Vector6) Implements IF06Reader.ShellMoments
  ''' <summary>
  ''' Each solid element maps to a list indexed by point, with entry 0 a placeholder added when the
  ''' element's point-0 row is read.
  ''' </summary>
  Public Property SolidStress As Dictionary(Of Integer, List(Of Vector6)) Implements IF06Reader.SolidStress
  Public Property SolidStrain As Dictionary(Of Integer, List(Of Vector6)) Implements IF06Reader.SolidStrain
  Public Property EigenValues As Dictionary(Of Integer, Double) Implements IF06Reader.EigenValues
  Public Property Buckling As Boolean = False Implements IF06Reader.Buckling
  ''' <summary>
  ''' The outer key is the mode number and the inner key the node id.
  ''' </summary>
  Public Property EigenVectorDisplacements As Dictionary(Of Integer, Dictionary(Of Integer, VectorDouble)) Implements IF06Reader.EigenVectorDisplacements
  Public Property EigenVectorRotations As Dictionary(Of Integer, Dictionary(Of Integer, VectorDouble)) Implements IF06Reader.EigenVectorRotations

  ''' <summary>
  ''' Returns a new empty dictionary on each read and discards anything assigned, so this reader
  ''' supplies no values for it.
  ''' </summary>
  Public Property EigenVectorCelasForces As Dictionary(Of Integer, Dictionary(Of Integer, Double)) Implements IF06Reader.EigenVectorCelasForces
    Get
      Return New Dictionary(Of Integer, Dictionary(Of Integer, Double))
    End Get
    Set(value As Dictionary(Of Integer, Dictionary(Of Integer, Double)))
    End Set
  End Property

  Sub New(fileName As String)
    ' Lines and LineNo form the cursor shared with GetNextLine; LineNo counts lines already
    ' consumed, so the outer loop ends once every line has been read.
    Lines = System.IO.File.ReadAllLines(fileName)
    LineNo = 0

    While LineNo <= Lines.Length - 1
      ' Each pass reads one line and tests it for a heading. A terminating line consumed by an
      ' inner loop is not itself tested, so scanning resumes on the line after it.
      Dim line As String = GetNextLine()
      If line.Contains("D I S P L A C E M E N T   V E C T O R") Then
        ' The two lines after the heading are column titles and are skipped without checks.
        GetNextLine()
        GetNextLine()

        ' Both dictionaries are created together, so a later displacement section adds to the
        ' existing ones instead of replacing them.
        If Displacements Is Nothing Or Rotations Is Nothing Then
          Displacements = New Dictionary(Of Integer, VectorDouble)
          Rotations = New Dictionary(Of Integer, VectorDouble)
        End If

        Do
          line = GetNextLine()
          ' A row starting with '0' or '1', or a blank row, ends the table; if the file ends
          ' first, GetNextLine throws.
          If line.StartsWith("0") Or line.StartsWith("1") Or line.Trim.Length = 0 Then Exit Do
          ' Columns are 1-based: node id in 7–14, point type in 21, then six 13-character values
          ' at 27, 42, 57, 72, 87 and 102. The first three form the translation vector and the
          ' last three the rotation vector.
          Dim nodeNumber As Integer = F06Common.Number(line, 7, 8)
          Dim pointType As String = F06Common.Substring(line, 21, 1)
          ' Only rows marked 'G' are kept; other point types are read and dropped.
          If pointType = "G" Then
            Displacements(nodeNumber) = New VectorDouble(F06Common.Number(line, 27, 13),
                                                         F06Common.Number(line, 42, 13),
                                                         F06Common.Number(line, 57, 13))
            Rotations(nodeNumber) = New VectorDouble(F06Common.Number(line, 72, 13),
                                                     F06Common.Number(line, 87, 13),
                                                     F06Common.Number(line, 102, 13))
          End If
        Loop

      ElseIf line.Contains("F O R C E S   O F   S I N G L E - P O I N T   C O N S T R A I N T") Then

        GetNextLine()
        GetNextLine()

        If SpcForces Is Nothing Or SpcMoments Is Nothing Then
          SpcForces = New Dictionary(Of Integer, VectorDouble)
          SpcMoments = New Dictionary(Of Integer, VectorDouble)
        End If

        Do
          line = GetNextLine()
          If line.StartsWith("0") Or line.StartsWith("1") Or line.Trim.Length = 0 Then Exit Do
          Dim nodeNumber As Integer = F06Common.Number(line, 7, 8)
          Dim pointType As String = F06Common.Substring(line, 21, 1)
          ' Here every point type except 'S' is stored, the reverse of the filter used for
          ' displacements.
          If pointType <> "S" Then
            SpcForces(nodeNumber) = New VectorDouble(F06Common.Number(line, 27, 13),
                                                     F06Common.Number(line, 42, 13),
                                                     F06Common.Number(line, 57, 13))
            SpcMoments(nodeNumber) = New VectorDouble(F06Common.Number(line, 72, 13),
                                                      F06Common.Number(line, 87, 13),
                                                      F06Common.Number(line, 102, 13))
          End If
        Loop

      ElseIf line.Contains("F O R C E S   O F   M U L T I - P O I N T   C O N S T R A I N T") Then

        ' This table has three title lines after the heading, one more than the single-point
        ' table.
        GetNextLine()
        GetNextLine()
        GetNextLine()

        If MpcForces Is Nothing Or MpcMoments Is Nothing Then
          MpcForces = New Dictionary(Of Integer, VectorDouble)
          MpcMoments = New Dictionary(Of Integer, VectorDouble)
        End If

        Do
          line = GetNextLine()
          If line.StartsWith("0") Or line.StartsWith("1") Or line.Trim.Length = 0 Then Exit Do
          Dim nodeNumber As Integer = F06Common.Number(line, 7, 8)
          Dim pointType As String = F06Common.Substring(line, 21, 1)
          If pointType <> "S" Then
            MpcForces(nodeNumber) = New VectorDouble(F06Common.Number(line, 27, 13),
                                                     F06Common.Number(line, 42, 13),
                                                     F06Common.Number(line, 57, 13))
            MpcMoments(nodeNumber) = New VectorDouble(F06Common.Number(line, 72, 13),
                                                      F06Common.Number(line, 87, 13),
                                                      F06Common.Number(line, 102, 13))
          End If
        Loop

      ElseIf line.Contains("B U C K L I N G   M O D E   N O .") Or line.Contains("R E A L   E I G E N V E C T O R   N O .") Then

        Dim eigenvectorNumber As Integer
        ' Only the eigenvector heading contains 'E I G E N', and its mode number sits in columns
        ' 84–91; the buckling-mode heading keeps it in 81–88.
        If line.Contains("E I G E N") Then
          eigenvectorNumber = F06Common.Number(line, 84, 8)
        Else
          eigenvectorNumber = F06Common.Number(line, 81, 8)
        End If

        GetNextLine()
        GetNextLine()
        If EigenVectorDisplacements Is Nothing Or EigenVectorRotations Is Nothing Then
          EigenVectorDisplacements = New Dictionary(Of Integer, Dictionary(Of Integer, VectorDouble))
          EigenVectorRotations = New Dictionary(Of Integer, Dictionary(Of Integer, VectorDouble))
        End If

        ' A mode seen before keeps its inner dictionaries, so a table split over several pages for
        ' one mode gathers into one set of nodes. A new mode number gets a fresh pair.
        If Not EigenVectorDisplacements.ContainsKey(eigenvectorNumber) Or Not EigenVectorRotations.ContainsKey(eigenvectorNumber) Then
          EigenVectorDisplacements(eigenvectorNumber) = New Dictionary(Of Integer, VectorDouble)
          EigenVectorRotations(eigenvectorNumber) = New Dictionary(Of Integer, VectorDouble)
        End If

        Do
          line = GetNextLine()
          If line.StartsWith("0") Or line.StartsWith("1") Or line.Trim.Length = 0 Then Exit Do

          ' No point-type filter applies here: every row's node gets an entry.
          Dim nodeNumber As Integer = F06Common.Number(line, 7, 8)
          EigenVectorDisplacements(eigenvectorNumber)(nodeNumber) = New VectorDouble(F06Common.Number(line, 27, 13),
                                                                                     F06Common.Number(line, 42, 13),
                                                                                     F06Common.Number(line, 57, 13))
          EigenVectorRotations(eigenvectorNumber)(nodeNumber) = New VectorDouble(F06Common.Number(line, 72, 13),
                                                                                 F06Common.Number(line, 87, 13),
                                                                                 F06Common.Number(line, 102, 13))
        Loop

      ElseIf line.Contains("S T R E S S E S   I N   T H R E E - D I M E N S I O N A L   S O L I D") Or
             line.Contains("S T R E S S E S   I N   S O L I D   T E T R A H E D R O N   E L E M E N T S") Then
        ' Two lines are skipped, and the third gives the element id in columns 2-9. Each point-0
        ' row then gives the id of the element it starts.
        If SolidStress Is Nothing Then SolidStress = New Dictionary(Of Integer, List(Of Vector6))
        GetNextLine()
        GetNextLine()
        line = GetNextLine()
        ' The id read here is overwritten by each point-0 row, which also starts that element's
        ' list.
        Dim elementId As Integer = F06Common.Number(line, 2, 8)
        Dim point As Integer = 0
        Do
          line = GetNextLine()
          If line.StartsWith("0") Or line.StartsWith("1") Or line.Trim.Length = 0 Then Exit Do

          ' Columns 10–17 give the point number, and point 0 starts a new element. Its list begins
          ' with a default Vector6, so the first corner point read lands at index 1. The two
          ' further rows of point 0 are skipped unread.
          If F06Common.Number(line, 10, 8) = 0 Then
            elementId = F06Common.Number(line, 2, 8)
            SolidStress(elementId) = New List(Of Vector6)
            SolidStress(elementId).Add(New Vector6)
            point = 0
            GetNextLine()
            GetNextLine()
          Else
            point += 1
            ' Each corner point spans three rows. Column 23 of each row fills positions 1 to 3,
            ' and column 41 fills positions 4 to 6; the leading 0 only pads the 1-based array.
            Dim line2 As String = GetNextLine()
            Dim line3 As String = GetNextLine()
            SolidStress(elementId).Add(Vector6.From1BasedArray(New Double() {0,
                                                                             F06Common.Number(line, 23, 13),
                                                                             F06Common.Number(line2, 23, 13),
                                                                             F06Common.Number(line3, 23, 13),
                                                                             F06Common.Number(line, 41, 13),
                                                                             F06Common.Number(line2, 41, 13),
                                                                             F06Common.Number(line3, 41, 13)}))
          End If
        Loop

      ElseIf line.Contains("S T R A I N S   I N   T H R E E - D I M E N S I O N A L   S O L I D") Then
        ' Strains use the solid-stress layout: each point-0 row starts an element, and every other
        ' point spans three rows.
        If SolidStrain Is Nothing Then SolidStrain = New Dictionary(Of Integer, List(Of Vector6))
        GetNextLine()
        GetNextLine()
        line = GetNextLine()
        Dim elementId As Integer = F06Common.Number(line, 2, 8)
        Dim point As Integer = 0
        Do
          line = GetNextLine()
          If line.StartsWith("0") Or line.StartsWith("1") Or line.Trim.Length = 0 Then Exit Do


          If F06Common.Number(line, 10, 8) = 0 Then
            elementId = F06Common.Number(line, 2, 8)
            SolidStrain(elementId) = New List(Of Vector6)
            SolidStrain(elementId).Add(New Vector6)
            point = 0
            GetNextLine()
            GetNextLine()
          Else
            point += 1
            Dim line2 As String = GetNextLine()
            Dim line3 As String = GetNextLine()
            SolidStrain(elementId).Add(Vector6.From1BasedArray(New Double() {0,
                                                            F06Common.Number(line, 23, 13),
                                                            F06Common.Number(line2, 23, 13),
                                                            F06Common.Number(line3, 23, 13),
                                                            F06Common.Number(line, 41, 13),
                                                            F06Common.Number(line2, 41, 13),
                                                            F06Common.Number(line3, 41, 13)}))
          End If
        Loop

      ElseIf line.Contains("S T R E S S E S   I N   G E N E R A L   Q U A D R I L A T E R A L   E L E M E N T S") Or
             line.Contains("S T R E S S E S   I N   G E N E R A L   T R I A N G U L A R   E L E M E N T S") Then
        ' Four title lines follow the heading before the first element row.
        GetNextLine()
        GetNextLine()
        GetNextLine()
        GetNextLine()
        If ShellStress Is Nothing Then ShellStress = New Dictionary(Of F06Common.ElemNodePos, Vector6)
        Do
          line = GetNextLine()
          If line.StartsWith("0") Or line.StartsWith("1") Or line.Trim.Length = 0 Then Exit Do

          ' Each element takes two rows, both stored at corner 0: the first with bottomTop -1 and
          ' the second with +1. ElemNodePos packs this as 30 × id + 3 × corner + bottomTop + 1, so
          ' element 12 gives keys 360 and 362. Columns 31, 46 and 61 fill positions 1, 2 and 4 of
          ' the Vector6; the rest stay 0.
          Dim elementId As Integer = F06Common.Number(line, 2, 8)
          ShellStress(New F06Common.ElemNodePos(elementId, 0, -1)) = Vector6.From1BasedArray(New Double() {0,
                                                                                            F06Common.Number(line, 31, 13),
                                                                                            F06Common.Number(line, 46, 13),
                                                                                            0,
                                                                                            F06Common.Number(line, 61, 13),
                                                                                            0,
                                                                                            0})
          ' The second row's id columns are not read; it is taken as part of the element on the
          ' row before.
          line = GetNextLine()
          ShellStress(New F06Common.ElemNodePos(elementId, 0, 1)) = Vector6.From1BasedArray(New Double() {0,
                                                                                           F06Common.Number(line, 31, 13),
                                                                                           F06Common.Number(line, 46, 13),
                                                                                           0,
                                                                                           F06Common.Number(line, 61, 13),
                                                                                           0,
                                                                                           0})
        Loop

      ElseIf line.Contains("S T R A I N S   I N   G E N E R A L   Q U A D R I L A T E R A L   E L E M E N T S") Or
             line.Contains("S T R A I N S / C U R V A T U R E S   I N   T R I A N G U L A R   S H E L L  E L E M E N T S") Then
        GetNextLine()
        GetNextLine()
        GetNextLine()
        GetNextLine()
        If ShellStrain Is Nothing Then ShellStrain = New Dictionary(Of F06Common.ElemNodePos, Vector6)
        Do
          line = GetNextLine()
          If line.StartsWith("0") Or line.StartsWith("1") Or line.Trim.Length = 0 Then Exit Do

          ' Uses the same two-row layout and key scheme as the shell stresses above.
          Dim elementId As Integer = F06Common.Number(line, 2, 8)
          ShellStrain(New F06Common.ElemNodePos(elementId, 0, -1)) = Vector6.From1BasedArray(New Double() {0,
                                                                                            F06Common.Number(line, 31, 13),
                                                                                            F06Common.Number(line, 46, 13),
                                                                                            0,
                                                                                            F06Common.Number(line, 61, 13),
                                                                                            0,
                                                                                            0})
          line = GetNextLine()
          ShellStrain(New F06Common.ElemNodePos(elementId, 0, 1)) = Vector6.From1BasedArray(New Double() {0,
                                                                                           F06Common.Number(line, 31, 13),
                                                                                           F06Common.Number(line, 46, 13),
                                                                                           0,
                                                                                           F06Common.Number(line, 61, 13),
                                                                                           0,
                                                                                           0})
        Loop

      ElseIf line.Contains("F O R C E S   I N   G E N E R A L   Q U A D R I L A T E R A L   E L E M E N T S") Or
              line.Contains("F O R C E S   I N   G E N E R A L   T R I A N G U L A R   E L E M E N T S") Then

        GetNextLine()
        GetNextLine()
        GetNextLine()
        GetNextLine()

        If ShellForces Is Nothing Or ShellMoments Is Nothing Then
          ShellForces = New Dictionary(Of F06Common.ElemNodePos, Vector6)
          ShellMoments = New Dictionary(Of F06Common.ElemNodePos, Vector6)
        End If

        Do
          line = GetNextLine()
          If line.StartsWith("0") Or line.StartsWith("1") Or line.Trim.Length = 0 Then Exit Do
          ' One row per element, with the id in columns 6–13 and every value 12 characters wide.
          ' The entry is stored at corner 0 with bottomTop 0, which ElemNodePos packs as 30 × id +
          ' 1.
          Dim elementId As Integer = F06Common.Number(line, 6, 8)
          Dim point As Integer = 0

          Dim forces As New Vector6
          forces.XX = F06Common.Number(line, 17, 12)
          forces.YY = F06Common.Number(line, 31, 12)
          forces.XY = F06Common.Number(line, 45, 12)
          ' YZ is read from column 115 and ZX from column 101, so these two are taken in the
          ' reverse of their column order.
          forces.YZ = F06Common.Number(line, 115, 12)
          forces.ZX = F06Common.Number(line, 101, 12)

          ShellForces(New F06Common.ElemNodePos(elementId, point, 0)) = forces

          Dim moments As New Vector6
          ' The moments on the same row, at columns 59, 73 and 87, go into a separate Vector6
          ' under the same key.
          moments.XX = F06Common.Number(line, 59, 12)
          moments.YY = F06Common.Number(line, 73, 12)
          moments.XY = F06Common.Number(line, 87, 12)
          ShellMoments(New F06Common.ElemNodePos(elementId, point, 0)) = moments
        Loop

      ElseIf line.Contains("B U C K L I N G   C O E F F I C I E N T S") Then

        ' Buckling records which eigenvalue table was read last. Both tables write into the one
        ' EigenValues dictionary, so a later table overwrites matching mode numbers.
        Buckling = True
        GetNextLine()
        GetNextLine()
        GetNextLine()
        GetNextLine()
        Do
          line = GetNextLine()
          If line.StartsWith("0") Or line.StartsWith("1") Or line.Trim.Length = 0 Then Exit Do
          Dim eigenValueNumber As Integer = F06Common.Number(line, 2, 8)
          ' The mode number is in columns 2–9 and the coefficient in 27–39.
          Dim eigenValue As Double = F06Common.Number(line, 27, 13)
          If EigenValues Is Nothing Then EigenValues = New Dictionary(Of Integer, Double)
          EigenValues(eigenValueNumber) = eigenValue
        Loop

      ElseIf line.Contains("R E A L   E I G E N V A L U E S") Then
        Buckling = False
        GetNextLine()
        GetNextLine()
        GetNextLine()
        GetNextLine()
        Do
          line = GetNextLine()
          If line.StartsWith("0") Or line.StartsWith("1") Or line.Trim.Length = 0 Then Exit Do
          Dim eigenValueNumber As Integer = F06Common.Number(line, 2, 8)
          ' In the real-eigenvalue table the value is taken from columns 67–79 instead.
          Dim eigenValue As Double = F06Common.Number(line, 67, 13)
          If EigenValues Is Nothing Then EigenValues = New Dictionary(Of Integer, Double)
          EigenValues(eigenValueNumber) = eigenValue
        Loop

      End If
    End While
  End Sub

  Private Function GetNextLine() As String
    ' Throws rather than returning Nothing, so any block that needs more lines than remain stops
    ' the constructor with this exception.
    If LineNo > Lines.Length - 1 Then Throw New Exception("Unexpected end of file.")
    LineNo += 1
    ' LineNo has already advanced, so LineNo - 1 is the zero-based index of the line just
    ' consumed.
    Return Lines(LineNo - 1)
  End Function

  Private Lines As String()
  Private LineNo As Integer
End Class
