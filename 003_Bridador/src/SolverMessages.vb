' Adds a manager-tree entry through which saved solver output can be opened again. The object
' keeps no data of its own: it writes an empty element, and its read, save-on-solve, render and
' unit hooks do nothing. Its tree icon depends on whether the model holds SolverMessages. EditUI
' shows that stored text in a solver output form. ViewChanges.Manager is set at construction and
' cleared once the tree node is built, and DoesItNeedToRefreshManager reports it.
Imports System.Xml
Imports SlimDX.Direct3D9

Friend Class SolverMessages
    Implements ISolutionObjectGlobal
    Public Shared ReadOnly Property DisplayNameStatic As String = "Saved monitor"
    Public Shared ReadOnly Property TypeNameShared As String = "savedmonitor"

    Public Sub New()
        ViewChanges.Manager = True
    End Sub

    ''' <summary>
    ''' The object can never be suppressed. The getter answers False for the current configuration
    ''' and throws when asked about all configurations, and any set throws.
    ''' </summary>
    Public Property Suppressed(Optional allConfigurations As Boolean = False) As Boolean Implements ISolutionObject.Suppressed
        Get
            If allConfigurations Then Throw New Exception("E559678")
            Return False
        End Get
            Set
            Throw New Exception("E556225")

        End Set
    End Property

    Public ReadOnly Property Suppressable() As Boolean Implements Bridador.ISolutionObject.Suppressable
        Get
            Return False
        End Get
    End Property

    Public ReadOnly Property CanBeActive() As Boolean Implements Bridador.ISolutionObject.CanBeActive
        Get
            Return False
        End Get
    End Property


    Public Sub WriteLimlFile(ByRef Writer As System.Xml.XmlWriter) Implements ISolutionObjectGlobal.WriteLimlFile
        Writer.WriteStartElement(TypeNameShared)

        Writer.WriteEndElement()
    End Sub

    Public Sub ReadLimlFile(xpiter As System.Xml.XPath.XPathNodeIterator) _
       Implements ISolutionObjectGlobal.ReadLimlFile

    End Sub

    Public Sub SaveOnSolve(
            userPathify As DelegateStringToString, model As ModelData,
            fieldVarInfo As Dictionary(Of FieldVariableType, FieldVariableTitles), reportError As DelegateStringSub,
            configurationName As String) Implements ISolutionObjectGlobal.SaveOnSolve

    End Sub

    Public Sub RenderGraphics(model As ModelData, displayInfo As ViewSettings, slimDXDevice As Device, activeFieldVariables As SolutionVariableCollection, maxAndMin As MaxAndMinClass, isActive As Boolean, phase As Double) Implements ISolutionObjectGlobal.RenderGraphics

    End Sub

    Public Sub UpdateUnitSystem(system As UnitSystem) Implements ISolutionObjectGlobal.UpdateUnitSystem

    End Sub

    Public Function ManagerTreeNode(solutionModel As ModelData) As TreeNode Implements ISolutionObjectGlobal.ManagerTreeNode
        ' The icon shows whether the solved model has stored solver messages.
        Dim TheIcon As Integer = If(solutionModel.SolverMessages Is Nothing, 96, 95)
        Dim ReturnMe = New ManagerCustomTreeNode(DisplayNameStatic, New SolutionObjectOperations(CommonCode.Project, Me), TheIcon, "")
        ' Suppressed is read with its default argument here, so it is always False and this call
        ' cannot throw.
        SelectionPropertyHelper.ShowSuppressState(ReturnMe, Suppressed)
        ' Clearing the flag here means the manager refreshes only until this node has been
        ' rebuilt.
        ViewChanges.Manager = False
        Return ReturnMe
    End Function

    Private ViewChanges As ViewNotificationType

    Public Structure ViewNotificationType
        Public Manager As Boolean
    End Structure

    Public Function DeepCopy() As ISolutionObject Implements ISolutionObject.DeepCopy
        ' The pending-refresh flag is carried over, so a copy still asks for a manager refresh if
        ' the original had one pending.
        Return New SolverMessages With {.ViewChanges = ViewChanges}
    End Function

    Public Function BoundingPoints() As System.Collections.Generic.IEnumerable(Of VectorDouble) _
        Implements ISolutionObject.BoundingPoints
        Return New List(Of VectorDouble)
    End Function

    Public Function EditUI(configurations As ConfigurationCollection) As Boolean Implements ISolutionObject.EditUI
        ' Any previously opened form is closed first, so at most one stored form is held in
        ' frmMain.
        frmMain.StoredSolverMessagesForm?.Close()
        Dim model = configurations.ActiveConfiguration.SolutionModel
        ' With no stored messages nothing is shown, but True is still returned.
        If model.SolverMessages IsNot Nothing Then
            Dim st = model.Solver
            ' The form is built for the solver chosen in the active configuration's solution
            ' model, then filled with the saved text.
            frmMain.StoredSolverMessagesForm = New FrmExternalSolver(st)
            If Not String.IsNullOrEmpty(model.SolverMessages.Messages) Then
                frmMain.StoredSolverMessagesForm.AppendText(model.SolverMessages.Messages)
            End If
            UIState.ShowForm(
                frmMain.StoredSolverMessagesForm,
                False,
                Nothing)
        End If
        Return True
    End Function

    Public Function DoesItNeedToRefreshManager() As Boolean Implements ISolutionObject.DoesItNeedToRefreshManager
        Return ViewChanges.Manager
    End Function

End Class
