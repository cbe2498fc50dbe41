''' <summary>
''' Defines loads and boundary conditions for a finite element model: gravity acts on the whole
''' model, and frictionless support, force, fluid pressure, flow rate, heat flow and heat generation
''' act on a named selection. The valued classes keep their amount in a LoadVector or LoadScalar.
''' Each class reads itself from an XPath iterator positioned on its XML element and writes that
''' element back in WriteLimlFile, so the attribute names used on both sides must match. During a
''' solve, the classes that define ApplyLoads or ApplyConstraints resolve the selection into faces,
''' elements or nodes and push the timeless native value into an ILoadable equation set. ChangeUnits
''' replaces the value object and flags the manager view for refresh, while UpdateUnitSystem updates
''' the existing value in place.
''' </summary>
Friend Class spGravity
    Inherits SelectionlessPropertyBase

    ''' <summary>
    ''' Acceleration-typed vector, since gravity is given as force per unit mass; every constructor
    ''' sets it, so the other members use it without a check.
    ''' </summary>
    Private ForcePerMass As LoadVector
    Private ManagerNodeExpanded As Boolean

#Region "Constructors"


    Public Sub New()
        Me.ForcePerMass = New LoadVector(QuantityType.Acceleration, False)


    End Sub
    ''' <summary>
    ''' The vector reads its own components from the XML element the iterator is positioned on.
    ''' </summary>
    Public Sub New(ByVal xpiter As System.Xml.XPath.XPathNodeIterator)


        Me.ForcePerMass = New LoadVector(QuantityType.Acceleration, xpiter, False)


    End Sub
    Public Sub New(ByVal forcePerMassX As Double, ByVal forcePerMassY As Double, ByVal forcePerMassZ As Double)
        Me.ForcePerMass = New LoadVector(QuantityType.Acceleration, forcePerMassX, forcePerMassY, forcePerMassZ, False)


    End Sub
#End Region
    ''' <summary>
    ''' The vector is deep-copied, so later edits to the copy's vector leave this instance
    ''' unchanged; the expanded flag is copied by value.
    ''' </summary>
    Public Overrides Function DeepCopyDerived() As SelectionlessPropertyBase
        Dim NewLoad As spGravity


        NewLoad = New spGravity()
        NewLoad.ForcePerMass = Me.ForcePerMass.DeepCopy()
        NewLoad.ManagerNodeExpanded = Me.ManagerNodeExpanded
        Return NewLoad


    End Function

    ''' <summary>
    ''' Dim Forces(3) allocates indices 0 to 3, so x, y and z sit at 1, 2 and 3 and index 0 stays 0;
    ''' callers must read the array 1-based.
    ''' </summary>
    Public Function GetVectorTimeless() As Double()
        Dim Forces(3) As Double


        Forces(1) = Me.ForcePerMass.nativeXtimeless
        Forces(2) = Me.ForcePerMass.nativeYtimeless
        Forces(3) = Me.ForcePerMass.nativeZtimeless

        Return Forces
    End Function

    Public Overrides ReadOnly Property DefaultName() As String
        Get
            Return DefaultNameShared
        End Get
    End Property

    ''' <summary>
    ''' Shared, so the name can be read without an instance; DefaultName returns the same text.
    ''' </summary>
    Public Shared ReadOnly Property DefaultNameShared() As String
        Get
            Return "gravity"
        End Get
    End Property
    ''' <summary>
    ''' Used as the XML element name in WriteLimlFile.
    ''' </summary>
    Public Shared ReadOnly Property TypeName() As String
        Get
            Return "gravity"
        End Get
    End Property
    ''' <summary>
    ''' Always True for gravity.
    ''' </summary>
    Public Overrides Function IsUnique() As Boolean
        Return True
    End Function
    Public Overrides Sub WriteLimlFile(ByVal Writer As System.Xml.XmlWriter, ByVal fileFormatVersion As LimlFormatVersion)

        ' v7 writes the three timeless native components as plain x, y and z attributes. v8 adds
        ' an optional suppressed flag and lets LoadVector write its own representation. Any other
        ' version writes nothing.
        Select Case fileFormatVersion
            Case LimlFormatVersion.v7
                Writer.WriteStartElement(TypeName)
                Writer.WriteAttributeString("x", "", ForcePerMass.nativeXtimeless)
                Writer.WriteAttributeString("y", "", ForcePerMass.nativeYtimeless)
                Writer.WriteAttributeString("z", "", ForcePerMass.nativeZtimeless)
                Writer.WriteEndElement() ' load

            Case LimlFormatVersion.v8
                Writer.WriteStartElement(TypeName)
                ' The attribute is written only when suppressed, so an active load carries no
                ' suppressed attribute at all.
                If Me.Suppressed Then Writer.WriteAttributeString("suppressed", "", BoolToWord(True))
                ForcePerMass.WriteLimlFile(Writer)
                Writer.WriteEndElement() ' load

        End Select
    End Sub

#Region "Units"
    ''' <summary>
    ''' Builds a new LoadVector from the old one in the target unit system, passing convertValues
    ''' through, and then flags the manager view for refresh.
    ''' </summary>
    Public Overrides Sub ChangeUnits(ByVal newSystem As UnitSystem, ByVal convertValues As Boolean)
        ForcePerMass = New LoadVector(ForcePerMass, newSystem, convertValues)
        ViewChanges.Manager = True
    End Sub
    ''' <summary>
    ''' Unlike ChangeUnits, this updates the existing vector in place and leaves ViewChanges
    ''' untouched.
    ''' </summary>
    Public Overrides Sub UpdateUnitSystem(ByVal system As UnitSystem)
        ForcePerMass.UpdateUnitSystem(system)
    End Sub
#End Region

End Class
''' <summary>
''' A selection-based boundary condition with no numeric value. Its unit methods are therefore
''' empty, and it defines no ApplyLoads here.
''' </summary>
Friend Class spFrictionlessSupport
    Inherits SelectionPropertyBase


    Private ManagerNodeExpanded As Boolean

#Region "Constructors"
    Public Sub New(ByVal namedSelection As INamedSelection)

        Me.NamedSelection = namedSelection

    End Sub
    ''' <summary>
    ''' Finds the selection by the name in the element's selection attribute, which is the attribute
    ''' WriteLimlFile emits. Unlike the other XML constructors in this file, it also sets the
    ''' manager view flag.
    ''' </summary>
    Public Sub New(ByVal xpiter As System.Xml.XPath.XPathNodeIterator, ByVal namedSelections As NamedSelectionCollection)
        Dim NsName As String

        NsName = xpiter.Current.GetAttribute("selection", "")
        Me.NamedSelection = namedSelections.GetByName(NsName)

        ViewChanges.Manager = True
    End Sub
