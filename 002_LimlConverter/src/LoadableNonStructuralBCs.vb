' Defines six load and boundary-condition properties: acceleration, centrifugal, charge,
' compression-only support, convection and current. Each can be read from LIML XML, written back,
' deep copied, converted between unit systems and, for most of them, applied to the finite-element
' equations. Most classes wrap their magnitudes in LoadScalar or LoadVector objects. Their XML
' constructors resolve the target region from the "selection" attribute against the supplied
' NamedSelectionCollection. ApplyLoads reads the native timeless value and spreads it over the
' selection's elements, faces or nodes through ElementMatrices or ILoadable.ApplyLoad. ChangeUnits
' rebuilds the value objects and sets ViewChanges.Manager, while UpdateUnitSystem adjusts them in
' place.
Imports System.Xml

Friend Class spAcceleration
    Inherits SelectionPropertyBase


    ''' <summary>
    ''' Acceleration magnitude; ApplyLoads reads its NativeValueTimeless, and only the v8 writer
    ''' serialises it under the "value" name.
    ''' </summary>
    Private ScalarValue As LoadScalar
    Private ManagerNodeExpanded As Boolean

    Public Sub New(ByVal selection As INamedSelection)
        ScalarValue = New LoadScalar(QuantityType.Acceleration)
        NamedSelection = selection
    End Sub

    ''' <summary>
    ''' The selection is looked up by the name in the "selection" attribute. The scalar is read from
    ''' the same XML node under the "value" name, so both must sit on the current element.
    ''' </summary>
    Public Sub New(ByVal xpiter As XPath.XPathNodeIterator, ByVal namedSelections As NamedSelectionCollection)

        Dim selectionName As String = xpiter.Current.GetAttribute("selection", "")
        NamedSelection = namedSelections.GetByName(selectionName)
        ScalarValue = New LoadScalar(QuantityType.Acceleration, xpiter, "value")

    End Sub


    ''' <summary>
    ''' The copy is built with no selection and then given a DeepCopy of the scalar, so later edits
    ''' to the copy's value leave this instance untouched; NamedSelection is not assigned here.
    ''' </summary>
    Public Overrides Function DeepCopyDerived() As SelectionPropertyBase
        Dim retbl As New spAcceleration(Nothing)
        retbl.ViewChanges = ViewChanges
        retbl.ScalarValue = ScalarValue.DeepCopy
        retbl.ManagerNodeExpanded = ManagerNodeExpanded
        Return retbl
    End Function

    Public Overrides ReadOnly Property DefaultName() As String
        Get
            Return DefaultNameShared
        End Get
    End Property

    Public Shared ReadOnly Property DefaultNameShared() As String
        Get
            Return "accelerationXX"
        End Get
    End Property

    Public Shared ReadOnly Property TypeName() As String
        Get
            Return "accelerationXX" 'not yet defined
        End Get
    End Property

    ''' <summary>
    ''' Only the v8 format produces output. Every other version returns before any element is
    ''' opened, so the closing WriteEndElement is never reached without a matching start.
    ''' </summary>
    Public Overrides Sub WriteLimlFile(ByVal Writer As Xml.XmlWriter, ByVal fileFormatVersion As LimlFormatVersion)


        If fileFormatVersion = LimlFormatVersion.v8 Then
            Writer.WriteStartElement(TypeName)
        Else
            Exit Sub 'accelleration can't be written in v7
        End If
        ' The suppressed attribute is written only when true; its absence therefore means not
        ' suppressed.
        If Suppressed Then
            Writer.WriteAttributeString("suppressed", "", BoolToWord(True))
        End If


        Writer.WriteAttributeString("selection", "", NsName)
        ScalarValue.WriteLimlFile(Writer, "value")


        Writer.WriteEndElement()

    End Sub

    ''' <summary>
    ''' Each face of the selection gets a Robin-type boundary call with a zero coefficient and the
    ''' negated acceleration as the following argument. For example, an acceleration of 9.8 is
    ''' passed as -9.8 on every face, and the value is not divided by the selection's area.
    ''' </summary>
    Private Sub ApplyToSelection(ByVal model As ModelData, ByVal equations As ILoadable, ByVal loadCaseId As Integer, ByVal acceleration As Double)

        For Each face As AFace In model.NamedSelections.FacesInSelection(NamedSelection)
            ElementMatrices.ApplyRobinBoundary(model, equations, PointLoad.PointLoadType.MaxTypes, model.Element(face.ElemID), model.Element(face.ElemID).Material, 0, -acceleration, face.FaceID)

        Next

    End Sub

    ''' <summary>
    ''' Temperatures and the load case id play no part in the result; only the timeless native value
    ''' reaches ApplyToSelection.
    ''' </summary>
    Public Overrides Sub ApplyLoads(ByVal model As ModelData, ByVal equations As ILoadable, ByVal loadCaseId As Integer, ByVal nodalTemperatures() As Double)
        ApplyToSelection(model, equations, loadCaseId, ScalarValue.NativeValueTimeless)
    End Sub

    Public Overrides ReadOnly Property CanWriteLimlLoads() As Boolean
        Get
            Return False
        End Get
    End Property

    ''' <summary>
    ''' A new LoadScalar is built from the old one in the new system, converting the number only
    ''' when convertValues is set. The manager view is then flagged so it refreshes.
    ''' </summary>
    Public Overrides Sub ChangeUnits(ByVal newSystem As UnitSystem, ByVal convertValues As Boolean)
        ScalarValue = New LoadScalar(ScalarValue, newSystem, convertValues)

        ViewChanges.Manager = True

    End Sub

    Public Overrides Sub UpdateUnitSystem(ByVal system As UnitSystem)
        ScalarValue.UpdateUnitSystem(system)
    End Sub
End Class

Friend Class spCentrifugal
    Inherits SelectionlessPropertyBase


    ''' <summary>
    ''' A single angular-velocity vector for the whole model; there is no selection, since this
    ''' class derives from SelectionlessPropertyBase.
    ''' </summary>
    Private AngularVelocity As LoadVector
    Private ManagerNodeExpanded As Boolean

    Public Sub New()
        AngularVelocity = New LoadVector(QuantityType.AngularVelocity, False)
    End Sub

    ''' <summary>
    ''' If the node has no "angularvelocity" child, AngularVelocity stays Nothing. MoveToParent
    ''' returns the navigator to the centrifugal element so the caller keeps its position.
    ''' </summary>
    Public Sub New(ByVal xpiter As XPath.XPathNodeIterator)
        If xpiter.Current.MoveToChild("angularvelocity", "") Then
            AngularVelocity = New LoadVector(QuantityType.AngularVelocity, xpiter, False)
            xpiter.Current.MoveToParent()
        End If
    End Sub

    Public Sub New(ByVal AngVelX As Double, ByVal AngVelY As Double, ByVal AngVelZ As Double)
        AngularVelocity = New LoadVector(QuantityType.AngularVelocity, AngVelX, AngVelY, AngVelZ, False)
    End Sub

    'centrifugal acts everywhere & should be unique

    Public Overrides Function DeepCopyDerived() As SelectionlessPropertyBase
        ' Only the vector and the expansion flag are carried over; ViewChanges is not assigned in
        ' this copy.
        Dim retbl As New spCentrifugal()
        retbl.AngularVelocity = AngularVelocity.DeepCopy
        retbl.ManagerNodeExpanded = ManagerNodeExpanded
        Return retbl
    End Function

    Public Overrides ReadOnly Property DefaultName() As String
        Get
            Return DefaultNameShared
        End Get
    End Property

    Public Shared ReadOnly Property DefaultNameShared() As String
        Get
            Return "centrifugal force"
        End Get
    End Property

    Public Shared ReadOnly Property TypeName() As String
        Get
            Return "centrifugal"
        End Get
    End Property

    ''' <summary>
    ''' Picks the first component that NonZero accepts, in X, Y, Z order, as 1, 2 or 3. For (0, 5,
    ''' 3) the result is 2, and for an all-zero vector the result is 3.
    ''' </summary>
    Private ReadOnly Property Axis() As Integer
        Get

            If NonZero(AngularVelocity.nativeXtimeless) Then
                Return 1
            ElseIf NonZero(AngularVelocity.nativeYtimeless) Then
                Return 2
            Else
                Return 3
            End If


        End Get
    End Property

    ''' <summary>
    ''' Returns the component chosen by the same X, Y, Z order as Axis, keeping its sign. For (0,
    ''' -5, 3) it returns -5, the Z value is dropped, and an all-zero vector gives 0.
    ''' </summary>
    Private ReadOnly Property SignedMagnitude() As Double
        Get
            If NonZero(AngularVelocity.nativeXtimeless) Then
                Return AngularVelocity.nativeXtimeless
            ElseIf NonZero(AngularVelocity.nativeYtimeless) Then
                Return AngularVelocity.nativeYtimeless
            ElseIf NonZero(AngularVelocity.nativeZtimeless) Then
                Return AngularVelocity.nativeZtimeless
            Else
                Return 0.0R
            End If
        End Get
    End Property

    Public Overrides Function IsUnique() As Boolean
        Return True
    End Function

    ''' <summary>
    ''' v7 holds a single axis and signed speed, so any further non-zero components are lost there.
    ''' v8 writes the full vector as a child element, and any other format writes nothing.
    ''' </summary>
    Public Overrides Sub WriteLimlFile(ByVal Writer As Xml.XmlWriter, ByVal fileFormatVersion As LimlFormatVersion)

        Select Case fileFormatVersion

            Case LimlFormatVersion.v7
                Writer.WriteStartElement("centrifugal")
                ' In v7, (0, -5, 3) becomes axis="2" and angularvelocity="-5".
                Writer.WriteAttributeString("axis", CStr(Axis))
                Writer.WriteAttributeString("angularvelocity", "", CStr(SignedMagnitude))
                Writer.WriteEndElement()


            Case LimlFormatVersion.v8
                Writer.WriteStartElement("centrifugal")

                If Suppressed Then
                    Writer.WriteAttributeString("suppressed", "", BoolToWord(True))
                End If


                ' The vector's own writer fills the child element, which must be closed before the
                ' centrifugal element.
                Writer.WriteStartElement("angularvelocity")
                AngularVelocity.WriteLimlFile(Writer)

                Writer.WriteEndElement() 'angularVelocity
                Writer.WriteEndElement() 'centrifugal

        End Select


    End Sub

    Public Overrides Sub ChangeUnits(ByVal newSystem As UnitSystem, ByVal convertValues As Boolean)
        AngularVelocity = New LoadVector(AngularVelocity, newSystem, convertValues)
        ViewChanges.Manager = True
    End Sub

    Public Overrides Sub UpdateUnitSystem(ByVal system As UnitSystem)
        AngularVelocity.UpdateUnitSystem(system)
    End Sub

End Class


Friend Class spCharge
    Inherits SelectionPropertyBase

    ''' <summary>
    ''' Total charge for the selection; ApplyLoads divides it over volume, area or node count,
    ''' whichever is first non-zero.
    ''' </summary>
    Private ScalarValue As LoadScalar
    Private ManagerNodeExpanded As Boolean

    Public Sub New(ByVal selection As INamedSelection)
        ScalarValue = New LoadScalar(QuantityType.Charge)
        NamedSelection = selection
    End Sub

    Public Sub New(ByVal xpiter As XPath.XPathNodeIterator, ByVal namedSelections As NamedSelectionCollection)

        Dim selectionName As String = xpiter.Current.GetAttribute("selection", "")
        NamedSelection = namedSelections.GetByName(selectionName)
        ScalarValue = New LoadScalar(QuantityType.Charge, xpiter, "value")
    End Sub

    ''' <summary>
    ''' Builds the charge directly from a number in the given selection; the unit system is whatever
    ''' LoadScalar's constructor assigns.
    ''' </summary>
    Public Sub New(ByVal value As Double, ByVal selection As INamedSelection)
        NamedSelection = selection
        ScalarValue = New LoadScalar(QuantityType.Charge, value)

    End Sub


    ''' <summary>
    ''' The charge is spread in three tiers. It goes over element volume if the selection has any,
    ''' otherwise over face area, otherwise evenly over nodes. Each later tier runs only when the
    ''' earlier totals are exactly zero.
    ''' </summary>
    Public Overrides Sub ApplyLoads(ByVal Model As ModelData, ByVal equations As ILoadable, ByVal loadCaseId As Integer, ByVal nodalTemperatures() As Double)

        Dim totalInModelAreaFaces As Double
        Dim totalVolume As Double = 0

        'first, total the volume
        For Each entity As Integer In Model.NamedSelections.ElementsInSelection(Model, False, False, NamedSelection)
            totalVolume += Model.ElementVolume(entity, False)
        Next

        'then, apply the element loads
        For Each entity As Integer In Model.NamedSelections.ElementsInSelection(Model, False, False, NamedSelection)
            ElementMatrices.Apply1DofBodyLoad(Model, equations, PointLoad.PointLoadType.PointCharge, ScalarValue.NativeValueTimeless / totalVolume, entity)
        Next

        totalInModelAreaFaces = 0
        ' The face tier runs only when no volume was found. A charge of 6 over faces of total area
        ' 3 passes -2 as the Robin term with a zero coefficient.
        If totalVolume = 0.0R Then
            'next, total the area
            For Each face As AFace In Model.NamedSelections.FacesInSelection(NamedSelection)
                totalInModelAreaFaces += Model.Element(face.ElemID).AreaOfFace(face.FaceID, Model.IsAxisymmetric)
            Next

            'then, apply the face loads -
            'no doubling required
            For Each face As AFace In Model.NamedSelections.FacesInSelection(NamedSelection)
                ElementMatrices.ApplyRobinBoundary(Model, equations, PointLoad.PointLoadType.PointCharge, Model.Element(face.ElemID), Model.Element(face.ElemID).Material, 0, -ScalarValue.NativeValueTimeless / totalInModelAreaFaces, face.FaceID)
            Next
        End If


        If totalInModelAreaFaces = 0.0 And totalVolume = 0.0R Then
            ' Added 2/19/09 to handle applied loads on 2D surface elements (i.e. APDL: SHELL281, PLANE223) 
            Dim cnt As Integer = 0
            ' The nodes are counted in a separate first pass because the enumeration gives no
            ' count. A charge of 10 on 4 nodes then applies 2.5 to each through
            ' ILoadable.ApplyLoad for this load case.
            For Each nodeId As Integer In Model.NamedSelections.NodesInSelection(Model, False, False, NamedSelection)
                cnt += 1
            Next
            For Each nodeId As Integer In Model.NamedSelections.NodesInSelection(Model, False, False, NamedSelection)

                equations.ApplyLoad(nodeId, PointLoad.PointLoadType.PointCharge, ScalarValue.NativeValueTimeless / cnt, loadCaseId)
            Next
        End If

    End Sub


    ''' <summary>
    ''' The copy gets a DeepCopy of the charge scalar, so the two objects hold separate values; the
    ''' selection is not set by this method.
    ''' </summary>
    Public Overrides Function DeepCopyDerived() As SelectionPropertyBase
        Dim retbl As New spCharge(Nothing)
        retbl.ViewChanges = ViewChanges
        retbl.ScalarValue = ScalarValue.DeepCopy
        retbl.ManagerNodeExpanded = ManagerNodeExpanded
        Return retbl
    End Function

    Public Overrides ReadOnly Property DefaultName() As String
        Get
            Return DefaultNameShared
        End Get
    End Property

    Public Shared ReadOnly Property DefaultNameShared() As String
        Get
            Return "charge"
        End Get
    End Property

    Public Shared ReadOnly Property TypeName() As String
        Get
            Return "electriccharge" 'not yet defined
        End Get
    End Property

    ''' <summary>
    ''' Only the v8 format writes anything, as one element holding the suppressed flag, the
    ''' selection name and the charge value.
    ''' </summary>
    Public Overrides Sub WriteLimlFile(ByVal Writer As Xml.XmlWriter, ByVal fileFormatVersion As LimlFormatVersion)

        If fileFormatVersion = LimlFormatVersion.v8 Then
            Writer.WriteStartElement(TypeName)
            If Suppressed Then
                Writer.WriteAttributeString("suppressed", "", BoolToWord(True))
            End If
            Writer.WriteAttributeString("selection", "", NsName)
            ScalarValue.WriteLimlFile(Writer, "value")
            Writer.WriteEndElement()
        End If
    End Sub

    Public Overrides ReadOnly Property CanWriteLimlLoads() As Boolean
        Get
            Return True
        End Get
    End Property

    Public Overrides Sub ChangeUnits(ByVal newSystem As UnitSystem, ByVal convertValues As Boolean)
        ScalarValue = New LoadScalar(ScalarValue, newSystem, convertValues)

        ViewChanges.Manager = True

    End Sub

    Public Overrides Sub UpdateUnitSystem(ByVal system As UnitSystem)
        ScalarValue.UpdateUnitSystem(system)
    End Sub


