''' <summary>
''' Fourth order tensor.
''' Based on 6x6 matrix representation.
''' </summary>
Friend Class Tensor4thOrder
	''' <summary>
	''' The 6x6 matrix stores the tensor in contracted form: each row or column stands for one pair
	''' of tensor indices, as mapped by CommonUtilities.ContractTensorIndices. The constructor
	''' replaces this initial matrix with a clone of its argument.
	''' </summary>
	Private ReadOnly MatrixForm As LittleMatrix = New LittleMatrix(6, 6)

	Sub New(matrix As LittleMatrix)
		' Any matrix that is not 6x6 is rejected, so every tensor built here has a 6x6
		' representation.
		If matrix.NumRows <> 6 Or matrix.NumColumns <> 6 Then Throw New Exception("E091812")
		MatrixForm = matrix.Clone
	End Sub

	ReadOnly Property Matrix As LittleMatrix
		Get
			Return MatrixForm
		End Get
	End Property

	Public Function Inverse() As Tensor4thOrder
		' If the matrix inversion yields Nothing, the caller gets Nothing back instead of a
		' tensor.
		Dim output As LittleMatrix = Matrix.Inverse(True, False)
		If output IsNot Nothing Then
			Return New Tensor4thOrder(output)
		Else
			Return Nothing
		End If
	End Function

	''' <param name="transformationMatrix">3x3. Maps <b>old</b> coordinate system to <b>new</b> coordinate system</param>
	Public Function Transform(transformationMatrix As LittleMatrix) As Tensor4thOrder
		' Computes T'(i,j,k,L) = sum over m,n,o,p of Q(i,m)·Q(j,n)·Q(k,o)·Q(L,p)·T(m,n,o,p), where
		' Q is the 3x3 transformation matrix. All 81 full-index combinations are visited. When two
		' index pairs contract to the same row or column, the later write overwrites the earlier
		' one.
		Dim output As LittleMatrix = New LittleMatrix(6, 6)
		Dim sum As Double
		For i As Integer = 1 To 3
			For j As Integer = 1 To 3
				For k As Integer = 1 To 3
					For L As Integer = 1 To 3
						sum = 0
						For m As Integer = 1 To 3
							For n As Integer = 1 To 3
								For o As Integer = 1 To 3
									For p As Integer = 1 To 3
										' With Q as the identity, only the term m=i, n=j, o=k, p=L
										' is non-zero, so each entry of the input is copied
										' through unchanged.
										sum += Matrix(CommonUtilities.ContractTensorIndices(m, n), CommonUtilities.ContractTensorIndices(o, p)) * transformationMatrix(i, m) * transformationMatrix(j, n) * transformationMatrix(k, o) * transformationMatrix(L, p)
									Next
								Next
							Next
						Next
						output(CommonUtilities.ContractTensorIndices(i, j), CommonUtilities.ContractTensorIndices(k, L)) = sum
					Next
				Next
			Next
		Next

		Return New Tensor4thOrder(output)
	End Function

End Class

''' <summary>
''' One named section in a tree of timings. A section entered several times adds all of its runs
''' into one total.
''' </summary>
Class TimeProfilerNode
	Private ReadOnly Parent As TimeProfilerNode
	Private ReadOnly ChildSections As List(Of TimeProfilerNode)
	Private StartTime As TimeSpan
	Private StopTime As TimeSpan
	Private TotalTime As TimeSpan
	''' <summary>
	''' One stopwatch is shared by every node in the tree. Start times are readings of its Elapsed
	''' value.
	''' </summary>
	Private ReadOnly Timer As Stopwatch

	Public ReadOnly TaskName As String

	Public Sub New(ByVal timer As Stopwatch, ByVal parent As TimeProfilerNode, ByVal taskName As String)
		Me.Timer = timer
		Me.Parent = parent
		Me.TaskName = taskName
		Me.ChildSections = New List(Of TimeProfilerNode)
		Restart()
	End Sub

	Public Function BeginSection(ByVal taskName As String) As TimeProfilerNode
		' A child with the same name is reused and restarted rather than added again, so a section
		' timed inside a loop appears as one summed line.
		For Each child As TimeProfilerNode In ChildSections
			If child.TaskName = taskName Then
				child.Restart()
				Return child
			End If
		Next
		Dim subSec As TimeProfilerNode = New TimeProfilerNode(Timer, Me, taskName)
		ChildSections.Add(subSec)
		Return subSec
	End Function

	Public Sub Restart()
		StartTime = Timer.Elapsed
	End Sub

	Public Function EndSection() As TimeProfilerNode
		' Adds the time since the last Restart to the running total. Returns the parent, which is
		' Nothing for the root.
		TotalTime += Timer.Elapsed - StartTime
		Return Parent
	End Function

	Public Function Duration() As TimeSpan
		Return TotalTime
	End Function

	Public Function Report(ByVal level As Integer) As String
		' Indents by one space per level and pads the duration to 20 columns. For example, level 2
		' with 12.5 ms gives "  12.5 ms" followed by spaces, then the task name.
		Dim output As String = New String(" "c, level)
		output &= (Duration().TotalMilliseconds.ToString & " ms").PadRight(20)
		output &= TaskName & vbNewLine
		For Each c As TimeProfilerNode In ChildSections
			output &= c.Report(level + 1)
		Next
		Return output
	End Function
End Class

Class TimeProfiler
	Private Root As TimeProfilerNode
	Private CurrentNode As TimeProfilerNode

	Public Sub New(taskName As String)
		' The stopwatch starts here, so the root's time counts from construction.
		Root = New TimeProfilerNode(Diagnostics.Stopwatch.StartNew(), Nothing, taskName)
		CurrentNode = Root
	End Sub

	Public Sub BeginSection(taskName As String)
		CurrentNode = CurrentNode.BeginSection(taskName)
	End Sub

	Public Sub EndSection()
		CurrentNode = CurrentNode.EndSection()
	End Sub

	Public Function Report() As String
		Dim output As New System.Text.StringBuilder
		' A report is made only when every begun section has ended. The root is restarted after
		' ending, so a further call adds only the time since the last report.
		If CurrentNode Is Root Then
			' The returned parent is ignored here, so CurrentNode stays on Root.
			CurrentNode.EndSection()
			CurrentNode.Restart()
			output.Append(Root.Report(0))
		Else
			output.Append("Error: Root section not completed." & vbCrLf)
		End If
		' Both the report and the error text are logged at Info level as well as returned.
		DebugLog.GetInstance.AppendLine(output.ToString, DebugLog.LogLevel.Info)
		Return output.ToString
	End Function

	Public ReadOnly Property CurrentSectionName As String
		Get
			Return CurrentNode.TaskName
		End Get
	End Property

End Class
