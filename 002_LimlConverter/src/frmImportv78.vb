' Lets the user pick a unit system for a project loaded without unit information, then switches
' the project to that system and rescales material and emissivity values. On load, the units the
' model uses are gathered and compared with each predefined system, so only systems covering every
' used quantity can be chosen. The radio handler keeps the temperature panel matching the chosen
' family. On OK, the project's units are switched, the saved file is read again for its stored
' physical constants, and emissivities, permeabilities and permittivities are adjusted in two
' passes per quantity.
Option Strict On
Option Explicit On

Imports System.Windows.Forms
Imports System.Xml
Imports System.Xml.XPath

Public Class frmImportv78
    'form displayed when a LISA file without unit information is opened, so the user can choose its unit system
    Private Sub cmdOK_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdOK.Click
        'get the unit system
        Dim systemType As PredefinedSystemType
        If rdoSI.Checked Then systemType = PredefinedSystemType.SI
        If rdoMmNs.Checked Then systemType = PredefinedSystemType.MmNs 'millimeter, newton, second
        If rdoMMGS.Checked Then systemType = PredefinedSystemType.Mmgs
        If rdoIPSR.Checked Then systemType = PredefinedSystemType.Ips
        If rdoIpsMass.Checked Then systemType = PredefinedSystemType.IpsMass 'inch, pound-mass, second
        If rdoFpsr.Checked Then systemType = PredefinedSystemType.Fps
        'get the temperature units
        Dim tempKelvin As Boolean
        ' tempKelvin records whether the absolute-scale button of the selected family is checked:
        ' optK for the metric systems, optR for the inch and foot systems.
        Select Case systemType
            Case PredefinedSystemType.SI : tempKelvin = optK.Checked
            Case PredefinedSystemType.MmNs : tempKelvin = optK.Checked 'millimeter, newton, second
            Case PredefinedSystemType.Mmgs : tempKelvin = optK.Checked
            Case PredefinedSystemType.Ips : tempKelvin = optR.Checked
            Case PredefinedSystemType.IpsMass : tempKelvin = optR.Checked 'inch, pound-mass, second
            Case PredefinedSystemType.Fps : tempKelvin = optR.Checked
        End Select

        'change the system
        Project.ChangeUnits(UnitClass.PredefinedSystem(systemType, tempKelvin), False, True)

        'get the old values of the universal constants
        Dim oldK As ValueWithUnit, oldE0 As ValueWithUnit, s As ValueWithUnit
        Dim readerSettings As New XmlReaderSettings()
        readerSettings.XmlResolver = Nothing
        readerSettings.DtdProcessing = DtdProcessing.Ignore
        Dim xp As XPathDocument
        ' The file at Project.SaveFileName is read again, with DTDs ignored and no resolver, only
        ' to recover the constants stored with it.
        Using reader As XmlReader = XmlReader.Create(Project.SaveFileName, readerSettings)
            xp = New XPathDocument(reader)
        End Using
        Dim xn As XPathNavigator = xp.CreateNavigator
        Dim xpiter As XPathNodeIterator = xn.Select("/")
        xpiter.Current.MoveToRoot()
        ' Newer files have the root "liml8" and older ones "liml"; either way the navigator stops
        ' on the root element, so "physics" is looked up beneath it.
        If Not xpiter.Current.MoveToChild("liml8", "") Then xpiter.Current.MoveToChild("liml", "")
        oldK = New ValueWithUnit(QuantityType.Permeability)
        oldE0 = New ValueWithUnit(QuantityType.Permittivity)
        s = New ValueWithUnit(QuantityType.StefanBoltzmannConstant)
        ' If there is no "physics" element, the three values keep whatever the ValueWithUnit
        ' constructor gives them.
        If xpiter.Current.MoveToChild("physics", "") Then
            oldK.FromLimlFileString(xpiter.Current.GetAttribute("u0", ""), False)
            oldE0.FromLimlFileString(xpiter.Current.GetAttribute("e0", ""), False)
            s.FromLimlFileString(xpiter.Current.GetAttribute("stefan", ""), False)
            xpiter.Current.MoveToParent()
        End If
        'convert the values to new units
        oldK.ChangeUnits(UnitClass.PredefinedSystem(systemType, tempKelvin), False)
        oldE0.ChangeUnits(UnitClass.PredefinedSystem(systemType, tempKelvin), False)
        s.ChangeUnits(UnitClass.PredefinedSystem(systemType, tempKelvin), False)
        'change the values to the new normalization
        If NonZero(s.UserValue) Then
            Project.MDLModel.SelectionProperties.AdjustEmissivities( _
                StefanBoltzmannSI _
                / s.UserValue)
        Else
            Project.MDLModel.SelectionProperties.AdjustEmissivities(1)
        End If
        ' Permeability and permittivity follow the same two-step pattern, using the free-space
        ' constants.
        If NonZero(oldK.UserValue) Then
            Project.MDLModel.Materials.AdjustPermeabilities( _
                PermeabilityOfFreeSpaceSI _
                / oldK.UserValue)
        Else
            Project.MDLModel.Materials.AdjustPermeabilities(1)
        End If
        If NonZero(oldE0.UserValue) Then
            Project.MDLModel.Materials.AdjustPermittivities( _
                PermittivityOfFreeSpaceSI _
                / oldE0.UserValue)
        Else
            Project.MDLModel.Materials.AdjustPermittivities(1)
        End If
        'change the values to the new constants
        If NonZero(s.UserValue) Then Project.MDLModel.SelectionProperties.AdjustEmissivities( _
            s.NativeValue / StefanBoltzmannSI)
        If NonZero(oldK.UserValue) Then Project.MDLModel.Materials.AdjustPermeabilities( _
            oldK.NativeValue / PermeabilityOfFreeSpaceSI)
        If NonZero(oldE0.UserValue) Then Project.MDLModel.Materials.AdjustPermittivities( _
            oldE0.NativeValue / PermittivityOfFreeSpaceSI)
    End Sub

    Private Sub rdoSystem_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles _
        rdoIPSR.CheckedChanged, rdoMMGS.CheckedChanged, rdoSI.CheckedChanged, rdoFpsr.CheckedChanged, rdoIpsMass.CheckedChanged, rdoMmNs.CheckedChanged
        'the temperature scale selection is invalid when the temperature is not used in the selected system.
        If rdoSI.Checked Or rdoMmNs.Checked Or rdoMMGS.Checked Then
            pnlKelvinCelsius.Enabled = True
            pnlRankineFahrenheit.Enabled = False
        ElseIf rdoIPSR.Checked Or rdoIpsMass.Checked Or rdoFpsr.Checked Then
            pnlKelvinCelsius.Enabled = False
            pnlRankineFahrenheit.Enabled = True
        End If
    End Sub

    Private Sub frmImportv78_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        'disable unit systems that do not contain units needed for the defined quantities
        Dim systemAvailable As New Dictionary(Of PredefinedSystemType, Integer)
        Dim existingUnits As New UnitSystem()
        existingUnits.StartSuggestingUnits(True)

        ' existingUnits collects the units the model actually uses, so the comparisons below test
        ' only quantities present in the model.
        Project.MDLModel.UpdateUnitSystem(existingUnits)
        existingUnits.FinishSuggestingUnits()
        ' CInt turns True into -1 and False into 0; each predefined system is built with the
        ' Kelvin flag set.
        systemAvailable(PredefinedSystemType.SI) = CInt(CompareSystems(existingUnits, UnitClass.PredefinedSystem(PredefinedSystemType.SI, True)))
        systemAvailable(PredefinedSystemType.MmNs) = CInt(CompareSystems(existingUnits, UnitClass.PredefinedSystem(PredefinedSystemType.MmNs, True)))
        systemAvailable(PredefinedSystemType.Mmgs) = CInt(CompareSystems(existingUnits, UnitClass.PredefinedSystem(PredefinedSystemType.Mmgs, True)))
        systemAvailable(PredefinedSystemType.Ips) = CInt(CompareSystems(existingUnits, UnitClass.PredefinedSystem(PredefinedSystemType.Ips, True)))
        systemAvailable(PredefinedSystemType.IpsMass) = CInt(CompareSystems(existingUnits, UnitClass.PredefinedSystem(PredefinedSystemType.IpsMass, True)))
        systemAvailable(PredefinedSystemType.Fps) = CInt(CompareSystems(existingUnits, UnitClass.PredefinedSystem(PredefinedSystemType.Fps, True)))
        rdoSI.Enabled = CBool(systemAvailable(PredefinedSystemType.SI))
        rdoMmNs.Enabled = CBool(systemAvailable(PredefinedSystemType.MmNs))
        rdoMMGS.Enabled = CBool(systemAvailable(PredefinedSystemType.Mmgs))
        rdoIPSR.Enabled = CBool(systemAvailable(PredefinedSystemType.Ips))
        rdoIpsMass.Enabled = CBool(systemAvailable(PredefinedSystemType.IpsMass))
        rdoFpsr.Enabled = CBool(systemAvailable(PredefinedSystemType.Fps))
        ' The And is bitwise on these integers. If all six are -1 the result is -1, Not gives 0
        ' and the label stays hidden; any 0 makes the And 0, Not gives -1, and the explanation
        ' shows.
        lblExplain.Visible = CBool(Not (systemAvailable(PredefinedSystemType.SI) And _
                systemAvailable(PredefinedSystemType.MmNs) And _
                systemAvailable(PredefinedSystemType.Mmgs) And _
                systemAvailable(PredefinedSystemType.Ips) And _
                systemAvailable(PredefinedSystemType.IpsMass) And _
                systemAvailable(PredefinedSystemType.Fps)))

        'temperature selections are only visible if the temperature is employed
        optC.Visible = existingUnits.HasUnitOf(QuantityType.Temperature)
        optK.Visible = existingUnits.HasUnitOf(QuantityType.Temperature)
        optF.Visible = existingUnits.HasUnitOf(QuantityType.Temperature)
        optR.Visible = existingUnits.HasUnitOf(QuantityType.Temperature)

    End Sub

    ''' <summary>
    ''' Returns False if any quantity has a unit in testUnitSystem but none in predefinedSystem; the
    ''' loop always runs through every QuantityType from First to Last. Quantities found only in the
    ''' predefined system don't count, so a model without temperature still accepts a system that
    ''' has one.
    ''' </summary>
    Private Function CompareSystems(ByVal testUnitSystem As UnitSystem, ByVal predefinedSystem As UnitSystem) As Boolean
        'the test system is acceptable for use if:
        '   it has no units for quantities that are not present in the predefined system
        CompareSystems = True
        For quantity As QuantityType = QuantityType.First To QuantityType.Last
            If testUnitSystem.HasUnitOf(quantity) And Not predefinedSystem.HasUnitOf(quantity) Then CompareSystems = False
        Next
    End Function

End Class
