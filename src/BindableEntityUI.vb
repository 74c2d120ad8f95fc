' Builds ASP.NET Web Forms controls and HTML for any entity class by reflecting over the public
' properties of its runtime type. EntityUI holds one Entity and a List. Display rendering shows
' each writable property whose name lacks ID as a name label and a value label. Input rendering
' asks EntityUtility for a wrapped input control per property and adds Save and Cancel link
' buttons that raise InputSaved and InputCancelled. RenderList renders each list item by swapping
' it into Entity for a moment, and EntityUtility maps property types to InputMode values and wraps
' each control in labelled div markup.
Imports Microsoft.VisualBasic
Imports System.Collections.Generic
Imports System.Web.UI.WebControls
Imports System.Reflection
Imports System.Web.UI

Public Class EntityUI(Of TEntity As {Class, New})

#Region " Properties "
    Public ReadOnly Property EntityName() As String
        Get
            ' ToString gives this instance's generic type name, e.g.
            ' MyApp.EntityUI`1[MyApp.Customer]. Splitting on dots leaves Customer] as the last
            ' part, and removing the bracket yields Customer.
            Dim parts As String() = ToString.Split(".")
            Return parts(parts.Length - 1).Replace("]", "")
        End Get
    End Property
    Public Property PictureURL() As String
    Public Property StatusSummary() As String
    ''' <summary>
    ''' Names listed here are skipped by RenderDisplayPanel. Matching against PropertyInfo.Name is
    ''' case-sensitive.
    ''' </summary>
    Public Property DoNotRenderInDisplay() As New List(Of String)
    ''' <summary>
    ''' Used by both RenderInputPanel and RenderItem, so list items share this input exclusion list.
    ''' </summary>
    Public Property DoNotRenderInInput() As New List(Of String)
    ''' <summary>
    ''' Starts as a fresh TEntity, which the New constraint permits, so rendering has an object to
    ''' reflect over without any setup.
    ''' </summary>
    Public Property Entity() As New TEntity
    ''' <summary>
    ''' Source for RenderList. Each EntityUI starts with its own empty list.
    ''' </summary>
    Public Property List() As New List(Of TEntity)
#End Region

#Region " Constructors "
    Public Sub New()
        MyBase.New()
    End Sub
    Public Sub New(ByVal T As TEntity)
        MyBase.New()
        Entity = T
    End Sub
#End Region

