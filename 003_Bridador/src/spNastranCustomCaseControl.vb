' Gives a Nastran custom case control text entry its identity: the "nastrancasecontrol" type name
' used when saving, its display name, icon 98 and the editor label. Both constructors pass loading
' straight to the base class.
Imports SlimDX
Imports CodersLab.Windows.Controls
Imports System.Xml.XPath
Imports System.Windows.Forms
Friend Class spNastranCustomCaseControl
  Inherits SelectionPropertyExternalSolverText
  Public Sub New(ByVal xpiter As XPathNodeIterator, configurations As IConfigurationCollection)
    MyBase.New(xpiter, configurations)
  End Sub
  Public Sub New(configurations As IConfigurationCollection)
    MyBase.New(configurations)
  End Sub
  ''' <summary>
  ''' The copy gets Nothing for configurations and sets nothing itself, since this class adds no
  ''' fields.
  ''' </summary>
  Public Overrides Function DeepCopyDerived() As SelectionPropertyExternalSolverText
    Return New spNastranCustomCaseControl(Nothing)
  End Function
  Protected Overrides Function IconIndex() As Integer
    Return 98
  End Function

  Public Shared ReadOnly Property DefaultNameShared As String
    Get
      Return "custom case control"
    End Get
  End Property
  Public Shared ReadOnly Property TypeName As String
    Get
      Return "nastrancasecontrol"
    End Get
  End Property
  ''' <summary>
  ''' Exposes the shared type name through the instance for the base class.
  ''' </summary>
  Public Overrides ReadOnly Property TypeName2 As String
    Get
      Return TypeName
    End Get
  End Property
  Public Overrides ReadOnly Property [DefaultName] As String
    Get
      Return DefaultNameShared
    End Get
  End Property
  Protected Overrides ReadOnly Property EditLabelText As String
    Get
      Return "Text inserted at the end of the case control section of the .bdf file."
    End Get
  End Property
End Class