End Class


Friend Class spCompressionOnlySupport
    Inherits SelectionPropertyBase

    Private ManagerNodeExpanded As Boolean
    ''' <summary>
    ''' Declared but not read or written anywhere in this class.
    ''' </summary>
    Private ActiveConstraints As Dictionary(Of Integer, Boolean)

    Public Sub New(ByVal selection As INamedSelection)
        NamedSelection = selection
    End Sub


    ''' <summary>
    ''' Apart from the selection lookup, nothing is read from XML: the support has no magnitude. The
    ''' manager view is flagged as changed.
    ''' </summary>
    Public Sub New(ByVal xpiter As XPath.XPathNodeIterator, ByVal namedSelections As NamedSelectionCollection)

        Dim selectionName As String = xpiter.Current.GetAttribute("selection", "")
        NamedSelection = namedSelections.GetByName(selectionName)
        ViewChanges.Manager = True

    End Sub

    Public Overrides Function DeepCopyDerived() As SelectionPropertyBase
        Dim retbl As New spCompressionOnlySupport(Nothing)
        retbl.ViewChanges = ViewChanges
        retbl.ManagerNodeExpanded = ManagerNodeExpanded
        Return retbl
    End Function


    Public Overrides ReadOnly Property DefaultName() As String
        Get
            Return DefaultNameShared
        End Get
    End Property

    Public Shared ReadOnly Property DefaultNameShared() As String
        Get
            Return "compression only support"
        End Get
    End Property

    Public Shared ReadOnly Property TypeName() As String
        Get
            Return "compressiononly"
        End Get
    End Property


    ''' <summary>
    ''' Written only for v8, as an element carrying the optional suppressed flag and the selection
    ''' name.
    ''' </summary>
    Public Overrides Sub WriteLimlFile(ByVal Writer As XmlWriter, ByVal fileFormatVersion As LimlFormatVersion)

        If fileFormatVersion = LimlFormatVersion.v8 Then
            Writer.WriteStartElement(TypeName)
            If Suppressed Then
                Writer.WriteAttributeString("suppressed", "", BoolToWord(True))
            End If
            Writer.WriteAttributeString("selection", "", NsName)
            Writer.WriteEndElement()
        End If
    End Sub


    Public Overrides ReadOnly Property CanWriteLimlLoads() As Boolean
        Get
            Return False
        End Get
    End Property

    ''' <summary>
    ''' There is no quantity to convert, so both unit hooks are empty.
    ''' </summary>
    Public Overrides Sub ChangeUnits(ByVal newSystem As UnitSystem, ByVal convertValues As Boolean)

    End Sub

    Public Overrides Sub UpdateUnitSystem(ByVal system As UnitSystem)

    End Sub
