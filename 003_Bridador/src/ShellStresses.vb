''' <summary>
''' Holds the stresses of one shell element, computed once in the constructor for every ply, at
''' three through-thickness positions per ply (bottomTop of -1, 0 and +1), at every local node. The
''' constructor gathers the element's nodal temperature differences and asks a CurvedShell for the
''' stresses in either global or local axes. It stores them in one flat array that the default
''' indexed property reads and writes through Flatten. Flatten and the constructor both depend on
''' numNodes, which must be set before anything is stored.
''' </summary>
Friend Class ShellStresses

    Dim numNodes As Integer
    Dim numLayers As Integer

    Public Sub New(ByVal nodeDisplacements() As VectorDouble, ByVal nodeRotations() As VectorDouble, ByVal globalTemperatureDiffs() As Double, ByVal thisElement As ElementWrapper, ByVal pose As ElementPose, ByVal globalCoordinates As Boolean)

        ' Etype is used here as the element's node count; Flatten and the loops below rely on it.
        numNodes = thisElement.Etype
        numLayers = thisElement.MaterialNeverNone.NumberOfPliesCompositeOrNot

        ' Three positions per ply times plies times nodes; for example, 4 nodes and 2 plies give
        ' 24 slots, indices 0 to 23.
        ReDim _Values(numNodes * numLayers * 3 - 1)

        ' Sized Etype+1 so local nodes can be indexed from 1, which leaves slot 0 unused; I(ii)
        ' maps each local node to the global node number used by globalTemperatureDiffs.
        Dim localTemperatureDiffs(thisElement.Etype) As Double
        For ii As Integer = 1 To thisElement.Etype
            localTemperatureDiffs(ii) = globalTemperatureDiffs(thisElement.I(ii))
        Next

        Using curvedShell As CurvedShell = CurvedShell.Create(thisElement, pose, Nothing)
            For thickness As Integer = 1 To thisElement.MaterialNeverNone.NumberOfPliesCompositeOrNot

                ' -1, 0 and +1 pick the three positions within the ply, and Flatten turns them
                ' into offsets 0, 1 and 2.
                For bottomTop As Integer = -1 To +1

                    Dim stressesTmp() As Vector6
                    If globalCoordinates Then

                        stressesTmp = curvedShell.StressGlobalAtNodes(nodeDisplacements, nodeRotations, localTemperatureDiffs, thickness, bottomTop)
                    Else
                        stressesTmp = curvedShell.StressLocalAtNodes(nodeDisplacements, nodeRotations, localTemperatureDiffs, thickness, bottomTop)
                    End If
                    For localNode As Integer = 1 To thisElement.Etype
                        _Values(Flatten(thickness, bottomTop, localNode)) = stressesTmp(localNode)
                    Next
                Next
            Next
        End Using

    End Sub

    Private Function Flatten(ByVal layerNo As Integer, ByVal bottomTop As Integer, ByVal localNode As Integer) As Integer
        ' Layer, then position, then node, with node varying fastest; with 4 nodes, layer 2,
        ' bottomTop 0 and node 3 gives 1*12 + 1*4 + 2 = 18.
        Return (layerNo - 1) * 3 * numNodes + (bottomTop + 1) * numNodes + localNode - 1
    End Function

    Private _Values() As Vector6
    Default Public Property Values(ByVal layerNo As Integer, ByVal bottomTop As Integer, ByVal localNode As Integer) As Vector6
        Get
            Return _Values(Flatten(layerNo, bottomTop, localNode))
        End Get
        Set(ByVal value As Vector6)
            _Values(Flatten(layerNo, bottomTop, localNode)) = value
        End Set
    End Property

End Class
