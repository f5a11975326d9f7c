Imports TORTERIO.TORTERIOAcadConn.TORTERIOAcConn
Imports TORTERIO.BlockEditor

Imports Autodesk.AutoCAD.ApplicationServices
Imports Autodesk.AutoCAD.DatabaseServices
Imports Autodesk.AutoCAD.EditorInput
Imports Autodesk.AutoCAD.Geometry
Imports Acad = Autodesk.AutoCAD.ApplicationServices.Application
Imports acadApp = Autodesk.AutoCAD.ApplicationServices.Application
Public Class F_DynBlock
    ''' <summary>
    ''' Blocks keyed by display key. LB_Blocks is filled in this list's sorted key order, so a list
    ''' box index is also an ElementAt index here; keep the two in the same order.
    ''' </summary>
    Public tBlockRefList As New SortedList(Of String, Carpet)
    ''' <summary>
    ''' Keys match the LB_Layouts items one to one. It is set to Nothing while a new template is
    ''' being read.
    ''' </summary>
    Private pLayoutDict As New Dictionary(Of String, myLayout)
    Public tCreatedLayouts As New Dictionary(Of String, Carpet)

    '
    'START Form and parameter handeling
    ' 

    ''' <summary>
    ''' Update the form with information layouts information and previous values for
    ''' directory and filters
    ''' </summary>
    ''' <param name="sender"></param>
    ''' <param name="e"></param>
    ''' <remarks></remarks>
    Private Sub F_DynBlock_Load(sender As Object, e As EventArgs) Handles MyBase.Load

        ' Set form title
        Me.Text = System.Reflection.Assembly.GetExecutingAssembly.GetName.Name

        ' Set initial values from settings
        Dim sourceDWG As String = My.Settings.SourceDWG
        Dim attrFilter1 As String = My.Settings.AttrFilter1
        Dim attrFilter2 As String = My.Settings.AttrFilter2
        Dim displayName As String = My.Settings.DisplayName
        Dim inLayoutPos As Boolean = My.Settings.InLayoutPos
        ' The CreateCopy setting holds the state of the overwrite checkbox, and InLayoutPos holds
        ' the centering checkbox.
        Dim overWrite As Boolean = My.Settings.CreateCopy
        Dim layerFilter As String = My.Settings.LayerFilter

        ' Layouts load at startup only if the stored path names an existing file ending in ".dwg".
        ' Otherwise the list stays empty and no message is shown.
        If Not String.IsNullOrWhiteSpace(sourceDWG) Then
            If My.Computer.FileSystem.FileExists(sourceDWG) Then
                TB_LayoutsPath.Text = sourceDWG
                ' EndsWith is case-sensitive here, so a path ending in ".DWG" is not imported.
                If sourceDWG.EndsWith(".dwg") Then
                    Dim tmpLayouts = importLayouts(sourceDWG)
                    If tmpLayouts IsNot Nothing Then
                        pLayoutDict = tmpLayouts
                        For Each element As KeyValuePair(Of String, myLayout) In tmpLayouts
                            pAppForm.LB_Layouts.Items.Add(element.Key)
                        Next
                    Else
                    End If
                End If
            End If
        End If

        If Not String.IsNullOrWhiteSpace(attrFilter1) Then
            TB_Filter1.Text = attrFilter1
        End If
        If Not String.IsNullOrWhiteSpace(attrFilter2) Then
            TB_Filter2.Text = attrFilter2
        End If
        If Not String.IsNullOrWhiteSpace(displayName) Then
            TB_DisplayName.Text = displayName
        End If
        If Not String.IsNullOrWhiteSpace(layerFilter) Then
            TB_LayerFilter.Text = layerFilter
        End If

        CB_Centered.Checked = inLayoutPos
        CB_Overwrite.Checked = overWrite
    End Sub

    ''' <summary>
    ''' Save form text to settings on Form closing
    ''' </summary>
    ''' <param name="sender"></param>
    ''' <param name="e"></param>
    ''' <remarks></remarks>
    Private Sub F_DynBlock_FormClosing(sender As Object, e As FormClosingEventArgs) Handles Me.FormClosing

        ' Save settings
        Dim sourceDWG As String = TB_LayoutsPath.Text.Trim()
        Dim attrFilter1 As String = TB_Filter1.Text.Trim()
        Dim attrFilter2 As String = TB_Filter2.Text.Trim()
        Dim displayName As String = TB_DisplayName.Text.Trim()
        Dim inLayoutPos As Boolean = CB_Centered.Checked
        Dim overWrite As Boolean = CB_Overwrite.Checked
        Dim layerFilter As String = TB_LayerFilter.Text.Trim()

        ' Empty or blank values are never written back. Clearing a field therefore keeps the old
        ' setting, and that value returns the next time the form loads.
        If Not String.IsNullOrWhiteSpace(sourceDWG) Then
            ' The template path is stored only if the file still exists at closing time.
            If My.Computer.FileSystem.FileExists(sourceDWG) Then
                My.Settings.SourceDWG = sourceDWG
            End If
        End If
        If Not String.IsNullOrWhiteSpace(attrFilter1) Then
            My.Settings.AttrFilter1 = attrFilter1
        End If
        If Not String.IsNullOrWhiteSpace(attrFilter2) Then
            My.Settings.AttrFilter2 = attrFilter2
        End If
        If Not String.IsNullOrWhiteSpace(displayName) Then
            My.Settings.DisplayName = displayName
        End If
        If Not String.IsNullOrWhiteSpace(layerFilter) Then
            My.Settings.LayerFilter = layerFilter
        End If

        My.Settings.InLayoutPos = inLayoutPos
        My.Settings.CreateCopy = overWrite

        ' Persists the settings for the next F_DynBlock_Load.
        My.Settings.Save()
    End Sub
    '
    ' END FORM PARAMETER
    '

    '
    'START BUTTON / LIST BOX EVENT HANDELERS
    ' 

    ''' <summary>
    ''' Update details if selected Layout is changed
    ''' </summary>
    ''' <param name="sender"></param>
    ''' <param name="e"></param>
    ''' <remarks></remarks>
    Private Sub LB_Layouts_SelectedIndexChanged(sender As Object, e As EventArgs) Handles LB_Layouts.SelectedIndexChanged
        ' Edge case where no selection is possible or makes sense
        Dim selectedLayout = LB_Layouts.SelectedItem
        Dim selectedString As String = ""
        If selectedLayout Is Nothing Then
            Return
        Else
            selectedString = selectedLayout.ToString()
            ' A False return means the name was not found or could not be shown.
            If formShowLayoutValues(selectedString, pLayoutDict) Then
                ' Detail window updated
            Else
                MsgBox("fehler")
            End If
        End If
    End Sub

    ''' <summary>
    ''' Import and update available layouts from selected file if import button is pressed
    ''' </summary>
    ''' <param name="sender"></param>
    ''' <param name="e"></param>
    ''' <remarks></remarks>
    Private Sub B_ImportLayouts_Click(sender As Object, e As EventArgs) Handles B_ImportLayouts.Click
        Dim layoutPath As String = TB_LayoutsPath.Text
        pLayoutDict = Nothing
        LB_Layouts.Items.Clear()

        If layoutPath.EndsWith(".dwg") Then
            ' Is DWG
            If Commands.isDebugON Then AcSendMessage("B_ImportLayouts_Click ==> (1 " & layoutPath & ")", True, False, True)
            Dim tmpLayouts = importLayouts(layoutPath)
            If tmpLayouts IsNot Nothing Then
                If Commands.isDebugON Then AcSendMessage("B_ImportLayouts_Click ==> (2 found)", True, False, True)
                pLayoutDict = tmpLayouts
                For Each element As KeyValuePair(Of String, myLayout) In tmpLayouts
                    LB_Layouts.Items.Add(element.Key)
                Next
            Else
                MsgBox("Keine Layouts gefunden")
            End If
        Else
            MsgBox("Falscher Datei-Typ")
        End If
    End Sub

    ''' <summary>
    ''' Update details and Layour selection if Block is selected
    ''' </summary>
    ''' <param name="sender"></param>
    ''' <param name="e"></param>
    ''' <remarks></remarks>
    Private Sub LB_Blocks_SelectedIndexChanged(sender As Object, e As EventArgs) Handles LB_Blocks.SelectedIndexChanged
        Dim intListIndex As Integer = LB_Blocks.SelectedIndex
        ' A cleared selection (-1) falls back to the first block.
        If intListIndex < 0 OrElse intListIndex > LB_Blocks.Items.Count - 1 Then intListIndex = 0

        Try
            Dim layout As String = ""
            If Commands.isDebugON Then AcSendMessage("LB_Blocks_SelectedIndexChanged ==> (1)", True, False, True)
            If formShowCarpetValues(intListIndex, tBlockRefList) Then
                If Commands.isDebugON Then AcSendMessage("LB_Blocks_SelectedIndexChanged ==> (2 found)", True, False, True)
                ' The best-fitting paper is only suggested when template layouts are loaded.
                If pLayoutDict IsNot Nothing AndAlso Not pLayoutDict.Count < 1 Then
                    ' fitsOnPaper returns "" when no layout fits and "NoValues" when the block
                    ' width or length is missing. Otherwise it returns a layout name from
                    ' LB_Layouts.
                    layout = fitsOnPaper(intListIndex, tBlockRefList, pLayoutDict)

                    ' With no fitting paper the layout selection is cleared, so creating a layout
                    ' for this block is skipped.
                    If layout = "" Then
                        LB_Layouts.SelectedItem = Nothing
                    ElseIf layout = "NoValues" Then
                        If Commands.isDebugON Then AcSendMessage("Blockbreite/laenge fehlt", True, False, True)
                    Else
                        If Commands.isDebugON Then AcSendMessage("LB_Blocks_SelectedIndexChanged ==> (3 '" & layout & "')", True, False, True)
                        ' Selecting the layout raises LB_Layouts_SelectedIndexChanged, which
                        ' refreshes the layout details.
                        LB_Layouts.SelectedItem = layout
                    End If
                Else
                    ' Keine Layouts ausgewählt / oder keine layouts
                End If

            Else
                MsgBox("fehler")
            End If
        Catch ex As Exception
            MsgBox("Fehler. nochmal versuchen")
        End Try
    End Sub

    ''' <summary>
    ''' Create a Layout for the selected block if Create Layout is pressed
    ''' </summary>
    ''' <param name="sender"></param>
    ''' <param name="e"></param>
    ''' <remarks></remarks>
    Private Sub B_CreateLayout_Click(sender As Object, e As EventArgs) Handles B_CreateLayout.Click

        ' Check if a block and layout are selected
        If LB_Blocks.SelectedIndex < 0 OrElse LB_Layouts.SelectedIndex < 0 Then Return

        Dim index As Integer = LB_Blocks.SelectedIndex

        If Commands.isDebugON Then AcSendMessage("B_CreateLayout_Click ==> (1 index:" & index.ToString & ")", True, False, True)

        ' Looks the block up by position, which relies on LB_Blocks having the same order as
        ' tBlockRefList.
        Dim tmpCarpet As Carpet = tBlockRefList.ElementAt(index).Value

        Dim layoutName As String
        Dim layoutString As String
        Dim tmpKey As String = LB_Blocks.SelectedItem.ToString
        If TB_LayoutsPath.TextLength > 0 AndAlso LB_Layouts.SelectedIndex >= 0 Then

            Debug.Print("B_CREATELAYOUT reached")
            layoutName = LB_Layouts.SelectedItem.ToString
            layoutString = createLayout(TB_LayoutsPath.Text, layoutName, tmpKey, tmpCarpet, True)
        Else
            layoutString = ""
        End If
        ' An empty result from createLayout counts as failure.
        If layoutString.Length <= 0 Then
            ' Prompt for error
            MsgBox("Fehler beim Erstellen des Layouts")
        Else
            If Commands.isDebugON Then AcSendMessage("B_CreateLayout_Click ==> (2 created layout)", True, False, True)
            ' Create layout success
            freezeVPLayers(layoutString, pLayoutDict(layoutName).Frozen)
        End If
    End Sub

    ''' <summary>
    ''' Create layouts for all elements in Block list if Create All Layouts is pressed
    ''' </summary>
    ''' <param name="sender"></param>
    ''' <param name="e"></param>
    ''' <remarks></remarks>
    Private Sub B_CreateAllLayouts_Click(sender As Object, e As EventArgs) Handles B_CreateAllLayouts.Click
        ' Both a block list and loaded template layouts are required.
        If LB_Blocks.Items.Count <= 0 OrElse LB_Layouts.Items.Count <= 0 Then
            MsgBox("Keine Blöcke oder Layouts gefunden")
            Return
        End If
        Dim failedBlocks As New List(Of String)
        Dim eflag As Boolean = False
        If Commands.isDebugON Then AcSendMessage("B_CreateAllLayouts_Click ==> (1)", True, False, True)
        For i As Integer = 0 To LB_Blocks.Items.Count - 1
            ' Selecting each block raises LB_Blocks_SelectedIndexChanged, which picks the
            ' best-fitting layout into LB_Layouts. That is how each block gets its paper. The
            ' event does not fire if the block is already selected, so the current layout
            ' selection is used as it stands. For a block with missing size values, the layout
            ' picked for the previous block stays selected.
            LB_Blocks.SelectedIndex = i

            Dim index As Integer = LB_Blocks.SelectedIndex
            Dim tmpCarpet As Carpet = tBlockRefList.ElementAt(index).Value

            Dim layoutString As String
            Dim layoutName As String
            Dim tmpKey As String = LB_Blocks.SelectedItem.ToString
            ' No selected layout means no paper fitted, and the block is recorded as failed.
            If TB_LayoutsPath.Text.Length > 0 AndAlso LB_Layouts.SelectedIndex >= 0 Then
                layoutName = LB_Layouts.SelectedItem.ToString
                layoutString = createLayout(TB_LayoutsPath.Text, layoutName, tmpKey, tmpCarpet, True)
            Else
                layoutString = ""
            End If

            If layoutString.Length <= 0 Then
                ' Failures are collected so one message can list every block at the end rather
                ' than stopping the loop.
                failedBlocks.Add(LB_Blocks.SelectedItem.ToString)
                eflag = True
            Else
                If Commands.isDebugON Then AcSendMessage("B_CreateAllLayouts_Click ==> (2 success: " & index.ToString & "-->" & LB_Layouts.SelectedItem.ToString & ")", True, False, True)
                ' layoutName was assigned in the branch above, because a non-empty layoutString
                ' only comes from that branch.
                freezeVPLayers(layoutString, pLayoutDict(layoutName).Frozen)
            End If
        Next
        If eflag Then
            MsgBox("Fehler beim Erstellen der Layouts für folgende Blöcke: " & String.Join(", ", failedBlocks))
        End If
        Return
    End Sub

    ''' <summary>
    ''' Refresh the current dwg name and filters when pressed
    ''' </summary>
    ''' <param name="sender"></param>
    ''' <param name="e"></param>
    ''' <remarks></remarks>
    Private Sub B_RefreshCurrent_Click(sender As Object, e As EventArgs) Handles B_RefreshCurrent.Click
        Dim tmpList As SortedList(Of String, Carpet) = Nothing
        Dim attrList As New List(Of String)
        Dim layerFilter As String

        layerFilter = TB_LayerFilter.Text

        LB_Blocks.Items.Clear()
        PG_Carpet.SelectedObject = Nothing
        ' A filter is added only when its box has text. It is not trimmed here, although it is
        ' trimmed when saved.
        If TB_Filter1.TextLength > 0 Then attrList.Add(TB_Filter1.Text)
        If TB_Filter2.TextLength > 0 Then attrList.Add(TB_Filter2.Text)
        If Commands.isDebugON Then AcSendMessage("B_RefreshCurrent_Click ==> (1)", True, False, True)
        tmpList = formUpdateCurrentDrawing(attrList, layerFilter)
        If tmpList IsNot Nothing Then
            If Commands.isDebugON Then AcSendMessage("B_RefreshCurrent_Click ==> (2 found)", True, False, True)
            ' Replaced only when a list came back, so keys and list box entries stay in the same
            ' sorted order.
            tBlockRefList = tmpList
            For Each element As KeyValuePair(Of String, Carpet) In tmpList
                LB_Blocks.Items.Add(element.Key)
            Next
        Else
        End If
    End Sub

    ''' <summary>
    ''' Handle the checkbox for showing or hiding details in the form
    ''' </summary>
    ''' <param name="sender"></param>
    ''' <param name="e"></param>
    ''' <remarks></remarks>
    Private Sub CB_Details_CheckedChanged(sender As Object, e As EventArgs) Handles CB_Details.CheckedChanged
        ' The checkbox is not three-state, so Indeterminate is handled only for completeness and
        ' hides the grids.
        If CB_Details.CheckState = CheckState.Checked Then
            PG_Carpet.Visible = True
            PG_Layout.Visible = True
        ElseIf CB_Details.CheckState = CheckState.Unchecked Then
            PG_Carpet.Visible = False
            PG_Layout.Visible = False
        ElseIf CB_Details.CheckState = CheckState.Indeterminate Then
            PG_Carpet.Visible = False
            PG_Layout.Visible = False
        End If

        ' Expanded width: 859 + 198 + 22 = 1079. Collapsed width: 647 + 82 + 18 = 747, which
        ' equals the form's minimum width.
        If PG_Layout.Visible Then
            Me.Width = PG_Layout.Location.X + PG_Layout.Width + 22
        Else
            Me.Width = B_ImportLayouts.Location.X + B_ImportLayouts.Width + 18
        End If

    End Sub

    ''' <summary>
    ''' Handle the button for filebrowswer opening
    ''' </summary>
    ''' <param name="sender"></param>
    ''' <param name="e"></param>
    ''' <remarks></remarks>
    Private Sub B_FileBrowser_Click(sender As Object, e As EventArgs) Handles B_FileBrowser.Click
        ' Check if the directory exists if a path has already been specified
        Dim initialDir As String = "c:\"

        Dim path As String = ""
        If Not String.IsNullOrWhiteSpace(TB_LayoutsPath.Text) Then
            ' Only the folder part of the current template path is used as the dialog's start
            ' folder.
            path = System.IO.Path.GetDirectoryName(TB_LayoutsPath.Text)
        End If
        ' An empty path is reported as not existing, so the dialog then starts at "c:\".
        Dim directoryExist As Boolean = My.Computer.FileSystem.DirectoryExists(path)

        If directoryExist Then
            initialDir = path
        End If

        Dim fileDialog As New OpenFileDialog() With {
                .Filter = "DWG Dateien (*.dwg)|*.dwg|Alle Dateien (*.*)|*.*",
                .FilterIndex = 1,
                .InitialDirectory = initialDir,
                .Multiselect = False
            }

        ' Show the dialog and check if the user selected a file
        If fileDialog.ShowDialog() = DialogResult.OK Then
            ' The user selected a file, so set it as the text of the text box
            TB_LayoutsPath.Text = fileDialog.FileName
            '
            ' Same function as reimporting via the input path
            '
            Dim layoutPath As String = TB_LayoutsPath.Text
            ' Same steps as B_ImportLayouts_Click. Keep the two in step.
            pLayoutDict = Nothing
            LB_Layouts.Items.Clear()

            If layoutPath.EndsWith(".dwg") Then
                ' Is DWG
                Dim tmpLayouts = importLayouts(layoutPath)
                If tmpLayouts IsNot Nothing Then
                    pLayoutDict = tmpLayouts
                    For Each element As KeyValuePair(Of String, myLayout) In tmpLayouts
                        LB_Layouts.Items.Add(element.Key)
                    Next
                Else
                    MsgBox("Keine Layouts gefunden")
                End If
            Else
                MsgBox("Falscher Datei-Typ")
            End If
        End If
    End Sub

    ''' <summary>
    ''' Handle zoom button and zoom to selected element
    ''' </summary>
    ''' <param name="sender"></param>
    ''' <param name="e"></param>
    ''' <remarks></remarks>
    Private Sub B_Zoom_Click(sender As Object, e As EventArgs) Handles B_Zoom.Click
        If LB_Blocks.SelectedIndex >= 0 Then
            If Commands.isDebugON Then AcSendMessage("B_Zoom_Click ==> (1)", True, False, True)
            ' Looks the block up by key. The list box items are the tBlockRefList keys, so this
            ' matches the positional lookup used when creating layouts.
            Dim tmpCarpet As Carpet = tBlockRefList(LB_Blocks.SelectedItem.ToString)
            If zoomToObject(tmpCarpet) Then
                If Commands.isDebugON Then AcSendMessage("B_Zoom_Click ==> (2 found)", True, False, True)
            Else
                MsgBox("Fehler beim Zoomen")
            End If
        Else
        End If
    End Sub

    ''' <summary>
    ''' Handle jump to layout if there is a layout assigned to the selected element
    ''' </summary>
    ''' <param name="sender"></param>
    ''' <param name="e"></param>
    ''' <remarks></remarks>
    Private Sub B_JumpToLayout_Click(sender As Object, e As EventArgs) Handles B_JumpToLayout.Click
        If LB_Blocks.SelectedIndex >= 0 Then
            If Commands.isDebugON Then AcSendMessage("B_JumpToLayout_Click ==> (1)", True, False, True)
            Dim cName As String = LB_Blocks.SelectedItem.ToString
            Dim tmpCarpet As Carpet = tBlockRefList(cName)
            ' A False return means no layout has been created for this block yet, and nothing is
            ' shown.
            If redirectLayout(tmpCarpet) Then
                If Commands.isDebugON Then AcSendMessage("B_JumpToLayout_Click ==> (2)", True, False, True)
            End If
        End If
    End Sub

    '
    'END Button / LIST BOX EVENT HANDELERS
    '
End Class
