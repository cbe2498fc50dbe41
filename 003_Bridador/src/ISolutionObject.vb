Imports SlimDX.Direct3D9
Imports System.Xml
Imports System.Xml.XPath
Imports System.Collections.Generic

Friend Interface ISolutionObject

  ''' <summary>
  ''' The copy comes back typed as the interface, so callers must cast it to reach members of the
  ''' implementing type.
  ''' </summary>
  Function DeepCopy() As ISolutionObject

  ''' <summary>
  ''' Writer is passed ByRef, so an implementation can replace the caller's XmlWriter instance, not
  ''' only write to it.
  ''' </summary>
  Sub WriteLimlFile(ByRef Writer As XmlWriter)
  ''' <summary>
  ''' Reads back what WriteLimlFile writes.
  ''' </summary>
  Sub ReadLimlFile(xpiter As XPathNodeIterator)
  ''' <summary>
  ''' Problems are passed to reportError; userPathify maps paths for the user.
  ''' </summary>
  Sub SaveOnSolve(userPathify As DelegateStringToString, model As ModelData,
                  fieldVarInfo As Dictionary(Of FieldVariableType, FieldVariableTitles),
                  reportError As DelegateStringSub, configurationName As String)

  Function BoundingPoints() As Collections.Generic.IEnumerable(Of VectorDouble)

  ''' <summary>
  ''' The active variables, range and phase come from the caller on each call rather than being
  ''' stored by the object.
  ''' </summary>
  Sub RenderGraphics(model As ModelData, displayInfo As ViewSettings, slimDXDevice As Device, activeFieldVariables As SolutionVariableCollection, maxAndMin As MaxAndMinClass, isActive As Boolean, phase As Double)

  Sub UpdateUnitSystem(system As UnitSystem)

  Function EditUI(configurations As ConfigurationCollection) As Boolean

  ReadOnly Property Suppressable As Boolean

  ''' <summary>
  ''' An indexed property: omitting allConfigurations passes False, both when getting and when
  ''' setting the value.
  ''' </summary>
  Property Suppressed(Optional allConfigurations As Boolean = False) As Boolean

  ReadOnly Property CanBeActive As Boolean

  Function DoesItNeedToRefreshManager() As Boolean

End Interface
