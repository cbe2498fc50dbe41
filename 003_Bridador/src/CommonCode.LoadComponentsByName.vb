Partial Module CommonCode

    ''' <summary>
    ''' The load components of one selection property, each under the label it has in model files
    ''' (e.g. "value", "x"). It holds no values of its own: labels lead to the LoadScalar and
    ''' LoadVector fields of the property, so reading or setting a component reads or sets that
    ''' field. Labels come back in the order they were added.
    ''' </summary>
    Friend Class LoadComponentsByName

        ''' <summary>
        ''' The labels AddVector gives the three axes: Xyz "x" "y" "z", Uvw "u" "v" "w",
        ''' UxUyUz "ux" "uy" "uz", VxVyVz "vx" "vy" "vz".
        ''' </summary>
        Public Enum CoordinateType
            Xyz
            Uvw
            UxUyUz
            VxVyVz
        End Enum

        Private Class Entry
            Public Scalar As LoadScalar
            Public Vector As LoadVector
            Public Axis As AxisType
            Public Quantity As QuantityType
        End Class

        Private ReadOnly Entries As New Dictionary(Of String, Entry)
        Private ReadOnly Order As New List(Of String)

        Public Sub AddScalar(scalar As LoadScalar, quantity As QuantityType, label As String)
            Add(label, New Entry With {.Scalar = scalar, .Quantity = quantity})
        End Sub

        Public Sub AddVector(vector As LoadVector, quantity As QuantityType, coordinates As CoordinateType)
            Dim names As String()
            Select Case coordinates
                Case CoordinateType.Uvw : names = {"u", "v", "w"}
                Case CoordinateType.UxUyUz : names = {"ux", "uy", "uz"}
                Case CoordinateType.VxVyVz : names = {"vx", "vy", "vz"}
                Case Else : names = {"x", "y", "z"}
            End Select
            For i = 0 To 2
                Add(names(i), New Entry With {.Vector = vector, .Axis = AllAxes(i), .Quantity = quantity})
            Next
        End Sub

        Private Sub Add(label As String, entry As Entry)
            If Entries.ContainsKey(label) Then Throw New ArgumentException("Duplicate load component label " & label)
            Entries.Add(label, entry)
            Order.Add(label)
        End Sub

        Public Function Labels() As List(Of String)
            Return New List(Of String)(Order)
        End Function

        Public Function Quantity(label As String) As QuantityType
            Return Entries(label).Quantity
        End Function

        ''' <summary>
        ''' An unknown label throws KeyNotFoundException.
        ''' </summary>
        Default Public Property Item(label As String) As ILoadComponent
            Get
                Dim e = Entries(label)
                If e.Scalar IsNot Nothing Then Return e.Scalar.Component
                Return e.Vector(e.Axis)
            End Get
            Set(value As ILoadComponent)
                Dim e = Entries(label)
                If e.Scalar IsNot Nothing Then
                    e.Scalar.Component = value
                Else
                    e.Vector(e.Axis) = value
                End If
            End Set
        End Property

        ''' <summary>
        ''' Gives every component that is still Nothing a zero formula of its quantity, so a newly
        ''' constructed property has all its values.
        ''' </summary>
        Public Sub CreateComponents()
            For Each label In Order
                If Item(label) Is Nothing Then Item(label) = New LoadComponentFormula(Entries(label).Quantity)
            Next
        End Sub

        Public Function DoesItNeedToRefreshManager() As Boolean
            For Each e In Entries.Values
                If e.Scalar IsNot Nothing Then
                    If e.Scalar.DoesItNeedToRefreshManager() Then Return True
                ElseIf e.Vector IsNot Nothing Then
                    If e.Vector.DoesItNeedToRefreshManager() Then Return True
                End If
            Next
            Return False
        End Function

        Public Sub ClearViewChanges_Manager()
            For Each e In Entries.Values
                If e.Scalar IsNot Nothing Then
                    e.Scalar.ClearViewChanges_Manager()
                ElseIf e.Vector IsNot Nothing Then
                    e.Vector.ClearViewChanges_Manager()
                End If
            Next
        End Sub

    End Class

End Module
