''' <summary>
''' Holds one finite-element model on top of ModelDataBase: analysis type, solver and output
''' settings, nodes, elements, and the collections for materials, components, loads and results. It
''' moves all of this to and from LIML XML in format versions 7 and 8. The XML constructor walks one
''' shared XPath navigator through the document section by section, down into each and back to the
''' parent. On the way it migrates retired analysis codes, temperature units, physical constants and
''' element orientations. WriteLimlFile emits the matching structure, and the other members answer
''' geometric questions and classify the analysis type.
''' </summary>
Friend Class ModelData
    Inherits ModelDataBase
    Private Const NUMBERS_NODES As Int16 = 1
    Private Const NUMBERS_ELEMENTS As Int16 = 3
    ''' <summary>
    ''' Tree expansion state. Initialize sets both to True, and a post-processing model clears the
    ''' loads flag again.
    ''' </summary>
    Public ManagerNodeExpanded, ManagerLoadsNodeExpanded As Boolean
    ''' <summary>
    ''' The constructor sizes this 0 to 28 by 0 to 15. Initialize fills only rows 1 to 28 and
    ''' columns 1 to 15, so row 0 and column 0 stay 0.
    ''' </summary>
    Private Validities(,) As Integer ' as VALID
    Public ClockwiseSlavesValid As Boolean
    Private ClockWiseSlaves As Boolean
    Private CyclicSymmetryObject As spCyclicSymmetry
    Private OutsideFaceList As ArrayList
    Public TreeExpanded As Boolean
    Public TreeSelected As Boolean
    Private InitialConditionsActive As Boolean
    Private ComponentsActive As Boolean
    Private NamedSelectionsActive As Boolean
    Private LoadsActive As Boolean
    Private LoadCasesActive As Boolean
    Private NamedSelectionForContextMenu As INamedSelection
    ''' <summary>
    ''' Resets the view state and builds the Validities table. Every cell in rows 1 to 28 and
    ''' columns 1 to 15 starts as 3, and the assignments below overwrite single cells row by row.
    ''' This must run after the ReDim in the constructor: before it, Validities is Nothing and the
    ''' first store would throw.
    ''' </summary>
    Private Sub Initialize(ByVal forPostPro As Boolean)
        Dim AnType As Integer
        Dim PropID As Integer
        ManagerNodeExpanded = True
        ManagerLoadsNodeExpanded = True
        OutsideFaceList = Nothing
        ClockwiseSlavesValid = False
        TreeExpanded = True
        TreeSelected = False
        For AnType = 1 To 28
            For PropID = 1 To 15
                Validities(AnType, PropID) = 3
            Next
        Next
        ' Each cell below is assigned exactly once, so the order of these lines does not matter.
        ' Rows 25 to 27 appear out of numeric order without effect, and any cell not listed keeps
        ' the 3 set above.
        Validities(1, 1) = 2
        Validities(1, 4) = 2
        Validities(1, 6) = 2
        Validities(1, 8) = 2
        Validities(2, 1) = 2
        Validities(2, 4) = 2
        Validities(2, 6) = 2
        Validities(2, 8) = 2
        Validities(3, 1) = 2
        Validities(3, 4) = 2
        Validities(3, 6) = 2
        Validities(3, 8) = 2
        Validities(3, 10) = 2
        Validities(4, 3) = 1
        Validities(4, 4) = 2
        Validities(4, 5) = 2
        Validities(4, 7) = 2
        Validities(4, 8) = 2
        Validities(5, 3) = 1
        Validities(5, 4) = 2
        Validities(5, 5) = 2
        Validities(5, 7) = 2
        Validities(5, 8) = 2
        Validities(6, 3) = 1
        Validities(6, 4) = 2
        Validities(6, 5) = 2
        Validities(6, 7) = 2
        Validities(6, 8) = 2
        Validities(6, 2) = 4
        Validities(6, 11) = 4
        Validities(7, 2) = 1
        Validities(7, 11) = 1
        Validities(7, 3) = 1
        Validities(7, 4) = 2
        Validities(7, 5) = 2
        Validities(7, 7) = 2
        Validities(7, 8) = 2
        Validities(8, 2) = 1
        Validities(8, 11) = 1
        Validities(8, 3) = 1
        Validities(8, 4) = 2
        Validities(8, 5) = 2
        Validities(8, 7) = 2
        Validities(8, 8) = 2
        Validities(9, 2) = 1
        Validities(9, 11) = 1
        Validities(10, 2) = 1
        Validities(10, 11) = 1
        Validities(11, 2) = 1
        Validities(11, 11) = 1
        Validities(12, 4) = 2
        Validities(12, 6) = 2
        Validities(12, 8) = 2
        Validities(12, 10) = 2
        Validities(12, 9) = 2
        Validities(13, 2) = 1
        Validities(13, 11) = 1
        Validities(13, 10) = 2
        Validities(13, 9) = 2
        Validities(14, 4) = 2
        Validities(14, 6) = 2
        Validities(14, 8) = 2
        Validities(15, 10) = 2
        Validities(15, 9) = 2
        Validities(16, 9) = 2
        Validities(16, 10) = 2
        Validities(17, 9) = 2
        Validities(17, 10) = 2
        Validities(18, 4) = 2
        Validities(18, 6) = 2
        Validities(18, 8) = 2
        Validities(19, 4) = 2
        Validities(19, 6) = 2
        Validities(19, 8) = 2
        Validities(20, 4) = 2
        Validities(20, 6) = 2
        Validities(20, 8) = 2
        Validities(21, 4) = 2
        Validities(21, 6) = 2
        Validities(21, 8) = 2
        Validities(22, 4) = 2
        Validities(22, 6) = 2
        Validities(22, 8) = 2
        Validities(23, 3) = 1
        Validities(23, 4) = 2
        Validities(23, 5) = 2
        Validities(23, 7) = 2
        Validities(23, 8) = 2
        Validities(24, 3) = 1
        Validities(24, 4) = 2
        Validities(24, 5) = 2
        Validities(24, 7) = 2
        Validities(24, 8) = 2
        Validities(27, 2) = 1
        Validities(27, 11) = 1
        Validities(27, 3) = 1
        Validities(27, 4) = 2
        Validities(27, 5) = 2
        Validities(27, 7) = 2
        Validities(27, 8) = 2
        Validities(25, 3) = 1
        Validities(25, 12) = 1
        Validities(25, 4) = 2
        Validities(25, 5) = 2
        Validities(25, 7) = 2
        Validities(25, 8) = 2
        Validities(26, 3) = 1
        Validities(26, 12) = 1
        Validities(26, 4) = 2
        Validities(26, 5) = 2
        Validities(26, 7) = 2
        Validities(26, 8) = 2
        Validities(26, 2) = 4
        Validities(26, 11) = 4
        Validities(28, 1) = 4
        Validities(28, 10) = 2
        Validities(28, 2) = 2
        Validities(28, 11) = 2
        Validities(28, 13) = 2
        Validities(28, 14) = 2
        Validities(28, 15) = 2
        ' A post-processing model starts with these trees collapsed, which overrides the True set
        ' above for ManagerLoadsNodeExpanded.
        If forPostPro Then
            Components.StoreExpandedState(False)
            Materials.StoreExpandedState(False)
            NamedSelections.StoreExpandedState(False)
            ManagerLoadsNodeExpanded = False
        End If
    End Sub
    ''' <summary>
    ''' The ReDim has to come before Initialize, because Initialize writes straight into Validities.
    ''' </summary>
    Public Sub New(ByVal forPostPro As Boolean)
        MyBase.New(forPostPro)
        ReDim Validities(28, 15)
        Initialize(forPostPro)
    End Sub
    ''' <summary>
    ''' Stores an element's node numbers from a text list whose separators may be spaces, commas or
    ''' a mix of both.
    ''' </summary>
    Public Sub SetLinksWithList(ByVal elemID As Integer, ByVal ListOfLinks As String)
        Dim I As Integer, T() As String, Count As Integer, J As Integer
        ' Mid counts from 1 while Chars counts from 0, hence I + 1. Turning every space into a
        ' comma lets a single Split handle either separator.
        For I = 0 To Len(ListOfLinks) - 1
            If ListOfLinks.Chars(I) = " "c Then Mid(ListOfLinks, I + 1, 1) = ","
        Next I
        T = Split(ListOfLinks, ",")
        Count = 0
        For I = 0 To UBound(T)
            ' Tokens whose ValInt is not above zero are skipped and do not take up a node slot.
            If ValInt(T(I)) > 0 Then
                Count = Count + 1
                ' Count keeps advancing past EType, so surplus ids are counted but never stored.
                ' For example, with EType 2 the list "5 9 12" stores 5 and 9 in slots 1 and 2 and
                ' drops 12.
                If Count <= Element(elemID).EType Then ElementNode(elemID, Count) = ValInt(T(I))
            End If
        Next I
    End Sub
    ''' <summary>
    ''' Finds every face, other than theFace itself, that contains all of theFace's node numbers.
    ''' This includes other faces of the same element. A face that has extra nodes beyond those
    ''' still qualifies.
    ''' </summary>
    Public Function AdjacentFaces(ByVal theFace As AFace) As List(Of AFace)
        'returns the other faces that contain all nodes of theFace
        Dim Nodes As New List(Of Integer), I As Integer, ELnum As Integer, TempElem As ElementWrapper
        Dim temp As Dictionary(Of Integer, Integer), ConnectedElem As Integer, Connects As Boolean, I2 As Integer, connectsCurrent As Boolean
        Dim NodeNum As Integer
        ' FaceAnyNode gives the element-local position of the I-th node on the face, and indexing
        ' the element with it yields the node number. The comparison further down uses the same
        ' pattern.
        For I = 1 To Element(theFace.ElemID).NumFaceNodes(theFace.FaceID)
            Nodes.Add(Element(theFace.ElemID)(Element(theFace.ElemID).FaceAnyNode(I, theFace.FaceID)))
        Next
        'generate a list of element numbers to be checked
        temp = New Dictionary(Of Integer, Integer) 'dictionary keys are used to avoid duplicates
        ' Any face containing all of theFace's nodes must contain Nodes(0), so only elements
        ' attached to that first node are candidates. An empty face would make Nodes(0) throw.
        ' Only the keys are used, so each element is checked once even if it is listed twice.
        For Each ELnum In ElementsConnectedToNode(Nodes(0))
            temp(ELnum) = Nothing
        Next
        'collect the faces of these elements that contain all nodes of theFace
        AdjacentFaces = New List(Of AFace)

        For Each ConnectedElem In temp.Keys
            TempElem = Element(ConnectedElem)
            For Each I2 In TempElem.FaceIDs
                Dim tempFace As New AFace(ConnectedElem, I2)
                ' Only the identical face, as judged by AFace.Equals, is skipped. Other faces of
                ' theFace's own element are still tested.
                If Not theFace.Equals(tempFace) Then
                    ' Connects becomes True as soon as one of theFace's nodes is missing from the
                    ' candidate face, which ends the node loop early. The face is kept only if the
                    ' flag stays False.
                    Connects = False
                    'Look through all nodes of theFace whether the face being checked contains each of them
                    For Each NodeNum In Nodes
                        connectsCurrent = False
                        For I = 1 To TempElem.NumFaceNodes(I2)
                            If TempElem(TempElem.FaceAnyNode(I, I2)) = NodeNum Then connectsCurrent = True : Exit For
                        Next
                        If connectsCurrent = False Then
                            Connects = True : Exit For
                        End If
                    Next
                    If Not Connects Then AdjacentFaces.Add(New AFace(ConnectedElem, I2))
                End If
            Next
        Next
    End Function
    ''' <summary>
    ''' Maps each analysis type to its three-character file code. The reader and the writer both go
    ''' through this table, so changing a code here changes what files are written and which stored
    ''' codes are recognised. A value without a case throws.
    ''' </summary>
    Public Shared Function AnalysisTypeCode(ByVal AnType As AnalysisTypeType) As String
        Select Case AnType
            Case AnalysisTypeType.Static2D : Return "S20"
            Case AnalysisTypeType.StaticAxi : Return "SA0"
            Case AnalysisTypeType.Static3D : Return "S30"
            Case AnalysisTypeType.Eigen2D : Return "V20"
            Case AnalysisTypeType.HelmholtzMembrane : Return "V22"
            Case AnalysisTypeType.Eigen3D : Return "V30"
            Case AnalysisTypeType.Modal2D : Return "M20"
            Case AnalysisTypeType.Modal3D : Return "M30"
            Case AnalysisTypeType.DynResp2D : Return "D20"
            Case AnalysisTypeType.DynRespAxi : Return "DA0"
            Case AnalysisTypeType.DynResp3D : Return "D30"
            Case AnalysisTypeType.ThermalSteady3D : Return "T30"
            Case AnalysisTypeType.ThermalTransient3D : Return "T31"
            Case AnalysisTypeType.PotentialFlow2D : Return "F20"
            Case AnalysisTypeType.NonNewtonianVelocity : Return "F22"
            Case AnalysisTypeType.PotentialFlow3D : Return "F30"
            Case AnalysisTypeType.NavierStokes2D : Return "N20"
            Case AnalysisTypeType.NavierStokesAxi : Return "NA0"
            Case AnalysisTypeType.DCCurrent3D : Return "E30"
            Case AnalysisTypeType.ElectroStatic2D : Return "E23"
            Case AnalysisTypeType.ElectroStatic3D : Return "E33"
            Case AnalysisTypeType.MagnetoStatic2D : Return "E24"
            Case AnalysisTypeType.HelmholtzAcoustic2D : Return "A20"
            Case AnalysisTypeType.HelmholtzAcoustic3D : Return "A30"
            Case AnalysisTypeType.AcousticModalResponse3D : Return "A31"
            Case AnalysisTypeType.BucklingBeam2D : Return "B21"
            Case AnalysisTypeType.Buckling3D : Return "B30"
            Case AnalysisTypeType.MaxCode : Return "L30"
            Case Else : Throw New Exception("E527395")
        End Select
    End Function
    ''' <summary>
    ''' Scans the types in order and returns the first one whose code equals the upper-cased input,
    ''' so "s30" matches Static3D. With no match the loop ends without a Return, and the function
    ''' yields the enum's default value of 0, which SetAnalysisTypeByCode tests for.
    ''' </summary>
    Public Shared Function AnalysisTypeByCode(ByVal code As String) As AnalysisTypeType
        Dim II As AnalysisTypeType
        ' Every value from Static2D to MaxCode must have a case in AnalysisTypeCode, otherwise that
        ' call throws during the lookup. MaxCode, 28, is the same as the number of
        ' Validities rows.
        For II = AnalysisTypeType.Static2D To AnalysisTypeType.MaxCode
            If AnalysisTypeCode(II) = UCase$(code) Then Return II
        Next
    End Function

    ''' <summary>
    ''' Sets AnalysisType from a file code, first through the current table and then through retired
    ''' codes mapped to their replacements. For example, "T21" becomes ThermalTransient3D. Any other
    ''' code returns False and leaves AnalysisType unchanged; the Static3D assigned in that branch
    ''' is never stored.
    ''' </summary>
    Public Function SetAnalysisTypeByCode(ByVal Code As String) As Boolean
        Dim A As AnalysisTypeType = AnalysisTypeByCode(Code)
        If A = 0 Then
            ' These retired codes are matched exactly as given, without the upper-casing that
            ' AnalysisTypeByCode applies. Codes such as F26, F27 or E22 are in neither table, so
            ' the reader reports them as invalid right after their own notice.
            Select Case Code
                Case "A21" : A = AnalysisTypeType.HelmholtzAcoustic2D
                Case "V23" : A = AnalysisTypeType.HelmholtzMembrane
                Case "N21" : A = AnalysisTypeType.NavierStokes2D
                Case "NA1" : A = AnalysisTypeType.NavierStokesAxi
                Case "S21" : A = AnalysisTypeType.Static3D
                Case "F24" : A = AnalysisTypeType.ThermalTransient3D
                Case "F34" : A = AnalysisTypeType.ThermalTransient3D
                Case "D10" : A = AnalysisTypeType.DynResp2D
                Case "V10" : A = AnalysisTypeType.Eigen2D
                Case "M10" : A = AnalysisTypeType.Modal2D
                Case "V11" : A = AnalysisTypeType.Eigen2D
                Case "M11" : A = AnalysisTypeType.Modal2D
                Case "T20" : A = AnalysisTypeType.ThermalSteady3D
                Case "T21" : A = AnalysisTypeType.ThermalTransient3D
                Case "E20" : A = AnalysisTypeType.DCCurrent3D
                Case "M21" : A = AnalysisTypeType.Modal2D
                Case "V21" : A = AnalysisTypeType.Eigen2D
                Case "M31" : A = AnalysisTypeType.Modal3D
                Case "V31" : A = AnalysisTypeType.Eigen3D
                Case Else : A = AnalysisTypeType.Static3D : Return False
            End Select
        End If
        AnalysisType = A
        Return True
    End Function

    ''' <summary>
    ''' The 2D set is listed explicitly. Any type not listed here or in IsAxisymmetric counts as 3D,
    ''' MaxCode included.
    ''' </summary>
    Public Function Is2D() As Boolean
        Select Case AnalysisType
            Case AnalysisTypeType.Static2D, AnalysisTypeType.Eigen2D, AnalysisTypeType.HelmholtzMembrane, AnalysisTypeType.Modal2D, AnalysisTypeType.DynResp2D, AnalysisTypeType.PotentialFlow2D, AnalysisTypeType.NonNewtonianVelocity, AnalysisTypeType.NavierStokes2D, AnalysisTypeType.ElectroStatic2D, AnalysisTypeType.MagnetoStatic2D, AnalysisTypeType.HelmholtzAcoustic2D, AnalysisTypeType.BucklingBeam2D : Return True
            Case Else : Return False
        End Select
    End Function
    Public Function IsAxisymmetric() As Boolean
        Select Case AnalysisType
            Case AnalysisTypeType.StaticAxi, AnalysisTypeType.DynRespAxi, AnalysisTypeType.NavierStokesAxi : Return True
        End Select
        Return False
    End Function
    ''' <summary>
    ''' This is derived rather than listed, so a new analysis type counts as 3D unless it is added
    ''' to one of the other two lists.
    ''' </summary>
    Public Function Is3D() As Boolean
        Return Not (Is2D() Or IsAxisymmetric())
    End Function
    ''' <summary>
    ''' Caches the model's cyclic-symmetry selection property in CyclicSymmetryObject and lets it
    ''' adjust the node rotation angles. Without that property the field becomes Nothing and the
    ''' angles stay as given.
    ''' </summary>
    Public Sub CyclicTransformAngles(ByVal angles As IndexedList(Of NodeRotationAngles))
        CyclicSymmetryObject = DirectCast(SelectionProperties.FindByType(GetType(spCyclicSymmetry)), spCyclicSymmetry)
        If CyclicSymmetryObject IsNot Nothing Then
            CyclicSymmetryObject.NodeTransformAngles(angles, Me)
        End If
    End Sub
    ''' <summary>
    ''' Builds the model from a LIML document whose navigator starts on the root element. Each
    ''' section is entered with MoveToChild and must be left with MoveToParent, because the same
    ''' navigator is handed to every collection's reader; stopping one level down would make all
    ''' later lookups miss. Order matters: the analysis type precedes materials and elements, nodes
    ''' precede elements, materials precede components, and named selections precede the properties
    ''' that refer to them.
    ''' </summary>
    Public Sub New(ByVal xpiter As System.Xml.XPath.XPathNodeIterator, ByVal forPostPro As Boolean, ByVal fileFormatVersion As Integer, ByVal cameFromV78File As Boolean)
        Me.New(forPostPro)
        Dim I As Integer, NodeG As Integer, grav As Double, convertToKelvin As Boolean
        ' convert2D3D is never initialised. VB compares Nothing as equal to "", which is how the
        ' later tests for "" detect that no legacy code was seen.
        Dim J As String, convert2D3D As String
        Dim legacyUX As Double, legacyUY As Double, legacyUZ As Double

        ' This is detected first because convertToKelvin is passed to the material, temperature,
        ' property, initial-condition and result readers further down. FileReadError carries
        ' notices as well as errors, and the conversion goes ahead either way.
        If xpiter.Current.MoveToChild("radiation", "") Then
            xpiter.Current.MoveToParent()
            FileReadError("All temperature values will be converted from degrees Celsius to kelvin by adding 273.15." & vbCrLf & vbCrLf & "This model was created with an old version of LISA and contains radiation boundary conditions on element faces. Old versions of LISA required temperatures to be specified in degrees Celsius when radiation boundary conditions were present. Bridador requires temperatures to be specified in absolute units when radiation boundary conditions are present.")
            convertToKelvin = True
        Else
            convertToKelvin = False
        End If

        ' Each retired code gets a notice here. The codes stored in convert2D3D also drive later
        ' changes to elements, mode counts and geometry.
        If xpiter.Current.MoveToChild("analysis", "") Then
            J = xpiter.Current.GetAttribute("type", "")

            ' Codes are compared after upper-casing, so a lower-case code in the file still gets
            ' its notice.
            If J.ToUpper = "N21" Then
                FileReadError("Analysis type ""2D Navier Stokes Quad8"" (N21) is no longer supported. The loaded model will be converted to the enhanced ""2D Navier Stokes"".")
            End If

            If J.ToUpper = "NA1" Then
                FileReadError("Analysis type ""Axisymmetric Navier Stokes Quad8"" (NA1) is no longer supported. The loaded model will be converted to the enhanced ""Axisymmetric Navier Stokes"".")
            End If

            If J.ToUpper = "V23" Then
                FileReadError("Analysis type ""Transverse Vibration of Membrane with Gradients"" (V32) is no longer supported. The loaded model will be converted to the enhanced ""Transverse Vibration of Membrane"" which provides the same functionality.")
            End If

            If J.ToUpper = "F26" Then
                FileReadError("Analysis type ""Wave Motion in a Basin"" (F26) is no longer supported.")
            End If
            If J.ToUpper = "F27" Then
                FileReadError("Analysis type ""Wave Motion in a Basin with Gradients"" (F27) is no longer supported.")
            End If

            If J.ToUpper = "E22" Then
                FileReadError("Analysis type ""2D EM Waves in a Waveguide with Gradients"" (E22) is no longer supported. The loaded model will be converted to the enhanced ""2D EM Waves in a Waveguide"" which provides the same functionality.")
            End If
            If J.ToUpper = "A21" Then
                FileReadError("Analysis type ""2D Acoustic Waves with Gradients"" (A21) is no longer supported. The loaded model will be converted to the enhanced ""2D Acoustic Resonance"" which provides the same functionality.")
            End If

            ' From here on, each retired code is also kept in convert2D3D for the conversions that
            ' run after the mesh is read.
            If J.ToUpper = "S21" Then
                convert2D3D = "S21"
                FileReadError("Analysis type ""2D Static - Plate"" (S21) is no longer supported. The loaded model will be converted to ""3D Static - General"" which provides equivalent functionality.")
            End If

            If J.ToUpper = "F24" Then
                convert2D3D = "F24"
                FileReadError("Analysis type ""2D Fluid - Transient Porous"" (F24) is no longer supported.")
            End If
            If J.ToUpper = "F34" Then
                convert2D3D = "F34"
                FileReadError("Analysis type ""3D Fluid - Transient Porous"" (F34) is no longer supported.")
            End If

            If J.ToUpper = "FA4" Then
                convert2D3D = "FA4"
                FileReadError("Analysis type ""Axisymmetric Fluid - Transient Porous"" (FA4) is no longer supported.")
            End If

            If J.ToUpper = "D10" Then
                convert2D3D = "D10"
                FileReadError("Analysis type ""1D Dynamic Response - Bar"" (D10) is no longer supported.")
            End If
            If J.ToUpper = "V10" Then
                convert2D3D = "V10"
                FileReadError("Analysis type ""1D Modal Vibration - Bar"" (V10) is no longer supported.")
            End If

            If J.ToUpper = "M10" Then
                convert2D3D = "M10"
                FileReadError("Analysis type ""1D Modal Response - Bar"" (M10) is no longer supported.")
            End If
            If J.ToUpper = "V11" Then
                convert2D3D = "V11"
                FileReadError("Analysis type ""1D Modal Vibration - Beam"" (V11) is no longer supported.")
            End If
            If J.ToUpper = "M11" Then
                convert2D3D = "M11"
                FileReadError("Analysis type ""1D Modal Response - Beam"" (M11) is no longer supported.")
            End If


            If J.ToUpper = "F21" Then
                convert2D3D = "F21"
                FileReadError("Analysis type ""2D Fluid - Stream Function"" (F21) is no longer supported.")
            End If
            If J.ToUpper = "F10" Then
                convert2D3D = "F10"
                FileReadError("Analysis type ""1D Hydrodynamic Lubrication"" (F10) is no longer supported.")
            End If


            If J.ToUpper = "FA0" Then
                convert2D3D = "FA0"
                FileReadError("Analysis type ""Axisymmetric Fluid - Velocity Potential"" (FA0) is no longer supported.")
            End If
            If J.ToUpper = "EA0" Then
                convert2D3D = "EA0"
                FileReadError("Analysis type ""Axisymmetric - DC Current"" (EA0) is no longer supported.")
            End If
            If J.ToUpper = "EA3" Then
                convert2D3D = "EA3"
                FileReadError("Analysis type ""Axisymmetric - Electrostatic"" (EA3) is no longer supported.")
            End If
            If J.ToUpper = "EA4" Then
                convert2D3D = "EA4"
                FileReadError("Analysis type ""Axisymmetric - Magnetostatic"" (EA4) is no longer supported.")
            End If
            If J.ToUpper = "TA0" Then
                convert2D3D = "TA0"
                FileReadError("Analysis type ""Axisymmetric - Thermal Steady State"" (TA0) is no longer supported.")
            End If
            If J.ToUpper = "TA1" Then
                convert2D3D = "TA1"
                FileReadError("Analysis type ""Axisymmetric - Thermal Transient"" (TA1) is no longer supported.")
            End If

            If J.ToUpper = "T20" Then
                convert2D3D = "T20"
                FileReadError("Analysis type ""2D Thermal Steady State"" (T20) is no longer supported. The loaded model will be converted to ""Thermal Steady State"" (3D) which provides the same functionality.")
            End If

            If J.ToUpper = "T21" Then
                convert2D3D = "T21"
                FileReadError("Analysis type ""2D Thermal Transient"" (T21) is no longer supported. The loaded model will be converted to ""Thermal Transient"" (3D) which provides the same functionality.")
            End If
            If J.ToUpper = "E20" Then
                convert2D3D = "E20"
                FileReadError("Analysis type ""DC Current Flow 2D"" (E20) is no longer supported. The loaded model will be converted to ""DC Current Flow"" (3D) which provides the same functionality.")
            End If
            If J.ToUpper = "V21" Then
                convert2D3D = "V21"
                FileReadError("Analysis type ""Modal Vibration 2D Beam"" (V21) is no longer supported. The loaded model will be converted to ""Modal Vibration 2D"" which provides the same functionality.")
            End If
            If J.ToUpper = "M21" Then
                convert2D3D = "M21"
                FileReadError("Analysis type ""Modal Response 2D Beam"" (M21) is no longer supported. The loaded model will be converted to ""Modal Response 2D"" which provides the same functionality.")
            End If
            If J.ToUpper = "M31" Then
                convert2D3D = "M31"
                FileReadError("Analysis type ""Modal Response 3D Beam"" (M31) is no longer supported. The loaded model will be converted to ""Modal Response 3D"" which provides the same functionality.")
            End If
            If J.ToUpper = "V31" Then
                convert2D3D = "V31"
                FileReadError("Analysis type ""Modal Vibration 3D Shell and Beam"" (V31) is no longer supported. The loaded model will be converted to ""Modal Vibration 3D"" which provides the same functionality.")
            End If
            ' An unrecognised code is only reported, and reading continues with AnalysisType as
            ' the base constructor left it.
            If Not SetAnalysisTypeByCode(J) Then FileReadError("Invalid analysis type '" & xpiter.Current.GetAttribute("type", "") & "'")

            ' Only the two retired values trigger a notice. Any other value is ignored.
            J = xpiter.Current.GetAttribute("eigensolver", "")
            If J = "direct" Or J = "iterative" Then FileReadError("The eigenvalue solver can no longer be specified. It will be chosen automatically.")

            J = xpiter.Current.GetAttribute("dralgorithm", "")
            ' The value is trimmed and upper-cased, so " newmark " and a missing attribute are
            ' both accepted without comment. Retired solvers only raise a notice.
            Select Case LTrim(RTrim(UCase(J)))
                Case "CENTRAL" : FileReadError("Central difference solver is no longer supported. Newmark will be used instead")
                Case "HOUBOLT" : FileReadError("Houbolt solver is no longer supported. Newmark will be used instead")
                Case "WILSON" : FileReadError("Wilson solver is no longer supported. Newmark will be used instead")
                Case "NEWMARK", ""
                Case Else : FileReadError("Invalid value for dralgorithm: " & J)
            End Select

            NumberOfTimeSteps = ValInt(xpiter.Current.GetAttribute("timesteps", ""))
            TimeStepSizeWithUnit.FromLimlFileString(xpiter.Current.GetAttribute("stepsize", ""), False)
            ' grav holds the step-size attribute parsed as a plain number. It is passed to
            ' SelectionProperties.ReadLimlFile below, and later serves as scratch space in the
            ' axisymmetric coordinate swap.
            grav = ValDbl(xpiter.Current.GetAttribute("stepsize", ""))
            ' Version 8 keeps the output decimation on the analysis element. Version 7 keeps it on
            ' the output element, which is read further down.
            If fileFormatVersion = 8 Then Out_NumberOfTimeSteps = ValInt(xpiter.Current.GetAttribute("decimationnumber", ""))
            GPF_TOL = ValDbl(xpiter.Current.GetAttribute("tol", ""))
            DisplacementConvergenceCriterion = WordToBool(xpiter.Current.GetAttribute("displacementcriterion", ""))
            ForceConvergenceCriterion = WordToBool(xpiter.Current.GetAttribute("forcecriterion", ""))
            WorkConvergenceCriterion = WordToBool(xpiter.Current.GetAttribute("workcriterion", ""))
            GPF_RELAX = ValDbl(xpiter.Current.GetAttribute("relax", ""))

            ' The mode count is stored under "modes" in version 7 and "maxmode" in version 8.
            ' CType rounds to the nearest integer with ties to even, so "10.5" gives 10. Other
            ' versions leave NumberOfModes unchanged.
            If fileFormatVersion = 7 Then
                NumberOfModes = CType(ValDbl(xpiter.Current.GetAttribute("modes", "")), Integer)
            ElseIf fileFormatVersion = 8 Then
                NumberOfModes = CType(ValDbl(xpiter.Current.GetAttribute("maxmode", "")), Integer)
            End If

            EigenShiftPoint = ValDbl(xpiter.Current.GetAttribute("shift", ""))
            xpiter.Current.MoveToParent()
        End If

        ' Version 7 only: a non-zero ambient pressure is reported and then dropped, since nothing
        ' stores it.
        If fileFormatVersion = 7 Then
            If xpiter.Current.MoveToChild("physics", "") Then
                Dim ambientPressure As Double
                ambientPressure = ValDbl(xpiter.Current.GetAttribute("ambientpressure", ""))
                If ambientPressure <> 0.0 Then
                    FileReadError("Ambient pressure (" & ambientPressure & ") is no longer used" & " and will be removed from the loaded model.")
                End If
                xpiter.Current.MoveToParent()
            End If
        End If

        ' Version 7 puts every output file on one element, with a single matrixformat that applies
        ' to both matrices. Version 8 has one element per file, each with its own format. In
        ' version 8 the dense flags are only ever set to True, so an absent element leaves them as
        ' they were.
        If fileFormatVersion = 7 Then
            If xpiter.Current.MoveToChild("output", "") Then
                ' The legacy out-file flag is only reported; nothing keeps it.
                If WordToBool(xpiter.Current.GetAttribute("outfile", "")) Then
                    FileReadError("Legacy .out file is no longer supported. Please use table to save the solution to a text file.")
                End If
                Out_solutionfile = xpiter.Current.GetAttribute("solutionfile", "")
                Out_stiffnessfile = xpiter.Current.GetAttribute("stiffnessmatrixfile", "")
                Out_massfile = xpiter.Current.GetAttribute("massmatrixfile", "")
                Out_loadvectorfile = xpiter.Current.GetAttribute("loadvectorfile", "")
                Out_DOFreorderfile = xpiter.Current.GetAttribute("dofnumberfile", "")

                If xpiter.Current.GetAttribute("matrixformat", "").Trim().ToLower() = "dense" Then
                    Out_SquareMatrixStiffness = True
                    Out_SquareMatrixMass = True
                Else
                    Out_SquareMatrixStiffness = False
                    Out_SquareMatrixMass = False
                End If

                Out_NumberOfTimeSteps = ValInt(xpiter.Current.GetAttribute("numberoftimesteps", ""))

                xpiter.Current.MoveToParent()
            End If
        ElseIf fileFormatVersion = 8 Then
            If xpiter.Current.MoveToChild("solutionfile", "") Then
                Out_solutionfile = xpiter.Current.GetAttribute("filename", "")
                xpiter.Current.MoveToParent()
            End If

            If xpiter.Current.MoveToChild("stiffnessmatrixfile", "") Then
                Out_stiffnessfile = xpiter.Current.GetAttribute("filename", "")
                If xpiter.Current.GetAttribute("format", "").Trim().ToLower() = "dense" Then
                    Out_SquareMatrixStiffness = True
                End If
                xpiter.Current.MoveToParent()
            End If

            If xpiter.Current.MoveToChild("massmatrixfile", "") Then
                Out_massfile = xpiter.Current.GetAttribute("filename", "")
                If xpiter.Current.GetAttribute("format", "").Trim().ToLower() = "dense" Then
                    Out_SquareMatrixMass = True
                End If
                xpiter.Current.MoveToParent()
            End If

            If xpiter.Current.MoveToChild("loadvectorfile", "") Then
                Out_loadvectorfile = xpiter.Current.GetAttribute("filename", "")
                xpiter.Current.MoveToParent()
            End If

            If xpiter.Current.MoveToChild("dofnumberfile", "") Then
                Out_DOFreorderfile = xpiter.Current.GetAttribute("filename", "")
                xpiter.Current.MoveToParent()
            End If
        End If


        ' TempNodeUsed records which node numbers were actually present in the file, because gaps
        ' are filled with placeholder nodes below. It starts with 50001 slots and is redimensioned
        ' to twice any id beyond its end.
        Dim TempNodeUsed(50000) As Boolean
        ' Node ids must run from 1 to N, where N is the number of node elements. A larger id is
        ' reported and skipped; Continue Do jumps to the Loop While test, so MoveToNext still
        ' advances.
        Dim nodeCount As Integer = xpiter.Current.Select("node").Count
        If xpiter.Current.MoveToChild("node", "") Then
            Do
                NodeG = ValInt(xpiter.Current.GetAttribute("nid", ""))
                If NodeG > nodeCount Then
                    FileReadError("Node " & NodeG & " is out of range. Node numbers must be continuous.")
                    Continue Do
                End If
                ' One node is added for each number from NNGESGlobal + 1 up to NodeG, so ids may
                ' arrive in any order. For example, with 3 nodes loaded, nid 6 adds three nodes at
                ' the origin before node 6 receives its coordinates.
                For I = NNGESGlobal + 1 To NodeG
                    AddNode(0.0, 0.0, 0.0)
                Next
                ' The default indexer, YGlobal and ZGlobal called with False address the
                ' undeformed coordinates.
                Me(NodeG, False) = ValDbl(xpiter.Current.GetAttribute("x", ""))
                YGlobal(NodeG, False) = ValDbl(xpiter.Current.GetAttribute("y", ""))
                ZGlobal(NodeG, False) = ValDbl(xpiter.Current.GetAttribute("z", ""))
                If NodeG > UBound(TempNodeUsed) Then ReDim Preserve TempNodeUsed(NodeG * 2)
                TempNodeUsed(NodeG) = True
            Loop While xpiter.Current.MoveToNext("node", "")
            xpiter.Current.MoveToParent()
        End If
        ' Placeholders for ids that were never read are reported here, but they stay in the model
        ' at the origin.
        For I = 1 To NNGESGlobal
            If Not TempNodeUsed(I) Then FileReadError("Node " & I & " is missing. Node numbers must be continuous.")
        Next
        Dim MatDefs As Dictionary(Of Integer, String)
        ' Materials are read before elements and components. The MatDefs they return are passed on
        ' to Components.ReadLimlFile.
        MatDefs = Materials.ReadLimlFile(xpiter, AnalysisType, convertToKelvin, fileFormatVersion)

        ' The element count is taken over all elsets together, so element ids must be continuous
        ' across the sets rather than within each one. Out-of-range ids are skipped just as for
        ' nodes, and gaps are filled through Mesh.AddElement.
        Dim elemCount As Integer = xpiter.Current.Select("elset/elem").Count
        If xpiter.Current.MoveToChild("elset", "") Then
            Dim ElemG As Integer, OffsElemG As Integer
            Do
                If xpiter.Current.MoveToChild("elem", "") Then
                    Do
                        ElemG = ValInt(xpiter.Current.GetAttribute("eid", ""))
                        If ElemG > elemCount Then
                            FileReadError("Element " & ElemG & " is out of range. Element numbers must be continuous.")
                            Continue Do
                        End If
                        For OffsElemG = NEGESGlobal + 1 To ElemG
                            Mesh.AddElement()
                        Next
                        ' The shape is assigned, and a version 7 QUAD12 downgraded to QUAD4,
                        ' before the node list is stored. That way the EType cap in
                        ' SetLinksWithList applies to the element's final shape.
                        ElementShape(ElemG) = ElementWrapper.ShapeByName(xpiter.Current.GetAttribute("shape", ""))
                        If fileFormatVersion = 7 AndAlso ElementShape(ElemG) = ShapeType.QUAD12 Then
                            FileReadError("Element " & ElemG & " is QUAD12. This is no longer available and will be converted to QUAD4.")
                            ElementShape(ElemG) = ShapeType.QUAD4
                        End If
                        SetLinksWithList(ElemG, xpiter.Current.GetAttribute("nodes", ""))
                        ' Truss is always set explicitly, one way or the other. The attribute is
                        ' trimmed and lower-cased before it is compared with BoolToWord(True).
                        If xpiter.Current.GetAttribute("truss", "").Trim().ToLower() = BoolToWord(True) Then
                            Element(ElemG).Truss = True
                        Else
                            Element(ElemG).Truss = False
                        End If
                        ' For the retired beam codes V21, M21 and M31, line elements lose the
                        ' truss flag whatever the file says. The version 7 rules below keep it
                        ' False: their first rule needs convert2D3D to be empty, and the target
                        ' types rate truss only USEFUL.
                        If Element(ElemG).Shape = ShapeType.LINE2 Then
                            If convert2D3D = "V21" Or convert2D3D = "M21" Or convert2D3D = "M31" Then Element(ElemG).Truss = False
                        End If

                        ' The shell offset is read for every element, whatever its shape.
                        Element(ElemG).ShellOffsetWithUnit.FromLimlFileString(xpiter.Current.GetAttribute("shelloffset", ""), False)
                        ' Version 7 line elements go through these rules in order. Modal and eigen
                        ' models without a legacy code become trusses, then ValidityElemProps
                        ' forces the flag where the current type requires or forbids it, then
                        ' V10/M10 force truss and V11/M11 force beam. Later rules win, so a
                        ' DynResp2D LINE2 always ends up a truss.
                        If fileFormatVersion = 7 Then
                            If Element(ElemG).Shape = ShapeType.LINE2 Then
                                If (AnalysisType = AnalysisTypeType.Eigen2D Or AnalysisType = AnalysisTypeType.Eigen3D Or AnalysisType = AnalysisTypeType.Modal2D Or AnalysisType = AnalysisTypeType.Modal3D) And convert2D3D = "" Then Element(ElemG).Truss = True
                                If ValidityElemProps(Element(ElemG).Shape, ElemPropID.Truss) = VALID.REQD Then
                                    Element(ElemG).Truss = True
                                ElseIf ValidityElemProps(Element(ElemG).Shape, ElemPropID.Truss) = VALID.NOTALLOWED Then
                                    Element(ElemG).Truss = False
                                End If
                                If convert2D3D = "V10" Or convert2D3D = "M10" Then Element(ElemG).Truss = True
                                If convert2D3D = "V11" Or convert2D3D = "M11" Then Element(ElemG).Truss = False
                            End If
                            ' A default orientation is set first, and the attribute checks below
                            ' may replace it. Static3D line elements start with a V vector of (0,
                            ' 1, 0) and angle 0; every other element starts with the default way.
                            If AnalysisType = AnalysisTypeType.Static3D And Element(ElemG).Shape = ShapeType.LINE2 Then
                                Element(ElemG).OrientationWay = OrientationType.VectorV
                                Element(ElemG).OrientationVectorVX = 0.0
                                Element(ElemG).OrientationVectorVY = 1.0
                                Element(ElemG).OrientationVectorVZ = 0.0
                                Element(ElemG).OrientationAngleDegrees = 0.0
                            Else
                                Element(ElemG).OrientationWay = OrientationType.DefaultWay
                            End If
                            ' The checks run in priority order (rotated, legacy, angle without
                            ' vertical, vertical, explicit components) and only the first match
                            ' applies. Both angle forms use a V vector: (0, 1, 0) normally and
                            ' (-1, 0, 0) when vertical. The angle is read with the unit flag set
                            ' to True.
                            If (xpiter.Current.GetAttribute("rotated", "").Trim.ToLower() = BoolToWord(True)) Then
                                Element(ElemG).OrientationWay = OrientationType.OtherOrientation
                            ElseIf xpiter.Current.GetAttribute("legacy", "").Trim.ToLower() = BoolToWord(True) Then
                                ' The legacy flag turns the element's old shell orientation into a
                                ' U vector through ElementMatrices, and that vector is stored as
                                ' the U orientation.
                                ElementMatrices.ConvertLegacyShellOrientationToUVector(Element(ElemG), legacyUX, legacyUY, legacyUZ)
                                Element(ElemG).OrientationWay = OrientationType.VectorU
                                Element(ElemG).OrientationVectorUX = legacyUX
                                Element(ElemG).OrientationVectorUY = legacyUY
                                Element(ElemG).OrientationVectorUZ = legacyUZ
                            ElseIf xpiter.Current.GetAttribute("angle", "") <> "" And Not xpiter.Current.GetAttribute("vertical", "").Trim.ToLower() = BoolToWord(True) Then
                                Element(ElemG).OrientationWay = OrientationType.VectorV
                                Element(ElemG).OrientationVectorVX = 0.0
                                Element(ElemG).OrientationVectorVY = 1.0
                                Element(ElemG).OrientationVectorVZ = 0.0
                                Element(ElemG).Orientation.AngleWithUnit.FromLimlFileString(xpiter.Current.GetAttribute("angle", ""), True)
                            ElseIf xpiter.Current.GetAttribute("vertical", "").Trim.ToLower() = BoolToWord(True) Then
                                Element(ElemG).OrientationWay = OrientationType.VectorV
                                Element(ElemG).OrientationVectorVX = -1.0
                                Element(ElemG).OrientationVectorVY = 0.0
                                Element(ElemG).OrientationVectorVZ = 0.0
                                Element(ElemG).Orientation.AngleWithUnit.FromLimlFileString(xpiter.Current.GetAttribute("angle", ""), True)
                            ElseIf xpiter.Current.GetAttribute("orientationx", "") <> "" Or xpiter.Current.GetAttribute("orientationy", "") <> "" Or xpiter.Current.GetAttribute("orientationz", "") <> "" Then
                                If Element(ElemG).Shape = ShapeType.LINE2 Then
                                    Element(ElemG).OrientationWay = OrientationType.VectorV
                                    Element(ElemG).OrientationVectorVX = ValDbl(xpiter.Current.GetAttribute("orientationx", ""))
                                    Element(ElemG).OrientationVectorVY = ValDbl(xpiter.Current.GetAttribute("orientationy", ""))
                                    Element(ElemG).OrientationVectorVZ = ValDbl(xpiter.Current.GetAttribute("orientationz", ""))
                                Else
                                    Element(ElemG).OrientationWay = OrientationType.VectorU
                                    Element(ElemG).OrientationVectorUX = ValDbl(xpiter.Current.GetAttribute("orientationx", ""))
                                    Element(ElemG).OrientationVectorUY = ValDbl(xpiter.Current.GetAttribute("orientationy", ""))
                                    Element(ElemG).OrientationVectorUZ = ValDbl(xpiter.Current.GetAttribute("orientationz", ""))
                                End If
                            End If
                        ElseIf fileFormatVersion = 8 Then
                            ' Version 8 reads all six vector components and the angle
                            ' unconditionally, then chooses the orientation way from which
                            ' attributes are present. The order is rotated, then both U and V, U
                            ' only, V only, and otherwise the default. For example, a file giving
                            ' only orientationvz selects VectorV even though the U components were
                            ' still read and stored.
                            Element(ElemG).OrientationVectorUX = ValDbl(xpiter.Current.GetAttribute("orientationux", ""))
                            Element(ElemG).OrientationVectorUY = ValDbl(xpiter.Current.GetAttribute("orientationuy", ""))
                            Element(ElemG).OrientationVectorUZ = ValDbl(xpiter.Current.GetAttribute("orientationuz", ""))
                            Element(ElemG).OrientationVectorVX = ValDbl(xpiter.Current.GetAttribute("orientationvx", ""))
                            Element(ElemG).OrientationVectorVY = ValDbl(xpiter.Current.GetAttribute("orientationvy", ""))
                            Element(ElemG).OrientationVectorVZ = ValDbl(xpiter.Current.GetAttribute("orientationvz", ""))
                            Element(ElemG).Orientation.AngleWithUnit.FromLimlFileString(xpiter.Current.GetAttribute("angle", ""), True)
                            If (xpiter.Current.GetAttribute("rotated", "").Trim.ToLower() = BoolToWord(True)) Then
                                Element(ElemG).OrientationWay = OrientationType.OtherOrientation
                            ElseIf (xpiter.Current.GetAttribute("orientationux", "") <> "" Or xpiter.Current.GetAttribute("orientationuy", "") <> "" Or xpiter.Current.GetAttribute("orientationuz", "") <> "") And
                                (xpiter.Current.GetAttribute("orientationvx", "") <> "" Or xpiter.Current.GetAttribute("orientationvy", "") <> "" Or xpiter.Current.GetAttribute("orientationvz", "") <> "") Then
                                Element(ElemG).OrientationWay = OrientationType.VectorUV
                            ElseIf xpiter.Current.GetAttribute("orientationux", "") <> "" Or xpiter.Current.GetAttribute("orientationuy", "") <> "" Or xpiter.Current.GetAttribute("orientationuz", "") <> "" Then
                                Element(ElemG).OrientationWay = OrientationType.VectorU
                            ElseIf xpiter.Current.GetAttribute("orientationvx", "") <> "" Or xpiter.Current.GetAttribute("orientationvy", "") <> "" Or xpiter.Current.GetAttribute("orientationvz", "") <> "" Then
                                Element(ElemG).OrientationWay = OrientationType.VectorV
                            Else
                                Element(ElemG).OrientationWay = OrientationType.DefaultWay
                            End If
                        End If
                    Loop While xpiter.Current.MoveToNext("elem", "")
                    xpiter.Current.MoveToParent()
                End If
            Loop While xpiter.Current.MoveToNext("elset", "")
            xpiter.Current.MoveToParent()
        End If
        ' Reports every element number that still has no element, such as numbers left empty by
        ' skipped out-of-range ids.
        For I = 1 To NEGESGlobal
            If Element(I) Is Nothing Then FileReadError("Element " & I & " is missing. Element numbers must be continuous.")
        Next
        ' Reported only once, by leaving the loop at the first TRI3 found. The elements themselves
        ' are kept.
        If fileFormatVersion = 7 AndAlso AnalysisType = AnalysisTypeType.Static3D Then
            For I = 1 To NEGESGlobal
                If Element(I).Shape = ShapeType.TRI3 Then FileReadError("This model contains tri3 thin shells. They are no longer supported. Please convert them to tri6 or other shapes.") : Exit For
            Next
        End If
        ' Components need both the mesh and the material definitions read above.
        Components.ReadLimlFile(xpiter, Me, MatDefs, fileFormatVersion)

        If fileFormatVersion = 7 Then
            ' Retired body-force sections are reported but their contents are not read.
            If xpiter.Current.MoveToChild("bodyforcex", "") Then
                FileReadError("Body force X is no longer supported and will be removed from the loaded model.")
                xpiter.Current.MoveToParent()
            End If
            If xpiter.Current.MoveToChild("bodyforcey", "") Then
                FileReadError("Body force Y is no longer supported and will be removed from the loaded model.")
                xpiter.Current.MoveToParent()
            End If
        End If

        ' The flag tells the temperature reader whether the model is a transient thermal one.
        NodeTemperatures.ReadLimlFile(xpiter, AnalysisType = AnalysisTypeType.ThermalTransient3D, convertToKelvin, fileFormatVersion, True)

        ' Named selections are read first because SelectionProperties and InitialConditions
        ' resolve their references through them.
        NamedSelections.ReadLimlFile(xpiter)
        SelectionProperties.ReadLimlFile(xpiter, grav, NamedSelections, Me, convertToKelvin, fileFormatVersion, False)
        InitialConditions.ReadLimlFile(xpiter, convertToKelvin, NamedSelections, NNGESGlobal, fileFormatVersion)

        ' noname reflects only the last loadcase scanned, but it only matters when there is
        ' exactly one.
        Dim LoadCasesCount As Integer = 0
        Dim noname As Boolean
        If xpiter.Current.MoveToChild("loadcase", "") Then
            Do
                noname = (xpiter.Current.GetAttribute("name", "") = "")
                LoadCasesCount += 1
            Loop While xpiter.Current.MoveToNext("loadcase", "")
            xpiter.Current.MoveToParent()
        End If
        ' A single unnamed loadcase is treated as the model's base loads. Its temperatures and
        ' selection properties are read straight into the model, without Kelvin conversion, with
        ' 0.0 in place of grav and the final flag set to True. Named loadcases, or more than one,
        ' go to LoadCases instead.
        If (LoadCasesCount = 1) And (noname) Then
            xpiter.Current.MoveToChild("loadcase", "")
            NodeTemperatures.ReadLimlFile(xpiter, False, False, fileFormatVersion, True)
            SelectionProperties.ReadLimlFile(xpiter, 0.0, NamedSelections, Me, False, fileFormatVersion, True)
            xpiter.Current.MoveToParent()
        Else
            LoadCases.ReadLimlFile(xpiter, NamedSelections, Me, fileFormatVersion)
        End If
        CoupledDOFs.ReadLimlFile(xpiter)
        Tables.ReadLimlFile(xpiter)

        ' Results are optional. The NavierStokesAxi flag marks the one version 7 case whose node
        ' coordinates are swapped further down.
        If xpiter.Current.MoveToChild("results", "") Then
            SolveStats = SolveStatsClass.ReadLimlFile(xpiter)
            FieldValues.ReadLimlFile(xpiter, convertToKelvin, (AnalysisType = AnalysisTypeType.NavierStokesAxi) And (fileFormatVersion = 7))
            LoadCases.ReadLimlFile(xpiter, NamedSelections, Me, fileFormatVersion)
            TimeSteps.ReadLimlFile(xpiter, convertToKelvin)
            Modes.ReadLimlFile(xpiter)

            xpiter.Current.MoveToParent()
        End If
        ' Retired beam codes get three or six modes per node; the version 7 block below sets the
        ' same values again. For example, 100 nodes under M31 give 600.
        If convert2D3D = "M21" Then NumberOfModes = NNGESGlobal * 3
        If convert2D3D = "M31" Then NumberOfModes = NNGESGlobal * 6
        ' Rotation transforms are converted only once the mesh and selection properties exist,
        ' because they become directed constraints on the model.
        ConvertV7or80TransformRxyz(xpiter)
        ' Version 7 geometry and mode-count conversions, chosen by the retired code.
        If fileFormatVersion = 7 Then
            Select Case convert2D3D
                Case "S21"
                    'For static plane, set models as z=0. (seems like a reasonable thing to do)
                    For I = 1 To NNGESGlobal : ZGlobal(I, False) = 0.0 : Next
                    'For static plane, set models local x direction tangent to element (seems like a reasonable thing to do)
                    For I = 1 To NEGESGlobal
                        Element(I).OrientationWay = OrientationType.VectorU
                        Element(I).OrientationVectorUX = 1.0
                        Element(I).OrientationVectorUY = 0.0
                        Element(I).OrientationVectorUZ = 0.0
                    Next
                Case "T20", "T21", "E20"
                    Convert2dThermalOrDCTo3d()
                ' Mode counts of two, three or six per node for the 1D and beam codes; for
                ' example, 40 nodes under M10 give 80 modes.
                Case "M10" : NumberOfModes = NNGESGlobal * 2
                Case "M11", "M21" : NumberOfModes = NNGESGlobal * 3
                Case "M31" : NumberOfModes = NNGESGlobal * 6
            End Select

            ' Native version 7 modal models also get a fixed count: two per node in 2D and three
            ' in 3D. Because convert2D3D is Nothing when no legacy code was seen, the test for ""
            ' succeeds.
            If AnalysisType = AnalysisTypeType.Modal2D And convert2D3D = "" Then NumberOfModes = NNGESGlobal * 2
            If AnalysisType = AnalysisTypeType.Modal3D And convert2D3D = "" Then NumberOfModes = NNGESGlobal * 3

            ' The axisymmetric axis moves from X to Y by swapping every node's x and y, with grav
            ' as the temporary. WriteLimlFile swaps them back when it writes such a model in
            ' version 7.
            If AnalysisType = AnalysisTypeType.NavierStokesAxi Then
                FileReadError("The axis of symmetry for axisymmetric analysis types must now be the Y axis. The model" & " will be automatically converted by swapping X and Y velocities and node coordinates and negating the Z" & " component of vorticity.")
                For I = 1 To NNGESGlobal
                    grav = Me(I, False)
                    Me(I, False) = YGlobal(I, False)
                    YGlobal(I, False) = grav
                Next
            End If
        End If

        ' Only for files flagged cameFromV78File: a notice is raised when either the base
        ' selection properties or the loadcases hold forces on shell faces.
        If cameFromV78File Then
            If SelectionProperties.LookForForcesOnShellFaces(Me) OrElse LoadCases.LookForForcesOnShellFaces(Me) Then
                FileReadError("Warning: A force on a shell face is applied at the offset location of the shell's face in Bridador. In LISA, it is applied at the midplane of the element. This may lead to different results.")
            End If
        End If

        ' The physics element is read a second time here, independently of the version 7
        ' ambient-pressure check. If the element is missing, all three constants stay at their
        ' declared 0.
        If cameFromV78File Then
            Dim mu0 As Double, eps0 As Double, stefan As Double

            If xpiter.Current.MoveToChild("physics", "") Then
                mu0 = ValDbl(xpiter.Current.GetAttribute("u0", ""))
                eps0 = ValDbl(xpiter.Current.GetAttribute("e0", ""))
                stefan = ValDbl(xpiter.Current.GetAttribute("stefan", ""))
                xpiter.Current.MoveToParent()
            End If

            ' Each factor is the file's constant divided by the standard value used here. For
            ' example, a file storing stefan = 5.670373E-08 gives a factor of 1. A constant that is
            ' missing or 0 counts as the standard one, so its values are left unchanged.
            If stefan = 0 Then stefan = StefanBoltzmannSI
            If mu0 = 0 Then mu0 = PermeabilityOfFreeSpaceSI
            If eps0 = 0 Then eps0 = PermittivityOfFreeSpaceSI
            SelectionProperties.AdjustEmissivities(stefan / StefanBoltzmannSI)
            Materials.AdjustPermeabilities(mu0 / PermeabilityOfFreeSpaceSI)
            Materials.AdjustPermittivities(eps0 / PermittivityOfFreeSpaceSI)
        End If

    End Sub
    ''' <summary>
    ''' Reads per-node rotation angles from the transformrx, transformry and transformrz elements,
    ''' one component each, keyed by nid. It then lets cyclic symmetry adjust them and hands them to
    ''' SelectionProperties to become directed constraints. Every node gets an entry first, so a
    ''' node with no transform keeps a fresh NodeRotationAngles.
    ''' </summary>
    Private Sub ConvertV7or80TransformRxyz(ByVal xpiter As System.Xml.XPath.XPathNodeIterator)
        Dim angles As New IndexedList(Of NodeRotationAngles), NodeG As Integer, I As Integer
        For I = 1 To NNGESGlobal
            angles(I) = New NodeRotationAngles
        Next
        If xpiter.Current.MoveToChild("transformrx", "") Then
            Do
                NodeG = ValInt(xpiter.Current.GetAttribute("nid", ""))
                angles(NodeG).X = ValDbl(xpiter.Current.GetAttribute("value", ""))
            Loop While xpiter.Current.MoveToNext("transformrx", "")
            xpiter.Current.MoveToParent()
        End If
        If xpiter.Current.MoveToChild("transformry", "") Then
            Do
                NodeG = ValInt(xpiter.Current.GetAttribute("nid", ""))
                angles(NodeG).Y = ValDbl(xpiter.Current.GetAttribute("value", ""))
            Loop While xpiter.Current.MoveToNext("transformry", "")
            xpiter.Current.MoveToParent()
        End If
        If xpiter.Current.MoveToChild("transformrz", "") Then
            Do
                NodeG = ValInt(xpiter.Current.GetAttribute("nid", ""))
                angles(NodeG).Z = ValDbl(xpiter.Current.GetAttribute("value", ""))
            Loop While xpiter.Current.MoveToNext("transformrz", "")
            xpiter.Current.MoveToParent()
        End If
        ' Cyclic symmetry adjusts the angles before they are converted, so the constraints see the
        ' adjusted values.
        CyclicTransformAngles(angles)

        SelectionProperties.ConvertTransformToDirectedConstraints(Me, angles)
    End Sub
    ''' <summary>
    ''' Prepares a version 7 2D thermal or DC-current model for 3D use. Components are split so that
    ''' none mixes flat and other elements, materials are converted, flat elements get an in-plane U
    ''' orientation, and z coordinates are flattened or checked.
    ''' </summary>
    Private Sub Convert2dThermalOrDCTo3d()
        Dim componentUses As New Dictionary(Of Integer, ComponentUse)
        Dim ComponentId As Integer, iElem As Integer, newComponentId As Integer, I As Integer, I2 As Integer, Axyz As Integer
        Dim minZ As Double, maxZ As Double, maxX As Double, minX As Double, maxY As Double, minY As Double
        ' Classifies each component by whether it holds flat elements, other elements or both.
        For I = 1 To NEGESGlobal
            ComponentId = Element(I).ComponentId
            If Not componentUses.ContainsKey(ComponentId) Then
                componentUses(ComponentId) = New ComponentUse
            End If
            If Element(I).IsFlat Then componentUses(ComponentId).Shell = True Else componentUses(ComponentId).Other = True
        Next

        'Duplicate components that contain a mix of 2D and other elements and move the 2D elements to the duplicate
        For Each ComponentId In componentUses.Keys
            ' A mixed component is duplicated under the same name, and its flat elements move to
            ' the copy, which leaves both components uniform. Only element component ids change
            ' during this loop, never componentUses itself.
            If componentUses(ComponentId).Shell And componentUses(ComponentId).Other Then
                newComponentId = Components.AddDuplicate(ComponentId, Components.Name(ComponentId))
                For I = 1 To Me.NEGESGlobal
                    If Me.Element(I).ComponentId = ComponentId And Me.Element(I).IsFlat Then
                        Me.Element(I).ComponentId = newComponentId
                    End If
                Next
            End If
        Next

        ' Materials are converted after the split, so each component already holds a single kind
        ' of element.
        Materials.Convert2dThermalOrDcTo3d(Me)

        'Make sure 2D elements are still oriented sensibly
        For I = 1 To NEGESGlobal
            If Element(I).IsFlat Then
                Element(I).OrientationWay = OrientationType.VectorU
                Element(I).OrientationVectorUX = 1.0
                Element(I).OrientationVectorUY = 0.0
                Element(I).OrientationVectorUZ = 0.0
            End If
        Next

        ' Decides how to treat z. A model with only flat elements is projected onto z = 0, while a
        ' mixed model is only checked.
        Dim flatUsed As Boolean, otherUsed As Boolean
        For I = 1 To NEGESGlobal
            If Element(I).IsFlat Then
                flatUsed = True
            Else
                otherUsed = True
            End If
        Next

        If flatUsed And Not otherUsed Then
            For Axyz = 1 To NNGESGlobal
                ZGlobal(Axyz, False) = 0.0
            Next
        End If

        ' In a mixed model, the z span of all flat-element nodes is compared with one millionth of
        ' the whole model's x and y spans from BoundingBox, hidden nodes included. For example,
        ' with an x span of 10, a z span of 0.00002 exceeds 0.00001 and raises the warning.
        If flatUsed And otherUsed Then
            Dim minZ0 As Double, maxZ0 As Double
            ' Starting at the opposite extremes lets the first node set both bounds.
            minZ = Double.MaxValue
            maxZ = Double.MinValue
            For iElem = 1 To NEGESGlobal
                If Element(iElem).IsFlat Then
                    For I2 = 1 To Element(iElem).EType
                        minZ = Math.Min(minZ, Element(iElem).GetZ(I2))
                        maxZ = Math.Max(maxZ, Element(iElem).GetZ(I2))
                    Next
                End If
            Next
            Me.BoundingBox(minX, minY, minZ0, maxX, maxY, maxZ0, True)
            If maxZ - minZ > (maxX - minX) * 0.000001 Or maxZ - minZ > (maxY - minY) * 0.000001 Then
                FileReadError("Warning: Some 2D plane elements are distorted out of the 2D plane. Their behaviour may change after" & " they are converted to 3D shell elements because their z-coordinates will no longer be ignored.")
            End If
        End If

    End Sub
    ''' <summary>
    ''' Writes the model in this order: analysis settings, physics and output in the layout for the
    ''' version, nodes, components, base temperatures and properties, coupled DOFs, initial
    ''' conditions, loadcases, materials, named selections, tables, then results. Settings that are
    ''' zero or false are left out.
    ''' </summary>
    Public Sub WriteLimlFile(ByRef Writer As System.Xml.XmlWriter, ByVal fileFormatVersion As LimlFormatVersion)
        Writer.WriteStartElement("analysis")
        Writer.WriteAttributeString("type", AnalysisTypeCode(AnalysisType))

        If NumberOfTimeSteps <> 0 Then Writer.WriteAttributeString("timesteps", CStr(NumberOfTimeSteps))
        If NonZero(Me.TimeStepSize) Then Writer.WriteAttributeString("stepsize", Me.TimeStepSizeWithUnit.ToString)
        If fileFormatVersion = LimlFormatVersion.v8 AndAlso Out_NumberOfTimeSteps > 0 Then Writer.WriteAttributeString("decimationnumber", CStr(Out_NumberOfTimeSteps))
        If NonZero(GPF_TOL) Then Writer.WriteAttributeString("tol", CStr(GPF_TOL))
        If NonZero(GPF_RELAX) Then Writer.WriteAttributeString("relax", CStr(GPF_RELAX))
        If DisplacementConvergenceCriterion Then Writer.WriteAttributeString("displacementcriterion", BoolToWord(True))
        If ForceConvergenceCriterion Then Writer.WriteAttributeString("forcecriterion", BoolToWord(True))
        If WorkConvergenceCriterion Then Writer.WriteAttributeString("workcriterion", BoolToWord(True))

        ' The mode count uses the same version-specific attribute names the constructor reads.
        If NumberOfModes <> 0 Then
            If fileFormatVersion = LimlFormatVersion.v7 Then
                Writer.WriteAttributeString("modes", CStr(NumberOfModes))
            ElseIf fileFormatVersion = LimlFormatVersion.v8 Then
                Writer.WriteAttributeString("maxmode", CStr(NumberOfModes))
            End If
        End If

        If NonZero(EigenShiftPoint) Then Writer.WriteAttributeString("shift", CStr(EigenShiftPoint))
        If (fileFormatVersion = LimlFormatVersion.v7) AndAlso StressStiffening Then
            Writer.WriteAttributeString("stressstiffening", BoolToWord(True))
        End If

        Writer.WriteEndElement()

        ' Version 7 physics always records the standard SI constants, so reading this file again
        ' with cameFromV78File yields scaling factors of exactly 1.
        If (fileFormatVersion = LimlFormatVersion.v7) Then
            Writer.WriteStartElement("physics")
            Writer.WriteAttributeString("u0", CStr(PermeabilityOfFreeSpaceSI))
            Writer.WriteAttributeString("e0", CStr(PermittivityOfFreeSpaceSI))
            Writer.WriteAttributeString("stefan", CStr(StefanBoltzmannSI))
            ' TensionPerLength returns 0 without the property, and the attribute is then left out.
            ' t0 is written only when a thermal stress property exists.
            If (TensionPerLength() <> 0.0) Then Writer.WriteAttributeString("tensionperlength", CStr(TensionPerLength()))
            Dim thTension As ISelectionProperty = SelectionProperties.FindByType(GetType(spThermalStress))
            If thTension IsNot Nothing Then
                Writer.WriteAttributeString("t0", CStr(DirectCast(thTension, spThermalStress).ReferenceTemperature))
            End If
            Writer.WriteEndElement()
        End If

        ' Version 7 always writes the four output flags as true, and a single dense format when
        ' either matrix is dense. Reading it back sets both dense flags, so one dense matrix comes
        ' back as two.
        If (fileFormatVersion = LimlFormatVersion.v7) Then
            Writer.WriteStartElement("output")
            Writer.WriteAttributeString("stress", BoolToWord(True))
            Writer.WriteAttributeString("reaction", BoolToWord(True))
            Writer.WriteAttributeString("inmodel", BoolToWord(True))
            Writer.WriteAttributeString("elementvalues", BoolToWord(True))
            If Out_solutionfile <> vbNullString Then Writer.WriteAttributeString("solutionfile", Out_solutionfile)
            If Out_stiffnessfile <> vbNullString Then Writer.WriteAttributeString("stiffnessmatrixfile", Out_stiffnessfile)
            If Out_massfile <> vbNullString Then Writer.WriteAttributeString("massmatrixfile", Out_massfile)
            If Out_loadvectorfile <> vbNullString Then Writer.WriteAttributeString("loadvectorfile", Out_loadvectorfile)
            If Out_DOFreorderfile <> vbNullString Then Writer.WriteAttributeString("dofnumberfile", Out_DOFreorderfile)
            If Out_SquareMatrixMass Or Out_SquareMatrixStiffness Then Writer.WriteAttributeString("matrixformat", "dense")

            If Out_NumberOfTimeSteps > 0 Then Writer.WriteAttributeString("numberoftimesteps", CStr(Out_NumberOfTimeSteps))

            Writer.WriteEndElement()
        ElseIf (fileFormatVersion = LimlFormatVersion.v8) Then
            If Out_solutionfile <> vbNullString Then
                Writer.WriteStartElement("solutionfile")
                Writer.WriteAttributeString("filename", Out_solutionfile)
                Writer.WriteEndElement()
            End If

            If Out_stiffnessfile <> vbNullString Then
                Writer.WriteStartElement("stiffnessmatrixfile")
                Writer.WriteAttributeString("filename", Out_stiffnessfile)
                If Out_SquareMatrixStiffness Then
                    Writer.WriteAttributeString("format", "dense")
                End If
                Writer.WriteEndElement()
            End If

            If Out_massfile <> vbNullString Then
                Writer.WriteStartElement("massmatrixfile")
                Writer.WriteAttributeString("filename", Out_massfile)
                If Out_SquareMatrixMass Then
                    Writer.WriteAttributeString("format", "dense")
                End If
                Writer.WriteEndElement()
            End If

            If Out_loadvectorfile <> vbNullString Then
                Writer.WriteStartElement("loadvectorfile")
                Writer.WriteAttributeString("filename", Out_loadvectorfile)
                Writer.WriteEndElement()
            End If

            If Out_DOFreorderfile <> vbNullString Then
                Writer.WriteStartElement("dofnumberfile")
                Writer.WriteAttributeString("filename", Out_DOFreorderfile)
                Writer.WriteEndElement()
            End If
        End If

        Dim I As Integer

        ' Version 7 axisymmetric Navier-Stokes models are stored with x and y swapped, the reverse
        ' of the swap the constructor applies. Solution models are written without the swap.
        If (AnalysisType = AnalysisTypeType.NavierStokesAxi) And (fileFormatVersion = LimlFormatVersion.v7) And (IsSolution = False) Then
            For I = 1 To NNGESGlobal
                Writer.WriteStartElement("node")
                Writer.WriteAttributeString("nid", "", CStr(I))
                Writer.WriteAttributeString("x", "", CStr(YGlobal(I, False)))
                Writer.WriteAttributeString("y", "", CStr(Me(I, False)))
                Writer.WriteAttributeString("z", "", CStr(ZGlobal(I, False)))
                Writer.WriteEndElement()
            Next I
        Else
            For I = 1 To NNGESGlobal
                Writer.WriteStartElement("node")
                Writer.WriteAttributeString("nid", "", CStr(I))
                Writer.WriteAttributeString("x", "", CStr(Me(I, False)))
                Writer.WriteAttributeString("y", "", CStr(YGlobal(I, False)))
                Writer.WriteAttributeString("z", "", CStr(ZGlobal(I, False)))
                Writer.WriteEndElement()
            Next I
        End If

        Dim MaterialNameToIds As Dictionary(Of String, Integer)

        ' Materials get numeric ids first so components can refer to them, and the same mapping
        ' goes to Materials.WriteLimlFile, so both sides agree.
        MaterialNameToIds = Materials.CreateNameToIdMapping()

        'Write Components group
        Components.WriteLimlFile(Writer, Me, MaterialNameToIds, fileFormatVersion)

        ' Convergence data is written only for version 7 thermal models that RequiresIterations
        ' reports as iterative.
        Dim ApplyConvergence As Boolean = ((AnalysisType = AnalysisTypeType.ThermalSteady3D) Or (AnalysisType = AnalysisTypeType.ThermalTransient3D)) And RequiresIterations() And (fileFormatVersion = LimlFormatVersion.v7)

        ' A version 7 static model without loadcases gets its base temperatures and properties
        ' wrapped in one unnamed loadcase element. The constructor maps exactly this shape back to
        ' base loads.
        If (fileFormatVersion = LimlFormatVersion.v7) AndAlso ((AnalysisType = AnalysisTypeType.Static2D Or AnalysisType = AnalysisTypeType.Static3D Or AnalysisType = AnalysisTypeType.StaticAxi) And LoadCases.Count = 0) Then
            Writer.WriteStartElement("loadcase")
            NodeTemperatures.WriteLimlFile(Writer, LimlFormatVersion.v7, True, False)
            SelectionProperties.WriteLimlFile(Writer, Me, LimlFormatVersion.v7, True, False)
            Writer.WriteEndElement()
        End If

        ' The base temperatures and properties are also written outside any loadcase, for every
        ' version.
        NodeTemperatures.WriteLimlFile(Writer, fileFormatVersion, (AnalysisType = AnalysisTypeType.Static2D Or AnalysisType = AnalysisTypeType.Static3D Or AnalysisType = AnalysisTypeType.StaticAxi), ApplyConvergence)
        SelectionProperties.WriteLimlFile(Writer, Me, fileFormatVersion, False, ApplyConvergence)
        CoupledDOFs.WriteLimlFile(Writer, fileFormatVersion)
        InitialConditions.WriteLimlFile(Writer)

        LoadCases.WriteLimlFileWithoutFieldValues(Writer, Me, fileFormatVersion)

        Materials.WriteLimlFile(Writer, MaterialNameToIds, AnalysisType, fileFormatVersion)

        ' Named selections are written only for version 8.
        If fileFormatVersion = LimlFormatVersion.v8 Then
            NamedSelections.WriteLimlFile(Writer)
        End If
        Tables.WriteLimlFile(Writer)

        ' The results element appears only if at least one result collection has content.
        ' SolveStats is Nothing when no statistics were read.
        If SolveStats IsNot Nothing Or Not FieldValues.IsEmpty Or LoadCases.Count > 0 Or Modes.Count > 0 Or TimeSteps.Count > 0 Then
            Writer.WriteStartElement("results")

            If SolveStats IsNot Nothing Then
                SolveStats.WriteLimlFile(Writer)
            End If
            FieldValues.WriteLimlFile(Writer, Me, ApplyConvergence)
            LoadCases.WriteLimlFileWithFieldValues(Writer, Me, fileFormatVersion)
            Modes.WriteLimlFile(Writer, Me, fileFormatVersion)
            TimeSteps.WriteLimlFile(Writer, Me, ApplyConvergence, fileFormatVersion)
            Writer.WriteEndElement()
        End If
    End Sub
    ''' <summary>
    ''' Rates the truss and shell-offset properties for the current analysis type and an element
    ''' shape. Every combination not listed, including all other shapes and types, is IGNORED. The
    ''' constructor uses REQD and NOTALLOWED here to force the truss flag on version 7 line
    ''' elements.
    ''' </summary>
    Public Function ValidityElemProps(ByVal ElemShape As ShapeType, ByVal Prop As ElemPropID) As VALID
        Select Case AnalysisType
            Case AnalysisTypeType.Static2D
                Select Case ElemShape
                    Case ShapeType.LINE2 : If Prop = ElemPropID.Truss Then Return VALID.USEFUL
                End Select
            Case AnalysisTypeType.Static3D
                Select Case ElemShape
                    Case ShapeType.LINE2 : If Prop = ElemPropID.Truss Then Return VALID.USEFUL
                    Case ShapeType.TRI6, ShapeType.QUAD4, ShapeType.QUAD8, ShapeType.QUAD9 : If Prop = ElemPropID.ShellOffset Then Return VALID.USEFUL
                End Select
            Case AnalysisTypeType.Modal2D
                Select Case ElemShape
                    Case ShapeType.LINE2 : If Prop = ElemPropID.Truss Then Return VALID.USEFUL
                End Select
            Case AnalysisTypeType.Eigen3D, AnalysisTypeType.Modal3D
                Select Case ElemShape
                    Case ShapeType.LINE2 : If Prop = ElemPropID.Truss Then Return VALID.USEFUL
                    Case ShapeType.QUAD8 : If Prop = ElemPropID.ShellOffset Then Return VALID.NOTALLOWED
                End Select
            Case AnalysisTypeType.Eigen2D
                Select Case ElemShape
                    Case ShapeType.LINE2 : If Prop = ElemPropID.Truss Then Return VALID.USEFUL
                End Select
            Case AnalysisTypeType.DynResp2D
                Select Case ElemShape
                    Case ShapeType.LINE2 : If Prop = ElemPropID.Truss Then Return VALID.REQD
                End Select
            Case AnalysisTypeType.DynResp3D
                Select Case ElemShape
                    Case ShapeType.LINE2 : If Prop = ElemPropID.Truss Then Return VALID.REQD
                End Select
            Case AnalysisTypeType.BucklingBeam2D
                Select Case ElemShape
                    Case ShapeType.LINE2 : If Prop = ElemPropID.Truss Then Return VALID.NOTALLOWED
                End Select
            Case AnalysisTypeType.Buckling3D
                Select Case ElemShape
                    Case ShapeType.LINE2 : If Prop = ElemPropID.Truss Then Return VALID.REQD
                End Select
            Case AnalysisTypeType.MaxCode
                Select Case ElemShape
                    Case ShapeType.LINE2 : If Prop = ElemPropID.Truss Then Return VALID.REQD
                End Select
        End Select
        Return VALID.IGNORED
    End Function
    ''' <summary>
    ''' Computes a vector normal to face FaceID of an element and returns it through Nx, Ny and Nz.
    ''' The coordinates come from the nodes (deformed or not) or from caller arrays indexed by
    ''' element-local node number from 1. The vector is a cross product of two edges or two
    ''' diagonals.
    ''' </summary>
    Public Sub FaceNormal(ByVal ElemID As Integer, ByVal FaceID As Integer, ByRef Nx As Double, ByRef Ny As Double, ByRef Nz As Double _
                       , Optional ByVal deformed As Boolean = False, Optional ByVal deformedX() As Double = Nothing _
                       , Optional ByVal deformedY() As Double = Nothing, Optional ByVal deformedZ() As Double = Nothing)
        Dim I As Integer _
            , xs(20) As Double, ys(20) As Double, zs(20) As Double


        If deformedX Is Nothing Then
            For I = 1 To Element(ElemID).EType
                xs(I) = Me(Element(ElemID)(I), deformed)
                ys(I) = YGlobal(Element(ElemID)(I), deformed)
                zs(I) = ZGlobal(Element(ElemID)(I), deformed)
            Next I
        Else
            ' Caller arrays replace the local buffers entirely. They must be indexed from 1 like
            ' the buffers and reach every node position that the shape's case reads.
            xs = deformedX
            ys = deformedY
            zs = deformedZ
        End If

        'Calculate face normal direction
        Select Case Element(ElemID).Shape
            ' LINE2 face 1 is the side normal in the xy plane: the edge direction (dx, dy) turned
            ' to (dy, -dx), so nodes (0,0) and (1,0) give (0, -1, 0). Face 2 points from node 2
            ' toward node 1, and face 3 from node 1 toward node 2.
            Case ShapeType.LINE2
                If FaceID = 1 Then
                    Ny = -(xs(2) - xs(1))
                    Nx = ys(2) - ys(1)
                    Nz = 0.0
                ElseIf FaceID = 2 Then
                    Nx = xs(1) - xs(2)
                    Ny = ys(1) - ys(2)
                    Nz = zs(1) - zs(2)
                ElseIf FaceID = 3 Then
                    Nx = xs(2) - xs(1)
                    Ny = ys(2) - ys(1)
                    Nz = zs(2) - zs(1)
                End If
            ' LINE3 takes nodes 1 and 3 for the side normal. Face 2 points from node 2 toward node
            ' 1, and face 3 from node 2 toward node 3.
            Case ShapeType.LINE3
                If FaceID = 1 Then
                    Ny = -(xs(3) - xs(1))
                    Nx = ys(3) - ys(1)
                    Nz = 0.0
                ElseIf FaceID = 2 Then
                    Nx = xs(1) - xs(2)
                    Ny = ys(1) - ys(2)
                    Nz = zs(1) - zs(2)
                ElseIf FaceID = 3 Then
                    Nx = xs(3) - xs(2)
                    Ny = ys(3) - ys(2)
                    Nz = zs(3) - zs(2)
                End If
            ' Triangles cross the two edges from node 1. TRI6 uses nodes 1, 3 and 5.
            Case ShapeType.TRI3
                CrossProduct(xs(2) - xs(1), ys(2) - ys(1), zs(2) - zs(1) _
                    , xs(3) - xs(1), ys(3) - ys(1), zs(3) - zs(1) _
                    , Nx, Ny, Nz)
            Case ShapeType.TRI6
                CrossProduct(xs(3) - xs(1), ys(3) - ys(1), zs(3) - zs(1) _
                    , xs(5) - xs(1), ys(5) - ys(1), zs(5) - zs(1) _
                    , Nx, Ny, Nz)
            ' Quadrilaterals cross the two diagonals, 1→3 with 2→4. QUAD8 and QUAD9 use nodes 1,
            ' 3, 5 and 7 in the same way.
            Case ShapeType.QUAD4
                CrossProduct(xs(3) - xs(1), ys(3) - ys(1), zs(3) - zs(1) _
                    , xs(4) - xs(2), ys(4) - ys(2), zs(4) - zs(2) _
                    , Nx, Ny, Nz)
            Case ShapeType.QUAD8, ShapeType.QUAD9
                CrossProduct(xs(5) - xs(1), ys(5) - ys(1), zs(5) - zs(1) _
                    , xs(7) - xs(3), ys(7) - ys(3), zs(7) - zs(3) _
                    , Nx, Ny, Nz)
            ' Solids read the face's corners through FaceCornerNode. Three-corner faces cross two
            ' edges from the first corner; four-corner faces cross the diagonals. Pyramid faces 1
            ' to 4 and wedge faces 1 and 2 take the edge form.
            Case ShapeType.TET4, ShapeType.TET10
                CrossProduct(xs(Element(ElemID).FaceCornerNode(2, FaceID)) - xs(Element(ElemID).FaceCornerNode(1, FaceID)), ys(Element(ElemID).FaceCornerNode(2, FaceID)) - ys(Element(ElemID).FaceCornerNode(1, FaceID)), zs(Element(ElemID).FaceCornerNode(2, FaceID)) - zs(Element(ElemID).FaceCornerNode(1, FaceID)) _
                   , xs(Element(ElemID).FaceCornerNode(3, FaceID)) - xs(Element(ElemID).FaceCornerNode(1, FaceID)), ys(Element(ElemID).FaceCornerNode(3, FaceID)) - ys(Element(ElemID).FaceCornerNode(1, FaceID)), zs(Element(ElemID).FaceCornerNode(3, FaceID)) - zs(Element(ElemID).FaceCornerNode(1, FaceID)) _
                   , Nx, Ny, Nz)
            Case ShapeType.PYR5, ShapeType.PYR13
                If FaceID = 1 Or FaceID = 2 Or FaceID = 3 Or FaceID = 4 Then
                    CrossProduct(xs(Element(ElemID).FaceCornerNode(2, FaceID)) - xs(Element(ElemID).FaceCornerNode(1, FaceID)), ys(Element(ElemID).FaceCornerNode(2, FaceID)) - ys(Element(ElemID).FaceCornerNode(1, FaceID)), zs(Element(ElemID).FaceCornerNode(2, FaceID)) - zs(Element(ElemID).FaceCornerNode(1, FaceID)) _
                        , xs(Element(ElemID).FaceCornerNode(3, FaceID)) - xs(Element(ElemID).FaceCornerNode(1, FaceID)), ys(Element(ElemID).FaceCornerNode(3, FaceID)) - ys(Element(ElemID).FaceCornerNode(1, FaceID)), zs(Element(ElemID).FaceCornerNode(3, FaceID)) - zs(Element(ElemID).FaceCornerNode(1, FaceID)) _
                        , Nx, Ny, Nz)
                Else
                    CrossProduct(xs(Element(ElemID).FaceCornerNode(3, FaceID)) - xs(Element(ElemID).FaceCornerNode(1, FaceID)), ys(Element(ElemID).FaceCornerNode(3, FaceID)) - ys(Element(ElemID).FaceCornerNode(1, FaceID)), zs(Element(ElemID).FaceCornerNode(3, FaceID)) - zs(Element(ElemID).FaceCornerNode(1, FaceID)) _
                        , xs(Element(ElemID).FaceCornerNode(4, FaceID)) - xs(Element(ElemID).FaceCornerNode(2, FaceID)), ys(Element(ElemID).FaceCornerNode(4, FaceID)) - ys(Element(ElemID).FaceCornerNode(2, FaceID)), zs(Element(ElemID).FaceCornerNode(4, FaceID)) - zs(Element(ElemID).FaceCornerNode(2, FaceID)) _
                        , Nx, Ny, Nz)
                End If
            Case ShapeType.WEDGE6, ShapeType.WEDGE15
                If FaceID = 1 Or FaceID = 2 Then
                    CrossProduct(xs(Element(ElemID).FaceCornerNode(2, FaceID)) - xs(Element(ElemID).FaceCornerNode(1, FaceID)), ys(Element(ElemID).FaceCornerNode(2, FaceID)) - ys(Element(ElemID).FaceCornerNode(1, FaceID)), zs(Element(ElemID).FaceCornerNode(2, FaceID)) - zs(Element(ElemID).FaceCornerNode(1, FaceID)) _
                        , xs(Element(ElemID).FaceCornerNode(3, FaceID)) - xs(Element(ElemID).FaceCornerNode(1, FaceID)), ys(Element(ElemID).FaceCornerNode(3, FaceID)) - ys(Element(ElemID).FaceCornerNode(1, FaceID)), zs(Element(ElemID).FaceCornerNode(3, FaceID)) - zs(Element(ElemID).FaceCornerNode(1, FaceID)) _
                        , Nx, Ny, Nz)
                Else
                    CrossProduct(xs(Element(ElemID).FaceCornerNode(3, FaceID)) - xs(Element(ElemID).FaceCornerNode(1, FaceID)), ys(Element(ElemID).FaceCornerNode(3, FaceID)) - ys(Element(ElemID).FaceCornerNode(1, FaceID)), zs(Element(ElemID).FaceCornerNode(3, FaceID)) - zs(Element(ElemID).FaceCornerNode(1, FaceID)) _
                        , xs(Element(ElemID).FaceCornerNode(4, FaceID)) - xs(Element(ElemID).FaceCornerNode(2, FaceID)), ys(Element(ElemID).FaceCornerNode(4, FaceID)) - ys(Element(ElemID).FaceCornerNode(2, FaceID)), zs(Element(ElemID).FaceCornerNode(4, FaceID)) - zs(Element(ElemID).FaceCornerNode(2, FaceID)) _
                        , Nx, Ny, Nz)
                End If
            ' HEX8 and MaxShape use the diagonal form for every face. A shape with no case here
            ' leaves Nx, Ny and Nz as the caller passed them.
            Case ShapeType.HEX8, ShapeType.MaxShape
                CrossProduct(xs(Element(ElemID).FaceCornerNode(3, FaceID)) - xs(Element(ElemID).FaceCornerNode(1, FaceID)), ys(Element(ElemID).FaceCornerNode(3, FaceID)) - ys(Element(ElemID).FaceCornerNode(1, FaceID)), zs(Element(ElemID).FaceCornerNode(3, FaceID)) - zs(Element(ElemID).FaceCornerNode(1, FaceID)) _
                                               , xs(Element(ElemID).FaceCornerNode(4, FaceID)) - xs(Element(ElemID).FaceCornerNode(2, FaceID)), ys(Element(ElemID).FaceCornerNode(4, FaceID)) - ys(Element(ElemID).FaceCornerNode(2, FaceID)), zs(Element(ElemID).FaceCornerNode(4, FaceID)) - zs(Element(ElemID).FaceCornerNode(2, FaceID)) _
                                               , Nx, Ny, Nz)
        End Select

        'Make sure shell faces and small coordinate errors in beam elements don't affect direction
        If Element(ElemID).IsFlat Then
            ' For a flat element, the vector above is the element's own normal. Faces 1 to 4
            ' replace it with the edge from corner 1 to corner 2 crossed with that normal, which
            ' gives a vector in the element plane perpendicular to that edge. Face 6 only reverses
            ' the normal.
            Select Case FaceID
                Case 1, 2, 3, 4
                    CrossProduct(xs(Element(ElemID).FaceCornerNode(2, FaceID)) - xs(Element(ElemID).FaceCornerNode(1, FaceID)), ys(Element(ElemID).FaceCornerNode(2, FaceID)) - ys(Element(ElemID).FaceCornerNode(1, FaceID)), zs(Element(ElemID).FaceCornerNode(2, FaceID)) - zs(Element(ElemID).FaceCornerNode(1, FaceID)) _
                                               , Nx, Ny, Nz _
                                               , Nx, Ny, Nz)
                Case 6
                    Nx = -Nx : Ny = -Ny : Nz = -Nz
            End Select
        End If
    End Sub
    ''' <summary>
    ''' Reports whether the solve must iterate. That is the case for thermal models with
    ''' temperature-dependent materials or radiation, every non-Newtonian model, and Static3D models
    ''' with compression-only supports. Thermal and static models without these features reach End
    ''' Function and return the default False.
    ''' </summary>
    Public Function RequiresIterations() As Boolean
        If AnalysisType = AnalysisTypeType.ThermalSteady3D Or AnalysisType = AnalysisTypeType.ThermalTransient3D Then
            If Materials.HasTempDepProperties() Then Return True
            If SelectionProperties.FindByType(GetType(spRadiation)) IsNot Nothing Then Return True
        ElseIf AnalysisType = AnalysisTypeType.NonNewtonianVelocity Then
            Return True
        ElseIf AnalysisType = AnalysisTypeType.Static3D Then
            If SelectionProperties.FindByType(GetType(spCompressionOnlySupport)) IsNot Nothing Then Return True
        Else : Return False
        End If
    End Function
    ''' <summary>
    ''' Returns the axis-aligned bounds of the undeformed nodes, counting hidden nodes only when
    ''' includeInvisible is True. With no nodes all six values are 0. If every node is hidden and
    ''' includeInvisible is False, the ±1.23E+202 starting values come back unchanged, with each
    ''' minimum above its maximum.
    ''' </summary>
    Public Sub BoundingBox(ByRef X1 As Double, ByRef Y1 As Double, ByRef Z1 As Double, ByRef X2 As Double, ByRef Y2 As Double, ByRef Z2 As Double, ByVal includeInvisible As Boolean)
        Dim I As Integer
        If NNGESGlobal >= 1 Then
            ' Starting at opposite extremes lets the first counted node set every bound.
            X1 = 1.23E+202 : Y1 = 1.23E+202 : Z1 = 1.23E+202
            X2 = -1.23E+202 : Y2 = -1.23E+202 : Z2 = -1.23E+202
            For I = 1 To NNGESGlobal
                If Me.NodeVisible(I) Or includeInvisible Then

                    If Me(I, False) < X1 Then X1 = Me(I, False)
                    If YGlobal(I, False) < Y1 Then Y1 = YGlobal(I, False)
                    If ZGlobal(I, False) < Z1 Then Z1 = ZGlobal(I, False)
                    If Me(I, False) > X2 Then X2 = Me(I, False)
                    If YGlobal(I, False) > Y2 Then Y2 = YGlobal(I, False)
                    If ZGlobal(I, False) > Z2 Then Z2 = ZGlobal(I, False)
                End If
            Next
        Else
            X1 = 0.0 : Y1 = 0.0 : Z1 = 0.0
            X2 = 0.0 : Y2 = 0.0 : Z2 = 0.0
        End If
    End Sub
    ''' <summary>
    ''' Returns an element's volume in the sense of the current analysis type. Flat elements use
    ''' area times thickness or a revolved area, line elements use length times cross-section, and
    ''' solids use their own volume, from deformed or undeformed coordinates.
    ''' </summary>
    Public Function ElementVolume(ByVal ElemID As Integer, Optional ByVal deformed As Boolean = False) As Double
        Dim E As ElementWrapper
        E = Element(ElemID)
        Dim M As MaterialWrapper
        M = E.Material
        Dim dnodesX() As Double = Nothing, dnodesY() As Double = Nothing, dnodesZ() As Double = Nothing
        Dim Vector As VectorDouble
        Dim I As Integer
        ' Deformed positions go into arrays indexed by element-local node number from 1; slot 0 is
        ' unused.
        If deformed Then
            ReDim dnodesX(E.EType)
            ReDim dnodesY(E.EType)
            ReDim dnodesZ(E.EType)
            For I = 1 To E.EType

                Vector = Me.Deformed(E(I))
                dnodesX(I) = Vector.X
                dnodesY(I) = Vector.Y
                dnodesZ(I) = Vector.Z
            Next
        Else
            dnodesX = E.GetAllX()
            dnodesY = E.GetAllY()
            dnodesZ = E.GetAllZ()
        End If
        ' In axisymmetric models a flat element's area is revolved about the axis at the mean node
        ' x: area × 2π × mean x. Area 2 with mean x 3 gives about 37.7. The mean of the node x
        ' values is used, not the area centroid.
        If E.IsFlat Then
            If IsAxisymmetric() Then
                Dim J As Integer
                Dim RC As Double
                For J = 1 To E.EType
                    RC = RC + dnodesX(J)
                Next
                RC = RC / E.EType
                Return E.Area2D(dnodesX, dnodesY) * 2.0 * RC * Math.PI
            Else
                ' 2D elements are multiplied by thickness only when the material collection rates
                ' plate geometry USEFUL for this shape. 3D flat elements are always area times
                ' thickness.
                If Is2D() Then
                    If MaterialCollection.ValidityGeometricType(AnalysisType, E.Shape, GeometricPropertiesType.Plate) = VALID.USEFUL Then
                        'Take thickness into account
                        Return E.Area2D(dnodesX, dnodesY) * M.CalcThickNess
                    Else
                        Return E.Area2D(dnodesX, dnodesY)
                    End If
                ElseIf Is3D() Then
                    Return E.Area3D(dnodesX, dnodesY, dnodesZ) * M.CalcThickNess
                End If

            End If
        ElseIf E.IsLine Then
            ' Line elements with extensive DC-current materials, and spring-dampers in the listed
            ' structural analyses, count as having no volume.
            If AnalysisType = AnalysisTypeType.DCCurrent3D And M.EMType = ElectromagneticPropertiesType.Extensive Then
                Return 0.0
            ElseIf M.MechanicalType = MechanicalPropertiesType.SpringDamper And (AnalysisType = AnalysisTypeType.Static2D Or AnalysisType = AnalysisTypeType.Static3D Or AnalysisType = AnalysisTypeType.Eigen2D Or AnalysisType = AnalysisTypeType.Eigen3D Or AnalysisType = AnalysisTypeType.Modal2D Or AnalysisType = AnalysisTypeType.Modal3D Or AnalysisType = AnalysisTypeType.DynResp2D Or AnalysisType = AnalysisTypeType.DynResp3D Or AnalysisType = AnalysisTypeType.Buckling3D) Then
                Return 0.0
            ElseIf E.Shape = ShapeType.LINE2 Then
                If AnalysisType = AnalysisTypeType.Static2D Or AnalysisType = AnalysisTypeType.DynResp2D Or AnalysisType = AnalysisTypeType.Modal2D Or AnalysisType = AnalysisTypeType.Eigen2D Then
                    Return E.Length2D(dnodesX, dnodesY) * M.CalcArea1()
                Else
                    Return E.Length3D(dnodesX, dnodesY, dnodesZ) * (M.CalcArea1() + M.CalcArea2()) / 2.0
                End If
            ElseIf E.Shape = ShapeType.LINE3 Then
                Return E.Length3D(dnodesX, dnodesY, dnodesZ) * M.CalcArea1()
            End If

        ElseIf E.IsVolume Then
            ' Any element that is neither flat, line nor volume throws.
            Return E.Volume3D(dnodesX, dnodesY, dnodesZ)
        Else : Throw New Exception("E121412")
        End If
    End Function
    ''' <summary>
    ''' Value of the tension-per-length selection property, or 0 (the function's default) when the
    ''' model has none.
    ''' </summary>
    Public Function TensionPerLength() As Double
        Dim tension As ISelectionProperty
        tension = SelectionProperties.FindByType(GetType(spTensionPerLength))
        If tension IsNot Nothing Then
            Return DirectCast(tension, spTensionPerLength).Value()
        End If
    End Function
    ''' <summary>
    ''' Passes the new unit system to every unit-bearing part of the model. A part missing from this
    ''' list would keep its old units.
    ''' </summary>
    Public Sub UpdateUnitSystem(ByVal system As UnitSystem)
        Mesh.UpdateUnitSystem(system)
        Materials.UpdateUnitSystem(system)
        NodeTemperatures.UpdateUnitSystem(system)
        CoupledDOFs.UpdateUnitSystem(system)
        SelectionProperties.UpdateUnitSystem(system)
        InitialConditions.UpdateUnitSystem(system)
        LoadCases.UpdateUnitSystem(system)
        TimeSteps.UpdateUnitSystem(system)
        Modes.UpdateUnitSystem(system)
        FieldValues.UpdateUnitSystem(system)
    End Sub
    ''' <summary>
    ''' Adds the active displacement field to a node's undeformed position, treating a component
    ''' stored as NoValue as zero. For example, a node at (1, 2, 3) with only an X displacement of
    ''' 0.1 gives (1.1, 2, 3).
    ''' </summary>
    Public Function Deformed(ByVal nodeId As Integer) As VectorDouble
        Dim Dx As Double
        Dim X As New VectorDouble
        Dx = ActiveFieldValueGroup.ActiveNodeValue(FieldValueType.DisplacementX, nodeId)
        If Dx = NoValue Then Dx = 0.0
        X.X = Me(nodeId, False) + Dx
        Dx = ActiveFieldValueGroup.ActiveNodeValue(FieldValueType.DisplacementY, nodeId)
        If Dx = NoValue Then Dx = 0.0
        X.Y = YGlobal(nodeId, False) + Dx
        Dx = ActiveFieldValueGroup.ActiveNodeValue(FieldValueType.DisplacementZ, nodeId)
        If Dx = NoValue Then Dx = 0.0
        X.Z = ZGlobal(nodeId, False) + Dx

        Return X
    End Function
    ''' <summary>
    ''' Per-component flags filled in Convert2dThermalOrDCTo3d: Shell when the component holds a
    ''' flat element, Other when it holds any other element.
    ''' </summary>
    Private Class ComponentUse
        Public Shell As Boolean
        Public Other As Boolean
    End Class
    ''' <summary>
    ''' Property ids passed as the Prop argument of ValidityElemProps.
    ''' </summary>
    Public Enum ElemPropID
        Truss = 0
        ShellOffset = 1
    End Enum
End Class
