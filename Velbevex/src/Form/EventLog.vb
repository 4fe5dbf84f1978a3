' Writes exception details to the Windows event log under a source name set at construction. Each
' WriteEntry overload builds the same text block from an exception's method name, message, source,
' stack trace and help link, with an optional caller message in front. It then passes that text to
' the shared System.Diagnostics.EventLog.WriteEntry overload with the matching extra arguments:
' entry type, event ID, category or raw data. The instance's own Source and Log properties are not
' consulted; only DefaultSourceName decides the source.
Imports System
Imports System.Text
Imports System.ComponentModel
Imports System.Diagnostics
Namespace Form
Public Class [EventLog]
    Inherits System.Diagnostics.EventLog
    ''' <summary>
    ''' This field is public and can be changed after construction; each WriteEntry reads its
    ''' current value at call time, so changing it redirects later entries.
    ''' </summary>
    Public DefaultSourceName$ = ""
    Public Sub New()
    End Sub
    Public Sub New(ByVal DefaultSourceName$)
        Me.DefaultSourceName = DefaultSourceName

    End Sub
    ''' <summary>
    ''' 写入事件日志
    ''' </summary>
    Public Sub WriteEntry(ByVal ex As Exception)
        ' ex and its TargetSite must not be Nothing, or reading TargetSite.Name raises
        ' NullReferenceException. A Nothing Source, StackTrace or HelpLink is fine, because string
        ' concatenation treats Nothing as empty.
        Dim strErrorMsg As New StringBuilder
        strErrorMsg.Append(vbCrLf)
        ' + binds tighter than &, so each label, its value and the first vbCrLf are joined before
        ' the second vbCrLf is added, which gives every field a trailing blank line.
        strErrorMsg.Append("FunctionName:" + ex.TargetSite.Name + vbCrLf & vbCrLf)
        strErrorMsg.Append("Message:" + ex.Message + vbCrLf & vbCrLf)
        strErrorMsg.Append("ApplictionornewName:" + ex.Source + vbCrLf & vbCrLf)
        strErrorMsg.Append("Info:" + ex.StackTrace + vbCrLf & vbCrLf)
        strErrorMsg.Append("HelpLink:" + ex.HelpLink + vbCrLf & vbCrLf)
        System.Diagnostics.EventLog.WriteEntry(DefaultSourceName, strErrorMsg.ToString())


    End Sub

    ''' <summary>
    ''' Uses the same layout as the overload above, except that the caller's message takes the place
    ''' of the leading empty line and becomes the first line of the entry.
    ''' </summary>
    Public Sub WriteEntry(ByVal message As String, ByVal ex As Exception)

        Dim strErrorMsg As New StringBuilder
        strErrorMsg.Append(message + vbCrLf)
        strErrorMsg.Append("FunctionName:" + ex.TargetSite.Name + vbCrLf & vbCrLf)
        strErrorMsg.Append("Message:" + ex.Message + vbCrLf & vbCrLf)
        strErrorMsg.Append("ApplictionornewName:" + ex.Source + vbCrLf & vbCrLf)
        strErrorMsg.Append("Info:" + ex.StackTrace + vbCrLf & vbCrLf)
        strErrorMsg.Append("HelpLink:" + ex.HelpLink + vbCrLf & vbCrLf)
        System.Diagnostics.EventLog.WriteEntry(DefaultSourceName, strErrorMsg.ToString())
    End Sub
    ''' <summary>
    ''' 写入事件日志
    ''' </summary>
    Public Sub WriteEntry(ByVal message As String, ByVal type As System.Diagnostics.EventLogEntryType, ByRef ex As Exception)
        ' ex is ByRef but is never reassigned, so the caller's variable stays as passed; type sets
        ' the entry's severity, for example EventLogEntryType.Warning.
        Dim strErrorMsg As New StringBuilder
        strErrorMsg.Append(message + vbCrLf)
        strErrorMsg.Append("FunctionName:" + ex.TargetSite.Name + vbCrLf & vbCrLf)
        strErrorMsg.Append("Message:" + ex.Message + vbCrLf & vbCrLf)
        strErrorMsg.Append("ApplictionornewName:" + ex.Source + vbCrLf & vbCrLf)
        strErrorMsg.Append("Info:" + ex.StackTrace + vbCrLf & vbCrLf)
        strErrorMsg.Append("HelpLink:" + ex.HelpLink + vbCrLf & vbCrLf)
        System.Diagnostics.EventLog.WriteEntry(DefaultSourceName, strErrorMsg.ToString(), type)
    End Sub
    ''' <summary>
    ''' 写入事件日志
    ''' </summary>
    Public Sub WriteEntry(ByVal message As String, ByVal type As System.Diagnostics.EventLogEntryType, ByVal eventID As Integer, ByRef ex As Exception)
        ' Builds the same text as the earlier overloads; eventID, and in the overloads below
        ' category and rawData, are only forwarded to the shared WriteEntry and never added to the
        ' text.
        Dim strErrorMsg As New StringBuilder
        strErrorMsg.Append(message + vbCrLf)
        strErrorMsg.Append("FunctionName:" + ex.TargetSite.Name + vbCrLf & vbCrLf)
        strErrorMsg.Append("Message:" + ex.Message + vbCrLf & vbCrLf)
        strErrorMsg.Append("ApplictionornewName:" + ex.Source + vbCrLf & vbCrLf)
        strErrorMsg.Append("Info:" + ex.StackTrace + vbCrLf & vbCrLf)
        strErrorMsg.Append("HelpLink:" + ex.HelpLink + vbCrLf & vbCrLf)
        System.Diagnostics.EventLog.WriteEntry(DefaultSourceName, strErrorMsg.ToString(), type, eventID)
    End Sub
    ''' <summary>
    ''' 写入事件日志
    ''' </summary>
    Public Sub WriteEntry(ByVal message As String, ByVal type As System.Diagnostics.EventLogEntryType, ByVal eventID As Integer, ByVal category As Int16, ByRef ex As Exception)
        Dim strErrorMsg As New StringBuilder
        strErrorMsg.Append(message + vbCrLf)
        strErrorMsg.Append("FunctionName:" + ex.TargetSite.Name + vbCrLf & vbCrLf)
        strErrorMsg.Append("Message:" + ex.Message + vbCrLf & vbCrLf)
        strErrorMsg.Append("ApplictionornewName:" + ex.Source + vbCrLf & vbCrLf)
        strErrorMsg.Append("Info:" + ex.StackTrace + vbCrLf & vbCrLf)
        strErrorMsg.Append("HelpLink:" + ex.HelpLink + vbCrLf & vbCrLf)
        System.Diagnostics.EventLog.WriteEntry(DefaultSourceName, strErrorMsg.ToString(), type, eventID, category)
    End Sub
    ''' <summary>
    ''' 写入事件日志
    ''' </summary>
    Public Sub WriteEntry(ByVal message As String, ByVal type As System.Diagnostics.EventLogEntryType, ByVal eventID As Integer, ByVal category As Int16, ByVal rawData As Byte(), ByRef ex As Exception)
        Dim strErrorMsg As New StringBuilder
        strErrorMsg.Append(message + vbCrLf)
        strErrorMsg.Append("FunctionName:" + ex.TargetSite.Name + vbCrLf & vbCrLf)
        strErrorMsg.Append("Message:" + ex.Message + vbCrLf & vbCrLf)
        strErrorMsg.Append("ApplictionornewName:" + ex.Source + vbCrLf & vbCrLf)
        strErrorMsg.Append("Info:" + ex.StackTrace + vbCrLf & vbCrLf)
        strErrorMsg.Append("HelpLink:" + ex.HelpLink + vbCrLf & vbCrLf)
        ' rawData is attached to the entry as binary data alongside the text, not appended to the
        ' message.
        System.Diagnostics.EventLog.WriteEntry(DefaultSourceName, strErrorMsg.ToString(), type, eventID, category, rawData)
    End Sub
End Class
End Namespace
