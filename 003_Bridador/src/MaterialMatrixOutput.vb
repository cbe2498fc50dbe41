''' <summary>
''' Builds a plain-text report of one material's stiffness, compliance, absolute and relative
''' permittivity, and piezoelectric e matrices, then shows it in a frmErrorList form. Each section
''' adds a title line and then one line per matrix row, built from fixed-width cells from
''' TableString, to a single list of strings, with blank lines between sections. For the stiffness,
''' compliance and piezoelectric columns, the loop index 1..6 is passed through
''' CommonUtilities.HogwartToBathe before lookup.
''' </summary>
<Obsolete> _
Friend Class MaterialMatrixOutput
    Sub Show(ByVal material As MaterialProperties)
        Dim strs As New List(Of String)
        strs.Add(material.Name)
        strs.Add("")
        strs.Add("Stiffness")
        For i As Integer = 1 To 6
            Dim s As String = ""
            For j As Integer = 1 To 6
                s += TableString(material.ElasticityTensorSolid().Matrix(CommonUtilities.HogwartToBathe(i), CommonUtilities.HogwartToBathe(j)))
            Next j
            strs.Add(s)
        Next i
        strs.Add("Positive definite: " & material.ElasticityTensorSolid().Matrix.PositiveDefinite())
        strs.Add("")
        strs.Add("Compliance")
        Dim cInv As LittleMatrix = material.ElasticityTensorSolid().Matrix.Inverse(True, False)
        ' A Nothing result from Inverse replaces the compliance table with a single message line,
        ' so the report is still shown.
        If cInv IsNot Nothing Then
            For i As Integer = 1 To 6
                Dim s As String = ""
                For j As Integer = 1 To 6
                    s += TableString(cInv(CommonUtilities.HogwartToBathe(i), CommonUtilities.HogwartToBathe(j)))
                Next j
                strs.Add(s)
            Next i
        Else
            strs.Add("Cannot invert stiffness matrix")
        End If
        strs.Add("")
        strs.Add("Absolute permittivity at constant strain")
        For i As Integer = 1 To 3
            Dim s As String = ""
            For j As Integer = 1 To 3
                s += TableString(material.PermittivityMatrix3D()(i, j))
            Next j
            strs.Add(s)
        Next i
        strs.Add("")
        strs.Add("Relative permittivity at constant strain")
        For i As Integer = 1 To 3
            Dim s As String = ""
            For j As Integer = 1 To 3
                ' Each relative entry is the absolute entry divided by PermittivityOfFreeSpaceSI.
                s += TableString(material.PermittivityMatrix3D()(i, j) / PermittivityOfFreeSpaceSI)
            Next j
            strs.Add(s)
        Next i
        strs.Add("")
        strs.Add("Piezoelectric e")
        For i As Integer = 1 To 3
            Dim s As String = ""
            ' Three rows by six columns; only the column index is remapped.
            For j As Integer = 1 To 6
                s += TableString(material.PiezoelectricEMatrixSolid()(i, CommonUtilities.HogwartToBathe(j)))
            Next
            strs.Add(s)
        Next i
        strs.Add("")
        Dim f As New frmErrorList
        f.SetMessages("Data for """ & material.Name & """", strs, Nothing, False)
        f.Width = 1000
        CommonCode.UIState.ShowForm(f, True, Nothing)
    End Sub
    ''' <summary>
    ''' Adds a leading space to values not starting with "-" so digits line up with negative ones,
    ''' then pads to 22 characters: 1.5 becomes " 1.5" and -1.5 stays "-1.5". Longer strings are not
    ''' cut.
    ''' </summary>
    Private Function TableString(ByVal value As Double) As String
        Dim s As String = value.ToString()
        If Not s.StartsWith("-") Then
            s = " " & s
        End If
        Return s.PadRight(22)
    End Function
End Class
