Friend Class OrientationAndOffset

   ' Orientation.
   Private _Way As OrientationType = OrientationType.DefaultWay
   Private _U As VectorDouble
   Private _V As VectorDouble
   Private _Angle As Double

   Public ReadOnly Property Way As OrientationType
      Get
         Return _Way
      End Get
   End Property

   Public ReadOnly Property U As VectorDouble
      Get
         Return _U
      End Get
   End Property

   Public ReadOnly Property V As VectorDouble
      Get
         Return _V
      End Get
   End Property

   Public ReadOnly Property Angle As Double
      Get
         Return _Angle
      End Get
   End Property

   Public Sub SetOrientation(way As OrientationType, u As VectorDouble, v As VectorDouble, angle As Double)
      _Way = way

      ' For the default way, the given u, v and angle are ignored and the axes and angle are
      ' reset.
      If way = OrientationType.DefaultWay Then
         _U = New VectorDouble
         _V = New VectorDouble
         _Angle = 0.0
      Else
         _U = u
         _V = v
         _Angle = angle
      End If
   End Sub

   ''' <summary>
   ''' Offsets is declared with upper bound 8, so localNode must be 0 to 8, and any other index
   ''' throws.
   ''' </summary>
   Public Property Offset(localNode) As VectorDouble
      Get
         Return Offsets(localNode)
      End Get
      Set(value As VectorDouble)
         Offsets(localNode) = value
      End Set
   End Property

   Private _OrientationError As Boolean = False
   ''' <summary>
   ''' Did one or more nodes have orientation but not exactly two orientation axis, vector one, vector two or one of the two vectors where parallel?
   ''' </summary>
   Public Property OrientationError As Boolean
      Get
         Return _OrientationError
      End Get
      Set(value As Boolean)
         _OrientationError = value
         ' Resetting only goes one way. Setting the flag back to False keeps the default
         ' orientation rather than restoring the earlier one.
         If value Then
            _Way = OrientationType.DefaultWay
            _U = New VectorDouble
            _V = New VectorDouble
            _Angle = 0.0
         End If
      End Set
   End Property

   ' Offsets.
   Private Offsets(8) As VectorDouble
   Private _OffsetError As Boolean = False

   ''' <summary>
   ''' Did the projection point incident collaps for at least one node? 
   ''' </summary>
   Public Property OffsetError As Boolean
      Get
         Return _OffsetError
      End Get
      Set(value As Boolean)
         _OffsetError = value
         If value Then
            ' Resets all nine entries to their default value, so every node loses its offset.
            ' Setting the flag back to False does not restore them.
            Array.Clear(Offsets, 0, Offsets.Length)
         End If
      End Set
   End Property

End Class
