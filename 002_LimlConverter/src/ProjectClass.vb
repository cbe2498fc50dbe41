''' <summary>
''' ProjectClass holds one converter project: a model, a solution model (the ModelData built with
''' True), geometries, background pictures and undo slots. Passing a path that ends in ".liml" to
''' the constructor reads that file. ReadLimlFile works out the format from the root element, then
''' fills geometries, background pictures, the model and the solution in that order. SaveLimlFile
''' writes them back under a "liml" root in a layout the reader accepts. ChangeUnits passes a unit
''' switch on to geometries and both models. Dispose releases the models and any undo images.
''' </summary>
Friend Class ProjectClass
    Implements IDisposable

    Private _NodeExpanded As Boolean
    Private _SaveFilename As String
    ''' <summary>
    ''' SaveToFile clears this only on a version 8 save; a version 7 export leaves it set.
    ''' </summary>
    Public SaveChanges As Boolean        'Local changes not saved?

    Private _StressStiffness() As Double

    Private _MDLmodel As ModelData
    ''' <summary>
    ''' Assigning a new model disposes the previous one first, so code must not go on using the old
    ''' instance after replacing it.
    ''' </summary>
    Public Property MDLModel As ModelData
        Get
            Return _MDLmodel
        End Get
        Set(ByVal value As ModelData)
            If _MDLmodel IsNot Nothing Then
                _MDLmodel.Dispose()
            End If
            _MDLmodel = value
        End Set
    End Property

    Private _GPHModel As ModelData
    Public Property GPHModel As ModelData
        Get
            Return _GPHModel
        End Get
        Set(ByVal value As ModelData)
            If _GPHModel IsNot Nothing Then
                _GPHModel.Dispose()
            End If
            _GPHModel = value
        End Set
    End Property

    ''' <summary>
    ''' The constructor and the SaveFileName setter raise these flags so that views refresh.
    ''' </summary>
    Public ViewChanges As ViewInvalidation

    Private PostProActive As Boolean
#Region " Undo image variables and constructor "
    ''' <summary>
    ''' Both undo arrays have 10 slots, indices 0 to 9; Dispose releases any ModelData left in
    ''' UndoImage.
    ''' </summary>
    Private UndoImageGeometry(9) As GeometryCollection
    Private UndoImage(9) As ModelData 'stores changes, up to 10 levels of undos.
    Private UndoIndex As Integer           'stores next undo location in image array.
    Private UndoInvalidIndex As Integer    'stores top invalid undo index in image array -
    'used for Redoing after an Undo is followed by anything other than a Redo.
    Private UndoTopIndex As Integer    'stores max index for undo image array -
    'used for determing when to shift up based on Undos of Redos.

    Private Geometries As New GeometryCollection(Me)

    Private BackgroundPictures As BackgroundPictureCollection

#End Region

    Public CameFromV78File As Boolean

    ''' <summary>
    ''' Starts with empty models and raises every view flag, so a project that reads no file is
    ''' still usable.
    ''' </summary>
    Public Sub New()
        MDLModel = New ModelData(False)
        GPHModel = New ModelData(True)
        BackgroundPictures = New BackgroundPictureCollection()
        ViewChanges.HeavyGraphics = True
        ViewChanges.Controls = True
        ViewChanges.Manager = True

        UndoIndex = 0
        UndoInvalidIndex = 0
        UndoTopIndex = 0
    End Sub

    ''' <summary>
    ''' Only names ending in ".liml", in any letter case, are read; other names leave the empty
    ''' project that New() built. SaveFileName is stored as a full path.
    ''' </summary>
    Public Sub New(ByRef FileName As String)
        Me.New()
        If FileName.ToUpper.EndsWith(".LIML") Then
            SaveFileName = IO.Path.GetFullPath(FileName)
            ReadLimlFile(FileName)
        End If
    End Sub

    Public Property SaveFileName() As String
        Get
            Return _SaveFilename
        End Get
        Set(ByVal Value As String)
            _SaveFilename = Value
            ViewChanges.Controls = True
            ViewChanges.Manager = True
        End Set
    End Property

    Private Sub ReadLimlFile(ByVal FileName As String)
        FileReadErrorReset()

        Dim limlVersion As Integer 'version of saved file, 7 or 8
        Dim readerSettings As New System.Xml.XmlReaderSettings
        ' DTDs are refused and no resolver is set, so parsing does not load external references.
        readerSettings.DtdProcessing = Xml.DtdProcessing.Prohibit
        readerSettings.XmlResolver = Nothing
        Dim xpdoc As System.Xml.XPath.XPathDocument
        Using reader = Xml.XmlReader.Create(FileName, readerSettings)
            xpdoc = New System.Xml.XPath.XPathDocument(reader)
        End Using
        Dim xpiter As System.Xml.XPath.XPathNodeIterator
        Dim xpnav As System.Xml.XPath.XPathNavigator
        xpnav = xpdoc.CreateNavigator

        xpiter = xpnav.Select("/")
        xpiter.Current.MoveToRoot()
        ' Under a "liml8" root, CameFromV78File is True when the version attribute is missing or
        ' equals "8.1": "8.1" gives Not(True AndAlso False) = True, and "2" gives Not(True AndAlso
        ' True) = False.
        If xpiter.Current.MoveToChild("liml8", "") Then
            limlVersion = 8 'version 8 format (redundant)
            CameFromV78File = Not (Not String.IsNullOrEmpty(xpiter.Current.GetAttribute("version", "")) AndAlso
                               xpiter.Current.GetAttribute("version", "") <> "8.1")
        ElseIf xpiter.Current.MoveToChild("liml", "") Then
            ' Under a "liml" root, a missing version attribute marks the version 7 format; any
            ' version attribute marks version 8.
            CameFromV78File = String.IsNullOrEmpty(xpiter.Current.GetAttribute("version", ""))
            If CameFromV78File Then
                limlVersion = 7 'version 7 format
            Else
                limlVersion = 8 'version 8 format
            End If
        Else
            ' Any other root reads nothing, because every read below needs limlVersion > 0.
            limlVersion = 0
            CameFromV78File = False
        End If
        If Not CameFromV78File Then
            'Version check to see that version is not greater than 1.
            Dim versionNo As Integer = ValInt(xpiter.Current.GetAttribute("version", ""))
            ' A version above 1 only shows a message; reading still goes on.
            If versionNo > 1 Then
                MsgBox("Error: Incorrect version information in file (" & versionNo & ").")
            End If
        End If
        If limlVersion > 0 Then
            ' Each reader starts with the iterator on the root element, so the order of these
            ' calls must match the order in SaveLimlFile.
            Geometries.ReadLimlFile(xpiter, IO.Path.GetDirectoryName(FileName))
            BackgroundPictures.ReadLimlFile(xpiter, IO.Path.GetDirectoryName(FileName))

            MDLModel = New ModelData(xpiter, False, limlVersion, CameFromV78File)
            If xpiter.Current.MoveToChild("solution", "") Then
                ' A nonzero read error already recorded is replaced by 7 before the solution is
                ' read.
                If HadAFileReadError > 0 Then HadAFileReadError = 7
                GPHModel = New ModelData(xpiter, True, limlVersion, CameFromV78File)
                ' Returns to the root element after the solution is read; with no "solution"
                ' child, an empty solution model is used.
                xpiter.Current.MoveToParent()
            Else
                GPHModel = New ModelData(True)
            End If
        End If
    End Sub

    ''' <summary>
    ''' The root is always "liml". For v8 it carries version="1", which the reader takes as version
    ''' 8 that passes its version check. For v7 it has no version attribute, so the reader treats
    ''' the file as version 7.
    ''' </summary>
    Public Sub SaveLimlFile(ByVal fileName As String, fileFormatVersion As LimlFormatVersion)
        Dim xmlSettings As New System.Xml.XmlWriterSettings

        xmlSettings.Indent = True
        xmlSettings.ConformanceLevel = Xml.ConformanceLevel.Fragment

        Using xmlWriter = xml.XmlWriter.Create(fileName, xmlSettings)
            xmlWriter.WriteStartElement("liml")
            If fileFormatVersion = LimlFormatVersion.v8 Then
                xmlWriter.WriteAttributeString("version", "", CStr(1))
            End If

            If fileFormatVersion = LimlFormatVersion.v8 Then
                ' Geometries and background pictures are written only for v8. Their folder comes
                ' from SaveFileName, which SaveToFile sets to the target before a v8 save.
                Geometries.WriteLimlFile(xmlWriter, IO.Path.GetDirectoryName(SaveFileName))
            End If
            MDLModel.WriteLimlFile(xmlWriter, fileFormatVersion)

            If fileFormatVersion = LimlFormatVersion.v8 Then
                BackgroundPictures.WriteLimlFile(xmlWriter, IO.Path.GetDirectoryName(SaveFileName))
            End If

            ' The solution model goes inside a "solution" element, where ReadLimlFile looks for
            ' it.
            xmlWriter.WriteStartElement("solution")
            GPHModel.WriteLimlFile(xmlWriter, fileFormatVersion)
            xmlWriter.WriteEndElement()

            xmlWriter.WriteEndElement()
            xmlWriter.Close()
        End Using
    End Sub
    ''' <summary>
    ''' A v7 export keeps SaveFileName and SaveChanges as they are. A v8 save updates both before
    ''' writing. Any other format value writes nothing.
    ''' </summary>
    Public Sub SaveToFile(ByVal FileName As String, ByVal stlAscii As Boolean, fileFormatVersion As LimlFormatVersion)
        If fileFormatVersion = LimlFormatVersion.v7 Then
            ' Save as older version 7 .liml file format.
            SaveLimlFile(FileName, fileFormatVersion)
            Return
        ElseIf fileFormatVersion = LimlFormatVersion.v8 Then
            ' Save as newer version 8 .liml file format.
            SaveChanges = False
            SaveFileName = FileName
            SaveLimlFile(FileName, fileFormatVersion)
        End If

    End Sub

    ''' <summary>
    ''' Only the two models receive importingV78File; geometries get only the unit system and the
    ''' conversion flag.
    ''' </summary>
    Public Sub ChangeUnits(newSystem As UnitSystem, convertValues As Boolean, Optional importingV78File As Boolean = False)
        Geometries.ChangeUnits(newSystem, convertValues)
        MDLModel.ChangeUnits(newSystem, convertValues, importingV78File)
        GPHModel.ChangeUnits(newSystem, convertValues, importingV78File)
        Return
    End Sub

    Private disposedValue As Boolean
    ''' <summary>
    ''' disposedValue makes repeat calls do nothing.
    ''' </summary>
    Protected Overridable Sub Dispose(ByVal disposing As Boolean)
        If Not disposedValue Then
            If disposing Then
                _MDLmodel.Dispose()
                _GPHModel.Dispose()

                For i As Integer = 0 To UBound(UndoImage)
                    If UndoImage(i) IsNot Nothing Then UndoImage(i).Dispose()
                Next
            End If
        End If
        disposedValue = True
    End Sub

#Region " IDisposable Support "
    ' This code added by Visual Basic to correctly implement the disposable pattern.
    Public Sub Dispose() Implements IDisposable.Dispose
        ' Do not change this code.  Put cleanup code in Dispose(ByVal disposing As Boolean) above.
        Dispose(True)
        GC.SuppressFinalize(Me)
    End Sub
#End Region
End Class
