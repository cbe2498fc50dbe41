Imports System.Xml
Imports SlimDX.Direct3D9

Partial Friend MustInherit Class FieldMacroBase

    ''' <summary>
    ''' Writes what ReadLimlFile reads back. The collection finds the macro again by its file name.
    ''' </summary>
    Public Overridable Sub WriteLimlFile(ByRef Writer As XmlWriter) Implements ISolutionObject.WriteLimlFile
        Writer.WriteStartElement("fieldvariable")
        Writer.WriteAttributeString("name", MacroNameForFile())
        WriteLimlFileCommon(Writer)
        Writer.WriteEndElement()
    End Sub

    ''' <summary>
    ''' The display unit is written only once it exists, and "expanded" only when True, so
    ''' ReadLimlFile leaves both at their defaults otherwise.
    ''' </summary>
    Protected Sub WriteLimlFileCommon(Writer As XmlWriter)
        If _DisplayUnit IsNot Nothing Then
            Writer.WriteAttributeString("displayunit", _DisplayUnit.ToString())
        End If
        If ManagerNodeExpanded Then
            Writer.WriteAttributeString("expanded", CommonUtilities.BoolToWord(True))
        End If
    End Sub

    ''' <summary>
    ''' All field variables of a macro share its one display unit.
    ''' </summary>
    Public ReadOnly Property DisplayUnitOnlyOne As UnitClass Implements ISolutionVariableMacro.DisplayUnitOnlyOne
        Get
            Return DisplayUnitOnlyOne(FieldVariableType.None)
        End Get
    End Property

    ''' <summary>
    ''' Only the active macro draws. It shows the contour of its active field variable and the
    ''' colour key for the range the caller passes in.
    ''' </summary>
    Public Overridable Sub RenderGraphics(model As ModelData, displayInfo As ViewSettings, slimDXDevice As Device, activeFieldVariables As SolutionVariableCollection, maxAndMin As MaxAndMinClass, isActive As Boolean, phase As Double) Implements ISolutionObject.RenderGraphics
        If Not isActive OrElse maxAndMin Is Nothing Then Return
        Dim activeId As FieldVariableType = ActiveFieldVariableId(activeFieldVariables)
        If activeId = FieldVariableType.None Then Return
        activeFieldVariables.RenderGraphicsContourPlot(model, displayInfo, slimDXDevice, maxAndMin, ActiveThing, False, activeId)
        RenderColorKey(model, displayInfo, slimDXDevice, activeFieldVariables, maxAndMin, activeId)
    End Sub

    ''' <summary>
    ''' The key also records where its unit text lies, for GraphicsUnitChanger.
    ''' </summary>
    Protected Sub RenderColorKey(model As ModelData, displayInfo As ViewSettings, slimDXDevice As Device, fieldVariables As SolutionVariableCollection, maxAndMin As MaxAndMinClass, plottedId As FieldVariableType)
        fieldVariables.RenderColorKey(displayInfo, slimDXDevice, DisplayUnitOnlyOne(plottedId), UnitMouseOverArea, maxAndMin, ActiveCombinedNameSubNameForDisplay(fieldVariables), plottedId, model.Components)
    End Sub

    ''' <summary>
    ''' Over the unit text of the colour key the unit chooser is shown. In a 10-pixel band around it
    ''' the chooser stays, so the mouse can reach it; further out it is removed.
    ''' </summary>
    Public Sub GraphicsUnitChanger(mouseX As Integer, mouseY As Integer) Implements ISolutionVariableMacro.GraphicsUnitChanger
        Dim nearArea As Rectangle = UnitMouseOverArea
        nearArea.Inflate(New Size(10, 10))
        If UnitMouseOverArea.Contains(mouseX, mouseY) Then
            frmMain.AddGraphicsUnitChooser(UnitMouseOverArea.Left, UnitMouseOverArea.Top - 4, DisplayUnitOnlyOne(FieldVariableType.None), AddressOf GraphicsUnitSelected)
        ElseIf Not nearArea.Contains(mouseX, mouseY) Then
            frmMain.RemoveGraphicsUnitChooser()
        End If
    End Sub

    Private Sub GraphicsUnitSelected(sender As Object, e As EventArgs)
        Dim unitControl As UnitChooserControl = DirectCast(sender, UnitChooserControl)
        DisplayUnitOnlyOne(FieldVariableType.None).UpdateFromControl(unitControl)
        CommonCode.DefaultUnitSystem.SuggestUnits(unitControl)
        CommonCode.Project.SolutionObjects.ViewChanges.Manager = True
        CommonCode.WindowView.RefreshAll(False)
    End Sub
End Class