#End Region
    ''' <summary>
    ''' The copy starts with no selection; ViewChanges and the expanded flag are carried over from
    ''' this instance.
    ''' </summary>
    Public Overrides Function DeepCopyDerived() As SelectionPropertyBase
        Dim NewLoad As spFrictionlessSupport


        NewLoad = New spFrictionlessSupport(Nothing)
        NewLoad.ViewChanges = Me.ViewChanges
        NewLoad.ManagerNodeExpanded = Me.ManagerNodeExpanded
        Return NewLoad


    End Function

    Public Overrides ReadOnly Property DefaultName() As String
        Get
            Return DefaultNameShared
        End Get
    End Property

    Public Shared ReadOnly Property DefaultNameShared() As String
        Get
            Return "frictionless support"
        End Get
    End Property
    Public Shared ReadOnly Property TypeName() As String
        Get
            Return "frictionless"
        End Get
    End Property

    Public Overrides Sub WriteLimlFile(ByVal Writer As System.Xml.XmlWriter, ByVal fileFormatVersion As LimlFormatVersion)


        ' Only v8 is handled, so any other version produces no element.
        Select Case fileFormatVersion

            Case LimlFormatVersion.v8
                Writer.WriteStartElement(TypeName)
                If Me.Suppressed Then Writer.WriteAttributeString("suppressed", "", BoolToWord(True))
                ' The selection name written here is what the XML constructor later looks up in
                ' the named selection collection.
                Writer.WriteAttributeString("selection", "", NsName)
                Writer.WriteEndElement() ' load

        End Select
    End Sub

    ''' <summary>
    ''' Reports False, while every valued selection load in this file reports True.
    ''' </summary>
    Public Overrides ReadOnly Property CanWriteLimlLoads() As Boolean
        Get
            Return False
        End Get
    End Property

#Region "Units"
    ''' <summary>
    ''' Empty because there is no quantity to convert.
    ''' </summary>
    Public Overrides Sub ChangeUnits(ByVal newSystem As UnitSystem, ByVal convertValues As Boolean)

    End Sub
    Public Overrides Sub UpdateUnitSystem(ByVal system As UnitSystem)

    End Sub
#End Region
End Class
''' <summary>
''' A force on a named selection. It is spread over the selection's faces by area or, when there are
''' no faces, split evenly over its nodes.
''' </summary>
Friend Class spForce
    Inherits SelectionPropertyBase


    ''' <summary>
    ''' Force-typed vector; each constructor sets it before any other member runs.
    ''' </summary>
    Private Force As LoadVector
    Private ManagerNodeExpanded As Boolean

#Region "Constructors"
    Public Sub New(ByVal namedSelection As INamedSelection)
        Force = New LoadVector(QuantityType.Force, False)
        Me.NamedSelection = namedSelection

    End Sub
    ''' <summary>
    ''' The selection name and the force vector are both read from the same XML element.
    ''' </summary>
    Public Sub New(ByVal xpiter As System.Xml.XPath.XPathNodeIterator, ByVal namedSelections As NamedSelectionCollection)
        Dim NsName As String

        NsName = xpiter.Current.GetAttribute("selection", "")
        Me.NamedSelection = namedSelections.GetByName(NsName)
        Force = New LoadVector(QuantityType.Force, xpiter, False)

    End Sub
    ''' <summary>
    ''' Builds a time-dependent force from per-axis dictionaries keyed by integer time step, plus
    ''' the step size. ApplyLoads still uses only the timeless components.
    ''' </summary>
    Public Sub New(ByVal timeStepListX As Dictionary(Of Integer, Double), ByVal timeStepListY As Dictionary(Of Integer, Double), ByVal timeStepListZ As Dictionary(Of Integer, Double), ByVal timeStepSize As Double, ByVal namedSelection As INamedSelection)
        Me.NamedSelection = namedSelection
        Force = New LoadVector(QuantityType.Force, timeStepListX, timeStepListY, timeStepListZ, timeStepSize, False, False)
    End Sub
    Public Sub New(ByVal forceX As Double, ByVal forceY As Double, ByVal forceZ As Double, ByVal namedSelection As INamedSelection)

        Me.NamedSelection = namedSelection
        Force = New LoadVector(QuantityType.Force, forceX, forceY, forceZ, False)
    End Sub
