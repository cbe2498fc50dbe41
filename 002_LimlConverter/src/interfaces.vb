Option Explicit On

Imports System.Xml
Imports MWField
Imports VectorMath
Imports System.Collections.Generic

''' <summary>
''' Represents a named selection.  The interface is used to hide what it is a named selection of (nodes, elements, faces, lines)
''' </summary>
Friend Interface INamedSelection
    Function DeepCopy(ByVal nodeOffset As Integer, ByVal elementOffset As Integer) As INamedSelection
    'For fixing the average surface thickness problem.  I delete the average surface element, then add a new one under the same id.
    Sub ChangeEID(ByVal oldElemID As Integer, ByVal newElemID As Integer)
    ''' <summary>
    ''' This is the default property, so selection(nodeId) reads or assigns the Boolean for that
    ''' node.
    ''' </summary>
    Default Property Item(ByVal nodeID As Integer) As Boolean
    Property ContainsFace(ByVal theFace As AFace) As Boolean
    Property ContainsElement(ByVal elemID As Integer) As Boolean
    ReadOnly Property MatchesType(ByVal testSelectionType As SelectionType) As Boolean
    Function Faces() As IEnumerable(Of AFace)
    Function GetEnumerator() As System.Collections.IEnumerator
    Sub Clear()
    Sub Add(ByVal newItem As Object)
    Sub Remove(ByVal item As Object)
    Sub WriteLimlFile(ByRef Writer As XmlWriter)
    Sub ReadLimlFile(ByVal xpiter As System.Xml.XPath.XPathNodeIterator)
    Function DoesItNeedToRefreshManager() As Boolean
    Function ToNodeSelection(ByVal model As ModelData) As NodeSelection
    Function ToFaceSelection(ByVal model As ModelData) As FaceSelection
    Function ToElementSelection(ByVal model As ModelData) As ElementSelection
    Sub Invert(ByVal model As ModelData)
    Sub CopyFaceSelectionsFromPlaneToVolume(ByVal Model As ModelData)

    Property LinkedGeomId() As Integer
    Property LinkedSurfaceId() As Integer
    Sub StoreExpandedState(ByVal isExpanded As Boolean)
    ReadOnly Property CopyOfMe() As INamedSelection
    Property Name() As String
    ReadOnly Property AnonymousName() As String
    ReadOnly Property TypeWordPlural(Optional ByVal number As Integer = 0) As String
    Property IsDirect() As Boolean
    Function IsEmpty() As Boolean
End Interface

Friend Interface ISelectionProperty

    Function DeepCopy() As ISelectionProperty
    ReadOnly Property DefaultName() As String
    Sub WriteLimlFile(ByVal Writer As System.Xml.XmlWriter, ByVal fileFormatVersion As LimlFormatVersion)
    ReadOnly Property CanWriteLimlLoads() As Boolean
    Sub ApplyConstraints(ByVal model As ModelData, ByVal equations As ILoadable)
    Sub ApplyLoads(ByVal model As ModelData, ByVal equations As ILoadable, ByVal loadCaseId As Integer, ByVal nodalTemperatures As Double())
    Function IsUnique() As Boolean
    Sub NamedSelectionWasDeleted(ByVal deletedNamedSelection As INamedSelection)
    Function SelectionModifiable() As Boolean
    Function TypeWordPlural() As String
    Sub AddCurrentToSelection(ByVal namedSelections As NamedSelectionCollection)

    Sub RemoveCurrentFromSelection(ByVal namedSelections As NamedSelectionCollection)
    Sub NodesOrElementsWereDeleted(ByVal namedSelections As NamedSelectionCollection)
    Sub BeingDeleted(ByVal namedSelections As NamedSelectionCollection)
    ''' <summary>
    ''' This is used to indicate that we are not using this property in the model for whatever reason.
    ''' </summary>
    Property Suppressed() As Boolean
	''' <summary>
	''' Same signatures as ValueWithUnit.ChangeUnits and UpdateUnitSystem. There, convertValues
	''' False keeps the stored number and only swaps its unit.
	''' </summary>
	Sub ChangeUnits(newSystem As UnitSystem, convertValues As Boolean)
    Sub UpdateUnitSystem(system As UnitSystem)
	
End Interface



Friend Interface IDofKnower
    'Requires [nodeid, dof] indexer.  Get means find the globaldof.  Set means assign a globaldof.
    Function GetGlobalDof(ByVal nodeId As Integer, ByVal dof As PointLoad.PointLoadType) As Integer
    ReadOnly Property NumberOfDofs() As Integer

    ''' <summary>
    ''' GetNodeId and GetDof both take a global dof number, of the kind GetGlobalDof returns.
    ''' </summary>
    Function GetNodeId(ByVal globaldof As Integer) As Integer


    Function GetDof(ByVal globaldof As Integer) As PointLoad.PointLoadType
End Interface

''' <summary>
''' SetDofMeaningProvider supplies the IDofKnower that maps node and dof pairs to global dofs. The
''' default indexer takes a node id and dof, while ValueByGlobalDof takes a global dof and is
''' read-only.
''' </summary>
Friend Interface IGlobalVector
    Sub SetDofMeaningProvider(ByVal value As IDofKnower)

    Sub AddValue(ByVal value As Double)

    Default Property Value(ByVal nodeId As Integer, ByVal dof As PointLoad.PointLoadType) As Double

    Function Norm2() As Double

    ReadOnly Property ValueByGlobalDof(ByVal globalDof As Integer) As Double
End Interface

Friend Interface IRefinement
    Function DeepCopy() As IRefinement
    Sub WriteLimlFile(ByRef Writer As XmlWriter)
	Sub ChangeUnits(newSystem As UnitSystem, convertValues As Boolean)
    Sub UpdateUnitSystem(system As UnitSystem)
End Interface

Friend Interface IFieldValueGroup

    Function ActiveNodeValue(ByVal fieldValue As FieldValueType, ByVal nodeId As Integer) As Double
    Function ActiveElementValue(ByVal fieldValue As FieldValueType, ByVal elemId As Integer, ByVal localNode As Integer) As Double

    Function ActiveFieldValueType() As FieldValueType
    Function DoesItNeedToRebuildMesh(ByVal isDeformed As Boolean) As Boolean
    Sub RebuiltMesh()

    ''' <summary>
    ''' Returns the complete list of field values under this field value group.
    ''' </summary>
    Function FieldValueTypes() As IEnumerable(Of FieldValueType)

    ''' <summary>
    ''' Takes the three field values to treat as the X, Y and Z components.
    ''' </summary>
    Function MaximumDisplacement(ByVal XFieldValue As FieldValueType, ByVal YFieldValue As FieldValueType, ByVal ZFieldValue As FieldValueType) As Double
    ''' <summary>
    ''' Returns a unit for each field value, so each field value can be shown in its own unit.
    ''' </summary>
    Function DisplayUnit(ByVal fieldValueId As FieldValueType) As UnitClass
End Interface

''' <summary>
''' The minimum interface of a field value thing
''' </summary>
Friend Interface IFieldValueThing
    ReadOnly Property MaxAndMin() As MaxAndMinClass
End Interface
