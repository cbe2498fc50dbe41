''' <summary>
''' Holds one named view of a project: rotation, zoom height, pan, ten tri-state display toggles and
''' an optional set of hidden component names. GetFromCurrent captures these from the project's
''' ViewSettings, the main form's DeformedView and the active model's component visibility, and
''' Apply writes them back, negating the rotation angle in each direction. A Nothing toggle or a
''' Nothing hidden set means the view does not govern that setting, so Apply leaves it alone and
''' WriteLimlFile omits it. ToggleNamesForFile maps toggles to element names for both XML reading
''' and writing.
''' </summary>
Class SavedView
    ''' <summary>
    ''' First and Last bound the range for loops. First shares the value 1 with
    ''' ShowLoadsAndConstraints, so both names address the same dictionary key, and the other
    ''' members count up to UndeformedShape = 10.
    ''' </summary>
    Public Enum Toggle
        First = 1
        ShowLoadsAndConstraints = 1
        ShowNodeNumbers
        ShowElementNumbers
        ShowElementAxes
        ShowThickness
        ShowElementSurfaces
        ShowModelEdges
        ShowElementEdges
        DeformedView
        UndeformedShape
        Last = UndeformedShape
    End Enum
    Private ViewChanges As ViewInvalidation
    ''' <summary>
    ''' A Vector3 is a structure, so assignment copies it, and DeepCopy relies on that.
    ''' </summary>
    Private RotationAxis As SlimDX.Vector3
    Private RotationAngle As ValueWithUnit
    ''' <summary>
    ''' This is the world-unit height of the viewport, not a zoom factor, so a restored view shows
    ''' the same extent after the graphics height changes; see GetFromCurrent and Apply.
    ''' </summary>
    Private ZoomViewportHeight As ValueWithUnit
    Private PanH, PanV As ValueWithUnit
    ''' <summary>
    ''' The private constructor adds a Nothing entry for every Toggle, so later lookups find each
    ''' key.
    ''' </summary>
    Private Toggles As Dictionary(Of Toggle, Boolean?)
    ''' <summary>
    ''' An empty set is not the same as Nothing: it makes Apply show every component of the active
    ''' model.
    ''' </summary>
    Private HiddenComponents As SortedSet(Of String) = Nothing
    Private _Name As String
    Private ReadOnly ToggleNamesForFile As Dictionary(Of Toggle, String)
    Private _LastTreeNode As TreeNode
    ''' <summary>
    ''' Expects xpiter.Current to be on a view element. Each MoveToChild is matched by MoveToParent,
    ''' so the navigator ends back on that element, where SavedViewCollection.ReadLimlFile reads the
    ''' name and moves on. A missing child keeps the private constructor's defaults.
    ''' </summary>
    Public Sub New(ByVal xpiter As Xml.XPath.XPathNodeIterator)
        Me.New()
        If xpiter.Current.MoveToChild("rotate", "") Then
            'Assume Bridador can't write a savedview without an orientation, since that can 
            'break the display layout.
            RotationAxis.X = CSng(CommonUtilities.ValDbl(xpiter.Current.GetAttribute("axisx", "")))
            RotationAxis.Y = CSng(CommonUtilities.ValDbl(xpiter.Current.GetAttribute("axisy", "")))
            RotationAxis.Z = CSng(CommonUtilities.ValDbl(xpiter.Current.GetAttribute("axisz", "")))
            RotationAngle.FromLimlFileString(xpiter.Current.GetAttribute("angle", ""))
            xpiter.Current.MoveToParent()
        End If
        If xpiter.Current.MoveToChild("zoom", "") Then
            'Assume Bridador can't write a savedview without a zoom, since that can break the 
            'display layout.
            ZoomViewportHeight.FromLimlFileString(xpiter.Current.GetAttribute("height", ""))
            xpiter.Current.MoveToParent()
        End If
        If xpiter.Current.MoveToChild("pan", "") Then
            'Assume Bridador can't write a savedview without a pan, since that can break the 
            'display layout. 
            PanH.FromLimlFileString(xpiter.Current.GetAttribute("right", ""))
            PanV.FromLimlFileString(xpiter.Current.GetAttribute("up", ""))
            xpiter.Current.MoveToParent()
        End If
        For Each theToggle As Toggle In ToggleNamesForFile.Keys
            'The following will be nothing if there is no corresponding element node.
            Toggles(theToggle) = CommonUtilities.WordToBoolOrNothing(xpiter.Current.SelectSingleNode(ToggleNamesForFile(theToggle))?.Value)
        Next
        ' The presence of the element, not its content, decides between Nothing and a set: an
        ' empty hidecomponents element gives an empty set.
        If xpiter.Current.MoveToChild("hidecomponents", "") Then
            HiddenComponents = New SortedSet(Of String)
            For Each xpn As Xml.XPath.XPathNavigator In xpiter.Current.SelectChildren("name", "")
                HiddenComponents.Add(xpn.Value)
            Next
            xpiter.Current.MoveToParent()
        End If
    End Sub
    ''' <summary>
    ''' Captures the current display with setEvenIfDisabled True, so every toggle gets a value and,
    ''' when a model is active, the hidden component names are recorded.
    ''' </summary>
    Public Sub New(ByVal project As ProjectClass)
        Me.New()
        Me.GetFromCurrent(project, True)
    End Sub
    ''' <summary>
    ''' Starts a view that governs nothing. Zoom and pan use the default unit system of
    ''' QuantityType.First, and the angle uses that of QuantityType.Angle.
    ''' </summary>
    Private Sub New()
        Me.RotationAngle = New ValueWithUnit(CommonCode.DefaultUnitSystem(QuantityType.Angle))
        Me.ZoomViewportHeight = New ValueWithUnit(CommonCode.DefaultUnitSystem(QuantityType.First))
        Me.PanH = New ValueWithUnit(CommonCode.DefaultUnitSystem(QuantityType.First))
        Me.PanV = New ValueWithUnit(CommonCode.DefaultUnitSystem(QuantityType.First))
        Toggles = New Dictionary(Of Toggle, Boolean?)
        For theToggle As Toggle = Toggle.First To Toggle.Last
            Toggles(theToggle) = Nothing
        Next
        ToggleNamesForFile = New Dictionary(Of Toggle, String)
        ToggleNamesForFile(Toggle.ShowLoadsAndConstraints) = "showloadsandconstraints"
        ToggleNamesForFile(Toggle.ShowNodeNumbers) = "shownodenumbers"
        ToggleNamesForFile(Toggle.ShowElementNumbers) = "showelementnumbers"
        ToggleNamesForFile(Toggle.ShowElementAxes) = "showelementaxes"
        ToggleNamesForFile(Toggle.ShowThickness) = "showthickness"
        ToggleNamesForFile(Toggle.ShowElementSurfaces) = "showelementsurfaces"
        ToggleNamesForFile(Toggle.ShowModelEdges) = "showmodeledges"
        ToggleNamesForFile(Toggle.ShowElementEdges) = "showelementedges"
        ToggleNamesForFile(Toggle.DeformedView) = "deformedview"
        ToggleNamesForFile(Toggle.UndeformedShape) = "undeformedshape"

        HiddenComponents = Nothing
    End Sub
    ''' <summary>
    ''' Copies through the private constructor, so the copy gets its own toggle-name map and no
    ''' LastTreeNode, and a Nothing hidden set stays Nothing.
    ''' </summary>
    Public Function DeepCopy() As SavedView
        Dim result As New SavedView
        result.RotationAxis = Me.RotationAxis
        result.RotationAngle = Me.RotationAngle.DeepCopy
        result.ZoomViewportHeight = Me.ZoomViewportHeight.DeepCopy
        result.PanH = Me.PanH.DeepCopy
        result.PanV = Me.PanV.DeepCopy
        result.Toggles = New Dictionary(Of Toggle, Boolean?)(Me.Toggles) 'immutable values, so no need for copies
        If HiddenComponents IsNot Nothing Then
            result.HiddenComponents = New SortedSet(Of String)(Me.HiddenComponents)
        End If
        result._Name = Me._Name
        Return result
    End Function

    Public Function DoesItNeedToRefreshManager() As Boolean
        Return Me.ViewChanges.Manager
    End Function

    ''' <summary>
    ''' The node is labelled with the current name and wraps both the owning collection and this
    ''' view in SavedViewOperations, so node actions can reach either. Building it clears the
    ''' refresh flag.
    ''' </summary>
    Public Function ManagerTreeNode(ByVal container As SavedViewCollection) As TreeNode
        Dim nn As New ManagerCustomTreeNode(_Name, New SavedViewOperations(container, Me), 83, "")
        ViewChanges.Manager = False
        Return nn
    End Function

    ''' <summary>
    ''' Rotate, zoom and pan are always written, while a toggle is written only when it has a value.
    ''' Hidecomponents is written whenever the set exists, even when empty, so reading it back
    ''' restores the same Nothing-or-set state.
    ''' </summary>
    Public Sub WriteLimlFile(ByRef Writer As Xml.XmlWriter)
        Writer.WriteStartElement("view")
        Writer.WriteAttributeString("name", "", _Name)
        Writer.WriteStartElement("rotate")
        Writer.WriteAttributeString("axisx", RotationAxis.X)
        Writer.WriteAttributeString("axisy", RotationAxis.Y)
        Writer.WriteAttributeString("axisz", RotationAxis.Z)
        Writer.WriteAttributeString("angle", RotationAngle.ToString)
        Writer.WriteEndElement()
        Writer.WriteStartElement("zoom")
        Writer.WriteAttributeString("height", ZoomViewportHeight.ToString)
        Writer.WriteEndElement()
        Writer.WriteStartElement("pan")
        Writer.WriteAttributeString("right", PanH.ToString)
        Writer.WriteAttributeString("up", PanV.ToString)
        Writer.WriteEndElement()
        For Each theToggle As Toggle In ToggleNamesForFile.Keys
            If Toggles(theToggle).HasValue Then
                Writer.WriteElementString(ToggleNamesForFile(theToggle), CommonUtilities.BoolToWord(Toggles(theToggle).Value))
            End If
        Next
        If HiddenComponents IsNot Nothing Then
            Writer.WriteStartElement("hidecomponents")
            For Each cName As String In Me.HiddenComponents
                Writer.WriteElementString("name", cName)
            Next
            Writer.WriteEndElement()
        End If
        Writer.WriteEndElement()
    End Sub

    ''' <summary>
    ''' Returns False without touching the fields when the dialog ends with anything but OK;
    ''' otherwise GetValues receives the fields to write back. The name is shown but not passed
    ''' back, so renaming stays with SavedViewCollection.Rename.
    ''' </summary>
    Public Function EditUI() As Boolean
        Dim frm As New FrmSavedView()
        frm.SetValues(Me.Name, Me.RotationAxis, Me.RotationAngle, Me.ZoomViewportHeight, Me.PanH, Me.PanV, Me.Toggles, Me.HiddenComponents)
        If CommonCode.UIState.ShowForm(frm, True, Nothing) <> DialogResult.OK Then Return False
        frm.GetValues(Me.RotationAxis, Me.RotationAngle, Me.ZoomViewportHeight, Me.PanH, Me.PanV, Me.Toggles, Me.HiddenComponents)
        Return True
    End Function

    ''' <summary>
    ''' Applies in this order: rotation, zoom, pan, then only the toggles that have a value, then
    ''' component visibility, and last the fake mouse move on the main form.
    ''' </summary>
    Public Sub Apply(ByVal project As ProjectClass)
        CommonCode.UIState.UnHighlightNode()
        Dim vset As ViewSettings = project.DisplayInfo
        With vset
            ' The axis is normalized again and scaled by the negated angle, which undoes the sign
            ' flip made in GetFromCurrent.
            Dim rot As VectorDouble = New VectorDouble(Me.RotationAxis).Normalized
            .RotateByVector(rot.Times(-Me.RotationAngle.NativeValue), True)
            ' Divides the stored world height by the current GraphicsHeight: a height of 8 gives
            ' 0.01 at 800 pixels and 0.02 at 400, so the same extent fills the view.
            .ZoomSet(ZoomViewportHeight.NativeValue / CommonCode.GraphicsHeight)
            .PanToPoint(PanH.NativeValue, PanV.NativeValue)
            ' Toggle.First is the same key as ShowLoadsAndConstraints.
            If Toggles(Toggle.First).HasValue Then .ShowLoads = Toggles(Toggle.First).Value
            If Toggles(Toggle.ShowNodeNumbers).HasValue Then .ShowNodeNumbers = Toggles(Toggle.ShowNodeNumbers).Value
            If Toggles(Toggle.ShowElementNumbers).HasValue Then .ShowElementNumbers = Toggles(Toggle.ShowElementNumbers).Value
            If Toggles(Toggle.ShowElementAxes).HasValue Then .OrientationVectors = Toggles(Toggle.ShowElementAxes).Value
            If Toggles(Toggle.ShowThickness).HasValue Then .ThickShells = Toggles(Toggle.ShowThickness).Value
            If Toggles(Toggle.ShowElementSurfaces).HasValue Then .ShowElementSurfaces = Toggles(Toggle.ShowElementSurfaces).Value
            If Toggles(Toggle.ShowModelEdges).HasValue Then .ModelEdges = Toggles(Toggle.ShowModelEdges).Value
            If Toggles(Toggle.ShowElementEdges).HasValue Then .WireFrame = Toggles(Toggle.ShowElementEdges).Value
            If Toggles(Toggle.DeformedView).HasValue Then My.Forms.frmMain.DeformedView = Toggles(Toggle.DeformedView).Value
            If Toggles(Toggle.UndeformedShape).HasValue Then .UndeformedOutline = Toggles(Toggle.UndeformedShape).Value

            ' Visibility is set for every component, not only the listed ones, so a component
            ' missing from the set is shown again. Nothing changes when no model is active.
            If HiddenComponents IsNot Nothing AndAlso project.AModelActive Then
                For Each cp As Component In project.ActiveModel.Components.Items
                    cp.Visible = Not HiddenComponents.Contains(cp.Name)
                Next
            End If
        End With
        My.Forms.frmMain.MouseMoveFake(False, False)
    End Sub

    ''' <summary>
    ''' With setEvenIfDisabled True, every toggle is overwritten and HiddenComponents is replaced.
    ''' With False, only toggles that already have a value are updated, and the hidden set is
    ''' refreshed only if it already exists, so the view keeps governing exactly what it governed
    ''' before.
    ''' </summary>
    Public Sub GetFromCurrent(ByVal project As ProjectClass, ByVal setEvenIfDisabled As Boolean)
        Dim vset As ViewSettings = project.DisplayInfo
        Dim rot As SlimDX.Quaternion = Nothing
        Dim pos As New SlimDX.Vector3, zee As New SlimDX.Vector3
        ' Decompose splits the world matrix and only the rotation quaternion is kept. If the split
        ' fails, the exception is thrown before any field has changed.
        If vset.GetMatWorld.Decompose(pos, rot, zee) Then
            Me.RotationAxis = rot.Axis
            'The length should be unity, but rounding errors might make it a bit off.
            Me.RotationAxis.Normalize()
            ' Stored negated; Apply negates it again before rotating.
            Me.RotationAngle.NativeValue = -rot.Angle
        Else
            Throw New Exception("E172352")
        End If
        ' Example: 0.01 world units per pixel with a GraphicsHeight of 800 stores a height of 8.
        Me.ZoomViewportHeight.NativeValue = vset.WorldUnitsPerPixel * CommonCode.GraphicsHeight
        Me.PanH.NativeValue = vset.GetPanX()
        Me.PanV.NativeValue = vset.GetPanY()
        With vset
            Me.SetToggleIfEnabled(Toggle.ShowLoadsAndConstraints, .ShowLoads, setEvenIfDisabled)
            Me.SetToggleIfEnabled(Toggle.ShowNodeNumbers, .ShowNodeNumbers, setEvenIfDisabled)
            Me.SetToggleIfEnabled(Toggle.ShowElementNumbers, .ShowElementNumbers, setEvenIfDisabled)
            Me.SetToggleIfEnabled(Toggle.ShowElementAxes, .OrientationVectors, setEvenIfDisabled)
            Me.SetToggleIfEnabled(Toggle.ShowThickness, .ThickShells, setEvenIfDisabled)
            Me.SetToggleIfEnabled(Toggle.ShowElementSurfaces, .ShowElementSurfaces, setEvenIfDisabled)
            Me.SetToggleIfEnabled(Toggle.ShowModelEdges, .ModelEdges, setEvenIfDisabled)
            Me.SetToggleIfEnabled(Toggle.ShowElementEdges, .WireFrame, setEvenIfDisabled)
            Me.SetToggleIfEnabled(Toggle.DeformedView, My.Forms.frmMain.DeformedView, setEvenIfDisabled)
            Me.SetToggleIfEnabled(Toggle.UndeformedShape, .UndeformedOutline, setEvenIfDisabled)
            If project.AModelActive Then
                ' A new set drops earlier names. Without it, the existing set is cleared and refilled.
                If setEvenIfDisabled Then HiddenComponents = New SortedSet(Of String)
                If HiddenComponents IsNot Nothing Then
                    HiddenComponents.Clear()
                    For Each cp As Component In project.ActiveModel.Components.Items
                        If Not cp.Visible Then HiddenComponents.Add(cp.Name)
                    Next
                End If
            End If
        End With
    End Sub

    ''' <summary>
    ''' Example: with ShowThickness at Nothing and setEvenIfDisabled False, the toggle stays
    ''' Nothing; if it already held False, it takes the current display value.
    ''' </summary>
    Private Sub SetToggleIfEnabled(ByVal theToggle As Toggle, ByVal value As Boolean, ByVal setEvenIfDisabled As Boolean)
        If setEvenIfDisabled OrElse Toggles(theToggle).HasValue Then Toggles(theToggle) = value
    End Sub

    ''' <summary>
    ''' Only the four unit-bearing values change units; the axis and the toggles have none.
    ''' </summary>
    Public Sub UpdateUnitSystem(ByVal system As UnitSystem)
        RotationAngle.UpdateUnitSystem(system)
        ZoomViewportHeight.UpdateUnitSystem(system)
        PanH.UpdateUnitSystem(system)
        PanV.UpdateUnitSystem(system)
    End Sub

    Public Property Name As String
        Get
            Return _Name
        End Get
        Set(value As String)
            _Name = value
        End Set
    End Property

    Public Property LastTreeNode As TreeNode
        Get
            Return Me._LastTreeNode
        End Get
        Set(value As TreeNode)
            Me._LastTreeNode = value
        End Set
    End Property
End Class