#End Region
    ''' <summary>
    ''' Only the vector is deep-copied; ViewChanges and the expanded flag are carried over, and the
    ''' copy starts with no selection.
    ''' </summary>
    Public Overrides Function DeepCopyDerived() As SelectionPropertyBase
        Dim NewLoad As spForce


        NewLoad = New spForce(Nothing)
        NewLoad.ViewChanges = Me.ViewChanges
        NewLoad.Force = Me.Force.DeepCopy()
        NewLoad.ManagerNodeExpanded = Me.ManagerNodeExpanded
        Return NewLoad


    End Function

    Public Overrides ReadOnly Property DefaultName() As String
        Get
            Return DefaultNameShared
        End Get
    End Property

    Public Shared ReadOnly Property DefaultNameShared() As String
        Get
            Return "force"
        End Get
    End Property
    Public Shared ReadOnly Property TypeName() As String
        Get
            Return "force"
        End Get
    End Property

    ''' <summary>
    ''' Only v8 writes an element: the optional suppressed flag, the selection name, then the vector
    ''' as written by LoadVector.
    ''' </summary>
    Public Overrides Sub WriteLimlFile(ByVal Writer As System.Xml.XmlWriter, ByVal fileFormatVersion As LimlFormatVersion)
        Select Case fileFormatVersion
        Case LimlFormatVersion.v8
            Writer.WriteStartElement(TypeName)
            If Me.Suppressed Then Writer.WriteAttributeString("suppressed", "", BoolToWord(True))
            Writer.WriteAttributeString("selection", "", NsName)
            Force.WriteLimlFile(Writer)
            Writer.WriteEndElement() ' load

    End Select
    End Sub

    ''' <summary>
    ''' Distributes a total force over the selection. With faces, each component is divided by the
    ''' total face area to give a per-area load, which is turned into nodal forces face by face,
    ''' plus nodal moments on flat elements in 3D. Without faces, the force is split equally among
    ''' the selection's nodes. displacements is passed on for computing deformed coordinates and is
    ''' Nothing when called from ApplyLoads.
    ''' </summary>
    Private Sub ApplyToSelection(ByVal model As ModelData, ByVal equations As ILoadable, ByVal loadCaseId As Integer, ByVal forceX As Double, ByVal forceY As Double, ByVal forceZ As Double, Optional ByVal displacements As IGlobalVector = Nothing)
        Dim NumFaces As Integer
        Dim ThisFace As AFace
        Dim LoadVector() As Double
        Dim Moments() As Double
        Dim ThisElement As ElementWrapper
        Dim totalArea As Double
        Dim X(), Y(), Z() As Double

        ' This loop only tests whether the selection has any face; Exit For stops after the first
        ' one, so NumFaces ends as 0 or 1.
        For Each ThisFace In model.NamedSelections.FacesInSelection(Me.NamedSelection)
            NumFaces = NumFaces + 1

            Exit For
        Next ThisFace
        If NumFaces > 0 Then ' if faces are included in the selection, then divide force by surface area of faces
            ' Indices 0 to 60; the same array is reused for every face and cleared before each
            ' one.
            ReDim Moments(60) ' can reach up to ((10-1) dofs per node + 3 rotations) * 2 (top and bottom layers for shell material -- never more than 2 layers of elements) * 3 nodes per 2D element

            ' The first pass sums every face's area on its deformed coordinates, because the
            ' second pass needs the full total before loading any face. Example: faces of area 2
            ' and 3 give totalArea 5, so forceX 100 becomes 20 per unit area on each face.
            For Each ThisFace In model.NamedSelections.FacesInSelection(Me.NamedSelection)
                model.element(ThisFace.ElemID).DeformedCoordiantes(displacements, X, Y, Z)
                totalArea = totalArea + model.element(ThisFace.ElemID).AreaOfFace(ThisFace.FaceID, model.IsAxisymmetric, X, Y, Z)
            Next ThisFace

            For Each ThisFace In model.NamedSelections.FacesInSelection(Me.NamedSelection)
                ThisElement = model.element(ThisFace.ElemID)
                ' X, Y and Z are refilled for this element so the load vector is built on the same
                ' coordinates that were used to measure the area.
                ThisElement.DeformedCoordiantes(displacements, X, Y, Z)
                LoadVector = ElementMatrices.LoadVectorForcePerArea(ThisElement, ThisFace.FaceID, forceX / totalArea, forceY / totalArea, forceZ / totalArea, model.Is2D, model.IsAxisymmetric, X, Y, Z)
                ' Cleared so that moments left from the previous face are not applied again to an
                ' element that receives no shell moments.
                Array.Clear(Moments, 0, Moments.Length)
                ' Only flat elements in a 3D model get moments computed; every other element still
                ' passes through the moment loop below with zeros.
                If model.Is3D And ThisElement.IsFlat Then
                    'let face types not dependent on element shape be handled automatically by the load vector routine
                    ElementMatrices.MomentsFromShellForces(ThisElement, LoadVector, Moments, ThisFace.FaceID)
                End If
                For I As Integer = 1 To ThisElement.EType
                    equations.ApplyLoad(ThisElement(I), PointLoad.PointLoadType.ForceX, LoadVector((I - 1) * 3 + 1), loadCaseId)
                    equations.ApplyLoad(ThisElement(I), PointLoad.PointLoadType.ForceY, LoadVector((I - 1) * 3 + 2), loadCaseId)
                    equations.ApplyLoad(ThisElement(I), PointLoad.PointLoadType.ForceZ, LoadVector((I - 1) * 3 + 3), loadCaseId)
                Next
                For I As Integer = 1 To ThisElement.EType
                    equations.ApplyLoad(ThisElement(I), PointLoad.PointLoadType.MomX, Moments((I - 1) * 3 + 1), loadCaseId)
                    equations.ApplyLoad(ThisElement(I), PointLoad.PointLoadType.MomY, Moments((I - 1) * 3 + 2), loadCaseId)
                    equations.ApplyLoad(ThisElement(I), PointLoad.PointLoadType.MomZ, Moments((I - 1) * 3 + 3), loadCaseId)
                Next

            Next ThisFace
        Else ' if no faces are included in the selection, then divide force by number of nodes in selection
            ' Each node gets an equal share: with 3 nodes and forceX 90, every node receives 30 in
            ' x. The node enumeration runs twice, once to count and once to apply.
            Dim NumNodes As Integer
            For Each node In model.NamedSelections.NodesInSelection(model, False, False, Me.NamedSelection)
                NumNodes = NumNodes + 1
            Next node
            For Each node In model.NamedSelections.NodesInSelection(model, False, False, Me.NamedSelection)
                equations.ApplyLoad(node, PointLoad.PointLoadType.ForceX, forceX / NumNodes, loadCaseId)
                equations.ApplyLoad(node, PointLoad.PointLoadType.ForceY, forceY / NumNodes, loadCaseId)
                equations.ApplyLoad(node, PointLoad.PointLoadType.ForceZ, forceZ / NumNodes, loadCaseId)
            Next node
        End If

    End Sub
    ''' <summary>
    ''' Passes the timeless native components and no displacements, so the optional argument stays
    ''' Nothing.
    ''' </summary>
    Public Overrides Sub ApplyLoads(ByVal model As ModelData, ByVal equations As ILoadable, ByVal loadCaseId As Integer, ByVal nodalTemperatures() As Double)
        ApplyToSelection(model, equations, loadCaseId, Force.nativeXtimeless, Force.nativeYtimeless, Force.nativeZtimeless)
    End Sub

    Public Overrides ReadOnly Property CanWriteLimlLoads() As Boolean
        Get
            Return True
        End Get
    End Property

#Region "Units"
    Public Overrides Sub ChangeUnits(ByVal newSystem As UnitSystem, ByVal convertValues As Boolean)
        Force = New LoadVector(Force, newSystem, convertValues)
        ViewChanges.Manager = True

    End Sub
    Public Overrides Sub UpdateUnitSystem(ByVal system As UnitSystem)
        Force.UpdateUnitSystem(system)
    End Sub
#End Region

    ''' <summary>
    ''' Returns True at the first face in the selection that lies on a flat element of a 3D model
    ''' and has face ID 5 or 6. Returns False if no face matches or the selection has no faces.
    ''' </summary>
    Public Function LookForForcesOnShellFaces(ByVal model As ModelData) As Boolean
        For Each face In model.NamedSelections.FacesInSelection(Me.NamedSelection)
            If model.Is3D And model.element(face.ElemID).IsFlat And (face.FaceID = 5 Or face.FaceID = 6) Then Return True
        Next
        Return False
    End Function
End Class
''' <summary>
''' A pressure scalar on a selection, imposed as a nodal constraint rather than applied as a load.
''' </summary>
Friend Class spFluidPressure
    Inherits SelectionPropertyBase

    Private ScalarValue As LoadScalar
    Private ManagerNodeExpanded As Boolean

