''' <summary>
''' Holds the results of one solved mode: a buckling factor or a frequency with an optional decay
''' rate, plus the field variables kept in FieldVariables. Setting any of these scalars raises a
''' Manager flag that ManagerTreeNode clears, so DoesItNeedToRefreshManager tells the caller when
''' the mode's tree node must be rebuilt. The same scalars label the tree node, are written to and
''' read from a &lt;mode&gt; LIML element, and head the text drawn below the graphics. Saving, table
''' filling, comparison and maximum and minimum calculation are passed straight on to
''' FieldVariables.
''' </summary>
Friend Class Mode
    Public Sub New(doublePrecision As Boolean, maxElementNodes As Integer)
        ' The flag starts raised, so the first DoesItNeedToRefreshManager call asks for a tree
        ' node to be built.
        Me.ViewChanges.Manager = True
        Me.FieldVariables = New SolutionVariableCollection(doublePrecision)
        Me.FieldVariables.SetMaxElementNodes(maxElementNodes)
    End Sub

    ''' <summary>
    ''' Gives 2π times the native frequency: a native value of 50 gives about 314.16. It is Nothing
    ''' when no frequency is set.
    ''' </summary>
    Private ReadOnly Property AngularFrequency As Double?
        Get
            Dim Frequency = Me.FrequencyWithUnit
            If Frequency Is Nothing Then
                Return Nothing
            Else
                Return Frequency.NativeValue * 2 * Math.PI
            End If
        End Get
    End Property

    Public Property NativeFrequency As Double?
        Get
            Return FrequencyWithUnit?.NativeValue
        End Get
        Set(value As Double?)
            ' A value replaces the whole ValueWithUnit with a new frequency quantity. Nothing
            ' removes it, which also drops the frequency from the label, the file and the bottom
            ' text.
            If value.HasValue Then
                FrequencyWithUnit = New ValueWithUnit(QuantityType.Frequency)
                FrequencyWithUnit.NativeValue = value.Value
            Else
                FrequencyWithUnit = Nothing
            End If
            ViewChanges.Manager = True
        End Set
    End Property

    Public ReadOnly Property UserFrequency As Double? ' Needed for Modeler import
        Get
            Return FrequencyWithUnit?.UserValue
        End Get
    End Property

    Public Property BucklingFactor As Double?
        Get
            Return _BucklingFactor
        End Get
        Set(value As Double?)
            Me._BucklingFactor = value
            ViewChanges.Manager = True
        End Set
    End Property

    Public Property NativeDecayRate As Double?
        Get
            Return Me.DecayRateWithUnit?.NativeValue
        End Get
        Set(value As Double?)
            ' Follows the same pattern as NativeFrequency, but with an inverse-time quantity.
            If value.HasValue Then
                Me.DecayRateWithUnit = New ValueWithUnit(QuantityType.InverseTime)
                Me.DecayRateWithUnit.NativeValue = value.Value
            Else
                Me.DecayRateWithUnit = Nothing
            End If
            ViewChanges.Manager = True
        End Set
    End Property

    Public ReadOnly Property UserDecayRate As Double? ' Needed for Modeler import
        Get
            Return Me.DecayRateWithUnit?.UserValue
        End Get
    End Property


    Public Function DoesItNeedToRefreshManager() As Boolean
        Return ViewChanges.Manager
    End Function

    Public Function ManagerTreeNode(model As ModelData, modes As ModeCollection, modeNo As Integer,
                                    solutionObjects As SolutionObjectCollection,
                                    modelerModel As ModelData, modelerStressStiffening As Boolean, modelerHasElasticSupport As Boolean) As TreeNode
        ' A buckling factor takes precedence over the frequency. The decay rate is appended after
        ' a comma in either case, so a mode that has only a decay rate gets a label such as "Mode
        ' 2 <, d>".
        Dim thing As String = ""
        If Me.BucklingFactor IsNot Nothing Then
            thing = PrettyNumber(Me.BucklingFactor.Value, 4)
        ElseIf Me.FrequencyWithUnit IsNot Nothing Then
            thing = Me.FrequencyWithUnit.PrettyString(4)
        End If
        If Me.DecayRateWithUnit IsNot Nothing Then
            thing = thing & ", " & Me.DecayRateWithUnit.PrettyString(4)
        End If
        Dim txt As String = "Mode " & modeNo & " <" & thing & ">"
        Dim modeNode As New ManagerCustomTreeNode(txt, New ModeOperations(solutionObjects, model, modes, modeNo, Me), "")
        ' Field-macro child nodes are added only for solution models.
        If model.IsSolution Then
            modeNode.Nodes.AddRange(solutionObjects.ManagerTreeNodesFieldMacros(Me.FieldVariables, model, modelerModel, modelerStressStiffening, modelerHasElasticSupport).ToArray)
        End If
        ' The node is rebuilt each time, so the expanded state recorded by StoreExpandedState is
        ' applied again here.
        If ManagerNodeExpanded Then
            modeNode.Expand()
        End If
        Me.ViewChanges.Manager = False
        Return modeNode
    End Function

    Public Sub WriteLimlFile(ByRef Writer As Xml.XmlWriter, modeNo As Integer, model As ModelData,
                             variablesAndNodes As Dictionary(Of FieldVariableType, List(Of Integer)),
                             variablesAndElems As Dictionary(Of FieldVariableType, List(Of Integer)))
        Writer.WriteStartElement("mode")
        Writer.WriteAttributeString("id", modeNo)
        ' Each scalar attribute is written only when it is set, and the field variables follow
        ' inside the same mode element.
        If Me.BucklingFactor IsNot Nothing Then
            Writer.WriteAttributeString("bucklingfactor", Me.BucklingFactor.Value)
        End If
        If Me.FrequencyWithUnit IsNot Nothing Then
            Writer.WriteAttributeString("frequency", Me.FrequencyWithUnit.ToString)
        End If
        If Me.DecayRateWithUnit IsNot Nothing Then
            Writer.WriteAttributeString("decayrate", Me.DecayRateWithUnit.ToString)
        End If
        Me.FieldVariables.WriteLimlFile(Writer, model, variablesAndNodes, variablesAndElems)
        Writer.WriteEndElement()
    End Sub

    Public Sub ReadLimlFile(xpiter As Xml.XPath.XPathNodeIterator, mesh As MeshClass, CreateFieldMacrosFromFieldVariables As DelegateFieldVariableTypes, is2DOrAxi As Boolean, fileFormatVersion As Integer, solver As SolverType, v33Strain As V33StrainConverter.Meaning, components As ComponentCollection, variablesAndNodes As Dictionary(Of FieldVariableType, Integer()), variablesAndElems As Dictionary(Of FieldVariableType, Integer()))
        ' When bucklingfactor is present, frequency and decayrate are ignored, and decayrate is
        ' read only together with a frequency. Attributes that are absent leave the current values
        ' as they are.
        If xpiter.Current.GetAttribute("bucklingfactor", "") <> String.Empty Then
            Me.BucklingFactor = ValDbl(xpiter.Current.GetAttribute("bucklingfactor", ""))
        ElseIf xpiter.Current.GetAttribute("frequency", "") <> String.Empty Then
            ' Setting 0 first creates the ValueWithUnit and raises the Manager flag, so
            ' FromLimlFileString has an object to fill in.
            Me.NativeFrequency = 0
            Me.FrequencyWithUnit.FromLimlFileString(xpiter.Current.GetAttribute("frequency", ""))
            If xpiter.Current.GetAttribute("decayrate", "") <> String.Empty Then
                Me.NativeDecayRate = 0
                Me.DecayRateWithUnit.FromLimlFileString(xpiter.Current.GetAttribute("decayrate", ""))
            End If
        End If

        Me.FieldVariables.ReadLimlFile( _
            xpiter, mesh, CreateFieldMacrosFromFieldVariables, is2DOrAxi, fileFormatVersion, solver, _
            v33Strain, components, variablesAndNodes, variablesAndElems)
    End Sub

    Public Sub RenderGraphics(ByRef Display As ViewSettings, SlimDXDevice As SlimDX.Direct3D9.Device)
        Dim thing As New List(Of String)
        If Me.BucklingFactor IsNot Nothing Then
            thing.Add("Buckling factor = " & CSng(Me.BucklingFactor.Value))
        End If
        If Me.FrequencyWithUnit IsNot Nothing Then
            ' AngularFrequency has a value whenever FrequencyWithUnit is set, so reading .Value
            ' here is backed by the check above. The collected lines go to FieldVariables, which
            ' draws them as bottom text.
            thing.Add("Angular freq. = " & CSng(Me.AngularFrequency.Value) & " rad/s")
            thing.Add("Frequency = " & Me.FrequencyWithUnit.ToString(MediumNumberFormat))
        End If
        If Me.DecayRateWithUnit IsNot Nothing Then
            thing.Add("Decay rate = " & Me.DecayRateWithUnit.ToString(MediumNumberFormat))
        End If
        Me.FieldVariables.RenderBottomText(Display, SlimDXDevice, thing)
    End Sub

    Public Function CompareSolution(trialMode As Mode, leadingText As String) As String
        ' Compares only the field variables; the frequency, buckling factor and decay rate play no
        ' part.
        Return Me.FieldVariables.CompareSolution(trialMode.FieldVariables, leadingText, True)
    End Function


    Public ReadOnly FieldVariables As SolutionVariableCollection

    Private ManagerNodeExpanded As Boolean
    Private FrequencyWithUnit As ValueWithUnit

    Private _BucklingFactor As Double?

    Private DecayRateWithUnit As ValueWithUnit

    ''' <summary>
    ''' Because this is a structure, setting ViewChanges.Manager changes this mode's own field in
    ''' place.
    ''' </summary>
    Public Structure ViewNotificationType
        Public Manager As Boolean
    End Structure

    Private ViewChanges As ViewNotificationType


    Public Sub StoreExpandedState(isExpanded As Boolean)
        Me.ManagerNodeExpanded = isExpanded
    End Sub

    Public Sub FillTable(table As TableData, columnOffset As Integer, fieldVarInfo As Dictionary(Of FieldVariableType, FieldVariableTitles))
        Me.FieldVariables.FillTable(table, columnOffset, fieldVarInfo)
    End Sub

    Public Function MaximumDisplacement(XFieldVariable As FieldVariableType,
                                        YFieldVariable As FieldVariableType,
                                        ZFieldVariable As FieldVariableType,
                                        XImaginaryFieldVariable As FieldVariableType,
                                        YImaginaryFieldVariable As FieldVariableType,
                                        ZImaginaryFieldVariable As FieldVariableType) As Double
        Return Me.FieldVariables.MaximumDisplacement(XFieldVariable, YFieldVariable, ZFieldVariable,
                                                     XImaginaryFieldVariable, YImaginaryFieldVariable, ZImaginaryFieldVariable)
    End Function

    ''' <summary>
    ''' Only quantities that exist are changed. The buckling factor is a plain Double and is left
    ''' alone.
    ''' </summary>
    Public Sub ChangeUnits(newSystem As UnitSystem, convertValues As Boolean)
        FrequencyWithUnit?.ChangeUnits(newSystem, convertValues)
        DecayRateWithUnit?.ChangeUnits(newSystem, convertValues)
    End Sub

    Public Sub GenerateMaxAndMin(model As ModelData)
        Me.FieldVariables.GenerateMaxAndMin(model)
    End Sub
End Class
