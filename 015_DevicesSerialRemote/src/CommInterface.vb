Imports System.IO
Imports Microsoft.VisualBasic.FileIO.FileSystem
Imports System.Configuration
Imports ApplicationGlobals

Public MustInherit Class CommInterface
    ''' <summary>
    ''' Stays Nothing unless logging is enabled in configuration and a path is given. WriteLog and
    ''' CloseLog both check it before use.
    ''' </summary>
    Private LogFile As StreamWriter

    Sub New()
        Dim CSILogFileName As String = Nothing
        ' Logging needs CSIEnableLogFile to convert to True and CSILogFilePath to be non-empty.
        ' With either one missing, no file is created and every later WriteLog does nothing.
        If Not ConfigurationManager.AppSettings("CSIEnableLogFile") Is Nothing AndAlso _
                    CBool(ConfigurationManager.AppSettings("CSIEnableLogFile")) = True Then
            If Not ConfigurationManager.AppSettings("CSILogFilePath") Is Nothing Then _
                CSILogFileName = ConfigurationManager.AppSettings("CSILogFilePath")
        End If

        ' File.CreateText overwrites any existing file at that path, so each new interface starts
        ' a fresh log.
        If Not String.IsNullOrEmpty(CSILogFileName) Then LogFile = File.CreateText(CSILogFileName)
        WriteLog("Serial Interface Log File Created on: " + Now.ToShortDateString() + " at: " + Now.ToShortTimeString())
    End Sub

    ''' <summary>
    ''' Writes to both the shared application log and the file, but only while the file is open.
    ''' Without a file, messages reach neither, not even Globals.Log.
    ''' </summary>
    Friend Sub WriteLog(ByVal Message As String)
        If LogFile IsNot Nothing Then
            Globals.Log(Message)
            LogFile.WriteLine(Message)
        End If
    End Sub

    Friend Sub CloseLog()
        Try
            If LogFile IsNot Nothing Then
                WriteLog("End of Log")
                LogFile.Close()
                ' Clearing the field makes repeat calls do nothing and stops later WriteLog calls
                ' from touching the closed writer.
                LogFile = Nothing
            End If
        Catch ex As Exception
            Globals.Log("Exception in CommInterface.Close(): " + ex.ToString())
        End Try
    End Sub

    Public MustOverride Function Type() As CommInterfaceType

    ' Opens the Communications Interface
    Public MustOverride Function Open() As Boolean

    ' Closes the Communications Interface
    Public MustOverride Sub Close()

    ' Add Command to queue of commands to send.
    Public MustOverride Function SendMessage(ByVal Message As String) As Boolean

    Public Event MessageReceivedEvent(ByVal Message As String)

    ''' <summary>
    ''' Derived classes call this once for each complete message received.
    ''' </summary>
    Public Overridable Sub ReceivedMessage(Message As String)
        RaiseEvent MessageReceivedEvent(Message)
    End Sub

End Class
