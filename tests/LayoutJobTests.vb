Imports Autodesk.AutoCAD.DatabaseServices
Imports Xunit

Public Class LayoutJobTests
    Inherits FormTest

    <Fact>
    Public Sub ImportLayouts_ListsTheTemplatesPaperLayoutsWithTheirLargestViewport()
        Start()
        ImportTemplate()
        ' Model is not among the listed layouts; only the template's paper layouts appear.
        Assert.Equal({"A3", "A4", "Deckblatt", "Zu_klein"}, Form.LB_Layouts.Items.Cast(Of String)())
        Form.LB_Layouts.SelectedItem = "A3"
        Dim a3 As BlockEditor.myLayout = Form.PG_Layout.SelectedObject
        ' A3's largest viewport is 380 x 260 on 420 x 297 paper; at VPScale 0.02 it shows 19000 x
        ' 13000 drawing units.
        Assert.Equal({380, 260, 420, 297, 0.02, 1}, {a3.Width, a3.Height, a3.PaperWidth, a3.PaperHeight, a3.VPScale, a3.PaperScale})
        Assert.Equal("mm", a3.PaperUnits)
        ' A3 is valid, since 380 <= 420 and 260 <= 297.
        Assert.True(a3.Valid)
        Assert.Equal({"Moebel", "Bemassung"}, a3.Frozen)
        Form.LB_Layouts.SelectedItem = "Zu_klein"
        ' Zu_klein's viewport is larger than its paper, so it is not valid.
        Assert.False(Form.PG_Layout.SelectedObject.Valid)
        ' Read after A4, the cover sheet takes none of A4's viewport.
        Form.LB_Layouts.SelectedItem = "Deckblatt"
        Dim cover As BlockEditor.myLayout = Form.PG_Layout.SelectedObject
        Assert.Equal({0, 0, 0}, {cover.Width, cover.Height, cover.VPScale})
        Assert.False(cover.Valid)
        Assert.Empty(cover.Frozen)
    End Sub

    <Fact>
    Public Sub ImportLayouts_WrongTypeOrMissingFile_SaysSo_AndEmptiesTheList()
        Start()
        ImportTemplate()
        ' After a good import has filled the list, a .dxf path is refused by its extension and the
        ' list is emptied rather than left as it was.
        Form.TB_LayoutsPath.Text = Template.Replace(".dwg", ".dxf")
        Assert.Equal({"Falscher Datei-Typ"}, Messages(Sub() Form.B_ImportLayouts.PerformClick()))
        Assert.Empty(Form.LB_Layouts.Items)
        ' A .dwg path to a file that does not exist gets a different message.
        Form.TB_LayoutsPath.Text = Template.Replace("Vorlage", "Fehlt")
        Assert.Equal({"Keine Layouts gefunden"}, Messages(Sub() Form.B_ImportLayouts.PerformClick()))
    End Sub

    <Fact>
    Public Sub FileBrowser_ImportsTheChosenFile()
        Start()
        ' The dialog is answered with the template's path: no message box comes up, and the path
        ' lands in the field and is imported at once.
        Assert.Empty(Messages(Sub() Form.B_FileBrowser.PerformClick(), Template))
        Assert.Equal(Template, Form.TB_LayoutsPath.Text)
        Assert.Equal({"A3", "A4", "Deckblatt", "Zu_klein"}, Form.LB_Layouts.Items.Cast(Of String)())
        ' The test assembly is an existing file but not a drawing.
        Dim notADrawing As String = GetType(FormTest).Assembly.Location
        Assert.Equal({"Falscher Datei-Typ"}, Messages(Sub() Form.B_FileBrowser.PerformClick(), notADrawing))
        Assert.Empty(Form.LB_Layouts.Items)
    End Sub

    <Fact>
    Public Sub SelectingALayout_ShowsItInTheGrid()
        Start()
        ImportTemplate()
        Form.LB_Layouts.SelectedItem = "A4"
        Assert.Equal("A4", Form.PG_Layout.SelectedObject.Name)
    End Sub

    <Fact>
    Public Sub SelectingABlock_SelectsTheSmallestValidLayoutItFits_ElseNone()
        Start()
        ImportTemplate()
        Form.LB_Blocks.SelectedItem = "Flur"
        ' Flur is 4000 x 3000, and A4's viewport shows 250 x 180 / 0.02 = 12500 x 9000. A3 would
        ' also hold it, but the smaller A4 is picked.
        Assert.Equal("A4", Form.LB_Layouts.SelectedItem)
        Form.LB_Blocks.SelectedItem = "Gang"
        ' Gang's 15000 length exceeds A4's 12500 but fits A3's 380 / 0.02 = 19000.
        Assert.Equal("A3", Form.LB_Layouts.SelectedItem)
        ' The largest carpet fits only the viewport of Zu_klein, which is larger than its paper.
        Form.LB_Blocks.SelectedIndex = 0
        Assert.Equal(20000, Carpet(Form.LB_Blocks.SelectedItem).Length)
        ' The 20000 length exceeds A3's 19000, and Zu_klein is not valid, so no layout is
        ' selected.
        Assert.Equal(-1, Form.LB_Layouts.SelectedIndex)
    End Sub

    <Fact>
    Public Sub CreateLayout_CopiesTheTemplateLayout_TurnsAndAimsItsViewportAtTheBlock()
        Start()
        ImportTemplate()
        ' Centred means the view target is the centre of the block's geometric extents, as checked
        ' below.
        Form.CB_Centered.Checked = True
        Form.LB_Blocks.SelectedItem = "Gang"
        Form.B_CreateLayout.PerformClick()
        ' The new layout is named after the carpet's key and takes A3's 420 x 297 mm paper, as in
        ' the selection test.
        Dim created As Layout = LayoutNamed("Gang")
        Assert.Equal({420, 297}, {created.PlotPaperSize.X, created.PlotPaperSize.Y})
        Assert.Equal(PlotPaperUnit.Millimeters, created.PlotPaperUnits)
        Dim vp As Viewport = Viewports("Gang").First()
        Assert.Equal(-0.5235987756 - 0.2, vp.TwistAngle, 9)
        Dim box = Carpet("Gang").BlRef.GeometricExtents
        Assert.Equal((box.MinPoint.X + box.MaxPoint.X) / 2, vp.ViewTarget.X, 6)
        Assert.Equal((box.MinPoint.Y + box.MaxPoint.Y) / 2, vp.ViewTarget.Y, 6)
        ' The viewport is locked and freezes the same layers as A3's viewport in the template.
        Assert.True(vp.Locked)
        Assert.Equal({"Moebel", "Bemassung"}, vp.GetFrozenLayers().Select(Function(id) CType(Opened(id), LayerTableRecord).Name))
        ' Creating a layout switches to it, and that switch is the last thing written to the
        ' command line.
        Assert.Equal("Gang", LayoutManager.Current.CurrentLayout)
        Assert.EndsWith("[layout] Gang", CommandLine.ToString().TrimEnd())
        ' Created again for the same carpet, it replaces the earlier layout.
        Form.B_CreateLayout.PerformClick()
        ' With overwrite as the reset settings leave it, the earlier Gang layout is replaced, and
        ' tCreatedLayouts still holds a single entry.
        Assert.Equal({"Gang", "Model"}, LayoutNames())
        Assert.Single(Form.tCreatedLayouts)
        ' A drawing without the layout fails, and the current drawing stays the working database.
        Form.TB_LayoutsPath.Text = Template.Replace("Vorlage", "Wohnung")
        Assert.Equal({"Fehler beim Erstellen des Layouts"}, Messages(Sub() Form.B_CreateLayout.PerformClick()))
        ' After the failed attempt, the working database is again the current drawing.
        Assert.Same(Drawing, HostApplicationServices.WorkingDatabase)
    End Sub

    <Fact>
    Public Sub CreateLayout_WithoutOverwrite_NumbersTakenNames()
        Start()
        ImportTemplate()
        Form.CB_Overwrite.Checked = False
        Form.LB_Blocks.SelectedItem = "Flur"
        Form.B_CreateLayout.PerformClick()
        Form.B_CreateLayout.PerformClick()
        Form.B_CreateLayout.PerformClick()
        ' Each further click takes the next free number: Flur, then Flur#001, then Flur#002.
        Assert.Equal({"Flur", "Flur#001", "Flur#002", "Model"}, LayoutNames())
    End Sub

    <Fact>
    Public Sub CreateLayout_NotCentred_PutsTheBlocksLowerLeftCornerAtTheViewports()
        Start()
        ImportTemplate()
        Form.LB_Blocks.SelectedItem = "Flur"
        Form.B_CreateLayout.PerformClick()
        ' Flur spans (1000,2000)-(5000,5000); the A4 viewport shows 250 x 180 / 0.02 = 12500 x 9000.
        Dim vp As Viewport = Viewports("Flur").Single()
        ' 7250 - 12500 / 2 = 1000 and 6500 - 9000 / 2 = 2000, so the view's lower-left corner
        ' lands on the block's lower-left corner.
        Assert.Equal(3000 + (12500 - 4000) / 2, vp.ViewTarget.X, 6)
        Assert.Equal(3500 + (9000 - 3000) / 2, vp.ViewTarget.Y, 6)
        ' A4's viewport freezes only Bemassung, unlike A3's.
        Assert.Equal({"Bemassung"}, vp.GetFrozenLayers().Select(Function(id) CType(Opened(id), LayerTableRecord).Name))
    End Sub

    <Fact>
    Public Sub CreateAllLayouts_OneLayoutPerBlock_NamesThoseThatFitNowhere()
        Start()
        ' With no layouts imported, the button only reports the problem.
        Assert.Equal({"Keine Blöcke oder Layouts gefunden"}, Messages(Sub() Form.B_CreateAllLayouts.PerformClick()))
        ImportTemplate()
        ' Item 0 is the 20000-long carpet, which fits no valid layout. The message names it, and
        ' the other carpets still get layouts.
        Dim unfit = Form.LB_Blocks.Items(0)
        Assert.Equal({"Fehler beim Erstellen der Layouts für folgende Blöcke: " & unfit}, Messages(Sub() Form.B_CreateAllLayouts.PerformClick()))
        Assert.Equal({"Flur", "Flur#001", "Gang", "Model"}, LayoutNames())
        ' Flur#001 goes on A4 paper (297 across) and Gang on A3 paper (420 across).
        Assert.Equal(297, LayoutNamed("Flur#001").PlotPaperSize.X)
        Assert.Equal(420, LayoutNamed("Gang").PlotPaperSize.X)
    End Sub

    <Fact>
    Public Sub JumpToLayout_SwitchesToTheLayoutCreatedForTheBlock()
        Start()
        ImportTemplate()
        Form.LB_Blocks.SelectedItem = "Flur"
        Form.B_JumpToLayout.PerformClick()
        ' Before any layout exists for Flur, the jump switches nothing.
        Assert.DoesNotContain("[layout]", CommandLine.ToString())
        Form.B_CreateLayout.PerformClick()
        ' Zoom switches to Model first, so the jump has to switch back.
        Form.B_Zoom.PerformClick()
        Form.B_JumpToLayout.PerformClick()
        Assert.Equal("Flur", LayoutManager.Current.CurrentLayout)
    End Sub

    <Fact>
    Public Sub Opening_WithAStoredTemplate_ImportsItsLayouts()
        ' With a template path stored, opening the form fills the path field and imports the
        ' layouts without a click.
        TORTERIO.My.MySettings.Default.SourceDWG = Template
        Start()
        Assert.Equal(Template, Form.TB_LayoutsPath.Text)
        Assert.Equal({"A3", "A4", "Deckblatt", "Zu_klein"}, Form.LB_Layouts.Items.Cast(Of String)())
    End Sub
End Class
