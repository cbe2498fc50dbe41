' A load value that may vary with time and position and is held in native units. It can be
' deep-copied, optionally into another unit system, written under a component name to a LIML file,
' edited through simple or full UI controls, and graphed over a native time range. Its Unit,
' TimeUnit and PositionUnit follow the system passed to UpdateUnitSystem.
Imports Bridador.Common
Imports MathDll
Imports System.Xml
Imports SlimDX.Direct3D9
Imports ZedGraph

Friend Interface ILoadComponent

  Function DeepCopy() As ILoadComponent

  Function DeepCopy(newSystem As UnitSystem, convertValues As Boolean) As ILoadComponent

  Function NativeValue() As Double
  ''' <summary>
  ''' Overloads evaluate with no arguments, with time, with position, or with both, matching the
  ''' DependsOnTime and DependsOnPosition checks below.
  ''' </summary>
  Function NativeValue(nativeTime As Double) As Double
  Function NativeValue(nativePosition As VectorDouble) As Double
  Function NativeValue(nativeTime As Double, nativePosition As VectorDouble) As Double
  Function UserValue(nativeTime As Double, nativePosition As VectorDouble) As Double

  Function IsConstantUniform() As Boolean
  Function DependsOnPosition() As Boolean
  Function DependsOnTime() As Boolean

  Function ToString(Optional format As String = Nothing) As String
  Sub WriteLimlFile(writer As XmlWriter, componentName As String)

  Function UiEditControl(componentName As String, allowTimeDependence As Boolean, allowPositionDependence As Boolean) As LoadComponentEditor
  Function UiEditControlSimple(componentName As String, allowPositionDependence As Boolean) As LoadComponentEditorSimple

  ''' <summary>
  ''' Samples the component between two native times and returns the points in graphUnit as a
  ''' ZedGraph PointPairList for plotting.
  ''' </summary>
  Function GraphPoints(minNativeTime As Double, maxNativeTime As Double, graphUnit As UnitClass) As PointPairList

  Sub UpdateUnitSystem(system As UnitSystem)

  Function ErrorMessage() As String

  Function IsDefault() As Boolean

  Function MightBeNonZero() As Boolean

  ReadOnly Property Unit() As UnitClass
  ReadOnly Property TimeUnit() As UnitClass
  ReadOnly Property PositionUnit() As UnitClass

End Interface
