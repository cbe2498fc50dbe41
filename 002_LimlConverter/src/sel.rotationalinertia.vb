' Attaches a rotational inertia of one magnitude to the nodes of a named selection, about one axis
' numbered 1 to 3 for x, y and z. v8 output keeps the selection name, the axis number and the
' LoadScalar value in one rotationalinertia element. v7 output expands the selection into one
' element per node, with the axis encoded in the element name. The XML constructor reads the same
' selection, axis and value attributes that WriteLimlFile writes.
#Region " Imports "

Imports System.Xml

#End Region

Class spRotationalInertia : Inherits SelectionPropertyBase
#Region " Fields "

    Dim ScalarValue As LoadScalar
    ''' <summary>
    ''' Defaults to 1, which is the x axis in the v7 element names, for instances built without an
    ''' explicit axis.
    ''' </summary>
    Dim Axis As Integer = 1
    Private ManagerNodeExpanded As Boolean

#End Region

#Region " Constructors "

    Sub New(ByVal namedSelection As INamedSelection)
        MyBase.New()
        Me.ScalarValue = New LoadScalar(QuantityType.RotationalInertia)
        Me.NamedSelection = namedSelection
    End Sub
    Sub New(ByVal magnitude As Double, ByVal axis As Integer, ByVal namedSelection As INamedSelection)
        MyBase.New()

        Me.ScalarValue = New LoadScalar(QuantityType.RotationalInertia, magnitude)
        Me.Axis = axis

        Me.NamedSelection = namedSelection
    End Sub
    Sub New(ByVal xpiter As System.Xml.XPath.XPathNodeIterator, ByVal namedSelections As NamedSelectionCollection)
        MyBase.New()

        Dim sel As String
        sel = xpiter.Current.GetAttribute("selection", "")
        Me.NamedSelection = namedSelections.GetByName(sel)

        Me.ScalarValue = New LoadScalar(QuantityType.RotationalInertia, xpiter, "value")
        ' ValInt converts the axis attribute text, and the resulting number picks the v7 element
        ' name when writing.
        Me.Axis = ValInt(xpiter.Current.GetAttribute("axis", ""))
    End Sub

#End Region

#Region " Methods "

    Public Overrides Function DeepCopyDerived() As SelectionPropertyBase
        ' Builds the copy with no named selection; the scalar, the axis, the expanded flag and
        ' ViewChanges are the only state set here.
        Dim newItem As New spRotationalInertia(CType(Nothing, INamedSelection))
        newItem.ViewChanges = Me.ViewChanges

        newItem.ScalarValue = Me.ScalarValue.DeepCopy
        newItem.Axis = Me.Axis
        newItem.ManagerNodeExpanded = Me.ManagerNodeExpanded
        Return newItem
    End Function
    Public Overrides Sub WriteLimlFile(ByVal Writer As System.Xml.XmlWriter, ByVal fileFormatVersion As LimlFormatVersion)
        If fileFormatVersion = LimlFormatVersion.v8 Then
            Writer.WriteStartElement(TypeName)
            If Me.Suppressed Then Writer.WriteAttributeString("suppressed", "", BoolToWord(True))
            Writer.WriteAttributeString("selection", "", NsName)
            Writer.WriteAttributeString("axis", Me.Axis)
            Me.ScalarValue.WriteLimlFile(Writer, "value")
            Writer.WriteEndElement() 'rotationalInertia
        ElseIf fileFormatVersion = LimlFormatVersion.v7 AndAlso Me.NamedSelection IsNot Nothing Then
            ' Enumerating the named selection itself yields node ids, and each one is written as
            ' its own element with the native timeless value.
            For Each nid As Integer In Me.NamedSelection
                Select Case Me.Axis
                    Case 1 : Writer.WriteStartElement("rotationalinertiax")
                    Case 2 : Writer.WriteStartElement("rotationalinertiay")
                    Case 3 : Writer.WriteStartElement("rotationalinertiaz")
                End Select
                Writer.WriteAttributeString("nid", "", nid)
                Writer.WriteAttributeString("value", "", Me.ScalarValue.NativeValueTimeless)
                Writer.WriteEndElement() ' rotationalInertia
            Next
        End If
    End Sub
    ''' <summary>
    ''' Replaces the scalar with one in newSystem, converting the number only when convertValues is
    ''' True; the axis is not touched, and the manager view is flagged as changed.
    ''' </summary>
    Public Overrides Sub ChangeUnits(ByVal newSystem As UnitSystem, ByVal convertValues As Boolean)
        ' Convert the load
        Me.ScalarValue = New LoadScalar(Me.ScalarValue, newSystem, convertValues)
        Me.ViewChanges.Manager = True
    End Sub
    Public Overrides Sub UpdateUnitSystem(ByVal system As UnitSystem)
        Me.ScalarValue.UpdateUnitSystem(system)
    End Sub

#End Region

#Region " Properties "

    Public Overrides ReadOnly Property DefaultName() As String
        Get
            Return DefaultNameShared
        End Get
    End Property
    Public Shared ReadOnly Property DefaultNameShared() As String
        Get
            Return "rotational inertia"
        End Get
    End Property
    Public Shared ReadOnly Property TypeName() As String
        Get
            Return "rotationalinertia"
        End Get
    End Property
    Public Overrides ReadOnly Property CanWriteLimlLoads() As Boolean
        Get
            Return False
        End Get
    End Property

#End Region

End Class