#Region "Constructors"
    Public Sub New(ByVal namedSelection As INamedSelection)

        ScalarValue = New LoadScalar(QuantityType.Pressure)
        Me.NamedSelection = namedSelection
    End Sub
    Public Sub New(ByVal xpiter As System.Xml.XPath.XPathNodeIterator, ByVal namedSelections As NamedSelectionCollection)
        Dim NsName As String

        NsName = xpiter.Current.GetAttribute("selection", "")
        Me.NamedSelection = namedSelections.GetByName(NsName)

        ' The scalar is read from the element's value attribute, the same name WriteLimlFile
        ' passes when writing.
        ScalarValue = New LoadScalar(QuantityType.Pressure, xpiter, "value")
    End Sub
    Public Sub New(ByVal value As Double, ByVal namedSelection As INamedSelection)

        Me.NamedSelection = namedSelection

        ScalarValue = New LoadScalar(QuantityType.Pressure, value)


    End Sub
#End Region
    ''' <summary>
    ''' Imposes the timeless pressure as a constraint on every node of the selection. The third
    ''' argument to NodesInSelection is True here, while the load loops in this file pass False.
    ''' </summary>
    Public Overrides Sub ApplyConstraints(ByVal model As ModelData, ByVal equations As ILoadable)
        For Each node In model.NamedSelections.NodesInSelection(model, False, True, Me.NamedSelection)
            equations.ApplyConstraint(node, PointLoad.PointLoadType.Pressure, ScalarValue.NativeValueTimeless)
        Next node
    End Sub
    Public Overrides Function DeepCopyDerived() As SelectionPropertyBase
        Dim NewLoad As spFluidPressure


        NewLoad = New spFluidPressure(Nothing)
        NewLoad.ViewChanges = Me.ViewChanges
        ' The scalar is deep-copied; ViewChanges and the expanded flag are carried over, and the
        ' copy has no selection.
        NewLoad.ScalarValue = Me.ScalarValue.DeepCopy()
        NewLoad.ManagerNodeExpanded = Me.ManagerNodeExpanded
        Return NewLoad


    End Function

    Public Overrides ReadOnly Property DefaultName() As String
        Get
            Return DefaultNameShared
        End Get
    End Property

    Public Shared ReadOnly Property DefaultNameShared() As String
        Get
            Return "fluid pressure"
        End Get
    End Property
    Public Shared ReadOnly Property TypeName() As String
        Get
            Return "fluidpressure"
        End Get
    End Property

    ''' <summary>
    ''' Only v8 is written: the optional suppressed flag, the selection name, then the scalar under
    ''' the value attribute.
    ''' </summary>
    Public Overrides Sub WriteLimlFile(ByVal Writer As System.Xml.XmlWriter, ByVal fileFormatVersion As LimlFormatVersion)
        Select Case fileFormatVersion
        Case LimlFormatVersion.v8
            Writer.WriteStartElement(TypeName)
            If Me.Suppressed Then Writer.WriteAttributeString("suppressed", "", BoolToWord(True))
            Writer.WriteAttributeString("selection", "", NsName)
            ScalarValue.WriteLimlFile(Writer, "value")
            Writer.WriteEndElement() ' load

    End Select
    End Sub

    Public Overrides ReadOnly Property CanWriteLimlLoads() As Boolean
        Get
            Return True
        End Get
    End Property

