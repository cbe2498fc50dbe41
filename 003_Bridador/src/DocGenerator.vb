''' <summary>
''' Builds an RTF reference of the scripting API by reflecting over the public methods of
''' Bridador.Api.Application and Bridador.Api.Solution. Generate keeps methods whose names start
''' with a character that lowercasing leaves unchanged. It groups them by a private static
''' "&lt;method&gt;_Section" field, sorts each group by the prefixed name from FullName, and writes
''' one heading per Section value. With includeDetails it also reads optional private static fields
''' for descriptions, parameters and return values. VbToPythonTypes turns .NET type names into
''' Python-style names. A missing Section field, an unknown class or an unmapped type throws a coded
''' exception and stops the whole document.
''' </summary>
Class DocGenerator
    ''' <summary>
    ''' Headings are written in ascending numeric order of these values, because [Enum].GetValues
    ''' returns them sorted. The values stored in each "_Section" field are cast to this type, so
    ''' renumbering changes which heading a method falls under.
    ''' </summary>
    Public Enum Section
        File = 1
        Edit = 2
        View = 3
        MeshTools = 4
        Solution = 5
        Tools = 6
        Help = 7
        Geometry = 8
        ComponentsAndMaterials = 9
        LoadsAndConstraints = 10
        NamedSelections = 11
        Extra = 12
        Classes = 13
    End Enum


    ''' <summary>
    ''' Gives the name used both as the sort key within a section and as the displayed signature,
    ''' e.g. method "open" on Application becomes "mw.open".
    ''' </summary>
    Private Shared Function FullName(method As System.Reflection.MethodInfo) As String
        Select Case method.ReflectedType.Name
            Case "Application"
                Return "mw." & method.Name
            Case "Solution"
                Return "solution." & method.Name
            Case Else
                ' Any class added to the type list in Generate needs its own Case here, or
                ' documenting its first method throws.
                Throw New System.Exception("E263452") 'must update code to handle new class
        End Select
    End Function

    Public Shared Function Generate(includeDetails As Boolean) As String

        Dim sb As New System.Text.StringBuilder
        ' Font 0 (Arial) is the default body font; font 1 (Courier New) is selected with \f1 for
        ' code spans.
        sb.AppendLine("{\rtf1\ansi\deff0")
        sb.AppendLine()

        sb.AppendLine("{\fonttbl")
        sb.AppendLine("{\f0\fnil\fcharset0 Arial;}")
        sb.AppendLine("{\f1\fnil\fcharset0 Courier New;}")
        sb.AppendLine("}")
        sb.AppendLine()

        ' The leading ";" leaves colour 0 as auto, so black is 1, white is 2 and light grey is 3;
        ' \highlight3 later shades code in grey.
        sb.AppendLine("{\colortbl")
        sb.AppendLine(";")
        sb.AppendLine("\red0\green0\blue0;")
        sb.AppendLine("\red255\green255\blue255;")
        sb.AppendLine("\red240\green240\blue240;")
        sb.AppendLine("}")
        sb.AppendLine()

        ' \fs counts half-points, so body text is 9 pt, black (\cf1) on white (\cb2).
        sb.AppendLine("\f0\fs18\cf1\cb2")

        ' The metadata fields read below are static, so reflection ignores this instance when it
        ' is passed to GetValue.
        Dim api As New Api.Application(True)

        'Fill in methodBySection
        Dim methodsBySection As New Dictionary(Of Section, List(Of System.Reflection.MethodInfo))
        ' Type.GetType with a bare namespace-qualified name resolves only types in the executing
        ' assembly or mscorlib.
        For Each type_name As String In New String() {"Bridador.Api.Application", "Bridador.Api.Solution"}
            For Each method As System.Reflection.MethodInfo In System.Type.GetType(type_name).GetMethods
                ' Keeps names whose first character is unchanged by ToLower, so uppercase-first
                ' members are skipped, including inherited ones such as ToString and Equals.
                If method.Name.Substring(0, 1) = method.Name.Substring(0, 1).ToLower Then
                    ' Overloads share a name, so each overload reads the same "_Section" field and
                    ' is listed separately.
                    Dim field As System.Reflection.FieldInfo = method.ReflectedType.GetField(method.Name & "_Section", System.Reflection.BindingFlags.Static Or System.Reflection.BindingFlags.NonPublic)
                    If field IsNot Nothing Then
                        Dim sect = CType(field.GetValue(api), Section)

                        If Not methodsBySection.ContainsKey(sect) Then
                            methodsBySection(sect) = New List(Of System.Reflection.MethodInfo)
                        End If
                        methodsBySection(sect).Add(method)
                    Else
                        ' Every kept method must declare a Section field, otherwise generation
                        ' fails entirely rather than omitting the method.
                        Throw New System.Exception("E264234") 'Section requires specifying on method
                    End If
                End If
                'Else assume private
            Next
        Next

        'Sorted methodBySectionSorted
        Dim methodsBySectionSorted As New Dictionary(Of Section, List(Of System.Reflection.MethodInfo))
        For Each sect As Section In methodsBySection.Keys
            ' Parallel arrays let Array.Sort reorder the MethodInfo objects by their display
            ' names. Within a section, "mw.*" entries sort before "solution.*" entries, e.g.
            ' mw.open precedes solution.run.
            Dim names(methodsBySection(sect).Count - 1) As String
            Dim methodArray(methodsBySection(sect).Count - 1) As System.Reflection.MethodInfo

            Dim i As Integer = 0
            For Each method As System.Reflection.MethodInfo In methodsBySection(sect)
                names(i) = FullName(method)
                methodArray(i) = method
                i += 1
            Next
            Array.Sort(names, methodArray)
            methodsBySectionSorted(sect) = New List(Of System.Reflection.MethodInfo)(methodArray)
        Next

        ' Iterates every enum value, not only the keys found above. Every section except Classes
        ' therefore needs at least one method, or the lookup into methodsBySectionSorted raises
        ' KeyNotFoundException.
        For Each sect As Section In [Enum].GetValues(GetType(Section))
            Dim title As String
            ' A new Section value needs a Case here to get a heading; otherwise title stays
            ' Nothing and the heading paragraph is empty.
            Select Case sect
                Case Section.File : title = "File"
                Case Section.Edit : title = "Edit"
                Case Section.View : title = "View"
                Case Section.MeshTools : title = "Mesh tools"
                Case Section.Solution : title = "Solution"
                Case Section.Tools : title = "Tools"
                Case Section.Geometry : title = "Geometry"
                Case Section.ComponentsAndMaterials : title = "Components & Materials"
                Case Section.LoadsAndConstraints : title = "Loads & Constraints"
                Case Section.NamedSelections : title = "Named selections"
                Case Section.Help : title = "Help"
                Case Section.Extra : title = "Extra"
                Case Section.Classes : title = "Classes"
            End Select

            ' \fs30 makes section headings 15 pt.
            sb.AppendLine("{\pard\fs30 " & title & "\par}")
            If includeDetails Then
                sb.AppendLine("{\pard\fs30\par}")
            End If

            ' Classes has no reflected methods, so its FaceId and Vector entries are hard-coded
            ' and Continue For skips the method loop.
            If sect = Section.Classes Then
                sb.AppendLine("{\pard\f1\fs22\highlight3\b FaceId(element_id, face_number)\par}")
                If includeDetails Then
                    sb.AppendLine("{\pard\fs10\par}")
                    sb.AppendLine("{\pard\li720 Instantiates an object with the following properties\par}")
                    sb.AppendLine("{\pard\fs10\par}")
                    ' First line at 720 twips (5000 - 4280) with tab stops at 3000 and 5000 gives
                    ' three columns: name, type, description. Wrapped description lines hang at
                    ' 5000.
                    sb.AppendLine("{\pard\li5000\fi-4280\tx3000\tx5000 {\f1\fs22\highlight3 element_id}\tab {\f1\fs22\highlight3 int}\par}")
                    sb.AppendLine("{\pard\fs10\par}")
                    sb.AppendLine("{\pard\li5000\fi-4280\tx3000\tx5000 {\f1\fs22\highlight3 face_number}\tab {\f1\fs22\highlight3 int}\tab Number in the range 1-6 that identifies the face of the element. Values are the same as those used in the <face> element in the .liml file.\par}")
                    sb.AppendLine("{\pard\fs10\par}")
                    sb.AppendLine("{\pard\par}")
                End If

                sb.AppendLine("{\pard\f1\fs22\highlight3\b Vector(x, y, z)\par}")
                If includeDetails Then
                    sb.AppendLine("{\pard\fs10\par}")
                    sb.AppendLine("{\pard\li720 Instantiates an object with the following properties\par}")
                    sb.AppendLine("{\pard\fs10\par}")
                    sb.AppendLine("{\pard\li5000\fi-4280\tx3000\tx5000 {\f1\fs22\highlight3 x}\tab {\f1\fs22\highlight3 float}\par}")
                    sb.AppendLine("{\pard\fs10\par}")
                    sb.AppendLine("{\pard\li5000\fi-4280\tx3000\tx5000 {\f1\fs22\highlight3 y}\tab {\f1\fs22\highlight3 float}\par}")
                    sb.AppendLine("{\pard\fs10\par}")
                    sb.AppendLine("{\pard\li5000\fi-4280\tx3000\tx5000 {\f1\fs22\highlight3 z}\tab {\f1\fs22\highlight3 float}\par}")
                    sb.AppendLine("{\pard\fs10\par}")
                    sb.AppendLine("{\pard\par}")
                End If
                Continue For
            End If

            For Each method As System.Reflection.MethodInfo In methodsBySectionSorted(sect)

                ' Builds a Python-style parameter list where optional parameters show their
                ' default and a Nothing default shows as None. For example, (id, scale optional
                ' 1.5) becomes "id, scale=1.5".
                Dim paramsText As String = ""
                Dim is_first_param As Boolean = True
                For Each parameter As System.Reflection.ParameterInfo In method.GetParameters()
                    If Not is_first_param Then
                        paramsText &= ", "
                    End If
                    paramsText &= parameter.Name.ToString
                    If parameter.IsOptional Then
                        paramsText &= "="
                        Dim value = parameter.DefaultValue
                        If value Is Nothing Then
                            paramsText &= "None"
                        Else
                            paramsText &= value.ToString
                        End If
                    End If
                    is_first_param = False
                Next

                ' Names and field values are inserted without escaping, so a backslash or brace
                ' inside them is read as RTF markup.
                sb.AppendLine("{\pard\f1\fs22\highlight3\b " & FullName(method) & "(" & paramsText & ")\par}")
                If includeDetails Then
                    sb.AppendLine("{\pard\fs10\par}")

                    'Generate description
                    Dim field As System.Reflection.FieldInfo = method.ReflectedType.GetField(method.Name & "_Description", System.Reflection.BindingFlags.Static Or System.Reflection.BindingFlags.NonPublic)
                    If field IsNot Nothing Then
                        sb.AppendLine("{\pard\li720 " & field.GetValue(api) & "\par}")
                        sb.AppendLine("{\pard\fs10\par}")
                    End If

                    'Generate argument table
                    If method.GetParameters.Length > 0 Then
                        For Each parameter As System.Reflection.ParameterInfo In method.GetParameters

                            Dim type_s As String = parameter.ParameterType.ToString
                            ' Object and IList(Of PythonTuple) parameters require a string field
                            ' giving the accepted types, which must match one of the literal cases
                            ' in VbToPythonTypes such as "float or list". The "_ObjectType" field
                            ' is keyed by method only, so all Object parameters and an Object
                            ' return of one method share it. If the field is absent, GetField
                            ' returns Nothing and the chained GetValue throws.
                            If type_s = "System.Object" Then
                                type_s = method.ReflectedType. _
                                    GetField(method.Name & "_ObjectType", System.Reflection.BindingFlags.Static Or System.Reflection.BindingFlags.NonPublic). _
                                    GetValue(api)
                            ElseIf type_s = "System.Collections.Generic.IList`1[IronPython.Runtime.PythonTuple]" Then
                                type_s = method.ReflectedType. _
                                    GetField(method.Name & "_TupleListType", System.Reflection.BindingFlags.Static Or System.Reflection.BindingFlags.NonPublic). _
                                    GetValue(api)
                            End If
                            ' For example, "System.Nullable`1[System.Double]" yields ["float",
                            ' "None"], rendered below as "float or None".
                            Dim pythonTypeList As List(Of String) = VbToPythonTypes(type_s)


                            ' Append rather than AppendLine keeps the type list and description in
                            ' the same paragraph as the name.
                            sb.Append("{\pard\li5000\fi-4280\tx3000\tx5000 {\f1\fs22\highlight3 " & parameter.Name & "}\tab ")

                            Dim or_needed As String = ""
                            For Each pythonType As String In pythonTypeList
                                sb.Append(or_needed & "{\f1\fs22\highlight3 " & pythonType & "}")
                                or_needed = " or "
                            Next

                            ' The field name combines method and parameter, e.g. method "load"
                            ' with parameter "path" looks up "load_path_Parameter".
                            Dim field2 As System.Reflection.FieldInfo = method.ReflectedType.GetField(method.Name & "_" & parameter.Name & "_Parameter", System.Reflection.BindingFlags.Static Or System.Reflection.BindingFlags.NonPublic)
                            If field2 IsNot Nothing Then
                                sb.Append("\tab ")
                                sb.Append(field2.GetValue(api))
                            End If

                            sb.AppendLine("\par}")
                            sb.AppendLine("{\pard\fs10\par}")
                        Next
                    End If

                    'Generate return table
                    Dim return_type_s As String = method.ReturnType.ToString
                    If return_type_s = "System.Object" Then
                        return_type_s = method.ReflectedType. _
                                    GetField(method.Name & "_ObjectType", System.Reflection.BindingFlags.Static Or System.Reflection.BindingFlags.NonPublic). _
                                    GetValue(api)
                    End If
                    Dim returnPythonTypeList As List(Of String) = VbToPythonTypes(return_type_s)

                    If returnPythonTypeList.Count > 0 Then
                        sb.Append("{\pard\li5000\fi-4280\tx3000\tx5000 Returns\tab ")

                        Dim or_needed As String = ""
                        For Each pythonType As String In returnPythonTypeList
                            sb.Append(or_needed & "{\f1\fs22\highlight3 " & pythonType & "}")
                            or_needed = " or "
                        Next
                        Dim returnField As System.Reflection.FieldInfo = method.ReflectedType.GetField(method.Name & "_ReturnValue", System.Reflection.BindingFlags.Static Or System.Reflection.BindingFlags.NonPublic)
                        If returnField IsNot Nothing Then
                            ' The newline added here is ignored by RTF readers, so "\par}" still
                            ' closes the same paragraph.
                            sb.AppendLine("\tab " & returnField.GetValue(api))
                        End If

                        sb.AppendLine("\par}")
                        sb.AppendLine("{\pard\fs10\par}")
                    End If

                    sb.AppendLine("{\pard\par}")
                End If

            Next
        Next

        sb.AppendLine("}")
        ' Trim drops the trailing line break after the closing brace of the RTF group.
        Return sb.ToString.Trim
    End Function

    ''' <summary>
    ''' Accepts either a Type.ToString name (with backtick arity and bracketed arguments) or a
    ''' hand-written union string from an "_ObjectType" or "_TupleListType" field. Returns the
    ''' Python names that callers join with " or ". An unmatched input throws with the input
    ''' appended to the message.
    ''' </summary>
    Private Shared Function VbToPythonTypes(vbType As String) As List(Of String)
        Dim list As New List(Of String)
        Select Case vbType
            ' An empty list means no type to show; for a return type it hides the Returns row.
            Case "System.Void"
                'nothing to be pushed
            Case "System.Int32"
                list.Add("int")
            Case "System.Collections.Generic.List`1[System.Int32]"
                list.Add("List[int]")
            Case "System.Collections.Generic.List`1[System.String]"
                list.Add("List[str]")
            Case "Bridador.Api.Vector"
                list.Add("Vector")
            Case "Bridador.Api.FaceId"
                list.Add("FaceId")
            Case "System.Collections.Generic.List`1[Bridador.Api.FaceId]"
                list.Add("List[FaceId]")
            Case "System.Double"
                list.Add("float")
            Case "System.Nullable`1[System.Double]"
                list.Add("float")
                list.Add("None")
            Case "System.String"
                list.Add("str")
            Case "System.Nullable`1[System.Int32]"
                list.Add("int")
                list.Add("None")
            Case "System.Collections.Generic.IList`1[System.Int32]"
                list.Add("list")
            Case "System.Collections.Generic.IList`1[System.Double]"
                list.Add("list")
            Case "System.Collections.Generic.IList`1[Bridador.Api.FaceId]"
                list.Add("list")
            Case "float or List[List[float]]"
                list.Add("float")
                list.Add("List[List[float]]")
            Case "float or List[List[float]] or str or None"
                list.Add("float")
                list.Add("List[List[float]]")
                list.Add("str")
                list.Add("None")
            Case "List[float] or List[List[float]]"
                list.Add("List[float]")
                list.Add("List[List[float]]")
            Case "float or list"
                list.Add("float")
                list.Add("list")
            Case "float or list or str or None"
                list.Add("float")
                list.Add("list")
                list.Add("str")
                list.Add("None")
            Case "str or None"
                list.Add("str")
                list.Add("None")
            Case "List[int] or List[FaceId]"
                list.Add("List[int]")
                list.Add("List[FaceId]")
            Case "int or FaceId"
                list.Add("int")
                list.Add("FaceId")
            Case "list"
                list.Add("list")
            Case "List[tuple[int, float]] or None"
                list.Add("List[tuple[int, float]]")
                list.Add("None")
            Case "List[tuple[Vector, float, float]] or None"
                list.Add("List[tuple[Vector, float, float]]")
                list.Add("None")
            Case "System.Boolean"
                list.Add("bool")
            Case Else
                Throw New System.Exception("E083461 " & vbType) 'This method needs updating to map a new type
        End Select

        Return list
    End Function

End Class
