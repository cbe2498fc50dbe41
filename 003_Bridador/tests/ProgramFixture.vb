''' <summary>
''' The tests share the program's global state (CommonCode), so they run in one collection, after
''' the program's own start-up (CommonCode.Init, as Sub Main runs it).
''' </summary>
<CollectionDefinition("Program")>
Public Class ProgramCollection
    Implements ICollectionFixture(Of ProgramFixture)
End Class

Public Class ProgramFixture
    Public Sub New()
        If Not CommonCode.Init() Then Throw New InvalidOperationException("Bridador did not start")
    End Sub
End Class