#Region "Units"
    ''' <summary>
    ''' Replaces the scalar with one built in the new unit system and flags the manager view for
    ''' refresh.
    ''' </summary>
    Public Overrides Sub ChangeUnits(ByVal newSystem As UnitSystem, ByVal convertValues As Boolean)

        ScalarValue = New LoadScalar(ScalarValue, newSystem, convertValues)
        ViewChanges.Manager = True

    End Sub
    Public Overrides Sub UpdateUnitSystem(ByVal system As UnitSystem)
        ScalarValue.UpdateUnitSystem(system)
    End Sub
#End Region
End Class
''' <summary>
''' A flow rate on a selection, applied through one of three routes chosen by what the selection
''' contains.
''' </summary>
Friend Class spFlowRate
    Inherits SelectionPropertyBase

    Private ScalarValue As LoadScalar
    Private ManagerNodeExpanded As Boolean

#Region "Constructors"
    Public Sub New(ByVal namedSelection As INamedSelection)

        ScalarValue = New LoadScalar(QuantityType.FlowRate)
        Me.NamedSelection = namedSelection
    End Sub
    Public Sub New(ByVal xpiter As System.Xml.XPath.XPathNodeIterator, ByVal namedSelections As NamedSelectionCollection)
        Dim NsName As String

        NsName = xpiter.Current.GetAttribute("selection", "")
        Me.NamedSelection = namedSelections.GetByName(NsName)

        ScalarValue = New LoadScalar(QuantityType.FlowRate, xpiter, "value")
    End Sub
    Public Sub New(ByVal value As Double, ByVal namedSelection As INamedSelection)

        Me.NamedSelection = namedSelection

        ScalarValue = New LoadScalar(QuantityType.FlowRate, value)


    End Sub
