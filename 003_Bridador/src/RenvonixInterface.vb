' Connects to a COM automation root loaded at run time from a DLL under the configured Renvonix
' directory, then turns part files into STEP files and assemblies into trees of occurrence
' records. The connection is made lazily by Initialize, kept in RootObj and reused until Dispose
' terminates it. Each public call wraps its work in a RenvonixIsolation scope, opens the document,
' works on it and closes it in a Finally block. Failures never propagate: they return Nothing and
' put a user-facing message in the ByRef errorMessage.
Imports System.IO
Imports System.Threading

Class RenvonixInterface
  Implements IDisposable

  ''' <summary>
  ''' Created on the first GetInstance call and reused after that; Instantiated reports whether that
  ''' has happened yet.
  ''' </summary>
  Private Shared Instance As RenvonixInterface

  Private disposedValue As Boolean
  ''' <summary>
  ''' Late-bound root object, set only after a successful Initialize; every document operation goes
  ''' through it.
  ''' </summary>
  Private RootObj As Object ' ValreVo.IADRoot 

  Private ReadOnly NotLinkedMessage As String = RenvonixName & " is not linked to Bridador. " & vbNewLine & vbNewLine & "Set it in Tools -> Options -> Renvonix."
  Private ReadOnly ComNotRegisteredMessage As String = RenvonixName & " COM dlls not registered." & vbNewLine & vbNewLine & "Set it in Tools -> Options -> Renvonix."

  Public Sub New()
  End Sub

  Public Shared Function GetInstance() As RenvonixInterface
    If Instance Is Nothing Then
      Instance = New RenvonixInterface
    End If
    Return Instance
  End Function

  Public Shared ReadOnly Property Instantiated
    Get
      Return Instance IsNot Nothing
    End Get
  End Property

  ''' <summary>
  ''' Matched against the top-level assembly's ModelUnits in GetOccurrencesRecursive to choose the
  ''' factor that converts translations to metres.
  ''' </summary>
  Private Enum ADUnits
    AD_MILLIMETERS = 200
    AD_CENTIMETERS = 201
    AD_METERS = 202
    AD_INCHES = 203
    AD_FEET = 204
  End Enum

  ''' <summary>
  ''' Part and sheet-metal sessions become leaf entries, assemblies are recursed into, and any other
  ''' session type is skipped.
  ''' </summary>
  Private Enum ADObjectSubType
    AD_PART = 1
    AD_ASSEMBLY = 2
    AD_SHEET_METAL = 7
  End Enum

  Public Shared ReadOnly RenvonixName As String = "Renvonix Design or Renvonix Atom3D"

  ''' <summary>
  ''' The constructor saves the current directory and switches the thread to the installed UI
  ''' culture. Dispose then sets the culture to InvariantCulture, not to whatever it was before, and
  ''' restores the saved directory.
  ''' </summary>
  Private Class RenvonixIsolation
    Implements IDisposable

    Private currentDirectory As String

    Public Sub New()
      currentDirectory = My.Computer.FileSystem.CurrentDirectory

      Dim cultureInfo_ = Globalization.CultureInfo.InstalledUICulture
      Thread.CurrentThread.CurrentCulture = cultureInfo_
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
      Thread.CurrentThread.CurrentCulture = Globalization.CultureInfo.InvariantCulture
      My.Computer.FileSystem.CurrentDirectory = currentDirectory
    End Sub
  End Class

  'Returns false if Renvonix is linked incorrectly.
  'Sets error message.
  Private Function Initialize(ByRef errorMessage As String) As Boolean
    ' Once RootObj is set, later calls return True at once; after a failure RootObj stays Nothing,
    ' so the next call tries to connect again.
    If RootObj Is Nothing Then
      Dim ValreVo_fileName As String = Path.Combine(My.Settings.RenvonixDirectory, "Program\ValreVo.dll")
      Dim initialErrorMessage As String = "Error connecting to " & RenvonixName & " using" & vbNewLine & ValreVo_fileName
      Dim Hook
      Try
        ' Hook is untyped, so these calls are bound at run time. Assembly.LoadFile throws
        ' ArgumentException for a path that is not absolute, and that case is reported as not
        ' linked.
        Hook = Reflection.Assembly.LoadFile(ValreVo_fileName).CreateInstance("ValreVo.AutomationHook")
        Hook.Initialize("", "", "", False, 0)
      Catch argumentException As ArgumentException
        errorMessage = NotLinkedMessage
        Return False
      Catch ex As Exception
        ' Two specific HResult values get their own messages; any other exception has its text
        ' appended to the connection message.
        If ex.HResult = -2146233088 Then
          errorMessage = initialErrorMessage & vbNewLine & "Opening .AD_PRT, .AD_SMP and .AD_ASM files with Bridador requires a licensed installation of Renvonix Design or Renvonix Atom3D. See www.renvonix.com"
        ElseIf ex.HResult = -2147220705 Then
          errorMessage = RenvonixName & " license key not found or expired."
        Else
          errorMessage = initialErrorMessage & vbNewLine & ex.Message
        End If
        Return False
      End Try
      Try
        ' Reading Root is guarded separately, so a failure here still ends with RootObj unset.
        RootObj = Hook.Root
      Catch ex As Exception
        errorMessage = initialErrorMessage & vbNewLine & ex.Message
        Return False
      End Try
      Return True
    Else
      Return True
    End If
  End Function

  ''' <summary>
  ''' Returns the path of the exported STEP file, or Nothing with errorMessage set.
  ''' </summary>
  Public Function GetStep(partFileName As String, configurationId As Integer?, ByRef errorMessage As String) As String
    Using New RenvonixIsolation
      errorMessage = Nothing
      If Not Initialize(errorMessage) Then Return Nothing
      Dim partObj 'ValreVo.IADPartDocument

      Try
        partObj = RootObj.OpenFileEx(partFileName, False)
      Catch ex As Exception
        ' This HResult from opening the file is reported as unregistered COM dlls instead of as a
        ' generic open error.
        If ex.HResult = -2147220870 Then
          errorMessage = ComNotRegisteredMessage
          Return Nothing
        End If
        errorMessage = "Error opening " & RenvonixName & " part:" & vbNewLine & ex.Message
        Return Nothing
      End Try

      Try

        Dim partDoc = partObj ' ValreVo.IADPartDocument
        Dim exportFileName = TempFolder & "renvonix_part"
        ' configurationId is zero-based: with Count 3, ids 0 to 2 pass and 3 is rejected. When
        ' there is only one configuration, no switch is made.
        If configurationId IsNot Nothing Then
          Dim configurationColl = partDoc.Configurations ' ValreVo.IADProductConfigurations
          If configurationId > configurationColl.Count - 1 Then
            errorMessage = "Non-existant configuration " & configurationId & "."
            Return Nothing
          ElseIf configurationColl.Count > 1 Then
            partDoc.ActiveConfiguration = configurationColl.Item(configurationId)
          End If
        End If
        ' The version string is split on spaces and commas and its second token is parsed; a value
        ' of 28 or more selects AP242, anything lower selects AP214.
        If ValInt(RootObj.Version.Split({" "c, ","c}, StringSplitOptions.RemoveEmptyEntries)(1)) >= 28 Then
          partDoc.ExportAP242(exportFileName)
        Else
          partDoc.ExportAP214(exportFileName)
        End If

        ' The export is given a base name without an extension, and the returned path adds ".stp"
        ' to it.
        Return exportFileName & ".stp"
      Catch ex As Exception
        errorMessage = "Error exporting " & RenvonixName & " part as STEP file:" & vbNewLine & ex.Message
        Return Nothing
      Finally
        Try
          ' Runs on success, on failure and on the early return for a bad configuration; errors
          ' from Close are swallowed so they cannot replace the result or message.
          partObj.Close()
        Catch
        End Try
      End Try
    End Using
  End Function

  ''' <summary>
  ''' Returns the top-level occurrences, with nested assemblies carrying their children, or Nothing
  ''' with errorMessage set.
  ''' </summary>
  Public Function GetAssemblyOccurrences(assemblyFileName As String, ByRef errorMessage As String) As IEnumerable(Of GeometryOccurrenceInfo)
    Using New RenvonixIsolation

      errorMessage = Nothing
      If Not Initialize(errorMessage) Then Return Nothing
      Dim asmObj 'ValreVo.IADAssemblyDocument

      Try
        asmObj = RootObj.OpenFileEx(assemblyFileName, False)
      Catch ex As Exception
        If ex.HResult = -2147220870 Then
          errorMessage = ComNotRegisteredMessage
          Return Nothing
        End If
        errorMessage = "Error opening " & RenvonixName & " assembly:" & vbNewLine & ex.Message
        Return Nothing
      End Try

      Try
        Dim assemblyDoc = asmObj ' ValreVo.IADAssemblyDocument
        ' Model units come from the top-level assembly and are passed unchanged down every level
        ' of the recursion.
        Return GetOccurrencesRecursive(assemblyDoc.RootOccurrence, assemblyDoc.DesignProperties.ModelUnits, errorMessage)
      Catch ex As Exception
        errorMessage = "Error importing " & RenvonixName & " assembly:" & vbNewLine & ex.Message
        Return Nothing
      Finally
        Try
          asmObj.Close()
        Catch
        End Try
      End Try
    End Using
  End Function

  Private Function GetOccurrencesRecursive(parentOccurrence As Object, ByVal rootModelUnits As ADUnits, ByRef errorMessage As String) As List(Of GeometryOccurrenceInfo)

    Dim resultColl As New List(Of GeometryOccurrenceInfo)
    Dim filenameDict As New Dictionary(Of String, Integer)

    Dim occurrenceEnum = parentOccurrence.Occurrences.Enum
    Do While occurrenceEnum.HasMoreElements

      Dim occurrence = occurrenceEnum.NextElement() ' ValreVo.IADAssemblyOccurrence2
      Dim occurrenceSession = occurrence.DesignSession ' ValreVo.ADSession
      ' Occurrences without a design session are skipped entirely.
      If occurrenceSession Is Nothing Then Continue Do
      filenameDict(CleanPath(occurrenceSession.FilePath)) = 0
      ' A suppressed occurrence is dropped together with everything beneath it.
      If Not occurrence.IsSuppressed Then

        If occurrenceSession.SessionType = ADObjectSubType.AD_PART Or
            occurrenceSession.SessionType = ADObjectSubType.AD_SHEET_METAL Then

          'Convert transform.
          'We're assuming no weird scale and shear.
          Dim scaleFactor As Double = 1 / occurrence.WorldTransform.Decompose.ScaleX
          Dim transform As Double() = occurrence.WorldTransform.Array
          For i = 0 To 11
            transform(i) *= scaleFactor
          Next

          ' Example: in a millimetre model, a translation entry of 250 becomes 0.25.
          Dim scaleToMetres As Double
          Select Case rootModelUnits
            Case ADUnits.AD_MILLIMETERS
              scaleToMetres = 0.001
            Case ADUnits.AD_CENTIMETERS
              scaleToMetres = 0.01
            Case ADUnits.AD_METERS
              scaleToMetres = 1
            Case ADUnits.AD_INCHES
              scaleToMetres = 0.0254
            Case ADUnits.AD_FEET
              scaleToMetres = 0.30479999999999996
            Case Else
              ' This exception is caught in GetAssemblyOccurrences and reported as an import
              ' error.
              Throw New Exception("Unknown model unit for root assembly.")
          End Select
          For i = 12 To 14
            transform(i) *= scaleToMetres
          Next

          ' Leaf entries carry the occurrence's configuration ID and no children.
          Dim occurrenceInfo = New GeometryOccurrenceInfo(occurrence.Key,
                                                            occurrence.Name,
                                                            transform,
                                                            occurrence.Configuration.ID,
                                                            occurrenceSession.FilePath,
                                                            Nothing)
          resultColl.Add(occurrenceInfo)
        ElseIf occurrenceSession.SessionType = ADObjectSubType.AD_ASSEMBLY Then
          Dim occurrenceList = GetOccurrencesRecursive(occurrence, rootModelUnits, errorMessage)
          ' Subassembly entries take the raw WorldTransform array, with no scale division or unit
          ' conversion, a configuration of 0 and the child list.
          Dim occurrenceInfo = New GeometryOccurrenceInfo(occurrence.Key,
                                                            occurrence.Name,
                                                            occurrence.WorldTransform.Array,
                                                            0,
                                                            occurrenceSession.FilePath,
                                                            occurrenceList)
          resultColl.Add(occurrenceInfo)
        End If
      End If
    Loop
    Return resultColl
  End Function

  Private Function CleanPath(path As String) As String
    ' Keeps only the file name, upper-cased, so files with the same name in different folders give
    ' the same key.
    Return IO.Path.GetFileName(path).ToUpper
  End Function

  ''' <summary>
  ''' The disposedValue flag makes this run only once, and any error from Terminate is ignored.
  ''' </summary>
  Protected Overridable Sub Dispose(disposing As Boolean)
    If Not disposedValue Then
      Try
        If RootObj IsNot Nothing Then
          RootObj.Terminate()
        End If
      Catch ex As Exception

      End Try
      disposedValue = True
    End If
  End Sub

  Public Sub Dispose() Implements IDisposable.Dispose
    ' Do not change this code. Put cleanup code in 'Dispose(disposing As Boolean)' method
    Dispose(disposing:=True)
    GC.SuppressFinalize(Me)
  End Sub

End Class
