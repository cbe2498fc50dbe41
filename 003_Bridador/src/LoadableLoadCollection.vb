''' <summary>
''' Gathers nodal constraints and loads from ILoadable callers into one NodePropertyCollection and
''' writes them out as version 7 XML. Constraints overwrite a node's value while loads add to it, so
''' loads of 5 and 3 on the same node and dof give 8. When writing outside a load case, some entries
''' are filtered out before the rest are written: forces, moments and, where thermal strain applies,
''' temperatures.
''' </summary>
Friend Class LoadableLoadCollection
    Implements ILoadable
    Dim Loads As New NodePropertyCollection
    Dim MightHaveThermalStrain As Boolean

    Public Sub New(ByVal mightHaveThermalStrain As Boolean)
        Me.MightHaveThermalStrain = mightHaveThermalStrain
    End Sub

    Public Sub ApplyConstraint(ByVal nodeId As Integer, ByVal dof As PointLoad.PointLoadType, ByVal value As Double) Implements ILoadable.ApplyConstraint
        Loads(nodeId, dof) = value
    End Sub

    Public Sub ApplyLoad(ByVal nodeId As Integer, ByVal dof As PointLoad.PointLoadType, ByVal value As Double, ByVal loadCaseId As Integer) Implements ILoadable.ApplyLoad
        ' loadCaseId is not used, so loads from every case accumulate in one entry.
        Loads(nodeId, dof) += value
    End Sub

    Public Sub ApplyStiffnessMatrix(ByVal matrix As ElementMatrix) Implements ILoadable.ApplyStiffnessMatrix
    End Sub

    Public Sub ApplyMassMatrix(ByVal matrix As ElementMatrix) Implements ILoadable.ApplyMassMatrix
    End Sub

    Public Sub WriteLimlFileV7(ByVal Writer As System.Xml.XmlWriter, ByVal inALoadCase As Boolean, ByVal convertTemperatures As Boolean, ByVal swapVelXY As Boolean)
        Dim givenLoads As NodePropertyCollection
        ' This copies every entry except forces, moments and, when MightHaveThermalStrain is set,
        ' temperatures; for example, a ForceX is dropped while a Pressure is kept. It uses the
        ' shared iterator of Loads, so Loads must not be iterated elsewhere during this loop.
        If Not inALoadCase Then
            'Temperature or pressure preloads need to be in a load case, I believe.
            givenLoads = New NodePropertyCollection
            Dim Load As NodePropertyCollection.APointLoad
            Load = Loads.GetFirst
            While Load.Type <> PointLoad.PointLoadType.Invalid
                If Load.Type <> PointLoad.PointLoadType.ForceX And _
                    Load.Type <> PointLoad.PointLoadType.ForceY And _
                    Load.Type <> PointLoad.PointLoadType.ForceZ And _
                    Load.Type <> PointLoad.PointLoadType.MomX And _
                    Load.Type <> PointLoad.PointLoadType.MomY And _
                    Load.Type <> PointLoad.PointLoadType.MomZ And _
                    Not (Load.Type = PointLoad.PointLoadType.Temperature And MightHaveThermalStrain) Then
                    givenLoads(Load.Node, Load.Type) = Load.Value
                End If
                Load = Loads.GetNext
            End While
        Else
            ' Inside a load case every entry is written, forces included.
            givenLoads = Me.Loads
        End If


        givenLoads.WriteLimlFile(Writer, True, LimlFormatVersion.v7, MightHaveThermalStrain, convertTemperatures, swapVelXY)
    End Sub

    Public Sub ApplyNodeTransform(ByVal nodeId As Integer, ByVal matrix As LittleMatrix, ByVal displacements As Boolean)
    End Sub

    Public Sub UntransformNode(ByVal nodeId As Integer, ByVal matrix As LittleMatrix, ByVal displacements As Boolean)
    End Sub

    Public Sub AddMasterSlave(ByVal masterNode As Integer, ByVal masterDof As PointLoad.PointLoadType, ByVal slaveNode As Integer, ByVal slaveDof As PointLoad.PointLoadType)
    End Sub
End Class
