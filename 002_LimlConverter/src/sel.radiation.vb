' Models a radiation boundary condition on a named selection of element faces, with an ambient
' temperature and a dimensionless emissivity. For v8 files it writes one radiationbc element that
' refers to the selection by name. For v7 it expands the selection into one radiation element per
' face. When loads are applied, the radiation on each face is linearized around the average of its
' nodal temperatures and passed to ElementMatrices.ApplyRobinBoundary as a Robin condition, so the
' result depends on the nodal temperatures the caller supplies.
#Region " Imports "

Imports System.Xml

#End Region

Class spRadiation : Inherits SelectionPropertyBase
#Region " Fields "

    Dim AmbientTemperature As LoadScalar
    Dim Emissivity As LoadScalar
    Dim ManagerNodeExpanded As Boolean

#End Region

#Region " Constructors "

    Sub New(ByVal namedSelection As INamedSelection)
        MyBase.New()
        Me.AmbientTemperature = New LoadScalar(QuantityType.Temperature)
        Me.Emissivity = New LoadScalar(QuantityType.Dimensionless)
        Me.NamedSelection = namedSelection
    End Sub
    Sub New(ByVal xpiter As XPath.XPathNodeIterator, ByVal namedSelections As NamedSelectionCollection)
        MyBase.New()

        Dim sel As String
        sel = xpiter.Current.GetAttribute("selection", "")
        ' The selection is looked up by the name in the selection attribute, so the collection
        ' needs to hold the file's named selections already.
        Me.NamedSelection = namedSelections.GetByName(sel)

        Me.AmbientTemperature = New LoadScalar(QuantityType.Temperature, xpiter, "ambienttemp")
        Me.Emissivity = New LoadScalar(QuantityType.Dimensionless, xpiter, "emissivity")
    End Sub
    Sub New(ByVal ambientTemp As Double, ByVal emissivity As Double, ByVal namedSelection As INamedSelection)
        MyBase.New()
        Me.NamedSelection = namedSelection
        Me.AmbientTemperature = New LoadScalar(QuantityType.Temperature, ambientTemp)
        Me.Emissivity = New LoadScalar(QuantityType.Dimensionless, emissivity)
    End Sub

#End Region

