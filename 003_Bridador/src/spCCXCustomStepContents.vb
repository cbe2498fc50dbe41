' A solver-text property whose edit label places its content at the end of the step section of the
' .inp file, stored under the element tag "ccxstep" with its own default name and icon 30. Apart
' from these identifiers it behaves like the base class, and its WriteLimlFile override writes the
' same sequence as the base: start element, common part, text, end element. Copies start from an
' instance built with Nothing configurations.
Imports System.Windows.Forms
Imports System.Xml
Imports System.Xml.XPath
Friend Class spCCXCustomStepContents : Inherits SelectionPropertyExternalSolverText

    ''' <summary>
    ''' fileFormatVersion is accepted but not used, so the text is read the same way for every file
    ''' version.
    ''' </summary>
    Sub New(xpiter As XPathNodeIterator, configurations As IConfigurationCollection, ByVal fileFormatVersion As Integer)
        MyBase.new(xpiter, configurations)
    End Sub

    Public Sub New(configurations As IConfigurationCollection)
        MyBase.New(configurations)
    End Sub

    Public Overrides Function DeepCopyDerived() As SelectionPropertyExternalSolverText
        ' The base DeepCopyDerivedOnce copies the text onto this empty instance.
        Return New spCCXCustomStepContents(Nothing)
    End Function

    Public Shared ReadOnly Property DefaultNameShared() As String
        Get
            Return "custom step contents"
        End Get
    End Property

    Public Shared ReadOnly Property TypeName() As String
        Get
            Return "ccxstep"
        End Get
    End Property

    Public Overrides ReadOnly Property TypeName2 As String
        Get
            Return TypeName
        End Get
    End Property

    Public Overrides ReadOnly Property DefaultName() As String
        Get
            Return spCCXCustomStepContents.DefaultNameShared
        End Get
    End Property

    Protected Overrides ReadOnly Property EditLabelText() As String
        Get
            Return "Text inserted at the end of the step section of the .inp file."
        End Get
    End Property

    Public Overrides Sub WriteLimlFile(ByVal Writer As XmlWriter)
        Writer.WriteStartElement(TypeName2)
        WriteLimlFileCommon(Writer)
        ' The text goes after the common part, matching what the XPath constructor reads back as
        ' the node's Value.
        Writer.WriteString(_Content)
        Writer.WriteEndElement()
    End Sub

    Protected Overrides Function IconIndex() As Integer
        Return 30
    End Function
End Class
