' Describes a contact pair built in code and used only for output. FillRawBlock writes the
' INTERACTION, TYPE, SMALLSLIDING and ADJUST parameters, followed by one data line naming the two
' surfaces. Nothing is read back into the model, and the error list is always empty.
Option Explicit On
Option Strict On
Friend Class InpBlockContactPair
    Implements IInpBlock


    Private Const ParamINTERACTION As String = "INTERACTION"
    Private Const ParamTYPE As String = "TYPE"
    Private Const ParamSMALLSLIDING As String = "SMALLSLIDING"
    Private Const ParamADJUST As String = "ADJUST"

    Private _InteractionName As String
    Private SlaveSurfaceName As String
    Private MasterSurfaceName As String
    Private NodeToSurface As Boolean
    Private SmallSliding As Boolean
    Private Adjust As String

    ''' <summary>
    ''' The default empty adjust means FillRawBlock writes no ADJUST parameter. NodeToSurface and
    ''' SmallSliding keep their default False here.
    ''' </summary>
    Public Sub New(interactionName As String, slaveName As String, masterName As String, Optional adjust As String = "")
        Me._InteractionName = interactionName
        Me.SlaveSurfaceName = slaveName
        Me.MasterSurfaceName = masterName
        Me.Adjust = adjust
    End Sub

    Public Overloads Sub AddToInpModel(ByVal model As InpModel, ByVal blocks As IList(Of IInpBlock), ByRef blockIndex As Integer) Implements IInpBlock.AddToInpModel

    End Sub

    Public Function ErrorMessages() As IEnumerable(Of String) Implements IInpBlock.ErrorMessages
        Return New List(Of String)
    End Function

    Public ReadOnly Property LineNumber As Integer Implements IInpBlock.LineNumber
        Get
            Throw New Exception("E987349")
        End Get
    End Property

    ''' <summary>
    ''' Shared, so the keyword can be looked up without an instance. BlockKeyword returns the same
    ''' text for the interface.
    ''' </summary>
    Public Overloads Shared Function KeyWord() As String
        Return "CONTACT PAIR"
    End Function

    Public ReadOnly Property BlockKeyword As String Implements IInpBlock.Keyword
        Get
            Return KeyWord()
        End Get
    End Property

    Public Overloads Sub FillRawBlock(ByVal rawBlock As InpRawBlock) Implements IInpBlock.FillRawBlock
        rawBlock(ParamINTERACTION) = _InteractionName
        ' With NodeToSurface False, TYPE is written as SURFACE TO SURFACE.
        If NodeToSurface Then rawBlock(ParamTYPE) = "NODE TO SURFACE" Else rawBlock(ParamTYPE) = "SURFACE TO SURFACE"
        ' SMALLSLIDING is given an empty value, so it is present as a flag without a setting.
        If SmallSliding Then rawBlock(ParamSMALLSLIDING) = ""
        If Adjust <> "" Then rawBlock(ParamADJUST) = Adjust

        ' Order matters here: the slave surface name comes first, then the master.
        rawBlock.AddDataLine(New String() {SlaveSurfaceName, MasterSurfaceName})
    End Sub
 
End Class
