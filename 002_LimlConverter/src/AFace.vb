''' <summary>
''' Packs an element number and a face number into one integer as element × 8 + face, so a face
''' number must fit in 0–7. Element 5 with face 3 is stored as 43; the properties recover 43 \ 8 = 5
''' and 43 Mod 8 = 3.
''' </summary>
<System.Runtime.InteropServices.ComVisible(False)>
Friend Structure AFace
    Private ElemAndFace As Integer

    Public Sub New(ByVal NewElemID As Integer, ByVal NewFaceID As Integer)
        ElemAndFace = 8 * NewElemID + NewFaceID
    End Sub

    Public Property ElemID() As Integer
        Get
            Return ElemAndFace \ 8
        End Get
        Set(ByVal value As Integer)
            ElemAndFace = value * 8 + ElemAndFace Mod 8
        End Set
    End Property

    Public ReadOnly Property FaceID() As Integer
        Get
            Return ElemAndFace Mod 8
        End Get
    End Property
End Structure
