' Stand-in for the outside RenleTro logging library: the application logger and its file logger.
Imports System.IO

Namespace RenleTro.Logger

    Public Enum LogLevel
        Verbose
        Debug
        Info
        Warning
        [Error]
    End Enum

    ''' <summary>
    ''' Appends one line a message to Log.txt in the program's data folder, beside Settings.xml.
    ''' Two file loggers of the same level are equal, so one can be removed by a new instance.
    ''' </summary>
    Public Class FileLogger
        Private Shared ReadOnly FileLock As New Object()

        Public ReadOnly Property Level As LogLevel

        Public Sub New(ByVal level As LogLevel)
            Me.Level = level
        End Sub

        Public Shared ReadOnly Property LogFile As String
            Get
                Return Path.Combine(Environment.GetFolderPath(Environment.SpecialFolder.CommonApplicationData),
                                    Application.CompanyName, Application.ProductName, "Log.txt")
            End Get
        End Property

        Public Sub Write(ByVal level As LogLevel, ByVal text As String)
            Dim logPath As String = LogFile
            SyncLock FileLock
                Directory.CreateDirectory(Path.GetDirectoryName(logPath))
                File.AppendAllText(logPath, String.Format("{0:yyyy-MM-dd HH:mm:ss.fff} {1,-7} {2}{3}", DateTime.Now, level, text, Environment.NewLine))
            End SyncLock
        End Sub

        Public Overrides Function Equals(obj As Object) As Boolean
            Dim other = TryCast(obj, FileLogger)
            Return other IsNot Nothing AndAlso other.Level = Level
        End Function

        Public Overrides Function GetHashCode() As Integer
            Return Level.GetHashCode()
        End Function
    End Class

    ''' <summary>
    ''' Holds the one file logger for Log.txt: a logger that is added takes the place of the one held.
    ''' Until the program adds its own, it holds one at Warning level.
    ''' </summary>
    Public NotInheritable Class AppLogger
        Private Shared ReadOnly LoggerLock As New Object()
        Private Shared mFileLogger As New FileLogger(LogLevel.Warning)

        Public Shared Sub Add(ByVal logger As FileLogger)
            SyncLock LoggerLock
                mFileLogger = logger
            End SyncLock
        End Sub

        Public Shared Sub Remove(ByVal logger As FileLogger)
            SyncLock LoggerLock
                If logger.Equals(mFileLogger) Then mFileLogger = Nothing
            End SyncLock
        End Sub

        ''' <summary>Writes through the file logger when its level admits the message's level.</summary>
        Public Shared Sub LogMsg(ByVal level As LogLevel, ByVal format As String, ParamArray args() As Object)
            WriteThrough(level, format, args, False)
        End Sub

        ''' <summary>Writes through the file logger, whatever its level.</summary>
        Public Shared Sub LogMsgUncond(ByVal level As LogLevel, ByVal format As String, ParamArray args() As Object)
            WriteThrough(level, format, args, True)
        End Sub

        Private Shared Sub WriteThrough(ByVal level As LogLevel, ByVal format As String, ByVal args() As Object, ByVal unconditional As Boolean)
            Dim text As String = String.Format(format, args)
            SyncLock LoggerLock
                If mFileLogger IsNot Nothing AndAlso (unconditional OrElse level >= mFileLogger.Level) Then mFileLogger.Write(level, text)
            End SyncLock
        End Sub
    End Class

End Namespace
