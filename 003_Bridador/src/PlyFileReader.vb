' Loads a PLY mesh into a ModelData. The header is parsed first: each "element" line and the
' "property" lines after it become a PlyElement. The data section is then read either as text
' lines or as raw bytes. Read must run first, because it builds the element list and also counts
' the header lines that the binary reader uses to find where the data starts. Both readers walk
' the elements in header order and consume every property of every instance so their position
' stays aligned. Each vertex instance becomes a node built from its x, y and z values, and each
' face's vertex index list becomes a triangle or a quad.
Partial Friend Class PlyFileReader

	Private Const EndHeader = "end_header"

	Private Enum PlyDataType
		int8 = 0
		uint8 = 1
		int16 = 2
		uint16 = 3
		int32 = 4
		uint32 = 5
		float32 = 6
		float64 = 7
	End Enum
	''' <summary>
	''' Maps both the classic PLY type names and the sized ones to the same enum value, so "uchar"
	''' and "uint8" read alike. Any other name throws, which stops parsing of the whole header.
	''' </summary>
	Private Shared Function TypeFromName(typeName As String) As PlyDataType
		Select Case typeName
			Case "char", "int8" : Return PlyDataType.int8
			Case "uchar", "uint8" : Return PlyDataType.uint8
			Case "short", "int16" : Return PlyDataType.int16
			Case "ushort", "uint16" : Return PlyDataType.uint16
			Case "int", "int32" : Return PlyDataType.int32
			Case "uint", "uint32" : Return PlyDataType.uint32
			Case "float", "float32" : Return PlyDataType.float32
			Case "double", "float64" : Return PlyDataType.float64
			Case Else : Throw New Exception("Invalid data type name """ & typeName & """.")
		End Select
	End Function
	''' <summary>
	''' Gives the byte width that the binary reader advances by for one value of each type. The
	''' list-length check also uses it to bound how many bytes a list can need.
	''' </summary>
	Private Shared Function TypeSize(theType As PlyDataType) As Integer
		Select Case theType
			Case PlyDataType.int8, PlyDataType.uint8 : Return 1
			Case PlyDataType.int16, PlyDataType.uint16 : Return 2
			Case PlyDataType.int32, PlyDataType.uint32, PlyDataType.float32 : Return 4
			Case PlyDataType.float64 : Return 8
		End Select
	End Function

	''' <summary>
	''' One scalar property of an element; in the binary format its only role besides coordinates is
	''' to set how many bytes to skip.
	''' </summary>
	Private Class PlyProperty
		Implements IPlyProperty
		Public ReadOnly DataType As PlyDataType
		Public ReadOnly Property NumBytes
			Get
				Return TypeSize(DataType)
			End Get
		End Property
		Public ReadOnly VertexCoord As AxisType
		''' <summary>
		''' Expects "property &lt;type&gt; &lt;name&gt;", for example "property float x".
		''' VertexCoord is set only when the element is a vertex and the name is x, y or z; any
		''' other property keeps the field's default value.
		''' </summary>
		Public Sub New(line As String, isVertex As Boolean)
			Dim parts = line.Split({" "}, StringSplitOptions.RemoveEmptyEntries)
			DataType = TypeFromName(parts(1).Trim)
			If isVertex Then
				Select Case parts(2).Trim
					Case "x" : VertexCoord = AxisType.X
					Case "y" : VertexCoord = AxisType.Y
					Case "z" : VertexCoord = AxisType.Z
				End Select
			End If
		End Sub
	End Class
	Private Class PlyPropertyList
		Implements IPlyProperty
		Public ReadOnly IsVertexIndices As Boolean
		Public ReadOnly CountType As PlyDataType
		Public ReadOnly ValueType As PlyDataType
		''' <summary>
		''' Expects "property list &lt;countType&gt; &lt;valueType&gt; &lt;name&gt;", for example
		''' "property list uchar int vertex_indices". Only a list on a face element with one of the
		''' two index names is treated as polygon corners.
		''' </summary>
		Public Sub New(line As String, isFace As Boolean)
			Dim parts = line.Split({" "}, StringSplitOptions.RemoveEmptyEntries)
			CountType = TypeFromName(parts(2).Trim)
			ValueType = TypeFromName(parts(3).Trim)
			If isFace AndAlso (parts(4).Trim = "vertex_index" Or parts(4).Trim = "vertex_indices") Then IsVertexIndices = True
		End Sub
	End Class
	Private Class PlyElement
		Public Enum PlyElementType
			Vertex
			Face
			Unknown
		End Enum
		Public ReadOnly ElementType As PlyElementType
		Public ReadOnly NumberInFile As Integer
		Public ReadOnly Properties As New List(Of IPlyProperty)
		''' <summary>
		''' Starts with the enumerator on the "element &lt;name&gt; &lt;count&gt;" line. It consumes
		''' every following "property" line and leaves the enumerator on the first line that is not
		''' a property, which is either the next element line or end_header for the caller's loop.
		''' </summary>
		Public Sub New(headerLines As IEnumerator(Of String))
			Dim parts = headerLines.Current.Split({" "}, StringSplitOptions.RemoveEmptyEntries)
			Select Case parts(1)
				Case "vertex" : ElementType = PlyElementType.Vertex
				Case "face" : ElementType = PlyElementType.Face
				Case Else : ElementType = PlyElementType.Unknown
			End Select
			NumberInFile = ValInt(parts(2))
			headerLines.MoveNext()
			Do While headerLines.Current.StartsWith("property")
				If headerLines.Current.StartsWith("property list") Then
					Properties.Add(New PlyPropertyList(headerLines.Current, ElementType = PlyElementType.Face))
				Else
					Properties.Add(New PlyProperty(headerLines.Current, ElementType = PlyElementType.Vertex))
				End If
				headerLines.MoveNext()
			Loop
		End Sub
	End Class

	''' <summary>
	''' Returns True whenever no exception is raised; a format line that is neither ascii nor binary
	''' reads no data.
	''' </summary>
	Public Shared Function Read(fileName As String, model As ModelData) As Boolean
		Dim fileLines = System.IO.File.ReadAllLines(fileName)

		' Comment lines are skipped from the parsed list but still counted here. The binary reader
		' counts raw line breaks in the file, so ln must include every header line up to and
		' including end_header.
		Dim ln = 0
		Dim lines = New List(Of String)
		For Each line In fileLines
			ln += 1
			If line.StartsWith("comment") Then Continue For
			If line.StartsWith(EndHeader) Then
				lines.Add(line)
				Exit For
			End If
			lines.Add(line)
		Next

		' The enumerator is shared with PlyElement's constructor, so the element loop and the
		' property loops advance the same position.
		Dim contentsEnumerator = CType(lines.GetEnumerator, IEnumerator(Of String))
		contentsEnumerator.MoveNext()
		If contentsEnumerator.Current <> "ply" Then Throw New Exception("First line is not ""ply"".")
		contentsEnumerator.MoveNext()
		Dim formatType = contentsEnumerator.Current
		contentsEnumerator.MoveNext()
		Dim elements As New List(Of PlyElement)
		Do While Not contentsEnumerator.Current.StartsWith(EndHeader)
			elements.Add(New PlyElement(contentsEnumerator))
		Loop
		If formatType.StartsWith("format ascii") Then
			ReadContentsAscii(fileName, model, elements)
		ElseIf formatType.StartsWith("format binary") Then
			' The check stands ahead of both byte orders, so a big-endian host is refused even for
			' a big-endian file.
			If Not BitConverter.IsLittleEndian Then Throw New Exception("PLY binary format is only supported on little-endian platforms.")

			If formatType.StartsWith("format binary_little_endian") Then
				ReadContentsBinary(fileName, model, elements, ln, bigEndian:=False)
			ElseIf formatType.StartsWith("format binary_big_endian") Then
				ReadContentsBinary(fileName, model, elements, ln, bigEndian:=True)
			End If
		End If
		Return True

	End Function

	''' <summary>
	''' Skips the header by counting line breaks (CR, LF, or a CR LF pair counted once) until the
	''' count reaches numberOfCRInHeader; index is left just past the last line break.
	''' </summary>
	Private Shared Sub ReadContentsBinary(fileName As String, model As ModelData, elements As IList(Of PlyElement), numberOfCRInHeader As Integer, bigEndian As Boolean)
		Dim bytes = System.IO.File.ReadAllBytes(fileName)
		Dim index = 0
		Dim nCR = 0
		Do
			If index >= bytes.Length Then Throw New Exception("PLY file ends before the end of the header.")
			If bytes(index) = Asc(vbCr) Or bytes(index) = Asc(vbLf) Then
				nCR += 1
				If bytes(index) = Asc(vbCr) AndAlso index + 1 < bytes.Length AndAlso bytes(index + 1) = Asc(vbLf) Then index += 1

			End If
			index += 1
		Loop Until nCR = numberOfCRInHeader

		' Positions come only from the data stream: each element's instances follow one another in
		' header order, and every property is read even when its value is discarded.
		For Each element In elements
			For i = 1 To element.NumberInFile
				Dim v As New VectorDouble
				For Each proper In element.Properties
					If TypeOf proper Is PlyProperty Then
						Dim val = ReadFloaty(bytes, index, DirectCast(proper, PlyProperty).DataType, bigEndian)
						' VertexCoord is tested as a Boolean, so a zero AxisType value skips the
						' store and the component stays at the VectorDouble default.
						If DirectCast(proper, PlyProperty).VertexCoord Then
							v(DirectCast(proper, PlyProperty).VertexCoord) = val
						End If
					ElseIf TypeOf proper Is PlyPropertyList Then
						Dim numVals = ReadInty(bytes, index, DirectCast(proper, PlyPropertyList).CountType, bigEndian)
						' Checks that the list fits before any value is read. For example, a count
						' of 4 with int values needs 16 bytes remaining after the count. CLng
						' keeps a large count times the size from overflowing Integer.
						If numVals < 0 OrElse CLng(numVals) * TypeSize(DirectCast(proper, PlyPropertyList).ValueType) > bytes.Length - index Then
							Throw New Exception("Invalid list length " & numVals & " in PLY file.")
						End If
						' The array has numVals + 1 slots and slot 0 is unused, so the values sit
						' at 1-based positions as CreateElement expects.
						Dim vals(numVals) As Integer
						For j = 1 To numVals
							vals(j) = ReadInty(bytes, index, DirectCast(proper, PlyPropertyList).ValueType, bigEndian)
						Next
						If DirectCast(proper, PlyPropertyList).IsVertexIndices Then
							CreateElement(model, vals)
						End If
					Else
					End If
				Next
				' A node is added once per vertex instance, after all of its properties have been
				' read, so node order matches file order.
				If element.ElementType = PlyElement.PlyElementType.Vertex Then
					model.AddNode(v)
				End If
			Next
		Next

	End Sub

	''' <summary>
	''' Reads one value of any type as a Double and advances index past it. The bounds check throws
	''' before a partial value at the end of the file is read.
	''' </summary>
	Private Shared Function ReadFloaty(bytes As Byte(), ByRef index As Integer, theType As PlyDataType, bigEndian As Boolean) As Double
		Dim num = TypeSize(theType)
		If index < 0 OrElse index > bytes.Length - num Then Throw New Exception("PLY file ends before all elements were read.")

		Dim vals(num - 1) As Byte
		' Reversing the bytes of a big-endian value lets the little-endian BitConverter decode it.
		' For example, int16 bytes 01 02 become 02 01 and read as 258.
		If bigEndian Then
			For i = 0 To num - 1
				vals(num - 1 - i) = bytes(index + i)
			Next
		Else
			For i = 0 To num - 1
				vals(i) = bytes(index + i)
			Next
		End If

		index += num
		Select Case theType
			' Converts the unsigned byte to signed by hand; a byte of 200 gives 200 - 256 = -56.
			Case PlyDataType.int8 : Return If(vals(0) > 127, vals(0) - 256, vals(0))
			Case PlyDataType.uint8 : Return vals(0)
			Case PlyDataType.int16 : Return BitConverter.ToInt16(vals, 0)
			Case PlyDataType.uint16 : Return BitConverter.ToUInt16(vals, 0)
			Case PlyDataType.int32 : Return BitConverter.ToInt32(vals, 0)
			Case PlyDataType.uint32 : Return BitConverter.ToUInt32(vals, 0)
			Case PlyDataType.float32 : Return BitConverter.ToSingle(vals, 0)
			Case PlyDataType.float64 : Return BitConverter.ToDouble(vals, 0)
		End Select
	End Function
	''' <summary>
	''' Reads through ReadFloaty, so integer and float types are both accepted, and the Double
	''' result is converted to Integer on return.
	''' </summary>
	Private Shared Function ReadInty(bytes As Byte(), ByRef index As Integer, theType As PlyDataType, bigEndian As Boolean) As Integer
		Return ReadFloaty(bytes, index, theType, bigEndian)
	End Function
	''' <summary>
	''' Uses the list length minus the unused slot 0 as the corner count. Only 3 or 4 corners make
	''' an element; other counts are ignored. Each index is shifted up by one, so PLY's zero-based
	''' corners {0, 1, 2} become {1, 2, 3}.
	''' </summary>
	Private Shared Sub CreateElement(model As ModelData, values() As Integer)
		Select Case values.Length - 1
			Case 3 : model.AddElement(ShapeType.TRI3, New Integer() {values(1) + 1, values(2) + 1, values(3) + 1})
			Case 4 : model.AddElement(ShapeType.QUAD4, New Integer() {values(1) + 1, values(2) + 1, values(3) + 1, values(4) + 1})
		End Select
	End Sub

	''' <summary>
	''' Reads the file again as text and finds the end_header line in the raw lines, comments
	''' included. Each element instance then takes exactly one following line.
	''' </summary>
	Private Shared Sub ReadContentsAscii(fileName As String, model As ModelData, elements As IList(Of PlyElement))
		Dim fileLines = System.IO.File.ReadAllLines(fileName)

		Dim index As Integer
		For ind = 0 To fileLines.Length - 1
			If fileLines(ind).StartsWith(EndHeader) Then
				index = ind
				Exit For
			End If
		Next

		For Each element In elements
			For i = 1 To element.NumberInFile
				index += 1
				If index >= fileLines.Length Then Throw New Exception("PLY file ends before all elements were read.")
				' Splitting with RemoveEmptyEntries makes repeated spaces harmless. Tokens are
				' consumed left to right by partindex in property order.
				Dim parts = fileLines(index).Split({" "}, StringSplitOptions.RemoveEmptyEntries)
				Dim v As New VectorDouble
				Dim partindex = 0
				For Each proper In element.Properties
					If TypeOf proper Is PlyProperty Then
						If DirectCast(proper, PlyProperty).VertexCoord Then
							v(DirectCast(proper, PlyProperty).VertexCoord) = ValDbl(parts(partindex))
						End If
						partindex += 1
					ElseIf TypeOf proper Is PlyPropertyList Then
						Dim numVals = ValInt(parts(partindex))
						partindex += 1
						' Ensures the count token is followed by at least that many tokens on the
						' same line before the values are parsed.
						If numVals < 0 OrElse numVals > parts.Length - partindex Then
							Throw New Exception("Invalid list length " & numVals & " in PLY file.")
						End If
						Dim vals(numVals) As Integer
						For j = 1 To numVals
							vals(j) = ValInt(parts(partindex))
							partindex += 1
						Next
						If DirectCast(proper, PlyPropertyList).IsVertexIndices Then
							CreateElement(model, vals)
						End If
					Else
					End If
				Next
				If element.ElementType = PlyElement.PlyElementType.Vertex Then
					model.AddNode(v)
				End If
			Next
		Next

	End Sub

End Class
