Imports LimlConverter

''' <summary>
''' Converts a small hand-made model in the old (version 7) .liml format through MainInterface,
''' the way the program calls the library.
''' </summary>
<Collection("MainInterface")>
Public Class MainInterfaceTests

    ''' <summary>
    ''' The old model is a unit cube meshed as one hex8 element on nodes 1 to 8, with a -50 z force
    ''' on node 7 and one isotropic material. Its root has no version attribute, like the file
    ''' SaveLISA writes.
    ''' </summary>
    Private Const OldModel As String =
        "<liml>" &
        "<analysis type=""S31"" />" &
        "<node nid=""1"" x=""0"" y=""0"" z=""0"" /><node nid=""2"" x=""1"" y=""0"" z=""0"" />" &
        "<node nid=""3"" x=""1"" y=""1"" z=""0"" /><node nid=""4"" x=""0"" y=""1"" z=""0"" />" &
        "<node nid=""5"" x=""0"" y=""0"" z=""1"" /><node nid=""6"" x=""1"" y=""0"" z=""1"" />" &
        "<node nid=""7"" x=""1"" y=""1"" z=""1"" /><node nid=""8"" x=""0"" y=""1"" z=""1"" />" &
        "<elset name=""Part1""><elem eid=""1"" shape=""hex8"" nodes=""1 2 3 4 5 6 7 8"" mid=""1"" /></elset>" &
        "<forcez nid=""7"" value=""-50"" />" &
        "<mat mid=""1"" name=""Steel""><mechanical type=""isotropic"" youngsmodulus=""2e11"" poissonratio=""0.3"" /></mat>" &
        "</liml>"

    ''' <summary>
    ''' A GUID gives each call its own temporary file, so tests never read each other's input.
    ''' </summary>
    Private Shared Function WriteOldModel() As String
        Dim fileName As String = Path.Combine(Path.GetTempPath(), Guid.NewGuid().ToString("N") & ".liml")
        File.WriteAllText(fileName, OldModel)
        Return fileName
    End Function

    <Fact>
    Public Sub OldModelIsSavedInTheNewFormat()
        Dim oldFile As String = WriteOldModel()
        ' ChangeExtension replaces only the last extension, so "abc.liml" becomes "abc.new.liml"
        ' and the source file is left untouched.
        Dim newFile As String = Path.ChangeExtension(oldFile, ".new.liml")
        ' OpenFile keeps the opened model inside MainInterface, and each save call writes whatever
        ' model was opened last. True selects the silent mode that the missing-file test relies
        ' on.
        MainInterface.OpenFile(oldFile, True)
        MainInterface.SaveBridador(newFile)

        Dim root As XElement = XDocument.Load(newFile).Root
        Assert.Equal("1", CStr(root.Attribute("version")))
        Assert.Equal(8, root.Elements("node").Count())
        Dim elem As XElement = root.Element("elset").Element("elem")
        Assert.Equal("hex8", CStr(elem.Attribute("shape")))
        Assert.Equal("1 2 3 4 5 6 7 8", CStr(elem.Attribute("nodes")))
        Assert.Equal("Steel", CStr(root.Element("elset").Attribute("material")))
        ' The old unitless 2e11 is written out in full with its unit attached.
        Assert.Equal("200000000000 Pa", CStr(root.Element("mat").Element("mechanical").Attribute("youngsmodulus")))
        ' The old per-node force becomes a force on a named node selection.
        Dim force As XElement = root.Element("force")
        Assert.Equal("-50 N", CStr(force.Element("z")))
        ' Single throws if no node selection, or more than one, carries the name that the force's
        ' selection attribute refers to.
        Dim forceNodes As XElement = root.Elements("nodeselection").Single(Function(s) CStr(s.Attribute("name")) = CStr(force.Attribute("selection")))
        Assert.Equal("7", CStr(forceNodes.Element("node").Attribute("nid")))
    End Sub

    <Fact>
    Public Sub SaveLisaWritesTheOldFormat()
        MainInterface.OpenFile(WriteOldModel(), True)
        Dim oldFile As String = Path.Combine(Path.GetTempPath(), Guid.NewGuid().ToString("N") & ".liml")
        MainInterface.SaveLISA(oldFile)

        Dim root As XElement = XDocument.Load(oldFile).Root
        Assert.Null(root.Attribute("version"))
        ' In the old format, elements refer to their material by mid and the material keeps its
        ' name. In the new format, the elset names the material instead.
        Assert.Equal("1", CStr(root.Element("elset").Element("elem").Attribute("mid")))
        Assert.Equal("Steel", CStr(root.Element("mat").Attribute("name")))
        Assert.Contains(root.Descendants("forcez"), Function(f) CStr(f.Attribute("nid")) = "7" AndAlso CStr(f.Attribute("value")) = "-50")
    End Sub

    <Fact>
    Public Sub RadiationKeepsItsEmissivityWithoutPhysicsConstants()
        ' An old thermal model with radiation on one face and no physics element (no stefan value).
        Dim oldFile As String = Path.Combine(Path.GetTempPath(), Guid.NewGuid().ToString("N") & ".liml")
        ' Both Replace calls need exact substrings of OldModel. If that text changes, they match
        ' nothing, and the test runs against the unchanged structural model.
        File.WriteAllText(oldFile, OldModel.Replace("S31", "T30").Replace("<forcez nid=""7"" value=""-50"" />",
                          "<radiation eid=""1"" faceid=""1"" ambienttemp=""20"" emissivity=""0.8"" />"))
        Dim newFile As String = Path.ChangeExtension(oldFile, ".new.liml")
        MainInterface.OpenFile(oldFile, True)
        MainInterface.SaveBridador(newFile)

        Dim radiation As XElement = XDocument.Load(newFile).Root.Element("radiationbc")
        Assert.Equal("0.8", CStr(radiation.Element("emissivity")))
    End Sub

    <Fact>
    Public Sub OldMassAndMomentKeepTheirNodes()
        Dim oldFile As String = Path.Combine(Path.GetTempPath(), Guid.NewGuid().ToString("N") & ".liml")
        ' The force is replaced by a mass on node 6 and a z moment on node 7, so the two loads
        ' point to different nodes.
        File.WriteAllText(oldFile, OldModel.Replace("<forcez nid=""7"" value=""-50"" />",
                          "<mass nid=""6"" value=""2"" /><momz nid=""7"" value=""30"" />"))
        Dim newFile As String = Path.ChangeExtension(oldFile, ".new.liml")
        MainInterface.OpenFile(oldFile, True)
        MainInterface.SaveBridador(newFile)

        ' Each load names the node selection that holds its node.
        Dim root As XElement = XDocument.Load(newFile).Root
        ' nodeOf follows one chain: the load element's selection attribute, then the node
        ' selection with that name, then the nid of its first node.
        Dim nodeOf = Function(load As String) CStr(root.Elements("nodeselection").Single(
            Function(s) CStr(s.Attribute("name")) = CStr(root.Element(load).Attribute("selection"))).Element("node").Attribute("nid"))
        Assert.Equal("6", nodeOf("mass2"))
        Assert.Equal("7", nodeOf("moment"))
    End Sub

    <Fact>
    Public Sub MissingFileLeavesTheOpenModel()
        MainInterface.OpenFile(WriteOldModel(), True)
        ' In silent mode the error is not shown, and the model opened before stays open.
        MainInterface.OpenFile(Path.Combine(Path.GetTempPath(), "no-such-model.liml"), True)
        Dim newFile As String = Path.Combine(Path.GetTempPath(), Guid.NewGuid().ToString("N") & ".liml")
        MainInterface.SaveBridador(newFile)
        Assert.Equal(8, XDocument.Load(newFile).Root.Elements("node").Count())
    End Sub

End Class
