Imports System.IO
Imports Xunit

Public Class BlockJobTests
    Inherits FormTest

    <Fact>
    Public Sub LorviTec_ThrowsTheExpiryMessage_WhichTheHostPrints()
        ' Called directly, the command throws the expiry exception to its caller. The rest of the
        ' test runs the same command through the host, whose catch writes the inner message to the
        ' console, which the FormTest constructor redirected to CommandLine.
        Dim expired = Assert.Throws(Of Exception)(Sub() Commands.LorviTec())
        Assert.StartsWith("Testversion abgelaufen", expired.Message)
        ' One line, then end of input: the host runs the command, its next ReadLine gives Nothing,
        ' and Main returns. The lower-case name still matches, because the host's command table
        ' ignores case.
        Console.SetIn(New StringReader("lorvitec" & vbLf))
        AcadStandIn.Host.Main({Path.Combine(Samples, "Wohnung.dwg"), GetType(Commands).Assembly.Location})
        Assert.Contains(expired.Message, CommandLine.ToString())
    End Sub

    <Fact>
    Public Sub ActivateDebug_HandlersWriteDebugLinesToTheCommandLine()
        Start()
        Form.B_RefreshCurrent.PerformClick()
        ' Before the switch, the click writes nothing about its handler.
        Assert.DoesNotContain("B_RefreshCurrent_Click", CommandLine.ToString())
        Commands.LorviTec_ActivateDebug()
        Form.B_RefreshCurrent.PerformClick()
        ' The debug switch is shared state, so FormTest.Dispose resets Commands.isDebugON after
        ' every test.
        Assert.Contains(vbLf & "B_RefreshCurrent_Click ==> (1)" & vbLf, CommandLine.ToString())
    End Sub

    <Fact>
    Public Sub Main_ListsCarpetsByDisplayNameWithSizeColourAndUnits()
        Start()
        Assert.Equal("Wohnung.dwg", Form.TB_Current.Text)
        Dim keys = Form.LB_Blocks.Items.Cast(Of String)().ToList()
        ' Three carpets carry a NAME value and one does not, which gives four keys.
        Assert.Equal(4, keys.Count)
        ' Intersect keeps the order of keys, so this also checks that the three named keys appear
        ' in the list in this order.
        Assert.Equal({"Flur", "Flur#001", "Gang"}, keys.Intersect({"Flur", "Flur#001", "Gang"}))
        Assert.Equal("Rot", Carpet("Flur").Color)
        Assert.Equal("Blau", Carpet("Flur#001").Color)
        ' Flur#001 is turned and scaled, Gang turned and dynamic: both measured along their own axes.
        Assert.Equal(4000, Carpet("Flur#001").Length, 6)
        Assert.Equal(3000, Carpet("Flur#001").Width, 6)
        ' Gang is compared to four places only, two fewer than Flur#001.
        Assert.Equal(15000, Carpet("Gang").Length, 4)
        Assert.Equal(2000, Carpet("Gang").Width, 4)
        Assert.Equal("mm", Carpet("Gang").Units)
        ' The carpet without a NAME value is keyed by its own ID, as the next assertion checks.
        Dim unnamed = keys.Except({"Flur", "Flur#001", "Gang"}).Single()
        Assert.Equal(Carpet(unnamed).ID, unnamed)
        Assert.Equal(20000, Carpet(unnamed).Length, 6)
    End Sub

    <Fact>
    Public Sub Main_WithPickedHandles_ListsOnlyThoseBlocks()
        Start()
        ' Handles are typed separated by a space. The first form is closed so that Start can open
        ' a new one with these picks.
        Dim picks = Carpet("Flur").Handle.ToString() & " " & Carpet("Gang").Handle.ToString()
        Form.Close()
        Start(picks)
        ' The selection prompt's text reaches the captured command line.
        Assert.Contains("Add Block: ", CommandLine.ToString())
        Assert.Equal({"Flur", "Gang"}, Form.LB_Blocks.Items.Cast(Of String)())
    End Sub

    <Fact>
    Public Sub DisplayName_FieldBeforeSetting_ElseUnbekannt()
        ' An empty display name overrides the NAME that the FormTest constructor stored, so every
        ' key falls back to the carpet's numeric ID.
        TORTERIO.My.MySettings.Default.DisplayName = ""
        Start()
        Assert.All(Form.LB_Blocks.Items.Cast(Of String)(), Sub(key) Assert.True(IsNumeric(key)))
        Form.TB_DisplayName.Text = "FARBE"
        ' The text field wins over the setting, and the refreshed list is keyed by the FARBE
        ' value, in alphabetical order.
        Form.B_RefreshCurrent.PerformClick()
        Assert.Equal({"Blau", "Grau", "Gruen", "Rot"}, Form.LB_Blocks.Items.Cast(Of String)())
    End Sub

    <Fact>
    Public Sub RefreshCurrent_FiltersByLayerWildcardAndAttributeTags()
        Start()
        ' The lower-case pattern still matches the layer holding three of the four carpets, so the
        ' match ignores case; Gang lies on another layer.
        Form.TB_LayerFilter.Text = "tepp*"
        Form.B_RefreshCurrent.PerformClick()
        Assert.Equal(3, Form.LB_Blocks.Items.Count)
        Assert.DoesNotContain("Gang", Form.LB_Blocks.Items.Cast(Of String)())
        ' Once the ART tag is required, only Flur passes.
        Form.TB_Filter1.Text = "ART"
        Form.B_RefreshCurrent.PerformClick()
        Assert.Equal({"Flur"}, Form.LB_Blocks.Items.Cast(Of String)())
        ' Flur's attributes come as FARBE, ART; the tags given the other way round.
        Form.TB_Filter2.Text = "FARBE"
        Form.B_RefreshCurrent.PerformClick()
        Assert.Equal({"Flur"}, Form.LB_Blocks.Items.Cast(Of String)())
        Form.TB_Filter1.Text = "NAME"
        Form.TB_Filter2.Text = "FARBE"
        ' The ? stands for exactly one character; of the carpets with NAME and FARBE, only Gang
        ' lies on a matching layer.
        Form.TB_LayerFilter.Text = "?ang"
        Form.B_RefreshCurrent.PerformClick()
        Assert.Equal({"Gang"}, Form.LB_Blocks.Items.Cast(Of String)())
        ' No carpet's layer matches this pattern, so the list is emptied.
        Form.TB_LayerFilter.Text = "Moebel"
        Form.B_RefreshCurrent.PerformClick()
        Assert.Empty(Form.LB_Blocks.Items)
    End Sub

    <Fact>
    Public Sub SelectingABlock_ShowsItsCarpetInTheGrid()
        Start()
        Form.LB_Blocks.SelectedItem = "Gang"
        ' The test uses Same, not Equal: the grid shows the very Carpet object held in
        ' tBlockRefList.
        Assert.Same(Carpet("Gang"), Form.PG_Carpet.SelectedObject)
    End Sub

    <Fact>
    Public Sub Zoom_SwitchesToModel_ViewsTheBlockAtTenSeventhsAndHighlightsIt()
        Start()
        Form.LB_Blocks.SelectedItem = "Flur"
        Form.B_Zoom.PerformClick()
        ' Flur spans (1000,2000)-(5000,5000), so the centre is (3000,3500) and the size is its
        ' 4000 length times 10/7 = 5714.2857. CR is stripped so that the two lines match whatever
        ' line ending the console writes.
        Assert.Contains("[layout] Model" & vbLf & "[view] centre (3000,3500) size 5714.2857", CommandLine.ToString().Replace(vbCr, ""))
        Assert.Contains("[highlight] " & Carpet("Flur").Handle.ToString(), CommandLine.ToString())
        Form.LB_Blocks.SelectedItem = "Flur#001"
        ' Flur#001 is turned and scaled, and its handle is highlighted as well.
        Form.B_Zoom.PerformClick()
        Assert.Contains("[highlight] " & Carpet("Flur#001").Handle.ToString(), CommandLine.ToString())
    End Sub

    <Fact>
    Public Sub Details_ShowsOrHidesBothGridsAndSetsTheWidth()
        Start()
        Form.CB_Details.Checked = True
        Assert.True(Form.PG_Carpet.Visible AndAlso Form.PG_Layout.Visible)
        ' With details shown, the form reaches 22 pixels past the layout grid.
        Assert.Equal(Form.PG_Layout.Right + 22, Form.Width)
        Form.CB_Details.Checked = False
        Assert.False(Form.PG_Carpet.Visible OrElse Form.PG_Layout.Visible)
        ' With details hidden, the form reaches 18 pixels past the import button.
        Assert.Equal(Form.B_ImportLayouts.Right + 18, Form.Width)
    End Sub

    <Fact>
    Public Sub Closing_SavesFieldsAndCheckBoxes_TheNextFormRestoresThem()
        Start()
        Form.TB_Filter1.Text = "FARBE"
        Form.TB_Filter2.Text = "ART"
        Form.TB_DisplayName.Text = "FARBE"
        Form.TB_LayerFilter.Text = "Tepp*"
        Form.CB_Centered.Checked = True
        Form.CB_Overwrite.Checked = False
        ' Closing stores the four fields and both check boxes in the settings.
        Form.Close()
        ' The constructor reset the settings only once for this test, so the second form starts
        ' from what the close saved.
        Start()
        Assert.Equal({"FARBE", "ART", "FARBE", "Tepp*"}, {Form.TB_Filter1.Text, Form.TB_Filter2.Text, Form.TB_DisplayName.Text, Form.TB_LayerFilter.Text})
        Assert.True(Form.CB_Centered.Checked)
        Assert.False(Form.CB_Overwrite.Checked)
        ' Main took the stored attribute filters and display name.
        Assert.Equal({"Rot"}, Form.LB_Blocks.Items.Cast(Of String)())
    End Sub
End Class
