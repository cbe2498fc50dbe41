' Represents a marker setting with no values of its own; its dialog text describes it as turning
' off the extra *STEP block otherwise created for quasi-static nonlinear models with contact or
' elastic bonded contact. Two shared predicates drive its checks. ValidityAnalysisType decides
' whether the setting applies to the current analysis and solver. HasPrerequisites decides whether
' it can have any effect, and the tree node warns when it applies but cannot.
Option Strict On

Friend Class spCCXNoExtraContactStep : Inherits SelectionPropertyBase0

    Public Sub New(ByVal xpiter As System.Xml.XPath.XPathNodeIterator, ByVal configurations As IConfigurationCollection)
        MyBase.New(configurations)
    End Sub
    Public Sub New(ByVal configurations As IConfigurationCollection)
        MyBase.New(configurations)
    End Sub

    ''' <summary>
    ''' There is no stored state to carry over, so a copy is simply a fresh instance built without
    ''' configurations.
    ''' </summary>
    Public Overrides Function DeepCopyDerivedOnce() As SelectionPropertyBase0
        Return New spCCXNoExtraContactStep(Nothing)
    End Function

    Public Overrides ReadOnly Property DefaultName() As String
        Get
            Return DefaultNameShared()
        End Get
    End Property
    Public Shared ReadOnly Property DefaultNameShared() As String
        Get
            Return "no extra contact step"
        End Get
    End Property
    Public Shared ReadOnly Property TypeName() As String
        Get
            Return "ccxnoextracontactstep"
        End Get
    End Property
    ''' <summary>
    ''' Returning True marks this setting as one that should appear at most once in a model.
    ''' </summary>
    Public Overrides Function IsUnique() As Boolean
        Return True
    End Function

    Public Overrides Function ManagerTreeNode(ByVal container As SelectionPropertyCollection, allowTimeDependence As Boolean, namedSelections As NamedSelectionCollection, ByVal model As ModelData) As System.Windows.Forms.TreeNode
        Dim res As New ManagerCustomTreeNode(DisplayName, New SelectionPropertyOperations(container, Me, allowTimeDependence, namedSelections, model), "")
        SelectionPropertyHelper.ShowSuppressState(res, SuppressedSomehow(container))
        ' Suppressed items skip all error checking and only show their suppressed state.
        If Not SuppressedSomehow(container) Then
            SelectionPropertyHelper.ErrorCheck(model, res, SelectionType.None, Nothing, ValidityAnalysisType(model.AnalysisType, model.Solver), Nothing)
            ' The warning needs both predicates. For example, a CCX Nonlinear3D model without
            ' time, or with only non-elastic contacts, passes the validity check but fails
            ' HasPrerequisites, so the item is flagged as having no effect.
            If ValidityAnalysisType(model.AnalysisType, model.Solver) AndAlso Not HasPrerequisites(model) Then
                res.ReportError("""" & DefaultName & """ is only useful with quasi-static analysis and either contact or elastic bonded contact.", ErrorSeverity.Warning)
            End If

        End If
        ViewChanges.Manager = False
        Return res
    End Function

    ''' <summary>
    ''' True only when the model has time and at least one unsuppressed spContact is BondedElastic
    ''' or UnilateralElastic. Suppressed contacts are not counted. Without time, the contacts are
    ''' not examined at all.
    ''' </summary>
    Public Shared Function HasPrerequisites(ByVal model As ModelData) As Boolean
        Dim res = False

        If model.HasTime Then

            For Each sp In model.SelectionProperties.UnsuppressedItems(Of spContact)

                ' Once any matching contact is found, res stays True; later contacts cannot reset
                ' it.
                If sp.GetContactType = spContact.ContactTypeType.BondedElastic Or sp.GetContactType = spContact.ContactTypeType.UnilateralElastic Then
                    res = True
                End If

            Next
        End If

        Return res

    End Function

    ''' <summary>
    ''' Writes an element named by TypeName that contains only the common base content, since there
    ''' are no values to save.
    ''' </summary>
    Public Overrides Sub WriteLimlFile(ByVal Writer As System.Xml.XmlWriter)
        Writer.WriteStartElement(TypeName)
        WriteLimlFileCommon(Writer)
        Writer.WriteEndElement()
    End Sub

    Public Overrides Sub ChangeUnits(ByVal newSystem As UnitSystem, ByVal convertValues As Boolean)
    End Sub

    Public Overrides Sub UpdateUnitSystem(ByVal system As UnitSystem)
    End Sub

    Public Overrides Function NamedSelections() As System.Collections.Generic.List(Of INamedSelection)
        Return New List(Of INamedSelection)
    End Function

    ''' <summary>
    ''' There is nothing to edit, so the dialog only explains the setting. OK returns True (accept)
    ''' and Cancel returns False.
    ''' </summary>
    Public Overrides Function EditUI(allowTimeDependence As Boolean, ByVal namedSelections As NamedSelectionCollection, ByVal maxNodeId As Integer, ByVal solver As SolverType, ByVal analysisType As AnalysisTypeType, ic As Boolean) As Boolean
        Return (MsgBox("By default, Bridador creates an extra *STEP block when the model has:" & vbCrLf & "- Nonlinear Static 3D and" & vbCrLf & "- quasi-static and" & vbCrLf & "- contact or elastic bonded contact." & vbCrLf & "This is to ensure that contact stiffness maintains its specified value throughout the time period." & vbCrLf & vbCrLf & "Include this item (" & DefaultNameShared() & ") to disable the extra *STEP block.", MsgBoxStyle.OkCancel, CommonUtilities.Capitalize(DefaultName)) = MsgBoxResult.Ok)
    End Function

    ''' <summary>
    ''' The only valid combination is the CCX solver with the Nonlinear3D analysis type.
    ''' </summary>
    Public Shared Function ValidityAnalysisType(ByVal analysisType As AnalysisTypeType, ByVal solver As SolverType) As Boolean
        Return analysisType = AnalysisTypeType.Nonlinear3D And solver = SolverType.CCX
    End Function


    Protected Overrides Sub InstantiateValues()
    End Sub

    Public Overrides Function ComponentsByName() As LoadComponentsByName
        Return New LoadComponentsByName
    End Function
End Class
