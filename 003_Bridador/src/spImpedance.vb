' Stores a specific acoustic impedance on a face selection as separate real and imaginary scalars.
' In internal-solver Helmholtz analyses, ApplyMatrices turns the impedance into a damping-matrix
' contribution for each selected face. That contribution is the face's consistent surface mass
' matrix times material density times the admittance 1/Z, split into real and imaginary parts.
' ManagerTreeNode shows the value as a complex number and flags an all-zero impedance, and EditUI
' edits both parts. Render draws nothing.
Imports System.Windows.Forms
Imports SlimDX.Direct3D9
Imports System.Xml.Serialization

Friend Class spImpedance
    Inherits SelectionPropertyBaseWithNamedSelection

    ''' <summary>
    ''' Combined with And in EditUI, so the impedance editors never allow time dependence.
    ''' </summary>
    Const CanAllowTimeDependence As Boolean = False
    ''' <summary>
    ''' Passed to ComponentErrorCheck, so position-dependent impedance values are reported as
    ''' errors.
    ''' </summary>
    Const AllowPositionDependence As Boolean = False

    ''' <summary>
    ''' Both parts are quantities of type SpecificAcousticImpedance and are shown in the real part's
    ''' unit.
    ''' </summary>
    Private ImpedanceReal, ImpedanceImag As LoadScalar

    Sub New(ByVal namedSelection As INamedSelection, ByVal configurations As IConfigurationCollection)
        MyBase.New(configurations)
        Me.NamedSelection = namedSelection
    End Sub
    ''' <summary>
    ''' Only the selection is resolved here; this constructor does not read the impedance values.
    ''' </summary>
    Sub New(ByVal xpiter As System.Xml.XPath.XPathNodeIterator, ByVal namedSelections As NamedSelectionCollection, ByVal configurations As IConfigurationCollection)
        MyBase.New(configurations)
        Dim selName As String = xpiter.Current.GetAttribute("selection", "")
        NamedSelection = namedSelections.GetByName(selName)
    End Sub
    ''' <summary>
    ''' Builds both parts directly from plain numbers in the SpecificAcousticImpedance quantity.
    ''' </summary>
    Sub New(ByVal namedSelection As INamedSelection, ByVal realValue As Double, ByVal imagValue As Double, ByVal configurations As IConfigurationCollection)
        MyBase.New(configurations)
        ImpedanceReal = New LoadScalar(QuantityType.SpecificAcousticImpedance, realValue)
        ImpedanceImag = New LoadScalar(QuantityType.SpecificAcousticImpedance, imagValue)
        Me.NamedSelection = namedSelection
    End Sub

    Public Overrides Function DeepCopyDerived() As SelectionPropertyBaseWithNamedSelection
        Dim retVal As New spImpedance(Nothing, Nothing)
        retVal.ViewChanges = ViewChanges
        ' Both scalars are deep-copied so that later edits to the copy do not reach this instance.
        retVal.ImpedanceReal = ImpedanceReal.DeepCopy
        retVal.ImpedanceImag = ImpedanceImag.DeepCopy()
        Return retVal
    End Function
    Public Overrides Sub WriteLimlFile(ByVal Writer As System.Xml.XmlWriter)
        Writer.WriteStartElement(TypeName)
        Writer.WriteAttributeString("selection", "", NsName)
        WriteLimlFileCommon(Writer)
        Writer.WriteEndElement()
    End Sub


    Public Overrides Sub ApplyMatrices(ByVal model As ModelData, ByVal stiffnessMatrix As ILoadable, ByVal massMatrix As ILoadable, ByVal dampingMatrix As ILoadable, ByVal poses As List(Of ElementPose))
        If ValidityAnalysisType(model.AnalysisType, model.Solver) Then
            Dim realImpedanceV As Double = ImpedanceReal.NativeValueTimeless()
            Dim imagImpedanceV As Double = ImpedanceImag.NativeValueTimeless()
            ' Computes the admittance 1/Z = (R - iX)/(R² + X²). For example, Z = 3+4i gives a
            ' factor of 25, a real part of 0.12 and an imaginary part of -0.16. Both parts at zero
            ' make the factor zero, and ManagerTreeNode reports that case as a fatal error.
            Dim normalizationFactor As Double = realImpedanceV ^ 2 + imagImpedanceV ^ 2
            Dim densRealPart As Double = realImpedanceV / normalizationFactor             'Since we multiply by jW and implicitly remove j
            Dim densImagPart As Double = -imagImpedanceV / normalizationFactor
            ' Each face is handled separately, using the density of its owning element's material.
            For Each face In model.NamedSelections.FacesInSelection(NamedSelection)
                Dim elem As ElementWrapper = model.Element(face.ElemID)
                Dim density As Double = elem.MaterialNeverNone().Prop(MaterialProp.FirstDensity)
                ' In a 2D model, faces that are themselves 2D stop the solve with an exception.
                If model.Is2D And elem.Face(face.FaceID).Is2D() Then
                    Throw New SolverException(Capitalize(DisplayName) & " is not allowed on 2D faces in 2D analysis.")
                End If
                ' The matrix is built with unit scaling factors, so density and admittance are
                ' applied afterwards by scalar multiplication.
                Dim massMatrixPart As ElementMatrix = ElementMatrices.MassConsistentSurface(elem.Face(face.FaceID), 1, 1, True, poses(face.ElemID))
                ' The clone is taken before the real-part scaling so that the imaginary matrix
                ' starts from the unscaled mass matrix; cloning afterwards would apply both
                ' factors to it.
                Dim imagMatrix As LittleMatrix = massMatrixPart.InternalMatrix.Clone()
                massMatrixPart.InternalMatrix.MultiplyByScalar(density * densRealPart)
                imagMatrix.MultiplyByScalar(density * densImagPart)
                dampingMatrix.ApplyDampingMatrix(massMatrixPart, imagMatrix)
            Next
        End If
    End Sub

    Public Overrides Function ManagerTreeNode(ByVal container As SelectionPropertyCollection, ByVal allowTimeDependence As Boolean, ByVal namedSelections As NamedSelectionCollection, ByVal model As ModelData) As System.Windows.Forms.TreeNode
        Dim allowTDep As Boolean = False
        Dim aUnit As UnitClass = ImpedanceReal.Component.Unit
        Dim digits As Integer = 3
        Dim prettyRealNumber As String = PrettyNumber(aUnit.ConvertToUser(ImpedanceReal.Component.NativeValue), digits)
        Dim prettyImagNumber As String
        Dim imagNumber As Double = ImpedanceImag.Component.NativeValue
        ' A positive imaginary part gets an explicit "+", a negative part keeps its own sign, and
        ' zero is left out. For example, 400 and -50 give something like "<400-50i unit>".
        If imagNumber > 0 Then
            prettyImagNumber = "+" & PrettyNumber(aUnit.ConvertToUser(imagNumber), digits) & "i"
        ElseIf imagNumber < 0 Then
            prettyImagNumber = PrettyNumber(aUnit.ConvertToUser(imagNumber), digits) & "i"
        Else
            prettyImagNumber = ""
        End If
        Dim description As String = "<" & prettyRealNumber & prettyImagNumber & " " & aUnit.ToString() & ">"
        Dim rColl As New ManagerCustomTreeNode(DisplayName & description, New SelectionPropertyOperations(container, Me, allowTimeDependence, namedSelections, model), ImageIndex.PropertyAcoustic, "")
        SelectionPropertyHelper.ShowSuppressState(rColl, SuppressedSomehow(container))
        If Not (NamedSelection Is Nothing) AndAlso Not NamedSelection.Hidden Then
            rColl.Nodes.Add(NamedSelection.ManagerTreeNode(model, namedSelections, ""))
        End If
        If Not SuppressedSomehow(container) Then
            SelectionPropertyHelper.ErrorCheck(model, rColl, spImpedance.AllowedSelectionTypes, NamedSelection, ValidityAnalysisType(model.AnalysisType, model.Solver), Nothing)
            SelectionPropertyHelper.ComponentErrorCheck(rColl, allowTimeDependence And allowTDep, AllowPositionDependence, ValidityAnalysisType(model.AnalysisType, model.Solver), Nothing, Nothing, ImpedanceReal, ImpedanceImag)
            ' The zero check runs only when a selection with at least one member is attached.
            If Not (NamedSelection Is Nothing) AndAlso NamedSelection.Count > 0 AndAlso (ImpedanceReal.Component.NativeValue = 0 And ImpedanceImag.Component.NativeValue = 0) Then
                rColl.ReportError("Impedance is zero. At least one component must be non-zero.", ErrorSeverity.Fatal)
            End If
        End If
        If ManagerNodeExpanded Then rColl.Expand()
        ViewChanges.Manager = False
        Return rColl
    End Function

    Public Overrides ReadOnly Property DefaultName() As String
        Get
            Return DefaultNameShared
        End Get
    End Property
    Public Shared ReadOnly Property DefaultNameShared() As String
        Get
            Return "impedance"
        End Get
    End Property
    Public Shared ReadOnly Property TypeName() As String
        Get
            Return "impedance"
        End Get
    End Property

    Public Overrides Function EditUI(ByVal allowTimeDependence As Boolean, ByVal namedSelections As NamedSelectionCollection, ByVal maxNodeId As Integer, ByVal solver As SolverType, ByVal analysisType As AnalysisTypeType, ByVal ic As Boolean) As Boolean
        allowTimeDependence = allowTimeDependence And CanAllowTimeDependence
        Dim frmSelectionPropertyEditor As New frmSelectionPropertyEditor
        frmSelectionPropertyEditor.Text = DefaultName
        namedSelections.PopulateComboBox(frmSelectionPropertyEditor.cboNS, NamedSelection, spImpedance.AllowedSelectionTypes, DefaultName, True, False)
        frmSelectionPropertyEditor.lblComment.Text = "Specific acoustic impedance"
        frmSelectionPropertyEditor.lblComment.Visible = True
        Dim loadControls As New List(Of ILoadComponentEditor)()
        ' UiEditControls returns a list; only its first editor is used for each part. Index 0 is
        ' the real part and index 1 the imaginary part.
        loadControls.Add(ImpedanceReal.UiEditControls(allowTimeDependence, "Real", False)(0))
        loadControls.Add(ImpedanceImag.UiEditControls(allowTimeDependence, "Imaginary", False)(0))
        frmSelectionPropertyEditor.SetLoadComponents(loadControls, allowTimeDependence, Nothing)
        If UIState.ShowForm(frmSelectionPropertyEditor, True, Nothing) = System.Windows.Forms.DialogResult.OK Then
            ViewChanges.Manager = True
            SelectionPropertyHelper.ChangeNamedSelection(NamedSelection, namedSelections, frmSelectionPropertyEditor.cboNS)
            ' Rebuilt from the editors in the same order they were added, so index 0 must stay the
            ' real part.
            ImpedanceReal = New LoadScalar(QuantityType.SpecificAcousticImpedance, frmSelectionPropertyEditor.LoadControls(0), Nothing)
            ImpedanceImag = New LoadScalar(QuantityType.SpecificAcousticImpedance, frmSelectionPropertyEditor.LoadControls(1), Nothing)
            Return True
        Else
            Return False
        End If
    End Function
    Public Shared Function AllowedSelectionTypes() As SelectionType
        ' Impedance applies only to faces.
        Return SelectionType.Faces
    End Function
    Public Overrides Sub Render(ByRef Display As ViewSettings, ByVal model As ModelData, ByVal slimDXDevice As SlimDX.Direct3D9.Device, ByVal time As Double, ByVal isActive As Boolean)
    End Sub
    Public Shared Function ValidityAnalysisType(ByVal analysisType As AnalysisTypeType, ByVal solver As SolverType) As Boolean
        Select Case solver
            Case SolverType.Internal
                ' Only the internal solver with a 2D or 3D Helmholtz analysis applies the
                ' impedance; every other combination is invalid.
                Return analysisType = AnalysisTypeType.HelmholtzAcoustic2D Or analysisType = AnalysisTypeType.HelmholtzAcoustic3D
            Case Else
                Return False
        End Select
    End Function
    Public Overrides Sub ChangeUnits(ByVal newSystem As UnitSystem, ByVal convertValues As Boolean)
        ' Both parts are rebuilt in the new system, and convertValues decides whether their
        ' numbers are converted.
        ImpedanceReal = New LoadScalar(ImpedanceReal, newSystem, convertValues)
        ImpedanceImag = New LoadScalar(ImpedanceImag, newSystem, convertValues)
        ViewChanges.Manager = True 'Always update as unit symbols displayed.
    End Sub
    Public Overrides Sub UpdateUnitSystem(ByVal system As UnitSystem)
        Me.ImpedanceReal.UpdateUnitSystem(system)
        Me.ImpedanceImag.UpdateUnitSystem(system)
    End Sub

    Protected Overrides Sub InstantiateValues()
        ' Starts with empty scalars for the base class to fill.
        ImpedanceReal = New LoadScalar()
        ImpedanceImag = New LoadScalar()
    End Sub
    Public Overrides Function ComponentsByName() As LoadComponentsByName
        Dim retVal As New LoadComponentsByName()
        ' "specificimpedancer" and "specificimpedancei" name the real and imaginary parts
        ' respectively.
        retVal.AddScalar(ImpedanceReal, QuantityType.SpecificAcousticImpedance, "specificimpedancer")
        retVal.AddScalar(ImpedanceImag, QuantityType.SpecificAcousticImpedance, "specificimpedancei")
        Return retVal
    End Function
End Class
