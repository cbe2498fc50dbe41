' Holds the materials of a model, keeps their names distinct and reads and writes them as "mat"
' elements of a LIML file. Reading creates each material through Add, which cleans its name, and
' for format version 7 returns a map from file id to final name. Writing needs a name-to-id map,
' which CreateNameToIdMapping builds from the current list order, so both should come from the
' same unchanged list. Convert2dThermalOrDcTo3d splits materials that flat and non-flat elements
' share before converting the flat ones. The shared ValidityGeometricType table rules which
' geometric property type each analysis and element shape accepts, and the remaining methods pass
' unit, permeability and permittivity changes on to every material in list order.
Option Strict On
Option Explicit On

Imports System.Xml.XPath
Friend Class MaterialCollection
    ''' <summary>
    ''' Materials in insertion order; this order fixes the ids CreateNameToIdMapping hands out and
    ''' the order in which WriteLimlFile emits them.
    ''' </summary>
    Private Items As New List(Of MaterialProperties)
    ''' <summary>
    ''' Change flag for the collection's views; the constructor, Add and AddDuplicate raise Manager
    ''' whenever the list may have changed.
    ''' </summary>
    Private ViewChanges As ViewNotificationType
    ''' <summary>
    ''' Remembered expanded state of the manager node, set by StoreExpandedState; it starts as
    ''' expanded.
    ''' </summary>
    Private ManagerNodeExpanded As Boolean = True
    Private NothingMaterial As New MaterialProperties
    ''' <summary>
    ''' Wraps the change flags in one structure; Manager is its only flag.
    ''' </summary>
    Public Structure ViewNotificationType
        Public Manager As Boolean
    End Structure
    Public Sub New()
        ' A new collection starts with the manager flag raised, as it would be after an Add.
        ViewChanges.Manager = True
    End Sub
    ''' <summary>
    ''' Creates an empty material, appends it and names it; the caller gets the stored object
    ''' itself, so later edits to it change the collection's member.
    ''' </summary>
    Public Function Add(ByVal materialName As String) As MaterialProperties
        ViewChanges.Manager = True
        Dim Mat As New MaterialProperties
        ' The material is already in Items when Rename runs, whereas AddDuplicate appends only
        ' after renaming.
        Items.Add(Mat)
        ' A blank or whitespace-only name, such as "  ", or a missing XML attribute, which
        ' GetAttribute reads as an empty string, falls back to "Material".
        If materialName.Trim = "" Then materialName = "Material"
        Mat.Rename(materialName, Me)  'Rename makes sure there is no name collision
        Return Mat
    End Function
    ''' <summary>
    ''' Appends a deep copy of an existing material under a non-colliding name; the source object is
    ''' left as it was, and nothing checks that it belongs to this collection.
    ''' </summary>
    Public Function AddDuplicate(ByVal existingMaterial As MaterialProperties) As MaterialProperties
        ViewChanges.Manager = True
        ' The copy starts with the source's name; passing that name back through Rename is what
        ' separates the copy's name from the original's.
        Dim Mat As MaterialProperties = existingMaterial.DeepCopy
        Mat.Rename(Mat.Name, Me)  'Rename makes sure there is no name collision
        Items.Add(Mat)
        Return Mat
    End Function
    ''' <summary>
    ''' Hands the candidate and the names of all stored materials to CommonUtilities.UniqueName and
    ''' returns its result unchanged; a material being renamed that is already stored has its own
    ''' current name in that list.
    ''' </summary>
    Public Function FixName(ByVal candidateName As String) As String
        Dim matNames As New List(Of String)
        For Each Mat As MaterialProperties In Items
            matNames.Add(Mat.Name)
        Next
        Return CommonUtilities.UniqueName(candidateName, matNames)
    End Function
    Public Sub StoreExpandedState(ByVal isExpanded As Boolean)
        ' Overwrites the previous value; nothing else in the collection changes.
        ManagerNodeExpanded = isExpanded
    End Sub
    ''' <summary>
    ''' Reads every "mat" child of the iterator's current element, in document order, into new
    ''' materials. Precondition: xpiter.Current sits on the parent element; on return it is back on
    ''' that element, whether or not any "mat" child existed.
    ''' </summary>
    Public Function ReadLimlFile(ByVal xpiter As XPathNodeIterator, ByVal analysisType As AnalysisTypeType, ByVal convertTemperatures As Boolean, ByVal fileFormatVersion As Integer) As Dictionary(Of Integer, String)
        Dim id As Integer
        Dim idToNameDictionary As New Dictionary(Of Integer, String)
        ' MoveToChild goes to the first "mat" child with no namespace; if there is none, the
        ' navigator stays where it is, nothing is added and an empty dictionary is returned.
        If xpiter.Current.MoveToChild("mat", "") Then
            Do
                ' Add may change the attribute's name to avoid a clash, so the map below records
                ' mat.Name rather than the raw attribute value.
                Dim mat As MaterialProperties = Add(xpiter.Current.GetAttribute("name", ""))
                ' Only format version 7 reads a "mid" id per material; for any other version the
                ' returned dictionary stays empty.
                If fileFormatVersion = 7 Then
                    id = CommonUtilities.ValInt(xpiter.Current.GetAttribute("mid", ""))
                    ' Assigning through the indexer means a repeated mid keeps the name of the
                    ' last material that used it, instead of throwing.
                    idToNameDictionary(id) = mat.Name
                End If
                ' The material reads its own content from the same iterator; it has to leave
                ' Current on this "mat" element, because MoveToNext below continues from wherever
                ' Current is.
                mat.ReadLimlFile(xpiter, analysisType, convertTemperatures, fileFormatVersion)
            Loop While xpiter.Current.MoveToNext("mat", "")
            ' Moves from the last "mat" element back up to the parent, so the caller continues
            ' from where it started.
            xpiter.Current.MoveToParent()
        End If
        Return idToNameDictionary
    End Function
    ''' <summary>
    ''' Writes the materials in list order, each with the id looked up by its current name. The map
    ''' must hold every current name, for example one built by CreateNameToIdMapping after the last
    ''' add or rename, because the Dictionary indexer throws KeyNotFoundException for a missing key.
    ''' </summary>
    Public Sub WriteLimlFile(ByRef Writer As System.Xml.XmlWriter, ByVal materialNameToId As Dictionary(Of String, Integer), ByVal analysisType As AnalysisTypeType, ByVal fileFormatVersion As LimlFormatVersion)
        For Each mat As MaterialProperties In Items
            mat.WriteLimlFile(Writer, materialNameToId(mat.Name), analysisType, fileFormatVersion)
        Next
    End Sub
    ''' <summary>
    ''' Numbers materials from 1 in list order: with materials A, B and C the map is A to 1, B to 2
    ''' and C to 3; an empty collection gives an empty map. If two materials shared a name, the
    ''' later one's number would replace the earlier one's.
    ''' </summary>
    Public Function CreateNameToIdMapping() As Dictionary(Of String, Integer)
        Dim retVal As New Dictionary(Of String, Integer)
        Dim counter As Integer
        For Each mat As MaterialProperties In Me.Items
            counter += 1
            retVal(mat.Name) = counter
        Next
        Return retVal
    End Function
    ''' <summary>
    ''' Linear search that returns the first material whose name equals the argument under the =
    ''' operator; returns Nothing when none matches.
    ''' </summary>
    Public Function GetByName(ByVal materialName As String) As MaterialProperties
        For Each material As MaterialProperties In Items
            If material.Name = materialName Then
                Return material
            End If
        Next
        Return Nothing
    End Function
    ''' <summary>
    ''' Stops at the first material with temperature-dependent thermal properties; returns False
    ''' when there is none, including for an empty collection.
    ''' </summary>
    Public Function HasTempDepProperties() As Boolean
        For Each material As MaterialProperties In Me.Items
            If material.ThermalType = ThermalPropertiesType.TempDependent Then Return True
        Next
        Return False
    End Function
    ''' <summary>
    ''' Works in three passes over elements 1 to NEGESGlobal. The first records which materials flat
    ''' and non-flat elements use. The second gives flat elements their own copy of any material
    ''' that both kinds use. The third converts once each material that flat elements end up using,
    ''' so the conversion never reaches a material still serving non-flat elements.
    ''' </summary>
    Public Sub Convert2dThermalOrDcTo3d(ByVal model As ModelData)
        'If a material is used by both a shell and another element in the 2d thermal/DC OR eigen/modal2d model, replicate the material for the 3d model.
        'Then assign all 2d properties to the replicated materials and convert them to 3d
        Dim matId As Integer
        Dim mat As MaterialProperties
        ' Records, for each material object, whether any flat element (Shell) and any non-flat
        ' element (Other) uses it.
        Dim materialUseDictionary As New Dictionary(Of MaterialProperties, MaterialUse)
        For elemNum As Integer = 1 To model.NEGESGlobal
            matId = model.Element(elemNum).ComponentId
            ' Resolves the element's component id through MaterialWrapper to the material object,
            ' so elements with different component ids that share a material collect into one
            ' entry.
            mat = model.Components.MaterialWrapper(matId).ActualMaterial
            If Not materialUseDictionary.ContainsKey(mat) Then
                materialUseDictionary(mat) = New MaterialUse
            End If
            ' The IsFlat flag alone decides which use is recorded.
            If model.Element(elemNum).IsFlat Then
                materialUseDictionary(mat).Shell = True
            Else
                materialUseDictionary(mat).Other = True
            End If
        Next
        ' Example: a material used by four flat and two non-flat elements has both flags set. It
        ' gets a copy, the flat elements move to the copy, and the original stays with the other
        ' two. A material used only by flat elements is not copied and is converted in place.
        For Each mat In materialUseDictionary.Keys
            'If material is used for both shells and other elemtypes, replicate material and amend componentList to point at replicated mat
            If materialUseDictionary(mat).Shell And materialUseDictionary(mat).Other Then
                Dim newMat As MaterialProperties
                ' The copy is appended to Items, not to materialUseDictionary, so the loop over
                ' the dictionary's keys is not disturbed and the copy is not examined again.
                newMat = AddDuplicate(mat)
                For elemNum As Integer = 1 To model.NEGESGlobal
                    ' Is compares object identity, so only flat elements still on the original
                    ' material are moved.
                    If model.Element(elemNum).IsFlat And model.Element(elemNum).Material.ActualMaterial Is mat Then
                        model.Components(model.Element(elemNum).ComponentId) = newMat
                    End If
                Next
            End If
        Next
        'Convert the theramal data for shell elements from 2d to 3d
        Dim matList As New Dictionary(Of MaterialProperties, Integer)
        ' Collected after the reassignments, so moved flat elements contribute the copy, not the
        ' original; the dictionary serves as a set of distinct materials and its 0 values carry
        ' nothing.
        For elemNum As Integer = 1 To model.NEGESGlobal
            If model.Element(elemNum).IsFlat Then matList(model.Element(elemNum).Material.ActualMaterial) = 0
        Next
        ' Each distinct material is converted once, however many flat elements share it, and
        ' materials used only by non-flat elements are not touched.
        For Each mat In matList.Keys
            mat.Convert2dThermalOrDcShellTo3d()
        Next
    End Sub
    ''' <summary>
    ''' Shared table that uses no instance state and returns USEFUL, NOTALLOWED or IGNORED for a
    ''' geometric property type on an element shape in an analysis. Shapes not listed under an
    ''' analysis fall to its Case Else, where NoType is USEFUL and any other type IGNORED; analyses
    ''' not listed behave the same way for every shape.
    ''' </summary>
    Public Shared Function ValidityGeometricType(ByVal analysisType As AnalysisTypeType, ByVal ElemShape As ShapeType, ByVal Type As GeometricPropertiesType) As VALID
        Select Case analysisType
            Case AnalysisTypeType.Static2D
                Select Case ElemShape
                    Case ShapeType.LINE2
                        ' Static2D line elements accept NoType and the section types, but not
                        ' LSection, which Static3D lines do accept.
                        If Type = GeometricPropertiesType.NoType Or _
                            Type = GeometricPropertiesType.CSection Or _
                            Type = GeometricPropertiesType.TSection Or _
                            Type = GeometricPropertiesType.ISection Or _
                            Type = GeometricPropertiesType.RectangularBar Or _
                            Type = GeometricPropertiesType.RectangularTube Or _
                            Type = GeometricPropertiesType.CircularBar Or _
                            Type = GeometricPropertiesType.UniformCircularTube Or _
                            Type = GeometricPropertiesType.UniformGeneralSection Then
                            Return VALID.USEFUL
                        Else
                            Return VALID.NOTALLOWED
                        End If
                    ' Surface shapes need Plate; anything else, NoType included, is NOTALLOWED.
                    Case ShapeType.TRI3, ShapeType.TRI6, ShapeType.QUAD4, ShapeType.QUAD8, ShapeType.QUAD9
                        If Type = GeometricPropertiesType.Plate Then
                            Return VALID.USEFUL
                        Else
                            Return VALID.NOTALLOWED
                        End If
                    Case Else
                        If Type = GeometricPropertiesType.NoType Then
                            Return VALID.USEFUL
                        Else
                            Return VALID.IGNORED
                        End If
                End Select
            Case AnalysisTypeType.Static3D
                Select Case ElemShape
                    Case ShapeType.LINE2
                        If Type = GeometricPropertiesType.NoType Or _
                            Type = GeometricPropertiesType.CSection Or _
                            Type = GeometricPropertiesType.TSection Or _
                            Type = GeometricPropertiesType.LSection Or _
                            Type = GeometricPropertiesType.ISection Or _
                            Type = GeometricPropertiesType.RectangularBar Or _
                            Type = GeometricPropertiesType.RectangularTube Or _
                            Type = GeometricPropertiesType.CircularBar Or _
                            Type = GeometricPropertiesType.UniformCircularTube Or _
                            Type = GeometricPropertiesType.UniformGeneralSection Then
                            Return VALID.USEFUL
                        Else
                            Return VALID.NOTALLOWED
                        End If
                    ' TRI3 is not listed here, so Static3D with TRI3 and Plate falls to Case Else
                    ' and gives IGNORED, whereas Static2D with TRI3 and Plate gives USEFUL.
                    Case ShapeType.TRI6, ShapeType.QUAD4, ShapeType.QUAD8, ShapeType.QUAD9
                        If Type = GeometricPropertiesType.Plate Then
                            Return VALID.USEFUL
                        Else
                            Return VALID.NOTALLOWED
                        End If
                    Case Else
                        If Type = GeometricPropertiesType.NoType Then
                            Return VALID.USEFUL
                        Else
                            Return VALID.IGNORED
                        End If
                End Select
            Case AnalysisTypeType.Eigen2D
                Select Case ElemShape
                    Case ShapeType.LINE2
                        ' 2d eigen lines take only UniformGeneralSection or NoType.
                        If Type = GeometricPropertiesType.UniformGeneralSection Or Type = GeometricPropertiesType.NoType Then
                            Return VALID.USEFUL
                        Else
                            Return VALID.NOTALLOWED
                        End If
                    Case ShapeType.TRI3, ShapeType.TRI6, ShapeType.QUAD4, ShapeType.QUAD8, ShapeType.QUAD9
                        If Type = GeometricPropertiesType.Plate Then
                            Return VALID.USEFUL
                        Else
                            Return VALID.NOTALLOWED
                        End If
                    Case Else
                        If Type = GeometricPropertiesType.NoType Then
                            Return VALID.USEFUL
                        Else
                            Return VALID.IGNORED
                        End If
                End Select
            ' This analysis ignores the shape: Plate is USEFUL for every shape, and any other
            ' type, NoType included, is NOTALLOWED.
            Case AnalysisTypeType.HelmholtzMembrane
                If Type = GeometricPropertiesType.Plate Then
                    Return VALID.USEFUL
                Else
                    Return VALID.NOTALLOWED
                End If
            ' Eigen3D and Modal3D share one table; their lines take ISection, the bar and tube
            ' types, UniformGeneralSection or NoType, but no C, T or L section.
            Case AnalysisTypeType.Eigen3D, AnalysisTypeType.Modal3D
                Select Case ElemShape
                    Case ShapeType.LINE2
                        If Type = GeometricPropertiesType.ISection Or _
                            Type = GeometricPropertiesType.RectangularBar Or _
                            Type = GeometricPropertiesType.RectangularTube Or _
                            Type = GeometricPropertiesType.CircularBar Or _
                            Type = GeometricPropertiesType.UniformCircularTube Or _
                            Type = GeometricPropertiesType.UniformGeneralSection Or _
                            Type = GeometricPropertiesType.NoType Then
                            Return VALID.USEFUL
                        Else
                            Return VALID.NOTALLOWED
                        End If
                    ' Only TRI6 and QUAD8 demand Plate here; TRI3, QUAD4 and QUAD9 fall to Case
                    ' Else, where Plate is IGNORED.
                    Case ShapeType.TRI6, ShapeType.QUAD8
                        If Type = GeometricPropertiesType.Plate Then
                            Return VALID.USEFUL
                        Else
                            Return VALID.NOTALLOWED
                        End If
                    Case Else
                        If Type = GeometricPropertiesType.NoType Then
                            Return VALID.USEFUL
                        Else
                            Return VALID.IGNORED
                        End If
                End Select
            ' Same rules as Eigen2D and DynResp2D.
            Case AnalysisTypeType.Modal2D
                Select Case ElemShape
                    Case ShapeType.LINE2
                        If Type = GeometricPropertiesType.UniformGeneralSection Or Type = GeometricPropertiesType.NoType Then
                            Return VALID.USEFUL
                        Else
                            Return VALID.NOTALLOWED
                        End If
                    Case ShapeType.TRI3, ShapeType.TRI6, ShapeType.QUAD4, ShapeType.QUAD8, ShapeType.QUAD9
                        If Type = GeometricPropertiesType.Plate Then
                            Return VALID.USEFUL
                        Else
                            Return VALID.NOTALLOWED
                        End If
                    Case Else
                        If Type = GeometricPropertiesType.NoType Then
                            Return VALID.USEFUL
                        Else
                            Return VALID.IGNORED
                        End If
                End Select
            Case AnalysisTypeType.DynResp2D
                Select Case ElemShape
                    Case ShapeType.LINE2
                        If Type = GeometricPropertiesType.UniformGeneralSection Or Type = GeometricPropertiesType.NoType Then
                            Return VALID.USEFUL
                        Else
                            Return VALID.NOTALLOWED
                        End If
                    Case ShapeType.TRI3, ShapeType.TRI6, ShapeType.QUAD4, ShapeType.QUAD8, ShapeType.QUAD9
                        If Type = GeometricPropertiesType.Plate Then
                            Return VALID.USEFUL
                        Else
                            Return VALID.NOTALLOWED
                        End If
                    Case Else
                        If Type = GeometricPropertiesType.NoType Then
                            Return VALID.USEFUL
                        Else
                            Return VALID.IGNORED
                        End If
                End Select
            ' DynResp3D has no surface case, so a TRI or QUAD shape gives IGNORED with Plate and
            ' USEFUL with NoType.
            Case AnalysisTypeType.DynResp3D
                Select Case ElemShape
                    Case ShapeType.LINE2
                        If Type = GeometricPropertiesType.UniformGeneralSection Or Type = GeometricPropertiesType.NoType Then
                            Return VALID.USEFUL
                        Else
                            Return VALID.NOTALLOWED
                        End If
                    Case Else
                        If Type = GeometricPropertiesType.NoType Then
                            Return VALID.USEFUL
                        Else
                            Return VALID.IGNORED
                        End If
                End Select
            ' Thermal 3d lines, LINE2 and LINE3 alike, require one of the section types; NoType is
            ' NOTALLOWED here, unlike on Static3D and DCCurrent3D lines.
            Case AnalysisTypeType.ThermalSteady3D, AnalysisTypeType.ThermalTransient3D
                Select Case ElemShape
                    Case ShapeType.LINE2
                        If Type = GeometricPropertiesType.CSection Or _
                            Type = GeometricPropertiesType.TSection Or _
                            Type = GeometricPropertiesType.LSection Or _
                            Type = GeometricPropertiesType.ISection Or _
                            Type = GeometricPropertiesType.RectangularBar Or _
                            Type = GeometricPropertiesType.RectangularTube Or _
                            Type = GeometricPropertiesType.CircularBar Or _
                            Type = GeometricPropertiesType.UniformCircularTube Or _
                            Type = GeometricPropertiesType.UniformGeneralSection Then
                            Return VALID.USEFUL
                        Else
                            Return VALID.NOTALLOWED
                        End If
                    Case ShapeType.LINE3
                        If Type = GeometricPropertiesType.CSection Or _
                            Type = GeometricPropertiesType.TSection Or _
                            Type = GeometricPropertiesType.LSection Or _
                            Type = GeometricPropertiesType.ISection Or _
                            Type = GeometricPropertiesType.RectangularBar Or _
                            Type = GeometricPropertiesType.RectangularTube Or _
                            Type = GeometricPropertiesType.CircularBar Or _
                            Type = GeometricPropertiesType.UniformCircularTube Or _
                            Type = GeometricPropertiesType.UniformGeneralSection Then
                            Return VALID.USEFUL
                        Else
                            Return VALID.NOTALLOWED
                        End If
                    ' Solid shapes and MaxShape are listed explicitly but get the same answer as
                    ' Case Else.
                    Case ShapeType.TET4, ShapeType.TET10, ShapeType.PYR5, ShapeType.PYR13, ShapeType.WEDGE6, ShapeType.WEDGE15, ShapeType.HEX8, ShapeType.MaxShape
                        If Type = GeometricPropertiesType.NoType Then
                            Return VALID.USEFUL
                        Else
                            Return VALID.IGNORED
                        End If
                    Case ShapeType.TRI3, ShapeType.TRI6, ShapeType.QUAD4, ShapeType.QUAD8, ShapeType.QUAD9
                        If Type = GeometricPropertiesType.Plate Then
                            Return VALID.USEFUL
                        Else
                            Return VALID.NOTALLOWED
                        End If
                    Case Else
                        If Type = GeometricPropertiesType.NoType Then
                            Return VALID.USEFUL
                        Else
                            Return VALID.IGNORED
                        End If
                End Select
            ' DC current lines accept NoType as well as every section type, for LINE2 and LINE3
            ' alike.
            Case AnalysisTypeType.DCCurrent3D
                Select Case ElemShape
                    Case ShapeType.LINE2
                        If Type = GeometricPropertiesType.NoType Or _
                            Type = GeometricPropertiesType.CSection Or _
                            Type = GeometricPropertiesType.TSection Or _
                            Type = GeometricPropertiesType.LSection Or _
                            Type = GeometricPropertiesType.ISection Or _
                            Type = GeometricPropertiesType.RectangularBar Or _
                            Type = GeometricPropertiesType.RectangularTube Or _
                            Type = GeometricPropertiesType.CircularBar Or _
                            Type = GeometricPropertiesType.UniformCircularTube Or _
                            Type = GeometricPropertiesType.UniformGeneralSection Then
                            Return VALID.USEFUL
                        Else
                            Return VALID.NOTALLOWED
                        End If
                    Case ShapeType.LINE3
                        If Type = GeometricPropertiesType.NoType Or _
                            Type = GeometricPropertiesType.CSection Or _
                            Type = GeometricPropertiesType.TSection Or _
                            Type = GeometricPropertiesType.LSection Or _
                            Type = GeometricPropertiesType.ISection Or _
                            Type = GeometricPropertiesType.RectangularBar Or _
                            Type = GeometricPropertiesType.RectangularTube Or _
                            Type = GeometricPropertiesType.CircularBar Or _
                            Type = GeometricPropertiesType.UniformCircularTube Or _
                            Type = GeometricPropertiesType.UniformGeneralSection Then
                            Return VALID.USEFUL
                        Else
                            Return VALID.NOTALLOWED
                        End If
                    Case ShapeType.TRI3, ShapeType.TRI6, ShapeType.QUAD4, ShapeType.QUAD8, ShapeType.QUAD9
                        If Type = GeometricPropertiesType.Plate Then
                            Return VALID.USEFUL
                        Else
                            Return VALID.NOTALLOWED
                        End If
                    Case Else
                        If Type = GeometricPropertiesType.NoType Then
                            Return VALID.USEFUL
                        Else
                            Return VALID.IGNORED
                        End If
                End Select
            ' Same shape-independent rule as HelmholtzMembrane: only Plate is USEFUL.
            Case AnalysisTypeType.ElectroStatic2D
                If Type = GeometricPropertiesType.Plate Then
                    Return VALID.USEFUL
                Else
                    Return VALID.NOTALLOWED
                End If
            ' ElectroStatic3D and MagnetoStatic2D treat every shape alike: NoType is USEFUL, and
            ' other types are IGNORED rather than rejected.
            Case AnalysisTypeType.ElectroStatic3D
                If Type = GeometricPropertiesType.NoType Then
                    Return VALID.USEFUL
                Else
                    Return VALID.IGNORED
                End If
            Case AnalysisTypeType.MagnetoStatic2D
                If Type = GeometricPropertiesType.NoType Then
                    Return VALID.USEFUL
                Else
                    Return VALID.IGNORED
                End If
            ' Beam buckling requires UniformGeneralSection on every shape; even NoType is
            ' NOTALLOWED.
            Case AnalysisTypeType.BucklingBeam2D
                If Type = GeometricPropertiesType.UniformGeneralSection Then
                    Return VALID.USEFUL
                Else
                    Return VALID.NOTALLOWED
                End If
            ' Buckling3D matches Eigen3D for surfaces, where TRI6 and QUAD8 need Plate, but its
            ' lines take only UniformGeneralSection or NoType.
            Case AnalysisTypeType.Buckling3D
                Select Case ElemShape
                    Case ShapeType.LINE2
                        If Type = GeometricPropertiesType.UniformGeneralSection Or Type = GeometricPropertiesType.NoType Then
                            Return VALID.USEFUL
                        Else
                            Return VALID.NOTALLOWED
                        End If
                    Case ShapeType.TET4, ShapeType.TET10, ShapeType.PYR5, ShapeType.PYR13, ShapeType.WEDGE6, ShapeType.WEDGE15, ShapeType.HEX8, ShapeType.MaxShape
                        If Type = GeometricPropertiesType.NoType Then
                            Return VALID.USEFUL
                        Else
                            Return VALID.IGNORED
                        End If
                    Case ShapeType.TRI6, ShapeType.QUAD8
                        If Type = GeometricPropertiesType.Plate Then
                            Return VALID.USEFUL
                        Else
                            Return VALID.NOTALLOWED
                        End If
                    Case Else
                        If Type = GeometricPropertiesType.NoType Then
                            Return VALID.USEFUL
                        Else
                            Return VALID.IGNORED
                        End If
                End Select
            ' Same shape-independent rule as HelmholtzMembrane and ElectroStatic2D.
            Case AnalysisTypeType.PotentialFlow2D
                If Type = GeometricPropertiesType.Plate Then
                    Return VALID.USEFUL
                Else
                    Return VALID.NOTALLOWED
                End If
            ' MaxCode gets the DCCurrent3D rule for LINE2 and the NoType default for every other
            ' shape.
            Case AnalysisTypeType.MaxCode
                Select Case ElemShape
                    Case ShapeType.LINE2
                        If Type = GeometricPropertiesType.NoType Or _
                            Type = GeometricPropertiesType.CSection Or _
                            Type = GeometricPropertiesType.TSection Or _
                            Type = GeometricPropertiesType.LSection Or _
                            Type = GeometricPropertiesType.ISection Or _
                            Type = GeometricPropertiesType.RectangularBar Or _
                            Type = GeometricPropertiesType.RectangularTube Or _
                            Type = GeometricPropertiesType.CircularBar Or _
                            Type = GeometricPropertiesType.UniformCircularTube Or _
                            Type = GeometricPropertiesType.UniformGeneralSection Then
                            Return VALID.USEFUL
                        Else
                            Return VALID.NOTALLOWED
                        End If
                    Case Else
                        If Type = GeometricPropertiesType.NoType Then
                            Return VALID.USEFUL
                        Else
                            Return VALID.IGNORED
                        End If
                End Select
            ' Any other analysis type treats every shape alike: NoType is USEFUL and everything
            ' else IGNORED.
            Case Else
                If Type = GeometricPropertiesType.NoType Then
                    Return VALID.USEFUL
                Else
                    Return VALID.IGNORED
                End If
        End Select
    End Function
    ''' <summary>
    ''' Forwards to each material in list order with both flags passed through unchanged; an empty
    ''' collection does nothing.
    ''' </summary>
    Public Sub ChangeUnits(ByVal newSystem As UnitSystem, ByVal convertValues As Boolean, ByVal importingV78File As Boolean)
        For Each mat As MaterialProperties In Me.Items
            mat.ChangeUnits(newSystem, convertValues, importingV78File)
        Next
    End Sub
    ''' <summary>
    ''' Passes the unit system to every material; unlike ChangeUnits it takes no conversion flags.
    ''' </summary>
    Public Sub UpdateUnitSystem(ByVal system As UnitSystem)
        For Each mat As MaterialProperties In Me.Items
            mat.UpdateUnitSystem(system)
        Next
    End Sub
    ''' <summary>
    ''' Applies the same factor to every material; the scaling itself happens in
    ''' MaterialProperties.AdjustPermeabilities.
    ''' </summary>
    Public Sub AdjustPermeabilities(ByVal factor As Double)
        For Each mat As MaterialProperties In Me.Items
            mat.AdjustPermeabilities(factor)
        Next
    End Sub
    ''' <summary>
    ''' Applies the same factor to every material through MaterialProperties.AdjustPermittivities.
    ''' </summary>
    Public Sub AdjustPermittivities(ByVal factor As Double)
        For Each mat As MaterialProperties In Me.Items
            mat.AdjustPermittivities(factor)
        Next
    End Sub
    ''' <summary>
    ''' Scratch record for Convert2dThermalOrDcTo3d: both flags start False and are only ever set to
    ''' True.
    ''' </summary>
    Private Class MaterialUse
        Public Shell As Boolean
        Public Other As Boolean
    End Class
End Class
