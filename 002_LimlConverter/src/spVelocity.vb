''' <summary>
''' Prescribes a velocity along one axis on every node of a named selection and stores that load.
''' The value sits in a LoadScalar of the velocity quantity, and the axis is an integer where 1, 2
''' and 3 pick the component. Objects are built blank, from a LIML element, or from a number and an
''' axis. ApplyConstraints turns the stored setting into one constraint per node, and WriteLimlFile
''' writes the attributes that the XML constructor reads back.
''' </summary>
Friend Class spVelocity
    Inherits SelectionPropertyBase

    Private ScalarValue As LoadScalar
    Private Axis As Integer = 1   ' 1 = x, 2 = y, and 3 = z
    Private ManagerNodeExpanded As Boolean

    Public Sub New(ByVal namedSelection As INamedSelection)
        MyBase.New()
        Me.ScalarValue = New LoadScalar(QuantityType.Velocity)
        Me.NamedSelection = namedSelection
    End Sub

    Public Sub New(ByVal xpiter As Xml.XPath.XPathNodeIterator, ByVal namedSelections As NamedSelectionCollection)
        MyBase.New()

        Dim NsName As String = xpiter.Current.GetAttribute("selection", "")
        ' Only the selection name is stored in the file, and it is looked up in namedSelections.
        ' That collection must therefore hold its selections before loads are read.
        Me.NamedSelection = namedSelections.GetByName(NsName)

        Me.ScalarValue = New LoadScalar(QuantityType.Velocity, xpiter, "value")

        ' The axis attribute is written by WriteLimlFile as 1, 2 or 3, and ApplyConstraints maps
        ' each of these to a velocity component.
        Me.Axis = CommonUtilities.ValInt(xpiter.Current.GetAttribute("axis", ""))
    End Sub

    Public Sub New(ByVal value As Double, ByVal axis As Integer, ByVal namedSelection As INamedSelection)
        MyBase.New()
        Me.NamedSelection = namedSelection
        Me.ScalarValue = New LoadScalar(QuantityType.Velocity, value)
        Me.Axis = axis
    End Sub

    Public Overrides Sub ApplyConstraints(ByVal model As ModelData, ByVal equations As ILoadable)
        Dim pointLoadType As PointLoad.PointLoadType
        ' Maps the stored axis to a load type. For example, Axis = 2 gives VelY, and any value
        ' outside 1 to 3 gives Invalid, which is still passed to every constraint.
        Select Case Axis
            Case 1 : pointLoadType = PointLoad.PointLoadType.VelX
            Case 2 : pointLoadType = PointLoad.PointLoadType.VelY
            Case 3 : pointLoadType = PointLoad.PointLoadType.VelZ
            Case Else : pointLoadType = PointLoad.PointLoadType.Invalid
        End Select
        ' Every node in the selection gets the same constraint, using the value in native units
        ' and without any time dependence.
        For Each node As Integer In model.NamedSelections.NodesInSelection(model, False, True, Me.NamedSelection)
            equations.ApplyConstraint(node, pointLoadType, Me.ScalarValue.NativeValueTimeless)
        Next
    End Sub

    Public Overrides Function DeepCopyDerived() As SelectionPropertyBase
        ' Built with no selection, and only the fields of this class are set here: ScalarValue is
        ' deep-copied and ViewChanges is assigned as is.
        Dim result As New spVelocity(Nothing)
        result.ViewChanges = Me.ViewChanges
        result.ScalarValue = Me.ScalarValue.DeepCopy
        result.Axis = Me.Axis
        result.ManagerNodeExpanded = Me.ManagerNodeExpanded
        Return result
    End Function

    Public Overrides ReadOnly Property DefaultName() As String
        Get
            Return spVelocity.DefaultNameShared
        End Get
    End Property

    Public Shared ReadOnly Property DefaultNameShared() As String
        Get
            Return "velocity"
        End Get
    End Property

    ''' <summary>
    ''' TypeName is the XML element name written and matched for this load, and it is distinct from
    ''' the display name "velocity".
    ''' </summary>
    Public Shared ReadOnly Property TypeName() As String
        Get
            Return "velocity2"
        End Get
    End Property

    Public Overrides Sub WriteLimlFile(ByVal Writer As System.Xml.XmlWriter, ByVal fileFormatVersion As LimlFormatVersion)
        ' No output at all is produced for format versions other than v8.
        If fileFormatVersion = LimlFormatVersion.v8 Then
            Writer.WriteStartElement(spVelocity.TypeName)
            ' The suppressed attribute is written only when the load is suppressed, so an
            ' unsuppressed load carries no such attribute.
            If Me.Suppressed Then
                Writer.WriteAttributeString("suppressed", "", CommonUtilities.BoolToWord(True))
            End If
            ' The selection and axis attributes match what the XML constructor reads back, and
            ' they are written before ScalarValue adds its own part.
            Writer.WriteAttributeString("selection", "", Me.NsName)
            Writer.WriteAttributeString("axis", CStr(Me.Axis))
            Me.ScalarValue.WriteLimlFile(Writer, "value")
            Writer.WriteEndElement()
        End If
    End Sub

    Public Overrides ReadOnly Property CanWriteLimlLoads() As Boolean
        Get
            Return True
        End Get
    End Property

    Public Overrides Sub ChangeUnits(ByVal newSystem As UnitSystem, ByVal convertValues As Boolean)
        ' Replaces ScalarValue with a new LoadScalar built from the old one for the new system,
        ' with convertValues deciding whether the number is converted. The Manager flag is raised
        ' afterwards.
        Me.ScalarValue = New LoadScalar(Me.ScalarValue, newSystem, convertValues)
        Me.ViewChanges.Manager = True
    End Sub

    ''' <summary>
    ''' Unlike ChangeUnits, this keeps the same LoadScalar object and leaves the Manager flag alone.
    ''' </summary>
    Public Overrides Sub UpdateUnitSystem(ByVal system As UnitSystem)
        Me.ScalarValue.UpdateUnitSystem(system)
    End Sub

End Class
