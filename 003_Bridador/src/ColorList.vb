' Stores colors in a serializable list. ColorList.Add wraps each plain Color in a ColorListColor,
' which exposes the color as an HTML color string through StringValue.
Imports System.Drawing

<System.Serializable()>
Public Class ColorList
    Inherits List(Of ColorListColor)

    Public Overloads Sub Add(newColor As Color)
        MyBase.Add(New ColorListColor(newColor))
    End Sub

End Class


Public Class ColorListColor

    Private Value As Color

    Public Sub New()

    End Sub

    Public Sub New(newValue As Color)
        Value = newValue
    End Sub

    ''' <summary>
    ''' Reads and writes the color through ColorTranslator's HTML form, so a serializer sees a
    ''' string instead of a Color.
    ''' </summary>
    Public Property StringValue As String
        Get
            Return ColorTranslator.ToHtml(Value)
        End Get
        Set(aValue As String)
            Value = ColorTranslator.FromHtml(aValue)
        End Set
    End Property

    Public ReadOnly Property GetValue As Color
        Get
            Return Value
        End Get
    End Property

End Class
