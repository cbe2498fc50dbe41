''' <summary>
''' Holds mesh-generation settings and a list of refinement regions, writes them as a "mesher" XML
''' element and reads them back. Writing emits the scalar settings as attributes, writes maxsize
''' only when set, then lets each refinement write itself as a child. Reading moves the navigator
''' into the mesher child, restores the scalar fields, and appends every consecutive refinesphere
''' child as a RefinementSphere. It then moves back out so the caller's iterator sits where it
''' started. ChangeUnits forwards to the global size and to each refinement.
''' </summary>
Class MesherParameters
  Public ElementsPerCurve As Double
  Public ElementsPerEdge As Double
  Public Grading As Double = 0.3
  Private _volumeMesh As Boolean = True
  Private _quadDominated As Boolean
  Public secondOrder As Boolean
  Public ReadOnly GlobalSize As New ValueWithUnit(QuantityType.First)

  Private _Refinements As New List(Of IRefinement)

  Private ViewChanges As ViewInvalidation

  Public Property VolumeMesh() As Boolean
    Get
      Return _volumeMesh
    End Get
    Set(ByVal value As Boolean)
      _volumeMesh = value
    End Set
  End Property

  Public Property QuadDominated() As Boolean
    Get
      Return _quadDominated
    End Get

    Set(ByVal value As Boolean)
      _quadDominated = value
    End Set
  End Property

  Public Sub WriteLimlFile(ByRef Writer As System.Xml.XmlWriter)
    Writer.WriteStartElement("mesher")
    Writer.WriteAttributeString("elementspercurve", "", ElementsPerCurve)
    Writer.WriteAttributeString("elementsperedge", "", ElementsPerEdge)
    Writer.WriteAttributeString("grading", "", Grading)
    ' Booleans are stored as words through BoolToWord and read back with WordToBool.
    Writer.WriteAttributeString("volume", "", BoolToWord(VolumeMesh))
    Writer.WriteAttributeString("quaddominated", "", BoolToWord(QuadDominated))
    Writer.WriteAttributeString("quadratic", "", BoolToWord(secondOrder))
    ' A global size of zero or less means "not set" and the attribute is omitted.
    If GlobalSize.UserValue > 0 Then
      Writer.WriteAttributeString("maxsize", "", GlobalSize.ToString)
    End If


    For Each aRefinement As IRefinement In _Refinements
      aRefinement.WriteLimlFile(Writer)
    Next
    Writer.WriteEndElement()
  End Sub

  Public Sub ReadLimlFile(ByVal xpiter As System.Xml.XPath.XPathNodeIterator)
    ' If there is no mesher child, every setting keeps its current value. Each MoveToChild is
    ' paired with a MoveToParent so the navigator ends where it began.
    If xpiter.Current.MoveToChild("mesher", "") Then
      ElementsPerCurve = ValDbl(xpiter.Current.GetAttribute("elementspercurve", ""))
      ElementsPerEdge = ValDbl(xpiter.Current.GetAttribute("elementsperedge", ""))
      Grading = ValDbl(xpiter.Current.GetAttribute("grading", ""))
      VolumeMesh = WordToBool(xpiter.Current.GetAttribute("volume", ""))
      QuadDominated = WordToBool(xpiter.Current.GetAttribute("quaddominated", ""))
      secondOrder = WordToBool(xpiter.Current.GetAttribute("quadratic", ""))
      GlobalSize.FromLimlFileString(xpiter.Current.GetAttribute("maxsize", ""), True)

      ' Spheres are appended to any refinements already held, not replacing them.
      If xpiter.Current.MoveToChild("refinesphere", "") Then
        Do
          _Refinements.Add(New RefinementSphere(xpiter))
        Loop While xpiter.Current.MoveToNext("refinesphere", "")
        xpiter.Current.MoveToParent()
      End If
      xpiter.Current.MoveToParent()
    End If
  End Sub

  Public Sub ChangeUnits(ByVal newSystem As UnitSystem, ByVal convertValues As Boolean)
    GlobalSize.ChangeUnits(newSystem, convertValues)
    For Each aRefinement As IRefinement In _Refinements
      aRefinement.ChangeUnits(newSystem, convertValues)
    Next
  End Sub
End Class
