''' <summary>
''' Holds the header and reference sections as raw text and each data section as parsed entity
''' instances.
''' </summary>
Friend Class StepFile
    Public Shared ReadOnly MagicNumber As String = "ISO-10303-21;"
    Public Shared ReadOnly EndMarker As String = "END-ISO-10303-21;"
    Friend HeaderSection As String
    Friend ReferenceSection As String
    '<anchor id='3c38d35836b43c2f2d15aaedddc86f68'/>
    Friend DataSections As New List(Of DataSection)
    'fields:
    'Valid instance name: RootInstanceNames.Keys
    'Valid instance: EntityInstances(instance name)
    'Records: EntityInstances(instance name).Records(i)
    Friend Class DataSection
        Public Parameters As New ParameterList
        Public EntityInstances As New Dictionary(Of String, EntityInstance)
        ''' <summary>
        ''' Used as a set: only the keys matter. It stays Nothing until FindBackLinks runs.
        ''' </summary>
        Public RootInstanceNames As Dictionary(Of String, Integer)
        ''' <summary>Doesn't copy any entity instances. Also, RootInstanceNames should be filled by calling FindBackLinks, and the user should not try to alter EntityInstances in the new object.</summary>
        '<anchor id='eb6b4372812d13c94e580e889ee3f677'/>
        Public Function DeepCopyWithoutData() As DataSection
            ' The copy has an empty EntityInstances and a Nothing RootInstanceNames; only the
            ' parameter list is copied.
            Return New DataSection With {
                .Parameters = Parameters.DeepCopy()
                }
        End Function

        ''' <summary>
        ''' Throws KeyNotFoundException for a name not in EntityInstances. The output is the name,
        ''' "=", the instance text, then ";" and CRLF.
        ''' </summary>
        Public Function ToP21StringOneInstance(instanceName As String) As String
            Dim result = instanceName & "="
            '<anchor id='68233f530116d6468ff9fb3c1e711e40'/>
            Dim instance = EntityInstances.Item(instanceName)
            Return result & instance.ToP21String() & ";" & vbCrLf
        End Function

        ''' <summary>The parents of each entity instance are assigned. Therefore, the parents must not already have been assigned, or they will be added twice.
        ''' Also creates RootInstanceNames.</summary>
        Public Sub FindBackLinks()
            ' FindRoots must run first, because the loop below reads the RootInstanceNames it
            ' creates.
            FindRoots()
            For Each rootInstanceName In RootInstanceNames.Keys
                ' Parents are assigned only by walking down from roots. An instance that is
                ' reachable only from inside a cycle of instances, each referenced by another,
                ' gets no parents.
                EntityInstances(rootInstanceName).AssignParents(Nothing, rootInstanceName, EntityInstances)
            Next
        End Sub
        Private Sub FindRoots()
            'Root instances are those that are not children of anything.
            'Note that root instances are similar to roots in graph theory.
            '<anchor id='eaba5849557902365d593f5ceef5675f'/>
            Dim notRoots As New Dictionary(Of String, Integer)
            Dim childRefs As New List(Of String)
            For Each entityInstance In EntityInstances.Values 'I thought it was expensive to do it like this, but apparently not.
                childRefs.AddRange(entityInstance.ChildInstanceReferences)
            Next
            For Each childRef In childRefs
                ' Writing the same key again just overwrites it, so a name referenced many times
                ' is stored once.
                notRoots(childRef) = Nothing
            Next
            RootInstanceNames = New Dictionary(Of String, Integer)
            For Each instanceName In EntityInstances.Keys
                ' Example: #1 refers to #2 and #2 refers to #3, so the only root is #1. An
                ' instance that refers only to itself is also not a root.
                If Not notRoots.ContainsKey(instanceName) Then RootInstanceNames(instanceName) = Nothing
            Next

        End Sub
    End Class
    '<anchor id='473e868caa4b49946059d4a81f309740'/>
    '<anchor id='f58f366ad77e2516f960da6678b8610c'/>
    Friend Class EntityInstance
        ''' <summary>
        ''' More than one record makes a complex instance, which ToP21String writes in parentheses.
        ''' </summary>
        Public ReadOnly Records As New List(Of Record)
        Public ParentInstanceNames As New Dictionary(Of String, Integer)
        Public Sub New()
        End Sub
        ''' <summary>
        ''' Only records are copied; ParentInstanceNames starts empty in the copy.
        ''' </summary>
        Private Sub New(source As EntityInstance)
            For Each record In source.Records
                Records.Add(record.DeepCopy)
            Next
        End Sub
        Public Function DeepCopy() As EntityInstance
            Return New EntityInstance(Me)
        End Function

        ''' <summary>Returns the only record or nothing if there are 0 or more than 1 records.</summary>
        Public Function OnlyRecord() As Record
            If Records.Count <> 1 Then Return Nothing
            Return Records.Item(0)
        End Function

        ''' <summary>
        ''' Kept in record and parameter order; it may hold duplicates and the instance's own name.
        ''' </summary>
        Public Function ChildInstanceReferences() As IEnumerable(Of String)
            Dim result As New List(Of String)
            For Each record In Records
                result.AddRange(record.Parameters.ChildInstanceReferences())
            Next
            Return result
        End Function

        'I think we'll skip instance name, because names are given to entity instances that have no children.
        Public Function ToP21String() As String
            '<anchor id='c210dc781e0beff5ade2d8e19be3d2bb'/>
            Dim result As New Text.StringBuilder
            ' Several records give "(", CRLF, then each keyword with its parameters on its own
            ' line, then ")". Zero records give an empty string.
            If Records.Count > 1 Then
                result.Append("(")
                result.Append(vbCrLf)
                For Each record In Records
                    result.Append(record.Keyword)
                    result.Append(record.Parameters.ToP21String())
                    result.Append(vbCrLf)
                Next
                result.Append(")")
            ElseIf Records.Count = 1 Then
                result.Append(Records(0).Keyword)
                result.Append(Records(0).Parameters.ToP21String())
            End If
            Return result.ToString()
        End Function
        ''' <summary>The parents of each entity instance are assigned. Therefore, the parents must not already have been assigned, or they will be added twice.</summary>
        Public Sub AssignParents(parentInstanceName As String, myInstanceName As String, allEntityInstances As Dictionary(Of String, EntityInstance))
            ' A root is passed no parent, so it gets no entry. A parent reached twice is stored
            ' once, and the second visit stops here because its subtree is already walked.
            If Not String.IsNullOrEmpty(parentInstanceName) Then
                If ParentInstanceNames.ContainsKey(parentInstanceName) Then Return
                ParentInstanceNames(parentInstanceName) = Nothing
            End If
            For Each childInstanceReference In ChildInstanceReferences()
                ' Skipping a direct self-reference stops endless recursion on that case.
                ' Longer cycles end at the parent check above.
                If childInstanceReference = myInstanceName Then Continue For
                Dim childInstance As EntityInstance
                ' A reference to a name that is not in the section is ignored.
                If allEntityInstances.TryGetValue(childInstanceReference, childInstance) Then
                    ' A child shared by several parents is walked once per parent, along with
                    ' its whole subtree.
                    childInstance.AssignParents(myInstanceName, childInstanceReference, allEntityInstances)
                End If
            Next

        End Sub
    End Class
    '<anchor id='b2d800dedc2ce83df187b4a5c7ed38e4'/>
    '<anchor id='d8bbe1bd890f10a7659ca3cefcd14e77'/>
    '<anchor id='23cfbdfb3be5cdd77b4b0899ffab3e26'/>
    Friend Class Record
        Public Keyword As String
        Public Parameters As New ParameterList
        Public Sub New(keyword As String, parameters As ParameterList)
            Me.Keyword = keyword
            ' Stores the given list itself, not a copy.
            Me.Parameters = parameters
        End Sub
        Private Sub New(source As Record)
            Keyword = source.Keyword
            Parameters = source.Parameters.DeepCopy()
        End Sub
        Public Function DeepCopy() As Record
            Return New Record(Me)
        End Function
    End Class
    Friend Interface IParameter
        Function DeepCopy() As IParameter
        Function ToP21String() As String
        Function ChildInstanceReferences() As IEnumerable(Of String)
    End Interface
    '<anchor id='21dd87f5721b7743627cb56fa0ac989a'/>
    Friend Class TypedParameter
        Implements IParameter
        Public Property Keyword As String
        ''' <summary>
        ''' Written as the keyword followed by the inner parameter in parentheses, e.g.
        ''' "LENGTH_MEASURE(2.5)".
        ''' </summary>
        Public Parameter As IParameter
        Public Sub New(keyword As String, parameter As IParameter)
            Me.Keyword = keyword
            Me.Parameter = parameter
        End Sub
        Private Sub New(source As TypedParameter)
            Keyword = source.Keyword
            Parameter = source.Parameter.DeepCopy
        End Sub
        Function DeepCopy() As IParameter Implements IParameter.DeepCopy
            Return New TypedParameter(Me)
        End Function
        Public Function ToP21String() As String Implements IParameter.ToP21String
            Return Keyword & "(" & Parameter.ToP21String() & ")"
        End Function
        Public Function ChildInstanceReferences() As IEnumerable(Of String) Implements IParameter.ChildInstanceReferences
            Return Parameter.ChildInstanceReferences
        End Function
    End Class
    '<anchor id='f40cb0c745a941032f548ae285e6a5a2'/>
    Friend Class ParameterList
        Implements IParameter
        ''' <summary>
        ''' An empty list writes "()"; three items writing a, b and c give "(a,b,c)".
        ''' </summary>
        Public Parameters As New List(Of IParameter)
        Public Sub New()

        End Sub
        Private Sub New(source As ParameterList)
            For Each parameter In source.Parameters
                Me.Parameters.Add(parameter.DeepCopy)
            Next
        End Sub
        Public Function DeepCopy() As IParameter Implements IParameter.DeepCopy
            Return New ParameterList(Me)
        End Function
        Public Function ToP21String() As String Implements IParameter.ToP21String
            Dim result = ""
            result &= "("
            Dim first = True
            For Each parameter In Parameters
                If Not first Then result &= ","
                result &= parameter.ToP21String()
                first = False
            Next
            result &= ")"
            Return result
        End Function
        Public Function ChildInstanceReferences() As IEnumerable(Of String) Implements IParameter.ChildInstanceReferences
            Dim result As New List(Of String)
            For Each parameter In Parameters
                result.AddRange(parameter.ChildInstanceReferences)
            Next
            Return result
        End Function
    End Class
    '<anchor id='c0197b8eac0db2c85fc5c16c5b547450'/>
    '<anchor id='1901c92506320f9cf1c0acd6ae4577fe'/>
    Friend Class ParameterDumb
        Implements IParameter
        ''' <summary>
        ''' Written out verbatim and reports no references, even if its text contains some.
        ''' </summary>
        Public ReadOnly Value As String
        Public Sub New(value As String)
            Me.Value = value
        End Sub
        Private Sub New(source As ParameterDumb)
            Value = source.Value
        End Sub
        Public Function DeepCopy() As IParameter Implements IParameter.DeepCopy
            Return New ParameterDumb(Me)
        End Function
        Public Function ToP21String() As String Implements IParameter.ToP21String
            Return Value
        End Function
        Public Function ChildInstanceReferences() As IEnumerable(Of String) Implements IParameter.ChildInstanceReferences
            Return New List(Of String) 'can't parse this.
        End Function
    End Class
    '<anchor id='66b7f390603e5d5521e8d9392480b44c'/>
    Friend Class ParameterString
        Implements IParameter
        Public ReadOnly Value As String
        Public Sub New(value As String)
            Me.Value = value
        End Sub
        Private Sub New(source As ParameterString)
            Value = source.Value
        End Sub
        Public Function DeepCopy() As IParameter Implements IParameter.DeepCopy
            Return New ParameterString(Me)
        End Function

        Public Function ToP21String() As String Implements IParameter.ToP21String
            '<anchor id='d85078765e630e23c85a0358e4676a41'/>
            Dim result = Value
            ' Quotes and backslashes are doubled before encoding starts, so the backslashes of the
            ' \X directives added below are not doubled.
            result = result.Replace("'", "''")
            result = result.Replace("\", "\\")
            ' UTF-32 little-endian gives four bytes per code point, so a surrogate pair becomes
            ' one code point.
            Dim octets = Text.Encoding.UTF32.GetBytes(result)
            'each four octets are one character number.
            result = ""
            Dim inControl = False 'start outside a control directive.
            For b = 0 To octets.Length - 1 Step 4
                ' The bytes are least significant first: 16^2, 16^4 and 16^6 are the 8-, 16- and
                ' 24-bit shifts. Bytes E9 00 00 00 give 233.
                Dim num As UInteger = CUInt(octets(b + 3) * 16 ^ 6 + octets(b + 2) * 16 ^ 4 + octets(b + 1) * 16 ^ 2 + octets(b))
                ' At or below 126 the low byte alone is the character, and it is written as is.
                If num <= 126 Then
                    If inControl Then
                        result &= "\X0\"
                        inControl = False
                    End If
                    result &= Chr(octets(b))
                ElseIf num <= 65535 Then
                    If Not inControl Then
                        result &= "\X2\"
                        inControl = True
                    End If
                    result &= num.ToString("X4")
                Else
                    If inControl Then
                        result &= "\X0\"
                        inControl = False
                    End If
                    result &= "\X4\" & num.ToString("X8") & "\X0\"
                End If
            Next
            ' An open \X2\ run must be closed before the closing quote.
            If inControl Then
                result &= "\X0\"
                inControl = False
            End If
            Return "'" & result & "'"
        End Function
        Public Function ChildInstanceReferences() As IEnumerable(Of String) Implements IParameter.ChildInstanceReferences
            Return New List(Of String) 'can't parse this.
        End Function
    End Class
    '<anchor id='225c93c9e4ecb28cbf39ce2f2f8ac35d'/>
    '<anchor id='6ef37c8919c71345074ae8b7f0364ed6'/>
    '<anchor id='695c3e87fc5ec21ed408ad85849aebf7'/>
    '<anchor id='7d3c5665ca4032f81b424227af17eb4a'/>
    '<anchor id='36ad62a0c8839776ce09e04f81e2e740'/>
    '<anchor id='e300c9a0987abaef1b41b74e97b8d95c'/>
    '<anchor id='47eeffb5dbd6ada61c01140201f1b25b'/>
    '<anchor id='2d33a7d59981a13f97f1af4ce68e157c'/>
    '<anchor id='0968fdd966486ad3e26f95041618d325'/>
    '<anchor id='d92aabb2918082d50007d507cf2ece29'/>
    '<anchor id='11d57092cba6de10182ef371c7b3668d'/>
    Friend Class ParameterOccurrenceName
        Implements IParameter
        ''' <summary>
        ''' Value is both written out and used as a key into EntityInstances, so it must match the
        ''' instance name exactly.
        ''' </summary>
        Public Value As String
        Public Sub New(value As String)
            Me.Value = value
        End Sub
        Private Sub New(source As ParameterOccurrenceName)
            Value = source.Value
        End Sub
        Public Function DeepCopy() As IParameter Implements IParameter.DeepCopy
            Return New ParameterOccurrenceName(Me)
        End Function
        Public Function ToP21String() As String Implements IParameter.ToP21String
            Return Value
        End Function
        Public Function ChildInstanceReferences() As IEnumerable(Of String) Implements IParameter.ChildInstanceReferences
            Return {Value}
        End Function
    End Class


    '<anchor id='f1c7cf4a2b69800e89c5589e4d5991bc'/>
    '<anchor id='d15d71ae639fdf6e0a9917e83c77e772'/>
    '<anchor id='cf2f68b0e9b9a0fec156108e9019c6a1'/>
    Public Function CopyWithoutData() As StepFile
        ' The header and reference strings are shared. Data sections get only copies of their
        ' parameters, with no instances.
        Dim result As New StepFile
        result.HeaderSection = HeaderSection
        result.ReferenceSection = ReferenceSection
        For Each dataSection In DataSections
            result.DataSections.Add(dataSection.DeepCopyWithoutData)
        Next
        Return result
    End Function
End Class