#End Region
    ''' <summary>
    ''' Tries volume first, then face area, then nodes. Elements in the selection get the total
    ''' divided by their summed volume as a body load; for example, 10 over a volume of 4 gives 2.5
    ''' per unit volume. Faces are used only when that volume is zero, and nodes only when both
    ''' volume and face area are zero.
    ''' </summary>
    Public Overrides Sub ApplyLoads(ByVal model As ModelData, ByVal equations As ILoadable, ByVal loadCaseId As Integer, ByVal nodalTemperatures() As Double)
        Dim totalVolume As Double
        Dim neumannArea As Double

        For Each el In model.NamedSelections.ElementsInSelection(model, False, False, Me.NamedSelection)
            totalVolume = totalVolume + model.ElementVolume(el, False)
        Next el
        For Each el In model.NamedSelections.ElementsInSelection(model, False, False, Me.NamedSelection)
            ElementMatrices.Apply1DofBodyLoad(model, equations, PointLoad.PointLoadType.FlowRate, ScalarValue.NativeValueTimeless / totalVolume, el)
        Next el

        ' Set explicitly so the node fallback below sees 0 when the face branch did not run.
        neumannArea = 0
        If totalVolume = 0 Then 'this is a boundary condition loading only
            For Each face As AFace In model.NamedSelections.FacesInSelection(Me.NamedSelection)
                ' Areas here are measured with Nothing for the coordinates, unlike spForce, which
                ' passes deformed coordinates.
                neumannArea = neumannArea + model.element(face.ElemID).AreaOfFace(face.FaceID, model.IsAxisymmetric, Nothing, Nothing, Nothing)
            Next face
            For Each face As AFace In model.NamedSelections.FacesInSelection(Me.NamedSelection)
                ' Applied as a Robin boundary with a first coefficient of 0 and the value negated
                ' and divided by the total face area; for example, a value of 6 over an area of 3
                ' passes -2.
                ElementMatrices.ApplyRobinBoundary(model, equations, PointLoad.PointLoadType.FlowRate, model.element(face.ElemID), model.element(face.ElemID).Material, 0, -ScalarValue.NativeValueTimeless / neumannArea, face.FaceID)
            Next face
        End If

        ' Both measures are zero only when the selection has no element volume and no face area,
        ' so the whole value is split equally among the nodes.
        If neumannArea = 0 And totalVolume = 0 Then
            Dim NumNodes As Integer
            For Each node In model.NamedSelections.NodesInSelection(model, False, False, Me.NamedSelection)
                NumNodes = NumNodes + 1
            Next node
            For Each node In model.NamedSelections.NodesInSelection(model, False, False, Me.NamedSelection)
                equations.ApplyLoad(node, PointLoad.PointLoadType.FlowRate, ScalarValue.NativeValueTimeless / NumNodes, loadCaseId)
            Next node
        End If
    End Sub
    Public Overrides Function DeepCopyDerived() As SelectionPropertyBase
        Dim NewLoad As spFlowRate


        NewLoad = New spFlowRate(Nothing)
        NewLoad.ViewChanges = Me.ViewChanges
        NewLoad.ScalarValue = Me.ScalarValue.DeepCopy()
        NewLoad.ManagerNodeExpanded = Me.ManagerNodeExpanded
        Return NewLoad


    End Function

    Public Overrides ReadOnly Property DefaultName() As String
        Get
            Return DefaultNameShared
        End Get
    End Property

    Public Shared ReadOnly Property DefaultNameShared() As String
        Get
            Return "flow rate"
        End Get
    End Property
    ''' <summary>
    ''' Used as the XML element name, which differs from the display text in DefaultNameShared.
    ''' </summary>
    Public Shared ReadOnly Property TypeName() As String
        Get
            Return "inflowrate"
        End Get
    End Property

    Public Overrides Sub WriteLimlFile(ByVal Writer As System.Xml.XmlWriter, ByVal fileFormatVersion As LimlFormatVersion)
        Select Case fileFormatVersion
        Case LimlFormatVersion.v8
            Writer.WriteStartElement(TypeName)
            If Me.Suppressed Then Writer.WriteAttributeString("suppressed", "", BoolToWord(True))
            Writer.WriteAttributeString("selection", "", NsName)
            ScalarValue.WriteLimlFile(Writer, "value")
            Writer.WriteEndElement() ' load

    End Select
    End Sub

    Public Overrides ReadOnly Property CanWriteLimlLoads() As Boolean
        Get
            Return True
        End Get
    End Property

#Region "Units"
    Public Overrides Sub ChangeUnits(ByVal newSystem As UnitSystem, ByVal convertValues As Boolean)

        ScalarValue = New LoadScalar(ScalarValue, newSystem, convertValues)
        ViewChanges.Manager = True

    End Sub
    Public Overrides Sub UpdateUnitSystem(ByVal system As UnitSystem)
        ScalarValue.UpdateUnitSystem(system)
    End Sub
#End Region
End Class
''' <summary>
''' A heat flow rate that follows the same volume, face and node fallback as spFlowRate, applied as
''' HeatFlux.
''' </summary>
Friend Class spHeatFlow
    Inherits SelectionPropertyBase

    Private ScalarValue As LoadScalar
    Private ManagerNodeExpanded As Boolean

#Region "Constructors"
    Public Sub New(ByVal namedSelection As INamedSelection)

        ' Power-typed, so the scalar holds a total amount, which Apply divides by volume, area or
        ' node count.
        ScalarValue = New LoadScalar(QuantityType.Power)
        Me.NamedSelection = namedSelection
    End Sub
    Public Sub New(ByVal xpiter As System.Xml.XPath.XPathNodeIterator, ByVal namedSelections As NamedSelectionCollection)
        Dim NsName As String

        NsName = xpiter.Current.GetAttribute("selection", "")
        Me.NamedSelection = namedSelections.GetByName(NsName)

        ScalarValue = New LoadScalar(QuantityType.Power, xpiter, "value")
    End Sub
    Public Sub New(ByVal value As Double, ByVal namedSelection As INamedSelection)

        Me.NamedSelection = namedSelection

        ScalarValue = New LoadScalar(QuantityType.Power, value)


    End Sub
#End Region
    Public Overrides Sub ApplyLoads(ByVal model As ModelData, ByVal equations As ILoadable, ByVal loadCaseId As Integer, ByVal nodalTemperatures() As Double)
        Apply(model, equations, loadCaseId, ScalarValue.NativeValueTimeless)
    End Sub
    ''' <summary>
    ''' value is the total heat flow. It is divided by the summed element volume; if that is zero,
    ''' by the summed face area; and if both are zero, by the node count.
    ''' </summary>
    Private Sub Apply(ByVal model As ModelData, ByVal equations As ILoadable, ByVal loadCaseId As Integer, ByVal value As Double)
        Dim totalVolume As Double
        Dim neumannArea As Double

        For Each el In model.NamedSelections.ElementsInSelection(model, False, False, Me.NamedSelection)
            totalVolume = totalVolume + model.ElementVolume(el, False)
        Next el
        For Each el In model.NamedSelections.ElementsInSelection(model, False, False, Me.NamedSelection)
            ElementMatrices.Apply1DofBodyLoad(model, equations, PointLoad.PointLoadType.HeatFlux, value / totalVolume, el)
        Next el

        neumannArea = 0
        If totalVolume = 0 Then 'this is a boundary condition loading only
            For Each face As AFace In model.NamedSelections.FacesInSelection(Me.NamedSelection)
                neumannArea = neumannArea + model.element(face.ElemID).AreaOfFace(face.FaceID, model.IsAxisymmetric, Nothing, Nothing, Nothing)
            Next face
            For Each face As AFace In model.NamedSelections.FacesInSelection(Me.NamedSelection)
                ' As in spFlowRate, the sign is reversed before dividing by the area, and the
                ' first coefficient is 0.
                ElementMatrices.ApplyRobinBoundary(model, equations, PointLoad.PointLoadType.HeatFlux, model.element(face.ElemID), model.element(face.ElemID).Material, 0, -value / neumannArea, face.FaceID)
            Next face
        End If

        If neumannArea = 0 And totalVolume = 0 Then
            Dim NumNodes As Integer
            For Each node In model.NamedSelections.NodesInSelection(model, False, False, Me.NamedSelection)
                NumNodes = NumNodes + 1
            Next node
            For Each node In model.NamedSelections.NodesInSelection(model, False, False, Me.NamedSelection)
                ' For example, 12 spread over 4 nodes gives 3 to each node.
                equations.ApplyLoad(node, PointLoad.PointLoadType.HeatFlux, value / NumNodes, loadCaseId)
            Next node
        End If

    End Sub
    Public Overrides Function DeepCopyDerived() As SelectionPropertyBase
        Dim NewLoad As spHeatFlow


        NewLoad = New spHeatFlow(Nothing)
        NewLoad.ViewChanges = Me.ViewChanges
        NewLoad.ScalarValue = Me.ScalarValue.DeepCopy()
        NewLoad.ManagerNodeExpanded = Me.ManagerNodeExpanded
        Return NewLoad


    End Function

    Public Overrides ReadOnly Property DefaultName() As String
        Get
            Return DefaultNameShared
        End Get
    End Property

    Public Shared ReadOnly Property DefaultNameShared() As String
        Get
            Return "heat flow rate"
        End Get
    End Property
    Public Shared ReadOnly Property TypeName() As String
        Get
            Return "heatflow"
        End Get
    End Property

    Public Overrides Sub WriteLimlFile(ByVal Writer As System.Xml.XmlWriter, ByVal fileFormatVersion As LimlFormatVersion)

        Select Case fileFormatVersion
            Case LimlFormatVersion.v8
                Writer.WriteStartElement(TypeName)
                If Me.Suppressed Then Writer.WriteAttributeString("suppressed", "", BoolToWord(True))
                Writer.WriteAttributeString("selection", "", NsName)
                ScalarValue.WriteLimlFile(Writer, "value")
                Writer.WriteEndElement() ' load

        End Select
    End Sub

    Public Overrides ReadOnly Property CanWriteLimlLoads() As Boolean
        Get
            Return True
        End Get
    End Property

#Region "Units"
    Public Overrides Sub ChangeUnits(ByVal newSystem As UnitSystem, ByVal convertValues As Boolean)

        ScalarValue = New LoadScalar(ScalarValue, newSystem, convertValues)
        ViewChanges.Manager = True

    End Sub
    Public Overrides Sub UpdateUnitSystem(ByVal system As UnitSystem)
        ScalarValue.UpdateUnitSystem(system)
    End Sub
#End Region
End Class
''' <summary>
''' Heat generation per unit volume over the elements of a selection.
''' </summary>
Friend Class spHeatGeneration
    Inherits SelectionPropertyBase

    Private ScalarValue As LoadScalar
    Private ManagerNodeExpanded As Boolean