#Region " Events "

    ''' <summary>
    ''' InputSaved and InputCancelled are raised by the Save and Cancel click handlers.
    ''' DisplayRendered and InputRendered are raised from Finally blocks, so they fire even when
    ''' rendering throws.
    ''' </summary>
    Public Event InputSaved()
    Public Event EntityLoaded()
    Public Event DisplayRendered()
    Public Event InputRendered()
    Public Event InputCancelled()
    Public Event WallRendered()

#End Region

#Region " Methods "

    ''' <summary>
    ''' Rejects read-only properties and any whose name contains uppercase ID anywhere, so
    ''' CustomerID and IDNumber are both skipped. Valid is kept because Contains is case-sensitive.
    ''' </summary>
    Friend Function ShouldRender(ByVal prop As PropertyInfo) As Boolean

        If Not prop.CanWrite OrElse prop.Name.Contains("ID") Then Return False
        Return True

    End Function

    Public Overridable Function RenderDisplayPanel() As Panel

        Try

            Dim pnl As New Panel
            Dim lbl As Label = Nothing
            Dim lblValue As Label = Nothing
            ' Embedding EntityName gives IDs such as pnlCustomer_Display, so display panels for
            ' different entity types get distinct IDs.
            pnl.ID = "pnl" & EntityName & "_Display"

            ' Properties come from the runtime type of Entity, so a subclass instance also exposes
            ' its extra properties.
            For Each prop As PropertyInfo In Entity.GetType.GetProperties()

                If ShouldRender(prop) AndAlso Not DoNotRenderInDisplay.Contains(prop.Name) Then

                    lbl = New Label
                    lbl.Text = prop.Name

                    lblValue = New Label
                    lblValue.Text = GetOutputValue(prop)

                    ' Each rendered property adds three controls in this order: name label, value
                    ' label, line break.
                    Dim lit As New LiteralControl("<br />")
                    pnl.Controls.Add(lbl)
                    pnl.Controls.Add(lblValue)
                    pnl.Controls.Add(lit)

                End If
            Next

            Return pnl
        Catch ex As Exception
            Throw ex
        Finally
            RaiseEvent DisplayRendered()
        End Try
    End Function
    Public Overridable Function RenderInputPanel() As Panel

        Try

            Dim pnl As New Panel
            Dim lbl As Label = Nothing
            Dim ctl As Control = Nothing
            pnl.ID = "pnl" & EntityName & "_Input"

            For Each prop As PropertyInfo In Entity.GetType.GetProperties()
                If ShouldRender(prop) AndAlso Not DoNotRenderInInput.Contains(prop.Name) Then

                    ' The returned PlaceHolder already carries its own label markup, so no
                    ' separate Label is added here.
                    ctl = EntityUtility.GetInputControl(prop)
                    If Not ctl Is Nothing Then
                        pnl.Controls.Add(ctl)
                    End If
                End If
            Next

            ' Buttons and their handlers are created on every call. Their Click events reach
            ' SaveEntity and CancelSaveEntity only if the panel is rebuilt and added to the page
            ' on the postback that carries the click, as with any dynamically added Web Forms
            ' control.
            Dim lbtnSave As New LinkButton With {.Text = "Save", .CssClass = "EUI_Button"}
            AddHandler lbtnSave.Click, AddressOf SaveEntity

            Dim lbtnCancel As New LinkButton With {.Text = "Cancel", .CssClass = "EUI_Button"}
            AddHandler lbtnCancel.Click, AddressOf CancelSaveEntity

            pnl.Controls.Add(lbtnSave)
            pnl.Controls.Add(lbtnCancel)

            Return pnl
        Catch ex As Exception
            Throw ex
        Finally
            RaiseEvent InputRendered()
        End Try
    End Function
    Public Overridable Function RenderItem(Optional ByVal useLI As Boolean = True) As String

        Try
            Dim pnl As New Panel
            Dim lbl As Label = Nothing
            Dim ctl As Control = Nothing
            pnl.ID = "pnl" & EntityName & "_Input"

            For Each prop As PropertyInfo In Entity.GetType.GetProperties()
                If ShouldRender(prop) AndAlso Not DoNotRenderInInput.Contains(prop.Name) Then

                    lbl = New Label
                    lbl.Text = prop.Name

                    ctl = EntityUtility.GetInputControl(prop)
                    Dim lit As New LiteralControl("<br />")
                    pnl.Controls.Add(lbl)
                    If Not ctl Is Nothing Then
                        pnl.Controls.Add(ctl)
                    End If
                    pnl.Controls.Add(lit)

                End If
            Next

            Dim lbtnSave As New LinkButton With {.Text = "Save"}
            AddHandler lbtnSave.Click, AddressOf SaveEntity

            Dim lbtnCancel As New LinkButton With {.Text = "Cancel"}

            pnl.Controls.Add(lbtnSave)
            pnl.Controls.Add(lbtnCancel)

            ' Renders the panel to a markup string instead of returning controls, so RenderList
            ' can concatenate items. With useLI the string is wrapped in a single li element.
            Dim html As New IO.StringWriter
            pnl.RenderControl(New HtmlTextWriter(html))
            If useLI Then Return "<li>" & html.ToString & "</li>"
            Return html.ToString
        Catch ex As Exception
            Throw ex
        Finally
        End Try

    End Function
    Public Overridable Function RenderList(Optional ByVal useLI As Boolean = True) As String
        ' RenderItem reads Entity, so each list entity stands in for it in turn.
        Dim current As TEntity = Entity
        Dim html As String = ""
        For Each item As TEntity In List
            Entity = item
            html &= RenderItem(useLI)
        Next
        ' Putting the previous Entity back keeps later RenderDisplayPanel or RenderInputPanel
        ' calls working on the original object.
        Entity = current
        ' An empty List yields <ul></ul> when useLI is true and an empty string otherwise.
        If useLI Then Return "<ul>" & html & "</ul>"
        Return html
    End Function

    Private Sub SaveEntity(ByVal sender As Object, ByVal e As EventArgs)
        RaiseEvent InputSaved()
    End Sub
    Private Sub CancelSaveEntity(ByVal sender As Object, ByVal e As EventArgs)
        RaiseEvent InputCancelled()
    End Sub

    ''' <summary>
    ''' Reads the property from Entity and formats only String, Boolean and DateTime. Any other
    ''' type, such as Integer, yields an empty string. Booleans become True or False through the
    ''' implicit String conversion, and dates use the current culture's short date pattern.
    ''' </summary>
    Private Function GetOutputValue(ByVal prop As PropertyInfo) As String

        Dim returnVal As String = String.Empty

        If prop.PropertyType Is GetType(String) Then
            returnVal = CStr(prop.GetValue(Entity, Nothing))
        ElseIf prop.PropertyType Is GetType(Boolean) Then
            returnVal = CBool(prop.GetValue(Entity, Nothing))
        ElseIf prop.PropertyType Is GetType(DateTime) Then
            Dim holdDate As DateTime = CDate(prop.GetValue(Entity, Nothing))
            returnVal = holdDate.ToShortDateString
        End If
        Return returnVal

    End Function
