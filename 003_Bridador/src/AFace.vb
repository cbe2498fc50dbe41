''' <summary>
''' Packs an element ID and a face ID into one integer as element times 8 plus face, so equality and
''' hashing compare that single value. For example, element 5 and face 3 store 43, which decodes to
''' 43 \ 8 = 5 and 43 Mod 8 = 3. The values only decode back correctly when the face ID is 0 to 7
''' and the element ID is not negative.
''' </summary>
Friend Structure AFace
  Private ReadOnly ElemAndFace As Integer

  Public Sub New(NewElemID As Integer, NewFaceID As Integer)
    ElemAndFace = NewElemID * 8 + NewFaceID
  End Sub

  Public ReadOnly Property ElemID As Integer
    Get
      Return ElemAndFace \ 8
    End Get
  End Property

  Public ReadOnly Property FaceID As Integer
    Get
      Return ElemAndFace Mod 8
    End Get
  End Property

  Public Overrides Function Equals(obj As Object) As Boolean
    If TypeOf obj Is AFace Then
      Equals = DirectCast(obj, AFace).ElemAndFace = ElemAndFace
    Else
      Equals = False
    End If
  End Function

  Public Shared Operator =(face1 As AFace, face2 As AFace) As Boolean
    Return face1.Equals(face2)
  End Operator

  Public Shared Operator <>(face1 As AFace, face2 As AFace) As Boolean
    Return Not (face1 = face2)
  End Operator

  Public Overrides Function GetHashCode() As Integer
    Return ElemAndFace.GetHashCode()
  End Function
End Structure
