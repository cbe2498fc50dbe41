''' <summary>
''' Stores a stress-linearization line through a solved model and the set of stress and
''' linearization pairs to report along it. EditUI fills a form from this state and copies it back
''' when accepted. ReadLimlFile and WriteLimlFile carry the same state through XML. ManagerTreeNode
''' runs a StressLinearization to list the values at both ends of the line, and RenderGraphics draws
''' the line and, when it is active, the local axes. Every method that changes state sets
''' ViewChanges.Manager. ManagerTreeNode clears it, so DoesItNeedToRefreshManager reports True only
''' after a change since the tree was last built.
''' </summary>
Class StressLinearizationForModel
    Implements ISolutionObjectGlobal

    Public FirstPoint As VectorDouble
    Public LastPoint As VectorDouble
    ''' <summary>
    ''' Nothing means no local Y direction was given. In that case no localy element is written and
    ''' RenderGraphics draws no local axes.
    ''' </summary>
    Public LocalYDirection As Nullable(Of VectorDouble)
    ''' <summary>
    ''' Set on accepting the form from whether the form's linearizer is valid, cleared by
    ''' ClearAdjustedPoints, and carried over by DeepCopy.
    ''' </summary>
    Private HasAdjustedEndPoints As Boolean
    Private AdjustedEndPoint1 As VectorDouble
    Private AdjustedEndPoint2 As VectorDouble

    ''' <summary>
    ''' Used as a set: only the keys matter and every stored value is Nothing. The keys decide which
    ''' tree nodes and which file variable elements are produced.
    ''' </summary>
    Public StressVariableIds As New Dictionary(Of StressVariableId, Integer)
    ''' <summary>
    ''' Structure equality compares both fields, so adding the same stress and linearization pair
    ''' twice leaves a single key.
    ''' </summary>
    Structure StressVariableId
        Public Sub New(ByVal fieldVariableId As FieldVariableType, ByVal linearization As LinearizationType)
            Me.FieldVariableId = fieldVariableId
            Me.Linearization = linearization
        End Sub
        Public ReadOnly FieldVariableId As FieldVariableType
        Public ReadOnly Linearization As LinearizationType
    End Structure

    ''' <summary>
    ''' Passed to every StressLinearization this class builds, and saved as the ignoretbending
    ''' attribute.
    ''' </summary>
    Public IgnoreTBending As Boolean

    'As a 'unique name' for files, linearization names should not be translated
    'even if they are used on the problem statement as a label.
    Public Shared ReadOnly LinearizationNamesForFile As New Dictionary(Of LinearizationType, String) From {
        {LinearizationType.Membrane, "membrane"},
        {LinearizationType.MembranePlusBending, "membraneplusbending"},
        {LinearizationType.Peak, "peak"},
        {LinearizationType.Total, "total"}
        }
    ''' <summary>
    ''' Used for labels only. ManagerTreeNode lowercases it, so "Membrane + bending" appears as
    ''' "membrane + bending".
    ''' </summary>
    Public Shared ReadOnly LinearizationDisplayNames As New Dictionary(Of LinearizationType, String) From {
        {LinearizationType.Membrane, "Membrane"},
        {LinearizationType.MembranePlusBending, "Membrane + bending"},
        {LinearizationType.Peak, "Peak"},
        {LinearizationType.Total, "Total"}
        }
    ''' <summary>
    ''' Converts native stress values into the user's unit for the tree labels, and follows
    ''' unit-system changes through UpdateUnitSystem.
    ''' </summary>
    Private StressUnit As UnitClass

    Enum LinearizationType
        Membrane
        MembranePlusBending
        Peak
        Total
    End Enum

    Private SuppressedStates As ConfigurationSuppressStates
    ''' <summary>
    ''' Reading the value across all configurations is not supported and throws. The setter flags a
    ''' tree refresh only when the value differs from the current configuration's state, even when
    ''' the write targets all configurations.
    ''' </summary>
    Public Property Suppressed(Optional allConfigurations As Boolean = False) As Boolean Implements ISolutionObject.Suppressed
        Get
            If allConfigurations Then Throw New Exception("E174345")
            Return SuppressedStates.Suppressed
        End Get
        Set(ByVal value As Boolean)
            If SuppressedStates.Suppressed <> value Then
                ViewChanges.Manager = True
            End If
            If allConfigurations Then
                SuppressedStates.SuppressedInAll = value
            Else
                SuppressedStates.Suppressed = value
            End If
        End Set
    End Property
    Public ReadOnly Property Suppressable As Boolean Implements ISolutionObject.Suppressable
        Get
            Return True
        End Get
    End Property

    Public ReadOnly Property CanBeActive As Boolean Implements ISolutionObject.CanBeActive
        Get
            Return True
        End Get
    End Property

    Structure ViewNotificationType
        Public Manager As Boolean
    End Structure
    ''' <summary>
    ''' Dirty flag shared by all mutating methods. ManagerTreeNode is its only reader-and-clearer.
    ''' </summary>
    Dim ViewChanges As ViewNotificationType

    ''' <summary>
    ''' The stress unit starts in the default unit system. The flag is raised so the first tree
    ''' build happens.
    ''' </summary>
    Sub New(ByVal configurations As IConfigurationCollection)
        Me.SuppressedStates = New ConfigurationSuppressStates(configurations)
        StressUnit = New UnitClass(QuantityType.Pressure)
        StressUnit.ChangeUnit(CommonCode.DefaultUnitSystem)
        ViewChanges.Manager = True
    End Sub

    ''' <summary>
    ''' Used only by DeepCopy. It leaves the suppress states and the unit unset until DeepCopy fills
    ''' them.
    ''' </summary>
    Private Sub New()
    End Sub

    ''' <summary>
    ''' The selection dictionary is rebuilt as a new instance, so changing the copy's selection
    ''' leaves the original's unchanged. ViewChanges is not copied, so the copy starts with its
    ''' refresh flag False.
    ''' </summary>
    Function DeepCopy() As ISolutionObject Implements ISolutionObject.DeepCopy
        Dim Copy = New StressLinearizationForModel()
        Copy.SuppressedStates = SuppressedStates.DeepCopyOnce
        Copy.FirstPoint = FirstPoint
        Copy.LastPoint = LastPoint
        Copy.LocalYDirection = LocalYDirection
        Copy.StressVariableIds = New Dictionary(Of StressVariableId, Integer)(StressVariableIds)
        Copy.IgnoreTBending = IgnoreTBending
        Copy.StressUnit = StressUnit.DeepCopy
        Copy.HasAdjustedEndPoints = HasAdjustedEndPoints
        Copy.AdjustedEndPoint1 = AdjustedEndPoint1
        Copy.AdjustedEndPoint2 = AdjustedEndPoint2

        Return Copy
    End Function

    ''' <summary>
    ''' Returns True only when the form is closed with result 1. In that case every edited field is
    ''' copied back; otherwise nothing changes. The solution model is disposed when the Using block
    ''' ends.
    ''' </summary>
    Function EditUI(ByVal configurations As ConfigurationCollection) As Boolean Implements ISolutionObject.EditUI
        Dim out As Boolean

        Using model = configurations.ActiveConfiguration.SolutionModel
            Dim form As New frmStressLinearization
            form.FirstPoint = FirstPoint
            form.LastPoint = LastPoint
            form.LocalYAxisDirection = LocalYDirection

            For Each key In StressVariableIds.Keys
                form.CheckBoxLookup(key).Checked = True
            Next

            form.chkIgnoreTBending.Checked = IgnoreTBending
            form.UnitControl = StressUnit.UIEditControl

            ' With exactly two nodes selected, the form's points are replaced by those node
            ' coordinates, overriding the stored points assigned just above.
            Dim Nodes = model.SelectedNodes(False, False)
            If Nodes.Count = 2 Then
                form.SetPointsFromNodes(model.Mesh.Coordinates(Nodes(0)), model.Mesh.Coordinates(Nodes(1)))
            End If

            If 1 = CommonCode.UIState.ShowForm(form, True, Nothing) Then
                FirstPoint = form.FirstPoint
                LastPoint = form.LastPoint
                LocalYDirection = form.LocalYAxisDirection

                ' Cleared before refilling so that unticked pairs are dropped rather than kept
                ' from the previous selection.
                StressVariableIds.Clear()
                For Each key In form.CheckBoxLookup.Keys
                    If form.CheckBoxLookup(key).Checked Then
                        StressVariableIds(key) = Nothing
                    End If
                Next

                IgnoreTBending = form.chkIgnoreTBending.Checked
                StressUnit.UpdateFromControl(form.UnitControl)


                ' The adjusted end points are copied even when the linearizer is invalid. Only
                ' HasAdjustedEndPoints records that validity.
                HasAdjustedEndPoints = Not form.Linearizer.IsInvalid
                AdjustedEndPoint1 = form.Linearizer.AdjustedEndPoint1
                AdjustedEndPoint2 = form.Linearizer.AdjustedEndPoint2

                ViewChanges.Manager = True

                out = True
            Else
                out = False
            End If
        End Using
        Return out
    End Function

    Function DoesItNeedToRefreshManager() As Boolean Implements ISolutionObject.DoesItNeedToRefreshManager
        Return ViewChanges.Manager
    End Function

    ''' <summary>
    ''' Once the solution holds values, the stress along the line is linearized and each checked
    ''' stress is listed under the node with its values at the two ends of the line, in the stress
    ''' unit. An invalid line reports its error on the node instead.
    ''' </summary>
    Function ManagerTreeNode(ByVal solutionModel As ModelData) As TreeNode Implements ISolutionObjectGlobal.ManagerTreeNode
        ' The linearization is computed only when the object is not suppressed and the model has
        ' active field variables. Otherwise the node carries just its suppress state.
        Dim out = New ManagerCustomTreeNode("Stress linearization", New SolutionObjectOperations(CommonCode.Project, Me), ImageIndex.StressLinearization, "")
        SelectionPropertyHelper.ShowSuppressState(out, Suppressed)
        If Not Suppressed AndAlso Not solutionModel.FieldVariableGroup.ActiveFieldVariables.IsEmpty() Then
            ' A new StressLinearization is built on every tree rebuild. If it is invalid, its
            ' error message replaces the per-variable children.
            Dim sl As New StressLinearization(solutionModel, FirstPoint, LastPoint, IgnoreTBending, LocalYDirection)
            If sl.IsInvalid Then
                out.ReportError(sl.ErrorMessage, ErrorSeverity.Fatal)
            Else
                For Each key In StressVariableIds.Keys
                    ' Samples point 1 and point sl.Count, the first and last points of the line.
                    ' Each value is converted to the user unit and formatted, giving a label such
                    ' as "name membrane <a, b>".
                    Dim ends = From pointId In {1, sl.Count}
                               Select StressUnit.PrettyString(StressUnit.ConvertToUser(sl.GeneralStress(key.FieldVariableId, key.Linearization, pointId)), 3)
                    Dim text = FieldVariableNames.GetInstance.FieldVariableName(key.FieldVariableId) & " " & LinearizationDisplayNames(key.Linearization).ToLower
                    out.Nodes.Add(New ManagerCustomTreeNode(text & " <" & String.Join(", ", ends) & ">", New SolutionObjectOperations(CommonCode.Project, Me), ""))
                Next
                out.Expand()
            End If
        End If
        ' Cleared after building, so DoesItNeedToRefreshManager stays False until the next change.
        ViewChanges.Manager = False
        Return out
    End Function

    ''' <summary>
    ''' Element name written by WriteLimlFile.
    ''' </summary>
    Shared ReadOnly Property TypeNameShared As String = "stresslinearization"

    ''' <summary>
    ''' Reads from the current element. An optional stress attribute naming one of five stresses
    ''' selects all four linearizations of that stress. Any other value, or a missing attribute,
    ''' adds nothing.
    ''' </summary>
    Sub ReadLimlFile(ByVal xpiter As Xml.XPath.XPathNodeIterator) Implements ISolutionObject.ReadLimlFile
        SuppressedStates.ReadLimlFile(xpiter)

        Dim fvType As FieldVariableType = FieldVariableType.None
        Select Case xpiter.Current.GetAttribute("stress", "")
            Case "vonmises"
                fvType = FieldVariableType.StressVonMises
            Case "tresca"
                fvType = FieldVariableType.StressTresca
            Case "principal1"
                fvType = FieldVariableType.StressPrincipal1
            Case "principal2"
                fvType = FieldVariableType.StressPrincipal2
            Case "principal3"
                fvType = FieldVariableType.StressPrincipal3
        End Select
        If fvType <> FieldVariableType.None Then
            StressVariableIds(New StressVariableId(fvType, LinearizationType.Membrane)) = Nothing
            StressVariableIds(New StressVariableId(fvType, LinearizationType.MembranePlusBending)) = Nothing
            StressVariableIds(New StressVariableId(fvType, LinearizationType.Peak)) = Nothing
            StressVariableIds(New StressVariableId(fvType, LinearizationType.Total)) = Nothing
        End If

        IgnoreTBending = CommonUtilities.WordToBool(xpiter.Current.GetAttribute("ignoretbending", ""))
        ' The first endpoint element fills FirstPoint and every later one fills LastPoint, so with
        ' more than two endpoints the last one wins. A missing axis child leaves that coordinate
        ' unchanged.
        Dim first = True
        If xpiter.Current.MoveToChild("endpoint", "") Then
            Do
                For Each A In CommonCode.AllAxes
                    If xpiter.Current.MoveToChild(CommonCode.AxisName(A).ToLower, "") Then
                        Dim U = New UnitClass(QuantityType.First)
                        ' Parsed with the First quantity's file unit and converted to native. This
                        ' is the inverse of the MakeString call in WriteLimlFile.
                        Dim N = U.ParseStringFromLimlFile(xpiter.Current.Value)
                        N = U.ConvertToNative(N)
                        If first Then
                            FirstPoint(A, 0) = N
                        Else
                            LastPoint(A, 0) = N
                        End If
                        ' Returns to the endpoint element so the next axis child can be found. The
                        ' MoveToParent after the loop then returns to this object's element.
                        xpiter.Current.MoveToParent()
                    End If
                Next
                first = False
            Loop While xpiter.Current.MoveToNext("endpoint", "")
            xpiter.Current.MoveToParent()
        End If
        ' A localy child, if present, sets LocalYDirection from its x, y and z attributes.
        If xpiter.Current.MoveToChild("localy", "") Then
            Dim y As New VectorDouble
            y.X = CommonUtilities.ValDbl(xpiter.Current.GetAttribute("x", ""))
            y.Y = CommonUtilities.ValDbl(xpiter.Current.GetAttribute("y", ""))
            y.Z = CommonUtilities.ValDbl(xpiter.Current.GetAttribute("z", ""))
            LocalYDirection = y
            xpiter.Current.MoveToParent()
        End If

        ' Each variable element adds one pair. The stress comes from its short name, and the
        ' linearization attribute is lowercased and compared with LinearizationNamesForFile, the
        ' same names WriteLimlFile writes.
        If xpiter.Current.MoveToChild("variable", "") Then
            Do
                Dim nFv As FieldVariableType = FieldVariableNames.GetInstance.FieldVariableFromShortName(xpiter.Current.GetAttribute("stress", ""))
                Dim nLin As LinearizationType
                Select Case xpiter.Current.GetAttribute("linearization", "").ToLower
                    Case LinearizationNamesForFile(LinearizationType.Membrane)
                        nLin = LinearizationType.Membrane
                    Case LinearizationNamesForFile(LinearizationType.MembranePlusBending)
                        nLin = LinearizationType.MembranePlusBending
                    Case LinearizationNamesForFile(LinearizationType.Peak)
                        nLin = LinearizationType.Peak
                    Case LinearizationNamesForFile(LinearizationType.Total)
                        nLin = LinearizationType.Total

                End Select

                StressVariableIds(New StressVariableId(nFv, nLin)) = Nothing
            Loop While xpiter.Current.MoveToNext("variable", "")
            xpiter.Current.MoveToParent()
        End If
        ' Loaded state changes the tree, so a refresh is flagged.
        ViewChanges.Manager = True
    End Sub


    ''' <summary>
    ''' This object writes nothing at solve time.
    ''' </summary>
    Sub SaveOnSolve(ByVal userPathify As DelegateStringToString, ByVal model As ModelData, ByVal fieldVarInfo As Dictionary(Of FieldVariableType, FieldVariableTitles), ByVal reportError As DelegateStringSub, ByVal configurationName As String) Implements ISolutionObject.SaveOnSolve
    End Sub

    ''' <summary>
    ''' Clears the stored adjusted end points and flags a tree refresh.
    ''' </summary>
    Sub ClearAdjustedPoints()
        Me.HasAdjustedEndPoints = False
        Me.AdjustedEndPoint1 = Nothing
        Me.AdjustedEndPoint2 = Nothing
        ViewChanges.Manager = True
    End Sub
    ''' <summary>
    ''' Writes the ignoretbending attribute and suppress state first, then two endpoint elements
    ''' (first, then last) with one lowercase axis child each, then localy only when set, then one
    ''' variable element per selected pair. ReadLimlFile reads this same layout.
    ''' </summary>
    Sub WriteLimlFile(ByRef Writer As Xml.XmlWriter) Implements ISolutionObject.WriteLimlFile
        Writer.WriteStartElement(TypeNameShared)
        Writer.WriteAttributeString("ignoretbending", CommonUtilities.BoolToWord(IgnoreTBending))
        SuppressedStates.WriteLimlFile(Writer)

        Dim U As New UnitClass(QuantityType.First)
        For Each V In {FirstPoint, LastPoint}
            Writer.WriteStartElement("endpoint")
            For Each A In CommonCode.AllAxes
                Writer.WriteStartElement(CommonCode.AxisName(A).ToLower)
                Writer.WriteString(U.MakeString(V(A, 0), ""))
                Writer.WriteEndElement()
            Next
            Writer.WriteEndElement()
        Next

        If LocalYDirection IsNot Nothing Then
            Writer.WriteStartElement("localy")
            Writer.WriteAttributeString("x", LocalYDirection.Value.X)
            Writer.WriteAttributeString("y", LocalYDirection.Value.Y)
            Writer.WriteAttributeString("z", LocalYDirection.Value.Z)
            Writer.WriteEndElement()
        End If

        For Each key In StressVariableIds.Keys
            Writer.WriteStartElement("variable")
            Writer.WriteAttributeString("stress", FieldVariableNames.GetInstance.FieldVariableShortName(key.FieldVariableId))
            Writer.WriteAttributeString("linearization", LinearizationNamesForFile(key.Linearization))
            Writer.WriteEndElement()
        Next
        Writer.WriteEndElement()
    End Sub

    ''' <summary>
    ''' Draws the line in dark red with width 3. When active, it adds local axes from the midpoint
    ''' of the adjusted end points and a width-8 lighter red overlay. All vertices go into one list
    ''' that is rendered once at the end.
    ''' </summary>
    Sub RenderGraphics(ByVal model As ModelData, ByVal displayInfo As ViewSettings, ByVal slimDXDevice As SlimDX.Direct3D9.Device, ByVal activeFieldVariables As SolutionVariableCollection, ByVal maxAndMin As MaxAndMinClass, ByVal isActive As Boolean, ByVal phase As Double) Implements ISolutionObject.RenderGraphics
        Dim Verts As New List(Of SlimDXCommon.VertexPositionNormalColorTexture2)
        Dim LineColor As Integer = Color.FromArgb(255, &HC0, 0, 0).ToArgb
        ElementFacesForRendering.ThickLine(FirstPoint.ToVector3, LastPoint.ToVector3, Verts, displayInfo, LineColor, LineColor, 3, 1)

        Dim e1 As VectorDouble, e2 As VectorDouble, ZDirection As VectorDouble
        'e1 is along Y
        'e2 is along Z
        If isActive Then
            ' The axes are drawn only when the linearization is valid and a local Y direction
            ' exists. The second and third vectors from GetLocalAxes are drawn in lime and blue,
            ' each scaled to 20 screen-symbol units.
            Dim sl As New StressLinearization(model, FirstPoint, LastPoint, IgnoreTBending, LocalYDirection, False)
            If Not sl.IsInvalid And LocalYDirection IsNot Nothing Then
                sl.GetLocalAxes(e1, e2, ZDirection)
                Dim e1v As SlimDX.Vector3 = e2.ToVector3
                Dim e2v As SlimDX.Vector3 = ZDirection.ToVector3
                'The next lines for displaying the transformed coordinate system
                displayInfo.ScaleSymbolToScreen(e1v, 20)
                displayInfo.ScaleSymbolToScreen(e2v, 20)
                Dim Midpoint As VectorDouble = (sl.AdjustedEndPoint1.Plus(sl.AdjustedEndPoint2)).Times(0.5)
                Dim MidpointV As SlimDX.Vector3 = Midpoint.ToVector3
                Dim sdxMidpoint As SlimDX.Vector3 = MidpointV
                ElementFacesForRendering.ThickLine(sdxMidpoint, sdxMidpoint + e1v, Verts, displayInfo, Color.Lime.ToArgb, Color.Lime.ToArgb, 3, 1)
                ElementFacesForRendering.ThickLine(MidpointV, MidpointV + e2v, Verts, displayInfo, Color.Blue.ToArgb, Color.Blue.ToArgb, 3, 1)
            End If

            ' The wider, lighter line is added after the axes and drawn for every active call,
            ' whether or not the axes were drawn.
            LineColor = Color.FromArgb(255, &HFF, 70, 70).ToArgb
            ElementFacesForRendering.ThickLine(FirstPoint.ToVector3, LastPoint.ToVector3, Verts, displayInfo, LineColor, LineColor, 8, 0)
        Else
            'Else not active. Nothing else to do
        End If

        'Do the Actual rendering
        Dim Wrapper As New VertexBufferWrapper(slimDXDevice, SlimDX.Direct3D9.PrimitiveType.TriangleList, Verts.ToArray, True)
        Wrapper.Render(True, False)
    End Sub

    ''' <summary>
    ''' Prepares a disk symbol in four passes, shown here as four loops. It shifts the disk -0.2
    ''' along X, scales it to screen size 3, rotates positions and normals by a matrix built from
    ''' otherEnd minus diskEnd, and finally moves it to diskEnd. Translating last keeps the rotation
    ''' about the origin.
    ''' </summary>
    Shared Sub RenderDisk(ByVal lineColor As Integer, ByVal displayInfo As ViewSettings, ByVal slimDXDevice As SlimDX.Direct3D9.Device, ByVal diskEnd As VectorDouble, ByVal otherEnd As VectorDouble)
        Dim verts = SlimDXCommon.MakeDisk(lineColor)

        For i = 0 To verts.GetUpperBound(0)
            verts(i).position.X -= 0.2F
        Next
        For i = 0 To verts.GetUpperBound(0)
            displayInfo.ScaleSymbolToScreen(verts(i).position, 3)
        Next

        Dim rm = SlimDXCommon.RotationMatrix((otherEnd.Minus(diskEnd)).ToVector3)
        For i = 0 To verts.GetUpperBound(0)
            verts(i).position = SlimDX.Vector3.TransformCoordinate(verts(i).position, rm)
            verts(i).normal = SlimDX.Vector3.TransformNormal(verts(i).normal, rm)
        Next

        For i = 0 To verts.GetUpperBound(0)
            verts(i).position += diskEnd.ToVector3
        Next

        Dim Wrapper = New VertexBufferWrapper(slimDXDevice, SlimDX.Direct3D9.PrimitiveType.TriangleList, verts, False)
        Wrapper.Render(True, False)
    End Sub

    ''' <summary>
    ''' Only the two end points contribute to the bounds.
    ''' </summary>
    Function BoundingPoints() As System.Collections.Generic.IEnumerable(Of VectorDouble) Implements ISolutionObject.BoundingPoints
        Return New VectorDouble() {FirstPoint, LastPoint}
    End Function

    Sub UpdateUnitSystem(ByVal system As UnitSystem) Implements ISolutionObject.UpdateUnitSystem
        StressUnit.UpdateUnitSystem(system)
    End Sub
End Class