#End Region

End Class

Friend Class EntityUtility
    ''' <summary>
    ''' Prefix helpers: for example, Name gives lblName and txtName.
    ''' </summary>
    Friend Shared Function LabelName(ByVal name As String) As String
        Return "lbl" & name
    End Function
    Friend Shared Function TextBoxName(ByVal name As String) As String
        Return "txt" & name
    End Function
    ''' <summary>
    ''' Maps a property type to an InputMode. String and any unlisted type get single-line text,
    ''' Boolean gets a checkbox and DateTime gets a date picker. The property name becomes both the
    ''' visible label and the source of the control IDs.
    ''' </summary>
    Friend Shared Function GetInputControl(ByVal prop As PropertyInfo) As Control

        Dim ctl As Control = Nothing

        If prop.PropertyType Is GetType(String) Then
            ctl = RenderInput(prop.Name, InputMode.SingleLineText, Nothing, "EUI_InputRow", "EUI_Label", "EUI_Control")
        ElseIf prop.PropertyType Is GetType(Boolean) Then
            ctl = RenderInput(prop.Name, InputMode.Checkbox, Nothing, "EUI_InputRow", "EUI_Label", "EUI_Control")
        ElseIf prop.PropertyType Is GetType(DateTime) Then
            ctl = RenderInput(prop.Name, InputMode.DateSelect, Nothing, "EUI_InputRow", "EUI_Label", "EUI_Control")
        Else
            ctl = RenderInput(prop.Name, InputMode.SingleLineText, Nothing, "EUI_InputRow", "EUI_Label", "EUI_Control")
        End If
        Return ctl
    End Function
    Friend Shared Function GetInputControl(ByVal mode As InputMode, ByVal name As String) As Control

        ' Starts as a single-line text box. Only the three date and time modes and Checkbox
        ' replace it, so every other mode, including MultiLineText and Numeric, passes through its
        ' empty Case and returns this text box.
        Dim cont As Control = New TextBox With {.TextMode = TextBoxMode.SingleLine, .CssClass = "EUI_Control"}

        ' Inner text box and extender IDs come from the name, because PlaceHolder is not a naming
        ' container; they stay the same on every request, so posted values bind.
        Select Case mode
            Case InputMode.SingleLineText
            Case InputMode.MultiLineText
            Case InputMode.PhoneNumber
            Case InputMode.EmailAddress
            Case InputMode.WebsiteAddress
            Case InputMode.DropDownList
            Case InputMode.AutoComplete
            Case InputMode.ListBox
            Case InputMode.DateSelect
                ' For name BirthDate this yields txtDate_BirthDate and extDate_BirthDate, and the
                ' extender finds its text box through TargetControlID.
                Dim txt As New TextBox With {.ID = "txtDate_" & name}
                Dim ext As New AjaxControlToolkit.CalendarExtender With {.ID = "extDate_" & name, .Format = "MM/dd/yyyy", .TargetControlID = txt.ID}
                cont = New PlaceHolder
                cont.Controls.Add(txt)
                cont.Controls.Add(ext)
            Case InputMode.TimeSelect
                Dim txt As New TextBox With {.ID = "txtDate_" & name}
                ' Same structure as DateSelect but with a time-only format. The IDs keep the
                ' txtDate_ and extDate_ prefixes.
                Dim ext As New AjaxControlToolkit.CalendarExtender With {.ID = "extDate_" & name, .Format = "hh:mm tt", .TargetControlID = txt.ID}
                cont = New PlaceHolder
                cont.Controls.Add(txt)
                cont.Controls.Add(ext)
            Case InputMode.DateTimeSelect
                Dim txt As New TextBox With {.ID = "txtDate_" & name}
                Dim ext As New AjaxControlToolkit.CalendarExtender With {.ID = "extDate_" & name, .Format = "MM/dd/yyyy hh:mm tt", .TargetControlID = txt.ID}
                cont = New PlaceHolder
                cont.Controls.Add(txt)
                cont.Controls.Add(ext)
            Case InputMode.Numeric
            Case InputMode.Float
            Case InputMode.Currency
            Case InputMode.Checkbox
                cont = New CheckBox
            Case InputMode.YesNo
            Case InputMode.TrueFalse
            Case InputMode.Picture
            Case InputMode.FileUpload
            Case InputMode.Custom
        End Select
        Return cont

    End Function
    ''' <summary>
    ''' Wraps the control in literal markup. For Label Name, the output is a div with class
    ''' EUI_InputRow holding a label element with text Name, then a div with class EUI_Control
    ''' around the control, whose ID becomes ctlName.
    ''' </summary>
    Friend Shared Function RenderInput(ByVal Label As String, _
                                       ByVal Mode As InputMode, _
                                       Optional ByVal DefaultValue As Object = Nothing, _
                                       Optional ByVal OuterDivCSS As String = "EUI_InputRow", _
                                       Optional ByVal LabelDivCSS As String = "EUI_Label", _
                                       Optional ByVal ControlDivCSS As String = "EUI_Control") As Control

        Dim pnl As New PlaceHolder

        Dim ctl As Control = EntityUtility.GetInputControl(Mode, Label)
        ' Label must be a valid control ID and unique on the page. For date modes the ID lands
        ' on the PlaceHolder, and the inner text box keeps its txtDate_Label ID.
        ctl.ID = "ctl" & Label

        ' Two divs are opened here and before the control, and the final literal closes both, so
        ' these literals must stay balanced.
        pnl.Controls.Add(New LiteralControl("<div class='" & OuterDivCSS & "'>"))
        pnl.Controls.Add(New LiteralControl("<label class='" & LabelDivCSS & "'>" & Label & "</label>"))
        pnl.Controls.Add(New LiteralControl("<div class='" & ControlDivCSS & "'>"))
        pnl.Controls.Add(ctl)
        pnl.Controls.Add(New LiteralControl("</div></div>"))

        Return pnl

    End Function
End Class


''' <summary>
''' Holds a private StylingConfiguration, whose properties name CSS classes for panels, lists, list
''' items, text boxes and buttons.
''' </summary>
Public Class RenderConfiguration
    Private Style As New StylingConfiguration
End Class
Public Class StylingConfiguration
    Property PanelClass As String
    Property ULClass As String
    Property LIClass As String
    Property TextBoxClass As String
    Property ButtonClass As String

End Class
