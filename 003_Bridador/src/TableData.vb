Friend Class TableData
    Private Headers As New Dictionary(Of Integer, String)
    Private _NumberOfColumns As Integer = 0
    Private _Options As TableOptions
    Private Columns As New List(Of TableColumn)

    ''' <summary>
    ''' Columns(0) is never shown or exported. It lets Columns(n) address the 1-based column n
    ''' directly.
    ''' </summary>
    Public Sub New(options As TableOptions)
        'mandatory first column
        Columns.Add(New TableColumn(False))
        ' The options are copied, so later edits to the caller's object leave this table
        ' unchanged. The Options property, however, returns this internal copy itself.
        Me._Options = options.DeepCopy
    End Sub

    Public ReadOnly Property Options As TableOptions
        Get
            Return _Options
        End Get
    End Property

    Private Sub GrowToFit(column As Integer, doublePrecision As Boolean)
        'If we have data for a newly added column that didn't exist before
        'we need to update to account for it's displayed and stored.
        If column > _NumberOfColumns Then
            ' New columns start as double columns; a string write converts one on first use.
            For ii = _NumberOfColumns + 1 To column
                Columns.Add(New TableColumn(False))
            Next
            _NumberOfColumns = column
        End If

        ' Precision is set on every write, so the last value written to a column decides how
        ' all its doubles are formatted. String writes pass False.
        Columns(column).DoublePrecision = doublePrecision
    End Sub

    ''' <summary>
    ''' Change the value at a specified cell in the table.
    ''' </summary>
    ''' <param name="row">Row number. Note row is 1-based.</param>
    ''' <param name="column">Column number. Note column is 1-based.</param>
    ''' <param name="value">Value to fill in. NumberFormatString is applied to this value.</param>
    Public WriteOnly Property ValueAt(row As Integer, column As Integer, doublePrecision As Boolean) As Double
        Set(value As Double)
            GrowToFit(column, doublePrecision)
            Columns(column).ValueDouble(row) = value
        End Set
    End Property

    ''' <summary>
    ''' Change the value at a specified cell in the table.
    ''' </summary>
    ''' <param name="row">Row number. Note row is 1-based.</param>
    ''' <param name="column">Column number. Note column is 1-based.</param>
    ''' <param name="value">Value to fill in. NumberFormatString is applied to this value.</param>
    Public Property StringValueAt(row As Integer, column As Integer) As String
        Get
            Return Columns(column).ValueString(row)
        End Get
        Set(value As String)
            GrowToFit(column, False)
            Columns(column).ValueString(row) = value
        End Set
    End Property


    ''' <summary>
    ''' Set the header for a given column to some text.
    ''' </summary>
    ''' <param name="columnNo">Number of column to set header text for. First colum is 1, second 2, etc.</param>
    ''' <param name="text">Text for column.</param>
    Default Public WriteOnly Property HeaderName(columnNo As Integer) As String
        Set(text As String)
            Headers(columnNo) = text
        End Set
    End Property

    ''' <summary>
    ''' Get the number of rows in a table
    ''' </summary>
    ''' <returns></returns>
    Public ReadOnly Property NumberOfRows() As Integer
        Get
            Dim maxNumber = 0
            For Each item As TableColumn In Columns
                ' The row count is the longest column. Shorter columns read back their
                ' default, which is "n/a" for doubles and empty text for strings.
                maxNumber = Math.Max(maxNumber, item.NumberOfRows())
            Next
            Return maxNumber
        End Get
    End Property

    ''' <summary>
    ''' Save table data to a ListView object. NumberFormatString is applied when converting
    ''' values stored as doubles to text.
    ''' </summary>
    ''' <param name="lstTable">ListView object write to.</param>
    ''' <param name="progressLabel">Label to show progress reporting to.</param>
    Public Sub ToListView(lstTable As ListView, progressLabel As Label)
        ' The label only appears for more than 1000 rows and is updated every 1000th row, e.g.
        ' "Row 2000 / 5400".
        If NumberOfRows > 1000 Then
            progressLabel.Left = CInt(lstTable.Left + lstTable.Width / 2 - 40)
            progressLabel.Visible = True
        End If
        ' Repainting is suspended until EndUpdate while the items are added.
        lstTable.BeginUpdate()
        ' Clear removes both the old columns and the items, so headers are rebuilt from
        ' Headers each time.
        lstTable.Clear()
        ' A header set for a column number above _NumberOfColumns is not shown.
        For ii = 1 To _NumberOfColumns
            If Headers.ContainsKey(ii) Then
                lstTable.Columns.Add(Headers(ii))
            Else
                lstTable.Columns.Add("")
            End If
        Next
        Dim item As ListViewItem
        For iRow = 1 To NumberOfRows
            If iRow Mod 1000 = 0 Then
                progressLabel.Text = "Row " & iRow & " / " & NumberOfRows
                progressLabel.Refresh()
            End If
            item = New ListViewItem
            For iCol = 1 To _NumberOfColumns
                Dim text As String = Columns(iCol).ValueString(iRow)
                ' The first cell goes in item.Text, which the ListView counts as subitem zero.
                ' Later cells are appended as further subitems.
                If iCol = 1 Then
                    item.Text = text
                Else
                    item.SubItems.Add(text)
                End If
            Next

            lstTable.Items.Add(item)
        Next
        lstTable.AutoResizeColumns(ColumnHeaderAutoResizeStyle.HeaderSize)
        lstTable.EndUpdate()
        progressLabel.Visible = False
    End Sub

    Public Sub ToCsvFile(fileName As String, reportError As DelegateStringSub)
        'Figure out whether we need culture-sensitive or not.
        Dim usedCulture As Globalization.CultureInfo
        ' The list separator and number format follow the chosen culture. The invariant
        ' culture gives "1.5,2.25", while a culture with comma decimals, such as German, gives
        ' "1,5;2,25".
        If _Options.UseUserLocaleforCsv Then
            usedCulture = UserCulture
        Else
            usedCulture = Globalization.CultureInfo.InvariantCulture
        End If

        'Write the actual file
        Try
            Dim firstColumn As Boolean
            ' False means an existing file is overwritten, not appended to.
            Using sWrite As New IO.StreamWriter(fileName, False)

                'Write the headers out
                firstColumn = True
                For iCol = 1 To Me._NumberOfColumns
                    If Not firstColumn Then sWrite.Write(usedCulture.TextInfo.ListSeparator)
                    ' Only headers are quoted; values are written bare.
                    sWrite.Write(Chr(34) & If(Headers.ContainsKey(iCol), Headers(iCol), "") & Chr(34))
                    firstColumn = False
                Next

                'Write the table values out
                For iRow = 1 To Me.NumberOfRows
                    ' The line break is written before each row rather than after it, so the
                    ' file has no trailing newline.
                    sWrite.WriteLine()
                    firstColumn = True
                    For iCol = 1 To Me._NumberOfColumns
                        If Not firstColumn Then sWrite.Write(usedCulture.TextInfo.ListSeparator)
                        sWrite.Write(Columns(iCol).ValueString(iRow, usedCulture))
                        firstColumn = False
                    Next
                Next
                sWrite.Close()
            End Using

        Catch err As System.IO.IOException
            Dim msg As String = "Error: Cannot write to file " + fileName
            reportError.Invoke(msg)
            Console.Out.WriteLine()
            Console.Out.WriteLine(msg)
        End Try
    End Sub

    ''' <summary>
    ''' Class to automatically track number of rows in a given column within a Table. Mostly an internal implementation detail of [Table].
    ''' </summary>
    Private Class TableColumn
        Private DoubleData As List(Of Double)
        Private StringData As List(Of String)
        Private IsString As Boolean
        Public DoublePrecision As Boolean = False
        Private _NumberOfRows As Integer

        ''' <summary>
        ''' Valid either for a string column or for a double column, depending on the value of the parameter to the constructor.
        ''' </summary>
        Public Sub New(isString As Boolean)
            Me.IsString = isString
            If isString Then
                StringData = New List(Of String)
                ' The lists carry an unused entry at index zero, so the list index equals the
                ' 1-based row number.
                StringData.Add("") 'dummy row zero
            Else
                DoubleData = New List(Of Double)
                DoubleData.Add(0) 'dummy row zero
            End If
            Me._NumberOfRows = 0
        End Sub

        ''' <summary>
        ''' Gets the value of a given cell in a table.
        ''' </summary>
        ''' <param name="row">Row number. Note row is 1-based.</param>
        ''' <value>Value to fill in. NumberFormatString is applied to this value.</value>
        Default Public Property ValueString(row As Integer, Optional culture As Globalization.CultureInfo = Nothing) As String
            Get
                ' Without a culture, numbers follow the current culture, as in the list view.
                ' The CSV export passes its own culture.
                If culture Is Nothing Then culture = Globalization.CultureInfo.CurrentCulture
                ' Rows past this column's end are not an error; they read as the column
                ' default.
                If row <= Me._NumberOfRows Then
                    If Me.IsString Then
                        Return StringData(row)
                    ElseIf Me.DoubleData(row) = NoValue Then
                        Return "n/a"
                    Else
                        Return Me.DoubleData(row).ToString(CommonCode.SolutionNumberFormat(Me.DoublePrecision), culture)
                    End If
                Else
                    'not data, use appropriate default
                    If IsString Then
                        Return ""
                    Else
                        Return "n/a"
                    End If
                End If
            End Get
            Set(value As String)
                ' The switch throws away every value already written as a double and restarts
                ' the row count, so mixed writes to one column keep only the strings.
                If Not Me.IsString Then
                    'Convert the table to string if this hasn't been done already
                    'This means it is no longer possible to put a string in
                    'a double column, not sure if that might cause problems
                    'but it should be ok.
                    Me.IsString = True
                    Me.StringData = New List(Of String)
                    Me.StringData.Add("") 'dummy row zero
                    Me._NumberOfRows = 0
                    Me.DoubleData = Nothing
                End If

                GrowToFit(row)
                Me.StringData(row) = value
            End Set
        End Property

        ''' <summary>
        ''' Set the value of a given cell in a table.
        ''' </summary>
        ''' <param name="row">Row number. Note row is 1-based.</param>
        ''' <value>Value to fill in. NumberFormatString is applied to this value.</value>
        Public WriteOnly Property ValueDouble(row As Integer) As Double
            Set(value As Double)
                ' Once a column holds strings, double writes to it are dropped without any
                ' error.
                If Not Me.IsString Then
                    GrowToFit(row)
                    Me.DoubleData(row) = value
                End If
            End Set
        End Property

        Private Sub GrowToFit(row As Integer)
            'If we have data for a newly added row
            'we need to update to account for how many rows we now have
            If row > Me._NumberOfRows Then
                For iRow = Me._NumberOfRows + 1 To row
                    If Me.IsString Then
                        Me.StringData.Add("")
                    Else
                        ' Rows skipped over are padded with the same sentinel that ValueString
                        ' reports as "n/a". Writing only row 3 of an empty column leaves rows
                        ' 1 and 2 showing "n/a" and NumberOfRows at 3.
                        Me.DoubleData.Add(NoValue)
                    End If
                Next
                Me._NumberOfRows = row
            End If
        End Sub


        Public Function NumberOfRows() As Integer
            Return _NumberOfRows
        End Function
    End Class
End Class
