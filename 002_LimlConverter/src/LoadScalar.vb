Imports System.Collections.Generic
Imports System.Xml
Imports System.Xml.XPath

Friend Class LoadScalar

    Private ReadOnly Value As LoadComponent

    Public Sub New(ByVal quantity As QuantityType)
        Value = New LoadComponent(quantity)
    End Sub

    Public Sub New(ByVal value As LoadComponent)
        Me.Value = value.DeepCopy()
    End Sub

    Public Sub New(ByVal source As LoadScalar, ByVal newSystem As UnitSystem, ByVal convertValues As Boolean)
        Value = New LoadComponent(source.Value, newSystem, convertValues)
    End Sub

    ''' <summary>
    ''' Constructor from lisa file
    ''' </summary>
    Public Sub New(ByVal quantity As QuantityType, ByVal xpiter As XPathNodeIterator, Optional ByVal tagName As String = "value")
        Value = New LoadComponent(quantity, xpiter, tagName)
    End Sub

    Public Sub New(ByVal quantity As QuantityType, ByVal timeStepList As Dictionary(Of Integer, Double), ByVal nativeTimeStepSize As Double, ByVal constraint As Boolean)
        Value = New LoadComponent(quantity, timeStepList, nativeTimeStepSize, constraint)
    End Sub

    ''' <summary>
    ''' Creates a timeless Scalar with a native value provided by user input.
    ''' </summary>
    Public Sub New(ByVal quantity As QuantityType, ByVal nativeTimelessValue As Double)
        Value = New LoadComponent(quantity, nativeTimelessValue, Nothing)
    End Sub


    Public Function DeepCopy() As LoadScalar
        Return New LoadScalar(Me.Value)
    End Function

    ''' <summary>
    ''' Returns True if the load has a value that doesn't depend on the time
    ''' </summary>
    Public Function HasValueTimeless() As Boolean
        Return Value.HasValueTimeless()
    End Function

    ''' <summary>
    ''' Returns the native value of the VectorLoad at <paramref name="nativeTime"/> 
    ''' </summary>
    Public Function NativeValueAtTime(ByVal nativeTime As Double) As Double

        Return Value.NativeValueByTime(nativeTime)

    End Function

    Public Function NativeValueTimeless() As Double
        Return Value.NativeConstantValue()
    End Function

    Public Overloads Sub WriteLimlFile(ByVal Writer As XmlWriter, Optional ByVal tagName As String = "value")
        Value.WriteLimlFile(Writer, tagName)
    End Sub

    Public Sub ShowGraph(ByVal label As String, ByVal minNativeTime As Double, ByVal maxNativeTime As Double)
    End Sub

    Public Function SummaryForManager() As String
        If HasValueTimeless() Then ' List is not added to the text.
            Return " <" & Value.ToString("G3") & ">"
        Else
            Return ""
        End If
    End Function

    ''' <summary>
    ''' Updates the unit system.
    ''' </summary>
    Public Sub UpdateUnitSystem(ByVal system As UnitSystem)
        Value.UpdateUnitSystem(system)
    End Sub
End Class
