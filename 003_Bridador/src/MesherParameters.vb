''' <summary>
''' Holds the meshing settings of one geometry: the mesher to run, element counts, grading, size
''' limits, element order and shape flags, extra Gmsh commands and a list of local refinements. The
''' two size limits and each refinement carry units, so ChangeUnits and UpdateUnitSystem pass the
''' unit system on to all of them. The settings are saved to and restored from one &lt;mesher&gt;
''' element of a LIML file, with refinements nested inside it as child elements. AddRefinement and
''' DeleteRefinement raise flags in ViewChanges, and ManagerTreeNodes and Render clear them again;
''' this is how the manager tree and the light graphics learn they must be rebuilt. DeepCopy and
''' TransformFromAssemblySpace return separate copies whose refinements are copied one by one.
''' </summary>
Friend Class MesherParameters

    ''' <summary>
    ''' A Nothing unit system skips the unit change, and DeepCopy relies on that before it takes the
    ''' sizes from the source. At construction the refinement list is still empty, so only the two
    ''' sizes are affected here.
    ''' </summary>
    Public Sub New(initialUnitSystem As UnitSystem)
        If initialUnitSystem IsNot Nothing Then
            ChangeUnits(initialUnitSystem, False)
        End If
    End Sub

    ''' <summary>
    ''' CopyFrom leaves out the view flags and the refinement list, so this method copies them
    ''' itself. Each refinement goes through its own DeepCopy, so the copy does not share refinement
    ''' objects with the source.
    ''' </summary>
    Public Function DeepCopy() As MesherParameters
        Dim ret As New MesherParameters(Nothing)
        ret.CopyFrom(Me)
        ret.ViewChanges = Me.ViewChanges
        ret._Refinements = New List(Of IRefinement)
        For Each refinement In Me._Refinements
            ret._Refinements.Add(refinement.DeepCopy)
        Next
        Return ret
    End Function

    ''' <summary>
    ''' Copies each setting except the refinement list and the view flags. The two sizes go through
    ''' DeepCopy, so the target never holds the same ValueWithUnit object as the source.
    ''' </summary>
    Public Sub CopyFrom(source As MesherParameters)
        Me.Mesher = source.Mesher
        Me.ElementsPerCurve = source.ElementsPerCurve
        Me.ElementsPerEdge = source.ElementsPerEdge
        Me.Grading = source.Grading
        Me.MaxElementSize = source.MaxElementSize.DeepCopy
        Me.MinElementSize = source.MinElementSize.DeepCopy
        Me.ElementSizeFactor = source.ElementSizeFactor
        Me.SizeFromCurvature = source.SizeFromCurvature
        Me.MeshAlgorithm = source.MeshAlgorithm
        Me.GmshCommands = source.GmshCommands
        Me.DontGenerateGmshCommands = source.DontGenerateGmshCommands
        Me._volumeMesh = source._volumeMesh
        Me._quadDominated = source._quadDominated
        Me.SecondOrder = source.SecondOrder
        Me.StraightEdges = source.StraightEdges
        Me.StraightenBadElements = source.StraightenBadElements
    End Sub

    Public Enum MesherType
        Netgen
        Netgen6
        Gmsh
        ''' <summary>
        ''' The mesher a new geometry starts with (Mesher's initial value).
        ''' </summary>
        [Default] = Netgen
    End Enum

    Public Mesher As MesherType = MesherType.Netgen
    Public ElementsPerCurve As Double
    Public ElementsPerEdge As Double
    Public Grading As Double = 0.3

    ''' <summary>
    ''' WriteLimlFile writes each limit only when its user value is above zero, so a zero or
    ''' negative limit is left out of the file.
    ''' </summary>
    Public MaxElementSize As New ValueWithUnit(QuantityType.First)
    Public MinElementSize As New ValueWithUnit(QuantityType.First)
    ''' <summary>
    ''' This value is written only when it differs from 1.0, and ReadLimlFile reads it only when the
    ''' attribute is present, so a missing sizefactor keeps the current value.
    ''' </summary>
    Public ElementSizeFactor As Double = 1.0
    Public SizeFromCurvature As Boolean = False
    Public MeshAlgorithm As Integer = 2
    Public GmshCommands As String

    Public DontGenerateGmshCommands As Boolean = False

    Private _volumeMesh As Boolean = True

    Private _quadDominated As Boolean = True

    Public SecondOrder As Boolean = True

    Public StraightEdges As Boolean = False
    Public StraightenBadElements As Boolean = True

    ''' <summary>
    ''' This method works on a deep copy, so the stored parameters stay in assembly space. Only
    ''' RefinementSphere centres are mapped: one point each, through the occurrence's
    ''' InverseTransform, using lambdas that read and write a local variable, which is then stored
    ''' back in CenterNative. Other refinement types pass through unchanged, and a Nothing
    ''' occurrence gives a plain copy.
    ''' </summary>
    Public Function TransformFromAssemblySpace(occurrenceInfo As GeometryOccurrenceInfo) As MesherParameters
        Dim ret As MesherParameters = Me.DeepCopy

        If occurrenceInfo IsNot Nothing Then
            Dim centres As New List(Of RefinePoint)
            For Each refinement In ret._Refinements
                If TypeOf refinement Is RefinementSphere Then
                    Dim refinementSphere = DirectCast(refinement, RefinementSphere)
                    Dim centre = refinementSphere.CenterNative
                    TransformPoints(1,
                                    Function(pointNo As Integer) centre,
                                    Sub(pointNo As Integer, value As VectorDouble) centre = value,
                                    occurrenceInfo.InverseTransform)
                    refinementSphere.CenterNative = centre
                End If
            Next
        End If

        Return ret
    End Function

    ''' <summary>
    ''' Builds one node per refinement and passes this object along to each, then clears the Manager
    ''' flag. After that, DoesItNeedToRefreshManager returns True only if a refinement asks for a
    ''' refresh or a refinement is added or deleted.
    ''' </summary>
    Public Function ManagerTreeNodes(geometry As GeometryCad,
                                     afterChange As DelegateParameterlessSub) As List(Of TreeNode)
        Dim ret = New List(Of TreeNode)
        For Each refinement In _Refinements
            ret.Add(refinement.ManagerTreeNode(geometry, Me, afterChange))
        Next
        Me.ViewChanges.Manager = False
        Return ret
    End Function

    ''' <summary>
    ''' Returns deep copies, so editing an item from this list changes nothing that is stored here.
    ''' </summary>
    Public ReadOnly Property Refinements As List(Of IRefinement)
        Get
            Dim ret = New List(Of IRefinement)
            For Each refinement In _Refinements
                ret.Add(refinement.DeepCopy)
            Next
            Return ret
        End Get
    End Property

    ''' <summary>
    ''' List.Remove matches by the refinement's Equals. When nothing matches, the list stays as it
    ''' is, but both view flags are still raised.
    ''' </summary>
    Public Sub DeleteRefinement(refinement As IRefinement)
        ViewChanges.Manager = True
        ViewChanges.LightGraphics = True
        _Refinements.Remove(refinement)
    End Sub

    Public Sub AddRefinement(refinement As IRefinement)
        ViewChanges.Manager = True
        ViewChanges.LightGraphics = True
        _Refinements.Add(refinement)
    End Sub

    ''' <summary>
    ''' A refinement that needs a refresh decides the answer first. Otherwise the answer is the flag
    ''' that add or delete raises and ManagerTreeNodes clears.
    ''' </summary>
    Public Function DoesItNeedToRefreshManager() As Boolean
        For Each refinement In _Refinements
            If refinement.DoesItNeedToRefreshManager Then Return True
        Next
        Return ViewChanges.Manager
    End Function

    Public Property VolumeMesh As Boolean
        Get
            Return _volumeMesh
        End Get
        Set(value As Boolean)
            _volumeMesh = value
        End Set
    End Property

    Public Property QuadDominated As Boolean
        Get
            Return _quadDominated
        End Get
        Set(value As Boolean)
            _quadDominated = value
        End Set
    End Property

    Public ReadOnly Property volumeMeshInt As Integer
        Get
            If VolumeMesh Then
                Return 1
            End If
            Return 0
        End Get
    End Property

    ''' <summary>
    ''' Each attribute from maxsize on is written only when it differs from this class's default.
    ''' The refinement elements and then the Gmsh command text follow, all inside the single mesher
    ''' element.
    ''' </summary>
    Public Sub WriteLimlFile(ByRef Writer As Xml.XmlWriter)
        Writer.WriteStartElement("mesher")
        Select Case Mesher
            Case MesherType.Netgen6
                Writer.WriteAttributeString("mesher", "", "netgen6")
            Case MesherType.Gmsh
                Writer.WriteAttributeString("mesher", "", "gmsh")
            Case Else
                ' We don't write <mesher="netgen" for now because it would prevent backwards compatibility.
        End Select
        Writer.WriteAttributeString("elementspercurve", "", ElementsPerCurve)
        Writer.WriteAttributeString("elementsperedge", "", ElementsPerEdge)
        Writer.WriteAttributeString("grading", "", Grading)
        Writer.WriteAttributeString("volume", "", BoolToWord(VolumeMesh))
        Writer.WriteAttributeString("quaddominated", "", BoolToWord(QuadDominated))
        Writer.WriteAttributeString("quadratic", "", BoolToWord(SecondOrder))
        Writer.WriteAttributeString("straightedges", "", BoolToWord(StraightEdges))
        Writer.WriteAttributeString("straightenbadelements", "", BoolToWord(StraightenBadElements))
        If MaxElementSize.UserValue > 0 Then
            Writer.WriteAttributeString("maxsize", "", MaxElementSize.ToString)
        End If
        If MinElementSize.UserValue > 0 Then
            Writer.WriteAttributeString("minsize", "", MinElementSize.ToString)
        End If
        If ElementSizeFactor <> 1.0 Then
            Writer.WriteAttributeString("sizefactor", "", ElementSizeFactor)
        End If
        If SizeFromCurvature Then
            Writer.WriteAttributeString("sizefromcurvature", "", BoolToWord(SizeFromCurvature))
        End If
        ' An Integer used as a condition is True when it is nonzero, so the default of 2 is
        ' written and 0 is left out.
        If MeshAlgorithm Then
            Writer.WriteAttributeString("meshalgorithm", "", CStr(MeshAlgorithm))
        End If
        If DontGenerateGmshCommands Then
            Writer.WriteAttributeString("dontgenerate", "", BoolToWord(DontGenerateGmshCommands))
        End If
        For Each refinement In _Refinements
            refinement.WriteLimlFile(Writer)
        Next
        If Not String.IsNullOrEmpty(GmshCommands) Then
            Writer.WriteStartElement("gmshcommands")
            Writer.WriteString(GmshCommands)
            Writer.WriteEndElement()
        End If
        Writer.WriteEndElement()
    End Sub

    ''' <summary>
    ''' The list belongs to this class. Outside code sees it only as copies through Refinements and
    ''' changes it through AddRefinement and DeleteRefinement.
    ''' </summary>
    Dim _Refinements As New List(Of IRefinement)

    ''' <summary>
    ''' The iterator must be on the element that contains &lt;mesher&gt;; if that child is missing,
    ''' nothing changes. Each move into a child is paired with MoveToParent, so the iterator ends
    ''' where it started.
    ''' </summary>
    Public Sub ReadLimlFile(xpiter As Xml.XPath.XPathNodeIterator)
        If xpiter.Current.MoveToChild("mesher", "") Then
            ' A missing or unknown mesher attribute gives Netgen, which fits WriteLimlFile leaving
            ' the attribute out for Netgen.
            Select Case xpiter.Current.GetAttribute("mesher", "").Trim.ToLower()
                Case "gmsh"
                    Mesher = MesherType.Gmsh
                Case "netgen6"
                    Mesher = MesherType.Netgen6
                Case Else
                    Mesher = MesherType.Netgen
            End Select
            ElementsPerCurve = ValDbl(xpiter.Current.GetAttribute("elementspercurve", ""))
            ElementsPerEdge = ValDbl(xpiter.Current.GetAttribute("elementsperedge", ""))
            Grading = ValDbl(xpiter.Current.GetAttribute("grading", ""))
            VolumeMesh = WordToBool(xpiter.Current.GetAttribute("volume", ""))
            QuadDominated = WordToBool(xpiter.Current.GetAttribute("quaddominated", ""))
            SecondOrder = WordToBool(xpiter.Current.GetAttribute("quadratic", ""))
            StraightEdges = WordToBool(xpiter.Current.GetAttribute("straightedges", ""))
            StraightenBadElements = WordToBool(xpiter.Current.GetAttribute("straightenbadelements", ""))
            MaxElementSize.FromLimlFileString(xpiter.Current.GetAttribute("maxsize", ""))
            MinElementSize.FromLimlFileString(xpiter.Current.GetAttribute("minsize", ""))
            Dim mySF As String = xpiter.Current.GetAttribute("sizefactor", "")
            If Not String.IsNullOrEmpty(mySF) Then
                ElementSizeFactor = ValDbl(mySF)
            End If
            SizeFromCurvature = WordToBool(xpiter.Current.GetAttribute("sizefromcurvature", ""))
            MeshAlgorithm = ValInt(xpiter.Current.GetAttribute("meshalgorithm", ""))
            DontGenerateGmshCommands = WordToBool(xpiter.Current.GetAttribute("dontgenerate", ""))
            ' Walks the child elements of <mesher>. Each refinesphere or refinesurface element is
            ' built from the iterator at that position and appended to the existing list, and
            ' other element names are skipped. The MoveToParent after the loop returns to <mesher>
            ' before the gmshcommands lookup.
            If xpiter.Current.MoveToFirstChild Then
                Do
                    If xpiter.Current.Name = "refinesphere" Then
                        _Refinements.Add(New RefinementSphere(xpiter))
                    ElseIf xpiter.Current.Name = "refinesurface" Then
                        _Refinements.Add(New RefinementSurface(xpiter))
                    End If
                Loop While xpiter.Current.MoveToNext(Xml.XPath.XPathNodeType.Element)
                xpiter.Current.MoveToParent()
            End If
            If xpiter.Current.MoveToChild("gmshcommands", "") Then
                GmshCommands = xpiter.Current.Value
                xpiter.Current.MoveToParent()
            End If
            xpiter.Current.MoveToParent()
        End If
    End Sub

    ''' <summary>
    ''' Applies the new system to both sizes and to each refinement, passing convertValues through
    ''' unchanged.
    ''' </summary>
    Public Sub ChangeUnits(newSystem As UnitSystem, convertValues As Boolean)
        MaxElementSize.ChangeUnits(newSystem, convertValues)
        MinElementSize.ChangeUnits(newSystem, convertValues)
        For Each refinement In _Refinements
            refinement.ChangeUnits(newSystem, convertValues)
        Next
    End Sub

    Public Sub UpdateUnitSystem(system As UnitSystem)
        MaxElementSize.UpdateUnitSystem(system)
        MinElementSize.UpdateUnitSystem(system)
        For Each refinement In _Refinements
            refinement.UpdateUnitSystem(system)
        Next
    End Sub

    ''' <summary>
    ''' After drawing each refinement at the given offset, clears LightGraphics, which consumes the
    ''' flag raised by add or delete.
    ''' </summary>
    Public Sub Render(geometry As GeometryCad,
                      ByRef Display As ViewSettings,
                      SlimDXDevice As SlimDX.Direct3D9.Device,
                      offset As VectorDouble)
        For Each refinement In _Refinements
            refinement.Render(geometry, Display, SlimDXDevice, offset)
        Next
        Me.ViewChanges.LightGraphics = False
    End Sub

    Dim ViewChanges As ViewInvalidation
End Class