End Class


Friend Class spConvection
    Inherits SelectionPropertyBase


    ''' <summary>
    ''' Ambient temperature, written as "ambienttemp"; in the v7 writer it can be shifted by
    ''' CelsiusOffset.
    ''' </summary>
    Private AmbientTemperature As LoadScalar
    ''' <summary>
    ''' Film coefficient, typed as heat flux per unit temperature and written as "coefficient".
    ''' </summary>
    Private HeatTransferCoefficient As LoadScalar
    Private ManagerNodeExpanded As Boolean

    Public Sub New(ByVal selection As INamedSelection)
        AmbientTemperature = New LoadScalar(QuantityType.Temperature)
        HeatTransferCoefficient = New LoadScalar(QuantityType.HeatFluxPerUnitTemperature)
        NamedSelection = selection
    End Sub


    ''' <summary>
    ''' Both scalars are read from the current element under the same attribute names that
    ''' WriteLimlFile uses for v8, so a file written here reads back the same way.
    ''' </summary>
    Public Sub New(ByVal xpiter As XPath.XPathNodeIterator, ByVal namedSelections As NamedSelectionCollection)
        Dim selectionName As String = xpiter.Current.GetAttribute("selection", "")
        NamedSelection = namedSelections.GetByName(selectionName)
        AmbientTemperature = New LoadScalar(QuantityType.Temperature, xpiter, "ambienttemp")
        HeatTransferCoefficient = New LoadScalar(QuantityType.HeatFluxPerUnitTemperature, xpiter, "coefficient")
    End Sub

    Public Sub New(ByVal ambientTemp As Double, ByVal heatTransferCoeff As Double, ByVal selection As INamedSelection)
        NamedSelection = selection
        AmbientTemperature = New LoadScalar(QuantityType.Temperature, ambientTemp)
        HeatTransferCoefficient = New LoadScalar(QuantityType.HeatFluxPerUnitTemperature, heatTransferCoeff)
    End Sub


    Public Overrides Function DeepCopyDerived() As SelectionPropertyBase

        Dim retbl As New spConvection(Nothing)
        retbl.ViewChanges = ViewChanges
        retbl.AmbientTemperature = AmbientTemperature.DeepCopy
        retbl.HeatTransferCoefficient = HeatTransferCoefficient.DeepCopy
        retbl.ManagerNodeExpanded = ManagerNodeExpanded
        Return retbl
    End Function

    Public Overrides Sub WriteLimlFile(ByVal Writer As Xml.XmlWriter, ByVal fileFormatVersion As LimlFormatVersion)


        If fileFormatVersion = LimlFormatVersion.v8 Then
            Writer.WriteStartElement(TypeName)
            If Suppressed Then
                Writer.WriteAttributeString("suppressed", "", BoolToWord(True))
            End If
            Writer.WriteAttributeString("selection", "", NsName)
            AmbientTemperature.WriteLimlFile(Writer, "ambienttemp")
            HeatTransferCoefficient.WriteLimlFile(Writer, "coefficient")
            Writer.WriteEndElement()

        End If

    End Sub


    ''' <summary>
    ''' v7 has no named selections, so one "convection" element is emitted per face, with its
    ''' element and face ids. With convertTemperatures set, the native ambient temperature is
    ''' written less CelsiusOffset. A selection of Nothing writes nothing.
    ''' </summary>
    Public Sub WriteLimlFileV7(ByVal Writer As Xml.XmlWriter, ByVal convertTemperatures As Boolean)

        If NamedSelection IsNot Nothing Then
            'in v7, faces were written specifically
            'V8 has converted these "hard entities" to named selections
            For Each face As AFace In NamedSelection.Faces
                Writer.WriteStartElement("convection")
                Writer.WriteAttributeString("eid", "", CStr(face.ElemID))
                Writer.WriteAttributeString("faceid", "", CStr(face.FaceID))
                If convertTemperatures Then
                    Writer.WriteAttributeString("ambienttemp", "", CStr(AmbientTemperature.NativeValueTimeless - CelsiusOffset))
                Else
                    Writer.WriteAttributeString("ambienttemp", "", CStr(AmbientTemperature.NativeValueTimeless))
                End If

                Writer.WriteAttributeString("coefficient", "", CStr(HeatTransferCoefficient.NativeValueTimeless))
                Writer.WriteEndElement()
            Next
        End If
    End Sub



    ''' <summary>
    ''' Each face gets a Robin boundary with the coefficient h and the term -h times the ambient
    ''' temperature. For h = 10 and 300 ambient, that is coefficient 10 and term -3000. Unlike
    ''' charge and current, nothing is divided by area.
    ''' </summary>
    Private Sub Apply(ByVal model As ModelData, ByVal equations As ILoadable, ByVal loadCaseId As Integer, ByVal ambientTemp As Double, ByVal htCoeff As Double)
        For Each face As AFace In model.NamedSelections.FacesInSelection(NamedSelection)
            Dim e As ElementWrapper = model.Element(face.ElemID)
            ElementMatrices.ApplyRobinBoundary(model, equations, PointLoad.PointLoadType.HeatFlux, e, e.Material, htCoeff, -htCoeff * ambientTemp, face.FaceID)
        Next
    End Sub


    Public Overrides Sub ApplyLoads(ByVal model As ModelData, ByVal equations As ILoadable, ByVal loadCaseId As Integer, ByVal nodalTemperatures() As Double)
        Apply(model, equations, loadCaseId, AmbientTemperature.NativeValueTimeless, HeatTransferCoefficient.NativeValueTimeless)
    End Sub

    Public Overrides ReadOnly Property DefaultName() As String
        Get
            Return DefaultNameShared
        End Get
    End Property

    Public Shared ReadOnly Property DefaultNameShared() As String
        Get
            Return "convection"
        End Get
    End Property

    Public Shared ReadOnly Property TypeName() As String
        Get
            Return "convectionbc"
        End Get
    End Property


    Public Overrides ReadOnly Property CanWriteLimlLoads() As Boolean
        Get
            Return False
        End Get
    End Property

    ''' <summary>
    ''' Both scalars are rebuilt in the new system, so the temperature and the coefficient always
    ''' share one unit system.
    ''' </summary>
    Public Overrides Sub ChangeUnits(ByVal newSystem As UnitSystem, ByVal convertValues As Boolean)
        AmbientTemperature = New LoadScalar(AmbientTemperature, newSystem, convertValues)
        HeatTransferCoefficient = New LoadScalar(HeatTransferCoefficient, newSystem, convertValues)
        ViewChanges.Manager = True
    End Sub

    Public Overrides Sub UpdateUnitSystem(ByVal system As UnitSystem)
        AmbientTemperature.UpdateUnitSystem(system)
        HeatTransferCoefficient.UpdateUnitSystem(system)
    End Sub

End Class

Friend Class spCurrent
    Inherits SelectionPropertyBase

    ''' <summary>
    ''' Total current for the selection, divided by the summed face area or, failing that, by the
    ''' node count.
    ''' </summary>
    Private ScalarValue As LoadScalar
    Private ManagerNodeExpanded As Boolean


    Public Sub New(ByVal selection As INamedSelection)
        ScalarValue = New LoadScalar(QuantityType.Current)
        NamedSelection = selection
    End Sub

    Public Sub New(ByVal xpiter As XPath.XPathNodeIterator, ByVal namedSelections As NamedSelectionCollection)
        Dim selectionName As String = xpiter.Current.GetAttribute("selection", "")
        NamedSelection = namedSelections.GetByName(selectionName)
        ScalarValue = New LoadScalar(QuantityType.Current, xpiter, "value")
    End Sub

    Public Sub New(ByVal value As Double, ByVal selection As INamedSelection)
        NamedSelection = selection
        ScalarValue = New LoadScalar(QuantityType.Current, value)
    End Sub


    ''' <summary>
    ''' The face area is summed first so each face receives the total divided by area. A current of
    ''' 8 over 4 units of area gives 2 per face area, passed negated to the Robin call.
    ''' </summary>
    Public Overrides Sub ApplyLoads(ByVal Model As ModelData, ByVal equations As ILoadable, ByVal loadCaseId As Integer, ByVal nodalTemperatures() As Double)

        Dim totalArea As Double = 0

        For Each face As AFace In Model.NamedSelections.FacesInSelection(NamedSelection)
            totalArea += Model.Element(face.ElemID).AreaOfFace(face.FaceID, Model.IsAxisymmetric)
        Next

        For Each face As AFace In Model.NamedSelections.FacesInSelection(NamedSelection)
            Dim x As Double, y As Double, z As Double

            'Note that a non-zero footprint for nodeid iteration
            'indicates that v7 limlfile had a single current value

            If Model.AnalysisType = AnalysisTypeType.MagnetoStatic2D Then
                ' In a 2D magnetostatic analysis only faces 5 and 6 are loaded, as a body load on
                ' the owning element. The load's sign is flipped by the sign of the face normal's
                ' z. A normal with z = -1 gives +current/area, and z = +1 gives -current/area.
                If Model.Is2D And (face.FaceID = 5 Or face.FaceID = 6) Then

                    ' FaceNormal fills x, y and z by reference; only z is used.
                    Model.FaceNormal(face.ElemID, face.FaceID, x, y, z)
                    ElementMatrices.Apply1DofBodyLoad(Model, equations, PointLoad.PointLoadType.Current, -Math.Sign(z) * ScalarValue.NativeValueTimeless / totalArea, face.ElemID)
                End If
            Else
                'totalCurrent / totalArea
                ElementMatrices.ApplyRobinBoundary(Model, equations, PointLoad.PointLoadType.Current, Model.Element(face.ElemID), Model.Element(face.ElemID).Material, 0, -ScalarValue.NativeValueTimeless / totalArea, face.FaceID)
            End If
        Next

        ' With no face area the current is shared evenly by node. Current 10 on 5 nodes gives 2
        ' per node, and the nodes are counted in a first pass.
        If totalArea = 0.0R Then
            Dim cnt As Integer = 0
            For Each nodeId As Integer In Model.NamedSelections.NodesInSelection(Model, False, False, NamedSelection)
                cnt += 1
            Next
            For Each nodeId As Integer In Model.NamedSelections.NodesInSelection(Model, False, False, NamedSelection)

                equations.ApplyLoad(nodeId, PointLoad.PointLoadType.Current, ScalarValue.NativeValueTimeless / cnt, loadCaseId)
            Next
        End If

    End Sub


    ''' <summary>
    ''' The copy gets its own DeepCopy of the current scalar; NamedSelection is not assigned by this
    ''' method.
    ''' </summary>
    Public Overrides Function DeepCopyDerived() As SelectionPropertyBase
        Dim retbl As New spCurrent(Nothing)
        retbl.ViewChanges = ViewChanges
        retbl.ScalarValue = ScalarValue.DeepCopy
        retbl.ManagerNodeExpanded = ManagerNodeExpanded
        Return retbl
    End Function

    Public Overrides ReadOnly Property DefaultName() As String
        Get
            Return DefaultNameShared
        End Get
    End Property

    Public Shared ReadOnly Property DefaultNameShared() As String
        Get
            Return "current"
        End Get
    End Property

    Public Shared ReadOnly Property TypeName() As String
        Get
            Return "electriccurrent" 'not yet defined
        End Get
    End Property

    ''' <summary>
    ''' Only v8 produces output, as the suppressed flag, the selection name and the current value on
    ''' one element.
    ''' </summary>
    Public Overrides Sub WriteLimlFile(ByVal Writer As Xml.XmlWriter, ByVal fileFormatVersion As LimlFormatVersion)

        If fileFormatVersion = LimlFormatVersion.v8 Then
            Writer.WriteStartElement(TypeName)
            If Suppressed Then
                Writer.WriteAttributeString("suppressed", "", BoolToWord(True))
            End If
            Writer.WriteAttributeString("selection", "", NsName)
            ScalarValue.WriteLimlFile(Writer, "value")
            Writer.WriteEndElement()
        End If

    End Sub

    Public Overrides ReadOnly Property CanWriteLimlLoads() As Boolean
        Get
            Return True
        End Get
    End Property

    ''' <summary>
    ''' The manager view is flagged after the scalar is rebuilt so the displayed units and value
    ''' refresh.
    ''' </summary>
    Public Overrides Sub ChangeUnits(ByVal newSystem As UnitSystem, ByVal convertValues As Boolean)
        ScalarValue = New LoadScalar(ScalarValue, newSystem, convertValues)
        ViewChanges.Manager = True
    End Sub

    Public Overrides Sub UpdateUnitSystem(ByVal system As UnitSystem)
        ScalarValue.UpdateUnitSystem(system)
    End Sub

End Class
