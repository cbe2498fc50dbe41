''' <summary>
''' Selection property that holds free text, which its edit label says is inserted at the end of the
''' bulk data section of a .bdf file. The members here only supply fixed identity and editor details
''' to the base class: the type name, the default name, an icon index, the label text and a field
''' guide from NastranWriter.
''' </summary>
Friend Class spNastranCustomBulkData
    Inherits SelectionPropertyExternalSolverText

    Sub New(ByVal xpiter As System.Xml.XPath.XPathNodeIterator, ByVal configurations As IConfigurationCollection)
        MyBase.New(xpiter, configurations)
    End Sub
    Sub New(ByVal configurations As IConfigurationCollection)
        MyBase.New(configurations)
    End Sub
    Public Overrides Function DeepCopyDerived() As SelectionPropertyExternalSolverText
        ' The copy is a new instance built with a Nothing configuration collection, not with this
        ' instance's configurations.
        Return New spNastranCustomBulkData(Nothing)
    End Function
    Protected Overrides Function IconIndex() As Integer
        Return 98
    End Function
    Public Shared ReadOnly Property DefaultNameShared() As String
        Get
            Return "custom bulk data"
        End Get
    End Property
    Public Shared ReadOnly Property TypeName As String
        Get
            Return "nastranbulkdata"
        End Get
    End Property
    Public Overrides ReadOnly Property TypeName2() As String
        Get
            Return TypeName
        End Get
    End Property
    Public Overrides ReadOnly Property DefaultName() As String
        Get
            Return DefaultNameShared
        End Get
    End Property
    Protected Overrides ReadOnly Property EditLabelText() As String
        Get
            Return "Text inserted at the end of the bulk data section of the .bdf file."
        End Get
    End Property
    Protected Overrides ReadOnly Property FieldGuide() As String
        Get
            Return NastranWriter.FieldGuideSmall
        End Get
    End Property
End Class
