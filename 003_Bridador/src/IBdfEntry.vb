''' <summary>
''' Collects integer, real and string fields for a named entry; Complete returns its text.
''' </summary>
Interface IBdfEntry
    ReadOnly Property EntryName() As String
    Sub AddIntField(ByVal value As Integer)
    Sub AddRealField(ByVal value As Double)
    Sub AddStringField(ByVal field As String)
    Function Complete() As String
End Interface
