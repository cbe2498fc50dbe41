' Stand-in for renvonix-api.dll, the automation library of the Renvonix CAD program, a host program
' that can't be had here. A plain stand-in that lets ValreVo and Bridador run: no CAD modelling, only
' the members they call. Its parts and assemblies are in its own plain form:
' - a part (.ad_prt, .ad_smp) holds the STEP text that its export writes; it has one configuration;
' - an assembly (.ad_asm) has the lines "units|mm" (cm, m, in, ft) and, for each occurrence,
'   "occurrence|name|part file|16 numbers": the part file is relative to the assembly's folder, the
'   numbers are the world transform, row by row, with the translation in the last row in model units.
Public Class RenvonixRoot
    Public Sub New(hook As Object)
    End Sub

    Public Sub Initialize(serverURL As String, loginID As String, passwd As String, disableSecureMode As Boolean, unused As Integer)
    End Sub

    Public ReadOnly Property Version As String = "Renvonix 28.0.0.0"

    Public Function OpenFileEx(fileName As String, visible As Boolean) As Object
        If Path.GetExtension(fileName).ToUpper = ".AD_ASM" Then Return New AssemblyDocument(fileName)
        Return New PartDocument(fileName)
    End Function

    Public Sub Terminate()
    End Sub
End Class

Public Class Configuration
    Public ReadOnly Property ID As Integer
End Class

Public Class PartDocument
    Private ReadOnly StepText As String

    Public Sub New(fileName As String)
        StepText = File.ReadAllText(fileName)
    End Sub

    Public ReadOnly Property Configurations As New List(Of Configuration) From {New Configuration}

    Public Property ActiveConfiguration As Configuration = Configurations(0)

    Public Sub ExportAP242(fileName As String)
        File.WriteAllText(fileName & ".stp", StepText)
    End Sub

    Public Sub ExportAP214(fileName As String)
        ExportAP242(fileName)
    End Sub

    Public Sub Close()
    End Sub
End Class

Public Class AssemblyDocument
    Public ReadOnly Property RootOccurrence As New Occurrence
    Public ReadOnly Property DesignProperties As New DesignProperties

    Public Sub New(fileName As String)
        For Each line In File.ReadAllLines(fileName)
            Dim fields = line.Split("|"c)
            If fields(0) = "units" Then
                DesignProperties.ModelUnits = 200 + Array.IndexOf({"mm", "cm", "m", "in", "ft"}, fields(1).Trim)
            ElseIf fields(0) = "occurrence" Then
                Dim transform = fields(3).Split({" "c}, StringSplitOptions.RemoveEmptyEntries).Select(Function(s) Double.Parse(s, Globalization.CultureInfo.InvariantCulture))
                RootOccurrence.Occurrences.Add(New Occurrence(fields(1), Path.Combine(Path.GetDirectoryName(fileName), fields(2)), transform.ToArray))
            End If
        Next
    End Sub

    Public Sub Close()
    End Sub
End Class

Public Class DesignProperties
    ''' <summary>200 millimetres, 201 centimetres, 202 metres, 203 inches, 204 feet.</summary>
    Public Property ModelUnits As Integer
End Class

Public Class Occurrence
    Public Sub New()
    End Sub

    Public Sub New(name As String, partFile As String, transform As Double())
        Me.Name = name
        Key = Text.Encoding.UTF8.GetBytes(name)
        DesignSession = New DesignSession With {.FilePath = partFile, .SessionType = If(partFile.ToUpper.EndsWith(".AD_SMP"), 7, 1)}
        WorldTransform = New Transform With {.Values = transform}
    End Sub

    Public ReadOnly Property Name As String
    Public ReadOnly Property Key As Byte()
    Public ReadOnly Property DesignSession As DesignSession
    Public ReadOnly Property IsSuppressed As Boolean
    Public ReadOnly Property WorldTransform As Transform
    Public ReadOnly Property Configuration As New Configuration
    Public ReadOnly Property Occurrences As New Occurrences
End Class

''' <summary>SessionType: 1 part, 7 sheet-metal part.</summary>
Public Class DesignSession
    Public Property FilePath As String
    Public Property SessionType As Integer
End Class

Public Class Transform
    Friend Values As Double()

    ''' <summary>A copy of the 16 numbers, row by row.</summary>
    Public Function Array() As Double()
        Return Values.Clone()
    End Function

    Public Function Decompose() As Decomposition
        Return New Decomposition With {.ScaleX = Math.Sqrt(Values(0) ^ 2 + Values(1) ^ 2 + Values(2) ^ 2)}
    End Function
End Class

Public Class Decomposition
    Public Property ScaleX As Double
End Class

Public Class Occurrences
    Inherits List(Of Occurrence)

    Public Function [Enum]() As OccurrenceEnumerator
        Return New OccurrenceEnumerator(Me)
    End Function
End Class

Public Class OccurrenceEnumerator
    Inherits Queue(Of Occurrence)

    Public Sub New(occurrences As IEnumerable(Of Occurrence))
        MyBase.New(occurrences)
    End Sub

    Public ReadOnly Property HasMoreElements As Boolean
        Get
            Return Count > 0
        End Get
    End Property

    Public Function NextElement() As Occurrence
        Return Dequeue()
    End Function
End Class
