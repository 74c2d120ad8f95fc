Imports System.Web.UI
Imports System.Web.UI.WebControls
Imports Xunit

''' <summary>
''' Test entity mixing Integer, String, Boolean and DateTime properties; the display test expects
''' labels only for Name, Active and Joined, so CustomerID gets no row.
''' </summary>
Public Class Customer
    Public Property CustomerID() As Integer
    Public Property Name() As String
    Public Property Active() As Boolean
    Public Property Joined() As DateTime
End Class

''' <summary>
''' Code is read-only and IDCode holds an ID prefix; the display test expects both left out, while
''' CustomerId, unlike Customer's CustomerID in case, still gets a row.
''' </summary>
Public Class Record
    Public ReadOnly Property Code() As String
        Get
            Return "fixed"
        End Get
    End Property
    Public Property IDCode() As String
    Public Property CustomerId() As String
    Public Property Score() As Integer
End Class

''' <summary>
''' Reading Name always throws and the setter discards its value, so any render that reads Name
''' fails partway.
''' </summary>
Public Class Faulty
    Public Property Name() As String
        Get
            Throw New InvalidOperationException("unreadable")
        End Get
        Set(ByVal value As String)
        End Set
    End Property
End Class

Public Class EntityUITests

    Private ReadOnly ada As New Customer With {.CustomerID = 7, .Name = "Ada", .Active = True, .Joined = New DateTime(2024, 3, 14)}

    ''' <summary>
    ''' Depth-first pre-order walk: a parent comes before its children, which keep their Controls
    ''' order, so assertions on sequence follow tree order.
    ''' </summary>
    Private Shared Function Flatten(ByVal root As Control) As List(Of Control)
        Dim all As New List(Of Control) From {root}
        For Each child As Control In root.Controls
            all.AddRange(Flatten(child))
        Next
        Return all
    End Function

    Private Shared Function Texts(ByVal root As Control) As List(Of String)
        ' Keeps only Label controls, in tree order, so names and values appear as alternating
        ' name, value pairs.
        Return Flatten(root).OfType(Of Label).Select(Function(l) l.Text).ToList()
    End Function

    ''' <summary>
    ''' Renders the control tree to a string without a hosting Page.
    ''' </summary>
    Private Shared Function Html(ByVal root As Control) As String
        Dim sw As New IO.StringWriter
        root.RenderControl(New HtmlTextWriter(sw))
        Return sw.ToString
    End Function

    <Fact>
    Public Sub DisplayPanelShowsNameAndValueLabels()
        Dim pnl As Panel = New EntityUI(Of Customer)(ada).RenderDisplayPanel()

        Assert.Equal("pnlCustomer_Display", pnl.ID)
        ' The expected date is formatted with the same ToShortDateString call, so the test holds
        ' under any current culture.
        Assert.Equal({"Name", "Ada", "Active", "True", "Joined", ada.Joined.ToShortDateString}, Texts(pnl))
    End Sub

    <Fact>
    Public Sub InputPanelHoldsTextBoxCheckBoxAndDateWithExtender()
        Dim pnl As Panel = New EntityUI(Of Customer)(ada).RenderInputPanel()
        Dim controls As List(Of Control) = Flatten(pnl)

        Assert.Equal("pnlCustomer_Input", pnl.ID)
        Assert.IsType(Of TextBox)(controls.Single(Function(c) c.ID = "ctlName"))
        Assert.IsType(Of CheckBox)(controls.Single(Function(c) c.ID = "ctlActive"))
        ' ctlJoined is a container, and the date TextBox is its direct child; the extender must
        ' point at that child's ID, not the container's.
        Dim dateBox As TextBox = controls.Single(Function(c) c.ID = "ctlJoined").Controls.OfType(Of TextBox).Single()
        Dim ext As AjaxControlToolkit.CalendarExtender = controls.OfType(Of AjaxControlToolkit.CalendarExtender).Single()
        Assert.Equal("txtDate_Joined", dateBox.ID)
        Assert.Equal(dateBox.ID, ext.TargetControlID)
        ' Tree order puts Save before Cancel, which the next test relies on when it indexes
        ' links(0) and links(1).
        Assert.Equal({"Save", "Cancel"}, controls.OfType(Of LinkButton).Select(Function(b) b.Text))
    End Sub

    <Fact>
    Public Sub SaveAndCancelLinksRaiseTheirEvents()
        Dim ui As New EntityUI(Of Customer)(ada)
        Dim raised As New List(Of String)
        AddHandler ui.InputSaved, Sub() raised.Add("saved")
        AddHandler ui.InputCancelled, Sub() raised.Add("cancelled")
        Dim links As List(Of LinkButton) = Flatten(ui.RenderInputPanel()).OfType(Of LinkButton).ToList()

        ' Calling RaisePostBackEvent directly stands in for a postback click, with no Page or
        ' request.
        CType(links(0), IPostBackEventHandler).RaisePostBackEvent("")
        CType(links(1), IPostBackEventHandler).RaisePostBackEvent("")

        Assert.Equal({"saved", "cancelled"}, raised)
    End Sub

    <Fact>
    Public Sub UIContextRendersOneLabelledInput()
        Using context As New UIContext
            Dim row As Control = context.RenderInput("Email", InputMode.SingleLineText, OuterDivCSS:="row", ControlDivCSS:="field")

            ' Html renders the row afresh on each call, so both assertions see independent output.
            Assert.StartsWith("<div class='row'><label class='EUI_Label'>Email</label><div class='field'><input", Html(row))
            Assert.EndsWith("</div></div>", Html(row))
            Assert.IsType(Of TextBox)(Flatten(row).Single(Function(c) c.ID = "ctlEmail"))
        End Using
    End Sub

    <Fact>
    Public Sub RenderListWrapsEachEntityPanelInListItems()
        Dim ui As New EntityUI(Of Customer)
        ui.List.Add(ada)
        ui.List.Add(New Customer With {.Name = "Bob"})

        Dim list As String = ui.RenderList()
        Dim plain As String = ui.RenderList(False)

        Assert.StartsWith("<ul><li><div id=""pnlCustomer_Input"">", list)
        Assert.EndsWith("</li></ul>", list)
        ' Splitting on the tag yields one more piece than there are tags, so two entities give 3
        ' pieces, counted as 2.
        Assert.Equal(2, list.Split({"<li>"}, StringSplitOptions.None).Length - 1)
        Assert.Contains(">Joined</label><div class='EUI_Control'>", list)
        Assert.DoesNotContain("PictureURL", list)
        Assert.DoesNotContain("<li>", plain)
        ' Label controls render as span elements, so two matches mean one Name label per entity in
        ' the unwrapped list.
        Assert.Equal(2, plain.Split({">Name</span>"}, StringSplitOptions.None).Length - 1)
    End Sub

    <Fact>
    Public Sub DoNotRenderListsHideOnlyTheirOwnPanel()
        Dim ui As New EntityUI(Of Customer)(ada)
        ui.DoNotRenderInDisplay.Add("Active")
        ui.DoNotRenderInInput.Add("Name")

        Dim displayTexts As List(Of String) = Texts(ui.RenderDisplayPanel())
        Assert.DoesNotContain("Active", displayTexts)
        Assert.Contains("Name", displayTexts)
        ' Gathers every control ID in the input panel, including null IDs of unnamed containers.
        Dim inputIDs As List(Of String) = Flatten(ui.RenderInputPanel()).Select(Function(c) c.ID).ToList()
        Assert.DoesNotContain("ctlName", inputIDs)
        Assert.Contains("ctlActive", inputIDs)
        ' RenderItem returns markup as a string, checked here to honour the input exclusion as
        ' well.
        Assert.DoesNotContain("ctlName", ui.RenderItem())
    End Sub

    <Fact>
    Public Sub ShouldRenderSkipsReadOnlyAndCaseSensitiveIDNames()
        Dim pnl As Panel = New EntityUI(Of Record)(New Record With {.CustomerId = "c1", .Score = 5}).RenderDisplayPanel()

        ' Score is neither String, Boolean nor DateTime, so its value shows as empty.
        Assert.Equal({"CustomerId", "c1", "Score", ""}, Texts(pnl))
    End Sub

    <Fact>
    Public Sub DisplayRenderedIsRaisedWhenReadingAValueThrows()
        Dim ui As New EntityUI(Of Faulty)
        Dim rendered As Boolean = False
        AddHandler ui.DisplayRendered, Sub() rendered = True

        ' ThrowsAny accepts any exception type; the flag is checked afterwards, so DisplayRendered
        ' must be raised even on the failing path.
        Assert.ThrowsAny(Of Exception)(Function() ui.RenderDisplayPanel())
        Assert.True(rendered)
    End Sub

End Class
