''' <summary>
''' Stores a cyclic symmetry definition as two named selections, master and slave, with an axis
''' number and segment counts, and writes it to LIML. The XML constructor looks up both selections
''' by name, and the v8 writer stores those names again, so a saved file reloads to the same
''' pairing. The v7 writer has no selection names, so it lists the node ids of the master and slave
''' node selections as separate elements before the settings element. NodeTransformAngles uses the
''' same node lists to fill in each node's polar angle about the chosen axis. The selection
''' lifecycle methods delete or drop the referenced selections when they are deleted or left empty.
''' </summary>
Friend Class spCyclicSymmetry
    Implements ISelectionProperty

    ''' <summary>
    ''' Carries the Manager flag, which the Suppressed setter raises only on a real change and which
    ''' DeepCopy passes to the copy.
    ''' </summary>
    Private ViewChanges As ViewNotificationType

    Public Structure MasterNodeDetails
        Dim X As Double
        Dim Y As Double
        Dim Z As Double
        Dim OnAxisSlave As Integer
        Dim Slave0 As Integer
        Dim Slave1 As Integer
    End Structure

    Public Structure SlaveNodeDetails
        Dim slaveX As Double
        Dim slaveY As Double
        Dim slaveZ As Double
        Dim IsSlaveOnAxis As Boolean
    End Structure

    Public Structure ViewNotificationType
        Dim Manager As Boolean
    End Structure

    Public NumSegments As Integer
    ''' <summary>
    ''' Axis 1 measures angles in the Y-Z plane in NodeTransformAngles, 2 in the Z-X plane and 3 in
    ''' the X-Y plane; any other value sets no angle there.
    ''' </summary>
    Public Axis As Int32
    ''' <summary>
    ''' Zero or a negative value leaves the segmentsoutput attribute out of both v8 and v7 output;
    ''' only positive counts are written.
    ''' </summary>
    Public NumOutputSegments As Integer

    Private _MasterNamedSelection As INamedSelection
    Private _SlaveNamedSelection As INamedSelection

    Private _CyclicSymmetryNodes(,) As Integer

    Private ManagerNodeExpanded As Boolean
    Public AxisNodes As New Dictionary(Of Integer, Integer)
    Private _Suppressed As Boolean

    ''' <summary>
    ''' The defaults are one segment, axis 3 and no output segment count. Both selections stay
    ''' Nothing, so the v8 writer emits empty selection names and the v7 writer emits no node
    ''' elements until the selections are set.
    ''' </summary>
    Public Sub New()
        NumSegments = 1
        Axis = 3
        NumOutputSegments = 0
    End Sub

    Public Sub New( _
    ByVal xpiter As Xml.XPath.XPathNodeIterator, _
    ByVal namedSelections As NamedSelectionCollection)
        Dim tempString As String

        ' The selections are looked up by the names that WriteLimlFile writes in v8, so the
        ' attribute names here must stay in step with the writer.
        tempString = xpiter.Current.GetAttribute("selectionmaster", "")
        _MasterNamedSelection = namedSelections.GetByName(tempString)

        tempString = xpiter.Current.GetAttribute("selectionslave", "")
        _SlaveNamedSelection = namedSelections.GetByName(tempString)

        ' Axis and both segment counts are parsed from attribute text through
        ' CommonUtilities.ValInt.
        Axis = CommonUtilities.ValInt(xpiter.Current.GetAttribute("axis", ""))
        NumSegments = CommonUtilities.ValInt(xpiter.Current.GetAttribute("segments", ""))
        NumOutputSegments = CommonUtilities.ValInt(xpiter.Current.GetAttribute("segmentsoutput", ""))
    End Sub

    Public WriteOnly Property MasterNamedSelection() As INamedSelection
        Set(ByVal value As INamedSelection)
            _MasterNamedSelection = value
        End Set
    End Property

    Public WriteOnly Property SlaveNamedSelection() As INamedSelection
        Set(ByVal value As INamedSelection)
            _SlaveNamedSelection = value
        End Set
    End Property

    ''' <summary>
    ''' Each selection that is not Nothing is replaced by the result of its CopyOfMe, not by this
    ''' instance's reference. The scalar settings, view flags and suppression state are copied as
    ''' values.
    ''' </summary>
    Public Function DeepCopy() As ISelectionProperty _
    Implements ISelectionProperty.DeepCopy
        Dim copy As New spCyclicSymmetry

        copy.NumSegments = NumSegments
        copy.Axis = Axis
        copy.NumOutputSegments = NumOutputSegments

        copy.ViewChanges = ViewChanges

        If _MasterNamedSelection IsNot Nothing Then
            copy._MasterNamedSelection = _MasterNamedSelection.CopyOfMe
        End If
        If _SlaveNamedSelection IsNot Nothing Then
            copy._SlaveNamedSelection = _SlaveNamedSelection.CopyOfMe
        End If

        If _CyclicSymmetryNodes IsNot Nothing Then
            ' Clone on an Integer array copies the element values, so later edits to either array
            ' do not reach the other.
            copy._CyclicSymmetryNodes = _CyclicSymmetryNodes.Clone()
        End If
        copy.ManagerNodeExpanded = ManagerNodeExpanded
        copy._Suppressed = _Suppressed
        Return copy
    End Function

    Public Sub WriteLimlFile( _
    ByVal Writer As Xml.XmlWriter, ByVal fileFormatVersion As LimlFormatVersion _
    ) Implements ISelectionProperty.WriteLimlFile
        ' v8 stores selection names so they can be resolved on load. A version other than v8 or v7
        ' writes nothing.
        If fileFormatVersion = LimlFormatVersion.v8 Then
            Writer.WriteStartElement(TypeName)
            If Suppressed Then
                Writer.WriteAttributeString("suppressed", "", CommonUtilities.BoolToWord(True))
            End If
            Writer.WriteAttributeString("axis", Axis)
            Writer.WriteAttributeString("segments", NumSegments)
            If NumOutputSegments > 0 Then
                Writer.WriteAttributeString("segmentsoutput", NumOutputSegments)
            End If
            Writer.WriteAttributeString("selectionmaster", "", NsNameMaster)
            Writer.WriteAttributeString("selectionslave", "", NsNameSlave)
            Writer.WriteEndElement()
        ElseIf fileFormatVersion = LimlFormatVersion.v7 Then
            ' Master node ids come first, then slave node ids, each in its own element. A
            ' selection that is not a node selection adds no elements.
            For Each master As Integer In Masters()
                Writer.WriteStartElement("cyclicmaster")
                Writer.WriteAttributeString("nid", "", master)
                Writer.WriteEndElement()
            Next
            For Each slave As Integer In Slaves()
                Writer.WriteStartElement("cyclicslave")
                Writer.WriteAttributeString("nid", "", slave)
                Writer.WriteEndElement()
            Next

            ' Unlike v8, the v7 settings element has no suppressed flag and no selection names.
            Writer.WriteStartElement(TypeName)
            Writer.WriteAttributeString("axis", Axis)
            Writer.WriteAttributeString("segments", NumSegments)
            If NumOutputSegments > 0 Then
                Writer.WriteAttributeString("segmentsoutput", NumOutputSegments)
            End If

            Writer.WriteEndElement()
        End If
    End Sub
    ''' <summary>
    ''' This provides a string for the binding to the master named selection
    ''' combo box.
    ''' </summary>
    Public ReadOnly Property NsNameMaster() As String
        Get
            ' An unset selection gives an empty name, and the v8 writer stores that empty name.
            If _MasterNamedSelection Is Nothing Then
                Return ""
            Else
                Return _MasterNamedSelection.Name
            End If
        End Get
    End Property

    ''' <summary>
    ''' This provides a string for the binding to the slave named selection
    ''' combo box.
    ''' </summary>
    Public ReadOnly Property NsNameSlave() As String
        Get
            If _SlaveNamedSelection Is Nothing Then
                Return ""
            Else
                Return _SlaveNamedSelection.Name
            End If
        End Get
    End Property
    ''' <summary>
    ''' The comparison is by reference, so only the object that was actually deleted is cleared. If
    ''' one selection is both master and slave, both fields are cleared.
    ''' </summary>
    Public Sub NamedSelectionWasDeleted( _
    ByVal deletedNamedSelection As INamedSelection _
    ) Implements ISelectionProperty.NamedSelectionWasDeleted
        If _MasterNamedSelection Is deletedNamedSelection Then
            _MasterNamedSelection = Nothing
        End If

        If _SlaveNamedSelection Is deletedNamedSelection Then
            _SlaveNamedSelection = Nothing
        End If
    End Sub

    Public ReadOnly Property DefaultName() As String Implements ISelectionProperty.DefaultName
        Get
            Return DefaultNameShared
        End Get
    End Property
    Public Shared ReadOnly Property DefaultNameShared() As String
        Get
            Return "cyclic symmetry"
        End Get
    End Property

    Public Shared ReadOnly Property TypeName() As String
        Get
            Return "cyclicsymmetry"
        End Get
    End Property

    Public Function IsUnique() As Boolean Implements ISelectionProperty.IsUnique
        Return True
    End Function
    ''' <summary>
    ''' Empty: this property adds no constraints or loads through these interface methods.
    ''' </summary>
    Public Sub ApplyConstraints( _
            ByVal model As ModelData, ByVal equations As ILoadable _
            ) Implements ISelectionProperty.ApplyConstraints
    End Sub

    Public Sub ApplyLoads( _
    ByVal model As ModelData, ByVal equations As ILoadable, ByVal loadCaseId As Integer, _
    ByVal nodalTemperatures As Double() _
    ) Implements ISelectionProperty.ApplyLoads
    End Sub


    ''' <summary>
    ''' Returns the master selection's node ids only when it is a NodeSelection. Any other selection
    ''' type, or Nothing, gives an empty list, because TypeOf on Nothing is False.
    ''' </summary>
    Private Function Masters() As List(Of Integer)
        Dim OutList As List(Of Integer)
        Dim Node As Integer

        If TypeOf _MasterNamedSelection Is NodeSelection Then
            OutList = New List(Of Integer)
            For Each Node In _MasterNamedSelection
                OutList.Add(Node)
            Next
            Return OutList
        Else
            Return New List(Of Integer)
        End If

    End Function
    ''' <summary>
    ''' Follows the same rule as Masters, applied to the slave selection.
    ''' </summary>
    Private Function Slaves() As List(Of Integer)
        Dim OutList As List(Of Integer)
        Dim Node As Integer

        If TypeOf _SlaveNamedSelection Is NodeSelection Then
            OutList = New List(Of Integer)

            For Each Node In _SlaveNamedSelection
                OutList.Add(Node)
            Next
            Return OutList
        Else
            Return New List(Of Integer)
        End If
    End Function

    ''' <summary>
    ''' For each master and slave node, writes the node's polar angle about the chosen axis into the
    ''' matching component of angles, in degrees. Acos of the first in-plane coordinate over the
    ''' in-plane radius gives 0 to 180 degrees. A negative second coordinate switches to 360 minus
    ''' that value, so results fall in the range 0 up to 360. Example for axis 3 with X = 0 and Y =
    ''' -1: radius 1, Acos(0) is 90, and Y &lt; 0 gives 270 degrees.
    ''' </summary>
    Public Sub NodeTransformAngles( _
    ByVal angles As IndexedList(Of NodeRotationAngles), _
    ByVal model As ModelData _
    )
        Dim Node As Integer
        Dim radius As Double
        Dim TotalNodes As New List(Of Integer)
        TotalNodes.AddRange(Masters)
        TotalNodes.AddRange(Slaves)

        For Each Node In TotalNodes
            Select Case Axis
                ' The angle is measured from +Y toward +Z.
                Case 1
                    radius = (model.ZGlobal(Node) ^ 2 + model.YGlobal(Node) ^ 2) ^ 0.5
                    ' If the radius is not accepted as nonzero, the node lies on the axis and has
                    ' no defined angle. Its component keeps its previous value, and Acos never
                    ' sees a division by zero.
                    If CommonUtilities.NonZero(radius) Then
                        If model.ZGlobal(Node) < 0 Then
                            angles(Node).X = 2.0! * Math.PI - Math.Acos(model.YGlobal(Node) / radius)
                        Else
                            angles(Node).X = Math.Acos(model.YGlobal(Node) / radius)
                        End If
                    End If
                ' The angle is measured from +Z toward +X.
                Case 2
                    radius = (model.XGlobal(Node) ^ 2 + model.ZGlobal(Node) ^ 2) ^ 0.5
                    If CommonUtilities.NonZero(radius) Then
                        If model.XGlobal(Node) < 0 Then
                            angles(Node).Y = 2.0! * Math.PI - Math.Acos(model.ZGlobal(Node) / radius)
                        Else
                            angles(Node).Y = Math.Acos(model.ZGlobal(Node) / radius)
                        End If
                    End If
                ' The angle is measured from +X toward +Y.
                Case 3
                    radius = (model.YGlobal(Node) ^ 2 + model.XGlobal(Node) ^ 2) ^ 0.5
                    If CommonUtilities.NonZero(radius) Then
                        If model.YGlobal(Node) < 0 Then
                            angles(Node).Z = 2.0! * Math.PI - Math.Acos(model.XGlobal(Node) / radius)
                        Else
                            angles(Node).Z = Math.Acos(model.XGlobal(Node) / radius)
                        End If
                    End If
            End Select
            'convert to degrees.
            angles(Node).X *= 180.0! / Math.PI
            ' All three components are multiplied by 180/π. This includes the two components this
            ' method never sets and the unchanged component of an on-axis node.
            angles(Node).Y *= 180.0! / Math.PI
            angles(Node).Z *= 180.0! / Math.PI
        Next
    End Sub

    Public ReadOnly Property CanWriteLimlLoads() As Boolean Implements ISelectionProperty.CanWriteLimlLoads
        Get
            Return False
        End Get
    End Property

    Public Sub AddCurrentToSelection(ByVal namedSelections As NamedSelectionCollection) Implements ISelectionProperty.AddCurrentToSelection
    End Sub

    Public Sub RemoveCurrentFromSelection(ByVal namedSelections As NamedSelectionCollection) Implements ISelectionProperty.RemoveCurrentFromSelection
    End Sub

    ''' <summary>
    ''' Is the current selection really a single valid selection.
    ''' </summary>
    Public Function SelectionModifiable() As Boolean Implements ISelectionProperty.SelectionModifiable
        Return False
    End Function

    Public Function TypeWordPlural() As String Implements ISelectionProperty.TypeWordPlural
        Return ""
    End Function

    ''' <summary>
    ''' Only selections flagged IsDirect are removed from the collection along with this property.
    ''' The fields keep their references.
    ''' </summary>
    Public Sub BeingDeleted(ByVal namedSelections As NamedSelectionCollection) Implements ISelectionProperty.BeingDeleted
        If _MasterNamedSelection IsNot Nothing AndAlso _MasterNamedSelection.IsDirect Then
            namedSelections.Delete(_MasterNamedSelection)
        End If
        If _SlaveNamedSelection IsNot Nothing AndAlso _SlaveNamedSelection.IsDirect Then
            namedSelections.Delete(_SlaveNamedSelection)
        End If
    End Sub

    Public Sub NodesOrElementsWereDeleted(ByVal namedSelections As NamedSelectionCollection) Implements ISelectionProperty.NodesOrElementsWereDeleted
        ' After nodes or elements are deleted, a direct selection that is now empty is removed
        ' from the collection and its reference cleared, so later writes give an empty name.
        If _MasterNamedSelection IsNot Nothing AndAlso _MasterNamedSelection.IsDirect AndAlso _MasterNamedSelection.IsEmpty Then
            namedSelections.Delete(_MasterNamedSelection)
            _MasterNamedSelection = Nothing
        End If

        If _SlaveNamedSelection IsNot Nothing AndAlso _SlaveNamedSelection.IsDirect AndAlso _SlaveNamedSelection.IsEmpty Then
            namedSelections.Delete(_SlaveNamedSelection)
            _SlaveNamedSelection = Nothing
        End If
    End Sub

    Public Property Suppressed() As Boolean Implements ISelectionProperty.Suppressed
        Get
            Return _Suppressed
        End Get
        Set(ByVal value As Boolean)
            ' Only a real change raises the Manager flag. Setting the same value again leaves
            ' ViewChanges untouched.
            If _Suppressed <> value Then
                ViewChanges.Manager = True
            End If
            _Suppressed = value
        End Set
    End Property

    ''' <summary>
    ''' No-op: the stored values are counts and selection references, none of which carry units.
    ''' </summary>
    Public Sub ChangeUnits(ByVal newSystem As UnitSystem, ByVal convertValues As Boolean) Implements ISelectionProperty.ChangeUnits

    End Sub

    Public Sub UpdateUnitSystem(ByVal system As UnitSystem) Implements ISelectionProperty.UpdateUnitSystem

    End Sub
End Class
