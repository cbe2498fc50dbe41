' Single process-wide log, reached through GetInstance, that appends timestamped, numbered,
' level-tagged lines to a file. Nothing is written until SetFilename gives a path. Writing stops
' once the sequence number reaches 10000. File errors are swallowed. HasWarnOrWorse records
' whether any Warn, Error or Fatal message was accepted.
Imports System.IO

Class DebugLog

  Private LogFileName As String = Nothing
  Private _HasWarnOrWorse As Boolean = False
  ''' <summary>
  ''' Indexed by the LogLevel integer. Entry 0 is unused because levels start at 1.
  ''' </summary>
  Private ReadOnly LevelText() As String = {"", "FATAL", "ERROR", "WARN ", "INFO ", "DEBUG", "TRACE"}
  Private SequenceNumber As Integer = 1
  Private Shared Instance As DebugLog

  Public Shared Function GetInstance() As DebugLog
    If Instance Is Nothing Then
      Instance = New DebugLog()
    End If
    Return Instance
  End Function

  Public Sub SetFilename(ByVal fileName As String)
    LogFileName = fileName
  End Sub

  Public Sub AppendLine(ByVal message As String, ByVal level As LogLevel)
    If SequenceNumber < 10000 AndAlso LogFileName IsNot Nothing Then
      ' Lower numbers are more severe, so <= Warn covers Fatal, Error and Warn.
      If level <= LogLevel.Warn Then
        _HasWarnOrWorse = True
      End If
      Try
        ' The "s" format gives a sortable timestamp. For example, the 42nd warning gets sequence
        ' "0042" and tag "[WARN ]".
        Dim line As String = DateTime.Now.ToString("s") & " " & SequenceNumber.ToString("0000") & " [" & LevelText(CInt(level)) & "] " & message
        SequenceNumber += 1
        File.AppendAllText(LogFileName, line & vbCrLf)
      Catch ex As Exception
      End Try
    End If
  End Sub

  Public ReadOnly Property HasWarnOrWorse() As Boolean
    Get
      Return _HasWarnOrWorse
    End Get
  End Property

  Public Enum LogLevel As Integer
    Fatal = 1
    [Error] = 2
    Warn = 3
    Info = 4
    Debug = 5
    Trace = 6
  End Enum

End Class