#Region "Constructors"
    Public Sub New(ByVal namedSelection As INamedSelection)

        ' Typed as power per unit volume, so no division by volume is needed when applying it.
        ScalarValue = New LoadScalar(QuantityType.PowerPerUnitVolume)
        Me.NamedSelection = namedSelection
    End Sub
    Public Sub New(ByVal xpiter As System.Xml.XPath.XPathNodeIterator, ByVal namedSelections As NamedSelectionCollection)
        Dim NsName As String

        NsName = xpiter.Current.GetAttribute("selection", "")
        Me.NamedSelection = namedSelections.GetByName(NsName)

        ScalarValue = New LoadScalar(QuantityType.PowerPerUnitVolume, xpiter, "value")
    End Sub
    Public Sub New(ByVal value As Double, ByVal namedSelection As INamedSelection)

        Me.NamedSelection = namedSelection

        ScalarValue = New LoadScalar(QuantityType.PowerPerUnitVolume, value)


    End Sub
#End Region
    ''' <summary>
    ''' The value is already per unit volume, so it goes to each element's body load unchanged, with
    ''' no volume total as in spHeatFlow. A selection without elements receives nothing, since there
    ''' is no face or node fallback.
    ''' </summary>
    Public Overrides Sub ApplyLoads(ByVal model As ModelData, ByVal equations As ILoadable, ByVal loadCaseId As Integer, ByVal nodalTemperatures() As Double)
        For Each el In model.NamedSelections.ElementsInSelection(model, False, False, Me.NamedSelection)
            ElementMatrices.Apply1DofBodyLoad(model, equations, PointLoad.PointLoadType.HeatFlux, ScalarValue.NativeValueTimeless, el)
        Next el
    End Sub
    Public Overrides Function DeepCopyDerived() As SelectionPropertyBase
        Dim NewLoad As spHeatGeneration


        NewLoad = New spHeatGeneration(Nothing)
        NewLoad.ViewChanges = Me.ViewChanges
        NewLoad.ScalarValue = Me.ScalarValue.DeepCopy()
        NewLoad.ManagerNodeExpanded = Me.ManagerNodeExpanded
        Return NewLoad


    End Function

    Public Overrides ReadOnly Property DefaultName() As String
        Get
            Return DefaultNameShared
        End Get
    End Property

    Public Shared ReadOnly Property DefaultNameShared() As String
        Get
            Return "internal heat generation"
        End Get
    End Property
    Public Shared ReadOnly Property TypeName() As String
        Get
            Return "heatgeneration"
        End Get
    End Property

    ''' <summary>
    ''' Only v8 is written: the optional suppressed flag, the selection name, then the scalar under
    ''' the value attribute.
    ''' </summary>
    Public Overrides Sub WriteLimlFile(ByVal Writer As System.Xml.XmlWriter, ByVal fileFormatVersion As LimlFormatVersion)

        Select Case fileFormatVersion
            Case LimlFormatVersion.v8
                Writer.WriteStartElement(TypeName)
                If Me.Suppressed Then Writer.WriteAttributeString("suppressed", "", BoolToWord(True))
                Writer.WriteAttributeString("selection", "", NsName)
                ScalarValue.WriteLimlFile(Writer, "value")
                Writer.WriteEndElement() ' load

        End Select
    End Sub

    Public Overrides ReadOnly Property CanWriteLimlLoads() As Boolean
        Get
            Return True
        End Get
    End Property

#Region "Units"
    Public Overrides Sub ChangeUnits(ByVal newSystem As UnitSystem, ByVal convertValues As Boolean)

        ScalarValue = New LoadScalar(ScalarValue, newSystem, convertValues)
        ViewChanges.Manager = True

    End Sub
    ''' <summary>
    ''' Updates the scalar in place and leaves the manager view flag as it is.
    ''' </summary>
    Public Overrides Sub UpdateUnitSystem(ByVal system As UnitSystem)
        ScalarValue.UpdateUnitSystem(system)
    End Sub
#End Region
End Class
