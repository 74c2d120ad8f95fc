Imports System.Web.UI
''' <summary>
''' Stand-in for the AJAX Control Toolkit's CalendarExtender, which no package source here serves.
''' The real one is a browser-side calendar; this one only writes an empty element naming its
''' target and format, with no script or popup.
''' </summary>
Public Class CalendarExtender
    Inherits Control

    Public Property TargetControlID() As String
    Public Property Format() As String

    Protected Overrides Sub Render(ByVal writer As HtmlTextWriter)
        Dim target As Control = FindControl(TargetControlID)
        Dim targetName As String = If(target Is Nothing, TargetControlID, target.ClientID)
        writer.Write("<span class='calendar' data-target='" & targetName & "' data-format='" & Format & "'></span>")
    End Sub
End Class
