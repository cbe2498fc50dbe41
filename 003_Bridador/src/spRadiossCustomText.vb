''' <summary>
''' Supply two kinds of custom-text selection property for the Radioss solver, one for text added at
''' the end of the engine input section of the .rad file and one for the model definition (starter
''' options) section. Both derive from SelectionPropertyExternalSolverText and differ only in the
''' constant strings and overrides they return. Each class pairs a shared name or type property,
''' readable without an instance, with an instance override that returns the same value.
''' DeepCopyDerived gives the base class a new, empty object of the same kind. Only the model
''' definition class overrides FieldGuide, using RadiossWriter.FieldGuide.
''' </summary>
Friend Class spRadiossCustomEngineInput
    Inherits SelectionPropertyExternalSolverText

    Public Sub New(ByVal xpiter As System.Xml.XPath.XPathNodeIterator, ByVal configurations As IConfigurationCollection)
        MyBase.New(xpiter, configurations)
    End Sub
    Public Sub New(ByVal configurations As IConfigurationCollection)
        MyBase.New(configurations)
    End Sub

    ''' <summary>
    ''' Builds a new instance with a Nothing configuration collection and passes none of this
    ''' object's state to it, so the result starts empty.
    ''' </summary>
    Public Overrides Function DeepCopyDerived() As SelectionPropertyExternalSolverText
        Return New spRadiossCustomEngineInput(Nothing)
    End Function

    Public Shared ReadOnly Property DefaultNameShared() As String
        Get
            Return "custom engine input"
        End Get
    End Property

    ''' <summary>
    ''' The shared form gives the type key without an instance, and TypeName2 returns the same
    ''' string through an instance, so the two always match.
    ''' </summary>
    Public Shared ReadOnly Property TypeName() As String
        Get
            Return "radiossengineinput"
        End Get
    End Property
    Public Overrides ReadOnly Property TypeName2() As String
        Get
            Return TypeName()
        End Get
    End Property
    Public Overrides ReadOnly Property DefaultName() As String
        Get
            Return DefaultNameShared()
        End Get
    End Property

    Protected Overrides ReadOnly Property EditLabelText() As String
        Get
            Return "Text inserted at the end of the engine input section of the .rad file."
        End Get
    End Property

    ''' <summary>
    ''' Both Radioss custom-text classes return the same icon index.
    ''' </summary>
    Protected Overrides Function IconIndex() As Integer
        Return 91
    End Function
End Class

''' <summary>
''' Same pattern as the engine input class, but aimed at the model definition section, and it adds a
''' FieldGuide override.
''' </summary>
Friend Class spRadiossCustomModelDefinition
    Inherits SelectionPropertyExternalSolverText

    Public Sub New(ByVal xpiter As System.Xml.XPath.XPathNodeIterator, ByVal configurations As IConfigurationCollection)
        MyBase.New(xpiter, configurations)
    End Sub
    Public Sub New(ByVal configurations As IConfigurationCollection)
        MyBase.New(configurations)
    End Sub

    ''' <summary>
    ''' As in the engine input class, none of this object's state reaches the new instance.
    ''' </summary>
    Public Overrides Function DeepCopyDerived() As SelectionPropertyExternalSolverText
        Return New spRadiossCustomModelDefinition(Nothing)
    End Function

    Protected Overrides Function IconIndex() As Integer
        Return 91
    End Function

    Public Shared ReadOnly Property DefaultNameShared() As String
        Get
            Return "custom model definition"
        End Get
    End Property

    Public Shared ReadOnly Property TypeName() As String
        Get
            Return "radiossmodeldefinition"
        End Get
    End Property
    Public Overrides ReadOnly Property TypeName2() As String
        Get
            Return TypeName()
        End Get
    End Property

    Public Overrides ReadOnly Property DefaultName() As String
        Get
            Return DefaultNameShared()
        End Get
    End Property

    Protected Overrides ReadOnly Property EditLabelText() As String
        Get
            Return "Text inserted at the end of the model definition (starter options) section of the .rad file."
        End Get
    End Property

    ''' <summary>
    ''' Reuses the Radioss writer's field guide, while the engine input class keeps whatever the
    ''' base class supplies.
    ''' </summary>
    Protected Overloads Overrides ReadOnly Property FieldGuide() As String
        Get
            Return RadiossWriter.FieldGuide
        End Get
    End Property
End Class
