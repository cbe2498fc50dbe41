''' <summary>
''' Generates the nodes lying between two existing nodes, along a straight line, a quadratic curve
''' through a third point, or a circular arc about a centre point, and puts them all in a node set.
''' The constructor only parses each data line into an NgenLine record. Coordinates are computed
''' later in AddToInpModel, so both end nodes, and any node used as the extra point, must already be
''' in the model when the block is applied. The LINE parameter picks one shape for every line in the
''' block: P for parabola, C for arc, anything else for a straight line.
''' </summary>
Friend Class InpBlockNgen
    Implements IInpBlock

    ''' <summary>
    ''' One data line holds the two end node ids and the step between generated ids. It also holds
    ''' the third point, given either as a node id or as literal coordinates, and an optional arc
    ''' normal.
    ''' </summary>
    Private Class NgenLine
        Public FirstNode As Integer
        Public SecondNode As Integer
        Public Increment As Integer = 1
        Public ExtraPointNodeId As Integer
        Public ExtraPoint As VectorDouble
        Public ArcNormal As VectorDouble
    End Class
    Private Lines As List(Of NgenLine)
    Private _ErrorMessages As New List(Of String)
    Private nodeSetName As String
    Private Parabola, Arc As Boolean
    Private ParamLINE As String = "LINE"
    Private ParamNSET As String = "NSET"
    Private ParamSYSTEM As String = "SYSTEM"
    Private _LineNumber As Integer
    Public ReadOnly Property LineNumber() As Integer Implements IInpBlock.LineNumber
        Get
            Return _LineNumber
        End Get
    End Property
    Public Sub New(ByVal rawBlock As InpRawBlock)
        _LineNumber = rawBlock.LineNumber
        rawBlock.CompleteParameterNames(New String() {ParamLINE, ParamNSET, ParamSYSTEM})
        nodeSetName = rawBlock(ParamNSET)
        Parabola = rawBlock(ParamLINE) = "P"
        Arc = rawBlock(ParamLINE) = "C"
        Lines = New List(Of NgenLine)
        Dim genLine As NgenLine
        For Each Fields In rawBlock.Data
            genLine = New NgenLine
            genLine.FirstNode = ValInt(Fields(0))
            genLine.SecondNode = ValInt(Fields(1))
            If Fields.Length > 2 Then genLine.Increment = ValInt(Fields(2))
            ' A zero or absent increment becomes 1, so the generation loop always advances.
            If genLine.Increment = 0 Then genLine.Increment = 1
            If Fields.Length > 3 Then genLine.ExtraPointNodeId = ValInt(Fields(3))
            If Fields.Length > 4 Then genLine.ExtraPoint.X = ValDbl(Fields(4))
            If Fields.Length > 5 Then genLine.ExtraPoint.Y = ValDbl(Fields(5))
            If Fields.Length > 6 Then genLine.ExtraPoint.Z = ValDbl(Fields(6))
            If Fields.Length > 7 Then genLine.ArcNormal.X = ValDbl(Fields(7))
            If Fields.Length > 8 Then genLine.ArcNormal.Y = ValDbl(Fields(8))
            If Fields.Length > 9 Then genLine.ArcNormal.Z = ValDbl(Fields(9))
            Lines.Add(genLine)
        Next Fields
    End Sub
    Public Shared Function KeyWord() As String
        Return "NGEN"
    End Function
    Public ReadOnly Property BlockKeyword() As String Implements IInpBlock.Keyword
        Get
            Return KeyWord()
        End Get
    End Property
    Public Sub AddToInpModel(ByVal model As InpModel, ByVal blocks As IList(Of IInpBlock), ByRef blockIndex As Integer) Implements IInpBlock.AddToInpModel
        Dim v1 As VectorDouble
        Dim v2 As VectorDouble
        Dim v3 As VectorDouble
        For Each genLine As NgenLine In Lines
            v1 = model(genLine.FirstNode)
            v2 = model(genLine.SecondNode)
            ' A positive node id takes precedence over the literal coordinates in fields 4 to 6;
            ' only when it is zero or negative are those coordinates used.
            If genLine.ExtraPointNodeId > 0 Then
                v3 = model(genLine.ExtraPointNodeId)
            Else
                v3 = genLine.ExtraPoint
            End If

            Dim arcRadius As Double
            Dim arcStart As Double
            Dim arcCoord As LittleMatrix
            Dim arcCentre As VectorDouble
            If Arc Then
                arcCentre = v3
                Dim arcNormal As VectorDouble
                ' With no normal given, it is taken from (v1 - centre) x (v2 - centre). That puts
                ' the end point at a local angle strictly between 0 and pi, so the arc runs the
                ' shorter way round.
                If genLine.ArcNormal.X = 0 And genLine.ArcNormal.Y = 0 And genLine.ArcNormal.Z = 0 Then
                    arcNormal = v1.Minus(arcCentre).Cross(v2.Minus(arcCentre))
                Else
                    arcNormal = genLine.ArcNormal
                End If
                arcNormal.Normalize()
                Dim arcX As VectorDouble
                arcX = v1.Minus(arcCentre)
                arcX.Normalize()
                ' This builds a local frame: x points from the centre to the first node, z runs
                ' along the normal, and y = z x x completes it. The radius comes from the first
                ' node alone, so only the direction of the second node matters.
                arcCoord = LittleMatrix.FromColumnVectors(arcX, arcNormal.Cross(arcX), arcNormal)
                arcRadius = v1.Minus(arcCentre).Magnitude
                ' Expressing the end point in the local frame gives its sweep angle. Negative
                ' atan2 results are shifted into 0 to 2*pi, so the arc always turns positively
                ' about the normal.
                Dim arcLocalEndPoint As VectorDouble = arcCoord.Transpose.Times(v2.Minus(arcCentre))
                arcStart = Math.Atan2(arcLocalEndPoint.Y, arcLocalEndPoint.X)
                If arcStart < 0 Then arcStart = 2 * Math.PI + arcStart
            End If

            Dim lerpF As Double
            ' Only interior ids are generated. For example, nodes 10 and 20 with increment 2 give
            ' 12, 14, 16, 18 at fractions 0.2, 0.4, 0.6 and 0.8, and the end nodes keep their own
            ' coordinates.
            For n As Integer = genLine.FirstNode + genLine.Increment To genLine.SecondNode - 1 Step genLine.Increment
                lerpF = (n - genLine.FirstNode) / (genLine.SecondNode - genLine.FirstNode)
                If Arc Then
                    Dim lineCoordinates As VectorDouble
                    ' Points are placed on a circle of arcRadius in the local XY plane at the same
                    ' fraction of the sweep angle, then rotated back and shifted by the centre.
                    lineCoordinates.X = arcRadius * Math.Cos(lerpF * arcStart)
                    lineCoordinates.Y = arcRadius * Math.Sin(lerpF * arcStart)
                    lineCoordinates.Z = 0
                    lineCoordinates = arcCoord.Times(lineCoordinates)
                    lineCoordinates = lineCoordinates.Plus(arcCentre)
                    model(n) = lineCoordinates
                ElseIf Parabola Then
                    ' These are quadratic shape functions for the first node, the midpoint and the
                    ' second node. At lerpF 0, 0.5 and 1 they reduce to exactly v1, v3 and v2, so
                    ' v3 lies on the curve at the halfway fraction.
                    Dim shapeFn(3) As Double
                    shapeFn(1) = (1 - lerpF) * (1 - 2 * lerpF)
                    shapeFn(2) = 4 * lerpF * (1 - lerpF)
                    shapeFn(3) = -lerpF * (1 - 2 * lerpF)
                    model(n) = v1.Times(shapeFn(1)).Plus(v2.Times(shapeFn(3))).Plus(v3.Times(shapeFn(2)))
                Else
                    model(n) = v1.Times(1 - lerpF).Plus(v2.Times(lerpF))
                End If
                model.AddToNodeSet(nodeSetName, n)
            Next n
            ' The end nodes are not regenerated, but they still join the set.
            model.AddToNodeSet(nodeSetName, genLine.FirstNode)
            model.AddToNodeSet(nodeSetName, genLine.SecondNode)
        Next genLine
    End Sub
    Public Function ErrorMessages() As System.Collections.Generic.IEnumerable(Of String) Implements IInpBlock.ErrorMessages
        Return _ErrorMessages
    End Function
    Public Sub FillRawBlock(ByVal rawBlock As InpRawBlock) Implements IInpBlock.FillRawBlock
    End Sub
End Class
