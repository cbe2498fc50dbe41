''' <summary>
''' Steps through model elements by index from 1 to NumElements and stops at each element that
''' matches any requested element-type flag. Beam, truss and spring/damper/gap types count only
''' under the mechanical analysis types fixed in the constructor. Resistor and DC beam types count
''' only under DC current analysis. Position lives in ElemId, so MoveNext must return True before
''' Current is read.
''' </summary>
Friend Class FilteredElementsEnumerator
    Implements IEnumerator(Of ElementWrapper)

#Region "IEnumerator stuff"
    ''' <summary>
    ''' Starts at 0, so the first MoveNext moves to element 1.
    ''' </summary>
    Private ElemId As Integer

    Private Model As ModelData
    Private ElementTypes As ElementType
    Private MechanicalAnalysisType As Boolean

    Public Sub New(ByVal model As ModelData, ByVal elementTypes As ElementType)
        Me.Model = model
        Me.ElementTypes = elementTypes
        ' Read once at construction; True when the analysis type equals any listed value.
        MechanicalAnalysisType = model.AnalysisType = AnalysisTypeType.MinCode _
                Or model.AnalysisType = AnalysisTypeType.Static3D _
                Or model.AnalysisType = AnalysisTypeType.StaticAxi _
                Or model.AnalysisType = AnalysisTypeType.DynResp2D _
                Or model.AnalysisType = AnalysisTypeType.DynResp3D _
                Or model.AnalysisType = AnalysisTypeType.DynRespAxi _
                Or model.AnalysisType = AnalysisTypeType.Eigen3D _
                Or model.AnalysisType = AnalysisTypeType.Buckling3D _
                Or model.AnalysisType = AnalysisTypeType.Nonlinear3D _
                Or model.AnalysisType = AnalysisTypeType.NonlinearDynResp3D
    End Sub

    Public Function MoveNext() As Boolean Implements System.Collections.IEnumerator.MoveNext
        ' Each pass advances one element and returns True at the first matching flag; the flags
        ' are tested independently, so an element passes if it fits any of them.
        While True
            ElemId += 1
            ' With NumElements 0, the first call sets ElemId to 1 and returns False; later calls
            ' keep returning False.
            If ElemId > Model.NumElements Then Return False
            Dim el As ElementWrapper = Model.Element(ElemId)
            If (ElementTypes And ElementType.Continuum) > 0 Then
                ' Volume elements count only when the model has a 3D volume mesh, and flat
                ' elements only for 2D or axisymmetric models.
                If (el.IsVolume And Model.Volume3DMesh) Or (Model.Is2D And el.IsFlat) Or (Model.IsAxisymmetric And el.IsFlat) Then Return True
            End If
            If (ElementTypes And ElementType.Beam) > 0 Then
                If MechanicalAnalysisType Then
                    If el.IsBeam Then Return True
                End If
            End If
            If (ElementTypes And ElementType.Truss) > 0 Then
                If MechanicalAnalysisType Then
                    If el.IsTrussInclTensionOnly Then Return True
                End If
            End If
            If (ElementTypes And ElementType.SpringDamperGap) > 0 Then
                If MechanicalAnalysisType Then
                    ' A damper is taken to be a two-node line element whose mechanical material
                    ' type is Damper.
                    If el.IsSpring Or (el.Shape = ShapeType.LINE2 AndAlso el.MaterialNeverNone.MechanicalType = MaterialTypeType.Damper) Or el.IsGap Then Return True
                End If
            End If
            If (ElementTypes And ElementType.Resistor) > 0 Then
                If Model.AnalysisType = AnalysisTypeType.DCCurrent3D Then
                    If el.IsLine AndAlso el.MaterialNeverNone.EMType = MaterialTypeType.Resistor Then Return True
                End If
            End If
            If (ElementTypes And ElementType.DCBeam) > 0 Then
                If Model.AnalysisType = AnalysisTypeType.DCCurrent3D Then
                    If el.IsLine AndAlso (el.MaterialNeverNone.EMType = MaterialTypeType.IsotropicEM _
                                          Or el.MaterialNeverNone.EMType = MaterialTypeType.TempDependentEM) Then Return True
                End If
            End If
            If (ElementTypes And ElementType.Shell) > 0 Then
                If el.IsShell Then Return True
            End If
            If (ElementTypes And ElementType.SixDofSpring) > 0 Then
                If el.IsSixDofSpring Then Return True
            End If
            ' Only when every bit of All is set does an element that failed every earlier test
            ' still pass.
            If (ElementTypes And ElementType.All) = ElementType.All Then Return True
        End While
        Return False
    End Function

    Public Sub Reset() Implements System.Collections.IEnumerator.Reset
        ' The next MoveNext starts again from element 1.
        ElemId = 0
    End Sub

    Public ReadOnly Property Current() As ElementWrapper Implements System.Collections.Generic.IEnumerator(Of ElementWrapper).Current
        Get
            ' Valid only after MoveNext has returned True; otherwise ElemId is 0 or past the last
            ' element.
            Return Model.Element(ElemId)
        End Get
    End Property

    Private ReadOnly Property IEnumerator_Current() As Object Implements System.Collections.IEnumerator.Current
        Get
            Return Current
        End Get
    End Property

    Public Sub Dispose() Implements System.IDisposable.Dispose

    End Sub

#End Region

End Class
