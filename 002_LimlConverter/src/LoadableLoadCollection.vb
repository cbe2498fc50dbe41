Imports System

''' <summary>
''' Collects nodal loads and constraints through ILoadable. Stiffness, mass, transform and
''' master-slave calls are accepted and ignored.
''' </summary>
Friend Class LoadableLoadCollection
    Implements ILoadable
    Private Loads As NodePropertyCollection
    Private MightHaveThermalStrain As Boolean

    Public Sub New(ByVal mightHaveThermalStrain As Boolean)
        Loads = New NodePropertyCollection
        Me.MightHaveThermalStrain = mightHaveThermalStrain
    End Sub
    Public Sub ApplyConstraint(ByVal nodeId As Integer, ByVal dof As PointLoad.PointLoadType, ByVal value As Double) Implements ILoadable.ApplyConstraint
        ' A constraint replaces any earlier value for the same node and dof.
        Loads(nodeId, dof) = value
    End Sub
    Public Sub ApplyLoad(ByVal nodeId As Integer, ByVal dof As PointLoad.PointLoadType, ByVal value As Double, ByVal loadCaseId As Integer) Implements ILoadable.ApplyLoad
        ' Loads on the same node and dof add up: 5 then 3 stores 8. loadCaseId is not used.
        Loads(nodeId, dof) = Loads(nodeId, dof) + value
    End Sub
    Public Sub ApplyStiffnessMatrix(ByVal matrix As ElementMatrix) Implements ILoadable.ApplyStiffnessMatrix

    End Sub

    Public Sub ApplyMassMatrix(ByVal matrix As ElementMatrix) Implements ILoadable.ApplyMassMatrix

    End Sub

    ''' <summary>
    ''' Outside a load case, forces and moments are dropped. Temperatures are dropped too when
    ''' MightHaveThermalStrain is set. Inside a load case everything is written.
    ''' </summary>
    Public Sub WriteLimlFileV7(ByVal Writer As System.Xml.XmlWriter, ByVal inALoadCase As Boolean, ByVal convertTemperatures As Boolean, ByVal swapVelXY As Boolean)
        Dim props As NodePropertyCollection
        If Not inALoadCase Then
            props = New NodePropertyCollection
            Dim x As NodePropertyCollection.APointLoad = Loads.GetFirst
            ' GetFirst and GetNext walk the stored entries until one of type Invalid comes back.
            While x.Type <> PointLoad.PointLoadType.Invalid
                If (x.Type <> PointLoad.PointLoadType.ForceX) And _
                  (x.Type <> PointLoad.PointLoadType.ForceY) And _
                  (x.Type <> PointLoad.PointLoadType.ForceZ) And _
                  (x.Type <> PointLoad.PointLoadType.MomX) And _
                  (x.Type <> PointLoad.PointLoadType.MomY) And _
                  (x.Type <> PointLoad.PointLoadType.MomZ) And _
                  ((x.Type <> PointLoad.PointLoadType.Temperature) Or Not MightHaveThermalStrain) Then
                    'if inALoadCase is false only try to copy settings that are constant.  Loads can't be recreated between timesteps.
                    props(x.Node, x.Type) = x.Value
                End If
                x = Loads.GetNext
            End While
        Else
            ' The stored collection itself is written, not a copy.
            props = Loads
        End If
        props.WriteLimlFile(Writer, True, LimlFormatVersion.v7, MightHaveThermalStrain, convertTemperatures, swapVelXY)
    End Sub

    Public Sub ApplyNodeTransform(ByVal nodeId As Integer, ByVal matrix As LittleMatrix, ByVal displacements As Boolean) Implements ILoadable.ApplyNodeTransform
        'loads have already been converted into the global coordinate system before being written to the Collection
    End Sub

    Public Sub UntransformNode(ByVal nodeId As Integer, ByVal matrix As LittleMatrix, ByVal displacements As Boolean) Implements ILoadable.UntransformNode
        'should never need to be called.  These loads are not stored in the Collection in any other coordinate system
    End Sub

    Public Sub AddMasterSlave(ByVal masterNode As Integer, ByVal masterDof As PointLoad.PointLoadType, ByVal slaveNode As Integer, ByVal slaveDof As PointLoad.PointLoadType) Implements ILoadable.AddMasterSlave
        'these are always a load used with Kdd - the reduced stiffness matrix, or a constraint used to implement the *CONSTRAINT keyword
    End Sub
End Class
