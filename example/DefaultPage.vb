Imports System.Web.UI
Imports System.Web.UI.HtmlControls
Imports System.Web.UI.WebControls
Imports EntityUI

Public Class Customer
    Public Property CustomerID() As Integer
    Public Property Name() As String
    Public Property Active() As Boolean
    Public Property Joined() As DateTime
End Class

''' <summary>
''' Mapped to Default.aspx by web.config, so no .aspx file is compiled.
''' </summary>
Public Class DefaultPage
    Inherits Page

    Private WithEvents customerUI As New EntityUI(Of Customer)(New Customer With {.CustomerID = 1, .Name = "Ada", .Active = True, .Joined = New DateTime(2024, 3, 14)})
    Private ReadOnly status As New Label

    Protected Overrides Sub OnInit(ByVal e As EventArgs)
        MyBase.OnInit(e)
        Dim form As New HtmlForm With {.ID = "form1"}
        Controls.Add(New LiteralControl("<html><body>"))
        Controls.Add(form)
        form.Controls.Add(customerUI.RenderDisplayPanel())
        ' Built on every request, so the Save and Cancel links raise their events on postback.
        form.Controls.Add(customerUI.RenderInputPanel())
        form.Controls.Add(status)
        form.Controls.Add(New UIContext().RenderInput("Email", InputMode.SingleLineText))

        customerUI.List.Add(customerUI.Entity)
        customerUI.List.Add(New Customer With {.CustomerID = 2, .Name = "Bob", .Joined = New DateTime(2025, 1, 2)})
        ' Outside the form, so the list's inputs are not posted beside the input panel's.
        Controls.Add(New LiteralControl(customerUI.RenderList() & "</body></html>"))
    End Sub

    Private Sub Saved() Handles customerUI.InputSaved
        status.Text = "Saved " & CType(FindControl("ctlName"), TextBox).Text
    End Sub

    Private Sub Cancelled() Handles customerUI.InputCancelled
        status.Text = "Cancelled"
    End Sub
End Class