#Region " Methods "

    Public Overrides Function DeepCopyDerived() As SelectionPropertyBase
        ' Creates the copy without a named selection; only ViewChanges, the two scalars and the
        ' expanded flag are carried over here.
        Dim newItem As New spRadiation(CType(Nothing, INamedSelection))
        newItem.ViewChanges = Me.ViewChanges

        newItem.AmbientTemperature = Me.AmbientTemperature.DeepCopy
        newItem.Emissivity = Me.Emissivity.DeepCopy
        newItem.ManagerNodeExpanded = Me.ManagerNodeExpanded
        Return newItem
    End Function
    Public Overrides Sub WriteLimlFile(ByVal Writer As System.Xml.XmlWriter, ByVal fileFormatVersion As LimlFormatVersion)
        If fileFormatVersion = LimlFormatVersion.v8 Then
            Writer.WriteStartElement(TypeName)
            If Me.Suppressed Then Writer.WriteAttributeString("suppressed", "", BoolToWord(True))
            Writer.WriteAttributeString("selection", "", NsName)
            Me.AmbientTemperature.WriteLimlFile(Writer, "ambienttemp")
            Me.Emissivity.WriteLimlFile(Writer, "emissivity")
            Writer.WriteEndElement() 'radiation
        ElseIf fileFormatVersion = LimlFormatVersion.v7 AndAlso Me.NamedSelection IsNot Nothing Then
            For Each face As AFace In Me.NamedSelection.Faces
                Writer.WriteStartElement("radiation")
                Writer.WriteAttributeString("eid", "", face.ElemID)
                Writer.WriteAttributeString("faceid", "", face.FaceID)
                ' The ambient temperature is written as its native timeless value minus
                ' CelsiusOffset, while v8 keeps the full LoadScalar form.
                Writer.WriteAttributeString("ambienttemp", "", Me.AmbientTemperature.NativeValueTimeless - CelsiusOffset)
                Writer.WriteAttributeString("emissivity", "", Me.Emissivity.NativeValueTimeless)
                Writer.WriteEndElement() 'radiation
            Next
        End If
    End Sub
    Private Sub Apply(ByVal model As ModelData, ByVal equations As ILoadable, ByVal loadCaseId As Integer, ByVal nodalTemperatures() As Double, ByVal ambientTemp As Double, ByVal emissivity2 As Double)
        Dim Stefan As Double '  Stefan-Boltzmann constant
        Dim robinC0 As Double
        Dim robinC1 As Double
        Dim elem As ElementWrapper

        Dim totalTemp As Double ' used for calcing avg of all nodes on face

        ' Without nodal temperatures the radiation is not applied at all, because the
        ' linearization needs a face temperature.
        If nodalTemperatures IsNot Nothing Then
            For Each face As AFace In model.NamedSelections.FacesInSelection(Me.NamedSelection)
                elem = model.element(face.ElemID)

                ' Get the average temperature for the face
                Select Case model.AnalysisType
                    Case AnalysisTypeType.ThermalSteady3D, AnalysisTypeType.ThermalTransient3D
                        totalTemp = 0
                        ' Averages the face's node temperatures: FaceAnyNode maps the i-th face
                        ' node to a node of the element, and elem(...) turns that into the index
                        ' used in nodalTemperatures. For example, nodes at 300, 310, 320 and 330
                        ' average to 315.
                        For i As Integer = 1 To elem.NumFaceNodes(face.FaceID)
                            totalTemp += nodalTemperatures(elem(elem.FaceAnyNode(i, face.FaceID)))
                        Next
                        totalTemp /= elem.NumFaceNodes(face.FaceID)
                End Select

                ' Calculate Robin BC's for the linearized radiation boundary condition
                Stefan = 5.670373 * 10 ^ -8
                ' The radiation flux σε(T⁴ − Ta⁴) factors as σε(T² + Ta²)(T + Ta)(T − Ta), so
                ' robinC0·T + robinC1 reproduces it, with robinC0 evaluated at the current face
                ' temperature. With T = 315, Ta = 295 and ε = 0.8, robinC0 is about 5.154 and
                ' robinC1 about −1520.4.
                robinC0 = Stefan * emissivity2 * (totalTemp ^ 2 + ambientTemp ^ 2) * (totalTemp + ambientTemp)
                robinC1 = -robinC0 * ambientTemp

                ' Apply the Robin BC
                ElementMatrices.ApplyRobinBoundary(model, equations, PointLoad.PointLoadType.HeatFlux, elem, elem.Material, robinC0, robinC1, face.FaceID)
            Next
        End If
    End Sub
    ''' <summary>
    ''' Hands Apply the native timeless ambient temperature and emissivity.
    ''' </summary>
    Public Overrides Sub ApplyLoads(ByVal model As ModelData, ByVal equations As ILoadable, ByVal loadCaseId As Integer, ByVal nodalTemperatures() As Double)
        Apply(model, equations, loadCaseId, nodalTemperatures, Me.AmbientTemperature.NativeValueTimeless, Me.Emissivity.NativeValueTimeless)
    End Sub
    Public Overrides Sub ChangeUnits(ByVal newSystem As UnitSystem, ByVal convertValues As Boolean)
        ' Convert the load
        Me.AmbientTemperature = New LoadScalar(Me.AmbientTemperature, newSystem, convertValues)
        Me.Emissivity = New LoadScalar(Me.Emissivity, newSystem, convertValues)
        Me.ViewChanges.Manager = True
    End Sub
    Public Overrides Sub UpdateUnitSystem(ByVal system As UnitSystem)
        Me.AmbientTemperature.UpdateUnitSystem(system)
        Me.Emissivity.UpdateUnitSystem(system)
    End Sub
    ''' <summary>
    ''' Builds a new dimensionless scalar from the scaled native timeless emissivity; for example,
    ''' 0.8 with a factor of 0.5 becomes 0.4.
    ''' </summary>
    Sub AdjustEmissivities(ByVal factor As Double)
        Me.Emissivity = New LoadScalar(QuantityType.Dimensionless, Me.Emissivity.NativeValueTimeless * factor)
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
            Return "radiation"
        End Get
    End Property
    Public Shared ReadOnly Property TypeName() As String
        Get
            Return "radiationbc"
        End Get
    End Property
    Public Overrides ReadOnly Property CanWriteLimlLoads() As Boolean
        Get
            Return False
        End Get
    End Property

#End Region

End Class
