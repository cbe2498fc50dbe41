' A solver-text property whose edit label places its content at the end of the model definition
' section of the .inp file. It only fills in the identity the base class asks for: the element tag
' "ccxmodeldefinition", its default name, the editor label and icon 30. Reading, editing, writing
' and copying of the text all come from the base class.
Imports System.Windows.Forms
Imports System.Xml.XPath
Friend Class spCCXCustomModelDefinition : Inherits SelectionPropertyExternalSolverText

    Public Sub New(xpiter As XPathNodeIterator, configurations As IConfigurationCollection)
        MyBase.new(xpiter, configurations)
    End Sub

    Public Sub New(configurations As IConfigurationCollection)
        MyBase.New(configurations)
    End Sub

    Public Overrides Function DeepCopyDerived() As SelectionPropertyExternalSolverText
        ' Configurations are passed as Nothing; DeepCopyDerivedOnce then copies the text onto this
        ' instance.
        Return New spCCXCustomModelDefinition(Nothing)
    End Function

    Protected Overrides Function IconIndex() As Integer
        Return 30
    End Function

    Public Shared ReadOnly Property DefaultNameShared() As String
        Get
            Return "custom model definition"
        End Get
    End Property

    Public Shared ReadOnly Property TypeName() As String
        Get
            Return "ccxmodeldefinition"
        End Get
    End Property

    ''' <summary>
    ''' Gives the base class instance access to the shared tag, used as the element name when
    ''' writing and reading.
    ''' </summary>
    Public Overrides ReadOnly Property TypeName2 As String
        Get
            Return TypeName
        End Get
    End Property

    Public Overrides ReadOnly Property DefaultName As String
        Get
            Return spCCXCustomModelDefinition.DefaultNameShared
        End Get
    End Property
    Protected Overrides ReadOnly Property EditLabelText As String
        Get
            Return "Text inserted at the end of the model definition section of the .inp file."
        End Get
    End Property

End Class
