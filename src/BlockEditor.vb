' Collects block references from the model space of the active drawing into a sorted list of
' Carpet records and shows them in the shared modeless form held in pAppForm. Each carpet is
' measured from an unrotated copy of its reference and is keyed by a label attribute. Layouts read
' from a separate DWG become myLayout records, each describing the largest floating viewport.
' fitsOnPaper chooses the valid layout whose viewport leaves the least spare area around a carpet
' at the viewport scale. createLayout copies a template layout and its entities into the drawing,
' then twists and aims every floating viewport at the carpet. Main has to run first because most
' shared methods read the form directly, and each method that touches the active drawing locks the
' document and opens and disposes its own transaction.
Imports System.IO
Imports System.IO.Path
Imports Autodesk.AutoCAD.ApplicationServices
Imports Autodesk.AutoCAD.ApplicationServices.Application

Imports System.ComponentModel
Imports Autodesk.AutoCAD.Runtime
Imports Autodesk.AutoCAD.DatabaseServices
Imports Autodesk.AutoCAD.EditorInput
Imports Autodesk.AutoCAD.Geometry
Imports TORTERIO.TORTERIOAcadConn
''' <summary>
''' Main and selectBlock are instance methods. Every other method is Shared and reaches the user
''' interface only through pAppForm, so it expects Main to have created the form already.
''' </summary>
Public Class BlockEditor
    ''' <summary>
    ''' The one form instance is shared by all callers. Main creates it again whenever it is Nothing
    ''' or has been disposed. formShowCarpetValues, generateCarpetList, formUpdateCurrentDrawing,
    ''' createLayout and redirectLayout all dereference it without checking it first.
    ''' </summary>
    Public Shared pAppForm As F_DynBlock = Nothing


    ''' <summary>
    ''' Lets the user pick carpet blocks and falls back to every block reference in model space when
    ''' the prompt does not end with OK. It then builds the carpet list and loads it into the form's
    ''' list box. The form is created before the list is built, because generateCarpetList reads the
    ''' label tag from the form's text box.
    ''' </summary>
    Public Sub Main()
        Dim List As SortedList(Of String, Carpet) = Nothing
        '//Erstelle neue Liste
        Dim selResult As PromptSelectionResult = selectBlock()
        Dim acDoc As Document = Autodesk.AutoCAD.ApplicationServices.Core.Application.DocumentManager.MdiActiveDocument
        Dim DocLock As DocumentLock = Nothing
        Dim acCurDb As Database = acDoc.Database

        ' Cancelling the prompt or ending it with an empty selection gives a status other than OK,
        ' and that triggers the select-all fallback. If the drawing has no block references at
        ' all, the fallback is not OK either, and the list stays empty.
        If selResult.Status <> PromptStatus.OK Then
            ' Uses the same two conditions as selectBlock, which a selection filter joins with
            ' AND. INSERT as the entity type matches block references, and the layout name Model
            ' keeps only objects in model space.
            Dim tTv(0 To 1) As TypedValue
            tTv(0) = New TypedValue(DxfCode.Start, "INSERT")
            tTv(1) = New TypedValue(DxfCode.LayoutName, "Model")

            Dim selectionfilter As New SelectionFilter(tTv)
            selResult = acDoc.Editor.SelectAll(selectionfilter)
        End If
        '//Erstelle neue Liste
        List = New SortedList(Of String, Carpet)
        Dim trAct As Autodesk.AutoCAD.DatabaseServices.Transaction = Nothing
        ' Both the document lock and the transaction are released in Finally, in reverse order.
        ' The lock is needed because this code also runs from the modeless form, outside any
        ' command context.
        Try
            '//object lock:
            DocLock = acDoc.LockDocument()
            '//create transaction manager
            trAct = acCurDb.TransactionManager.StartTransaction()
            '//show search form
            If pAppForm Is Nothing OrElse pAppForm.IsDisposed = True Then
                pAppForm = New F_DynBlock()
            End If
            ' Holds 0, 1 or 2 tag names, because empty settings are skipped. generateCarpetList
            ' keeps only blocks that carry every one of these tags.
            Dim extra_Attributes As List(Of String) = New List(Of String)
            If My.Settings.AttrFilter1.Length > 0 Then
                extra_Attributes.Add(My.Settings.AttrFilter1)
            End If
            If My.Settings.AttrFilter2.Length > 0 Then
                extra_Attributes.Add(My.Settings.AttrFilter2)
            End If

            '//generate list
            If selResult.Status = PromptStatus.OK Then
                ' If generateCarpetList hits an error it returns Nothing. In that case the Count
                ' test below throws, and the Catch shows that message to the user.
                List = generateCarpetList(selResult, trAct, extra_Attributes)
                'Start Form
            End If

            ' The form is shown only once. BringToFront raises it when it is already open behind
            ' the drawing.
            If Not pAppForm.Visible Then
                ShowModelessDialog(pAppForm)
            End If
            pAppForm.BringToFront()

            '//fill list
            pAppForm.LB_Blocks.Items.Clear()
            If List.Count > 0 Then
                ' Keys are added in SortedList order, so a list box index equals the SortedList
                ' index. formShowCarpetValues and fitsOnPaper rely on this when they call
                ' ElementAt(Index).
                For Each block As KeyValuePair(Of String, Carpet) In List
                    pAppForm.LB_Blocks.Items.Add(block.Key)
                Next
                '//set public list
                pAppForm.tBlockRefList = List
            End If
            '//put filename to form
            pAppForm.TB_Current.Text = Path.GetFileName(acDoc.Name)
            ' Nothing was written, so the commit only ends the transaction. The carpets still hold
            ' the reference objects that were opened here.
            trAct.Commit()
        Catch ex As System.Exception
            MsgBox(ex.Message)
            Debug.Print("Error: " & ex.Message)
        Finally
            '//dispose:
            If Not trAct Is Nothing Then
                trAct.Dispose()
                trAct = Nothing
            End If
            If Not DocLock Is Nothing Then
                DocLock.Dispose()
                DocLock = Nothing
            End If
        End Try
    End Sub
    ''' <summary>
    ''' Shows the carpet at a list position in the property grid. The position is the list box
    ''' index, which matches the SortedList order. An index outside the list throws inside the Try,
    ''' and the method returns False with the grid left empty.
    ''' </summary>
    Public Shared Function formShowCarpetValues(Index As Integer, List As SortedList(Of String, Carpet)) As Boolean
        Dim val As Boolean = True
        ' The grid is cleared before the lookup, so a failed lookup shows nothing instead of the
        ' previous carpet. This line runs before the Try, so pAppForm must already exist.
        pAppForm.PG_Carpet.SelectedObject = Nothing
        Try
            If List Is Nothing Then
                MsgBox("'CarpetList' existiert nicht")
                val = False
            Else
                ' ElementAt walks the sorted list by position. With keys A, B and C, index 2 gives
                ' the carpet stored under C.
                Dim CurrentCarpet = List.ElementAt(Index).Value
                pAppForm.PG_Carpet.SelectedObject = CurrentCarpet
            End If
        Catch ex As System.Exception
            Debug.Print("Fehler: " & ex.Message)
            val = False
        End Try
        Return val
    End Function
    ''' <summary>
    ''' Shows one myLayout in the layout grid. A name that is not in the dictionary throws
    ''' KeyNotFoundException, which is caught, and False is returned. Unlike the carpet grid, this
    ''' grid is not cleared first, so it keeps showing the previous layout.
    ''' </summary>
    Public Shared Function formShowLayoutValues(LayoutName As String, LayoutDict As Dictionary(Of String, myLayout)) As Boolean
        Dim val As Boolean = True
        Try
            '//Lese Layoutdict
            If LayoutDict Is Nothing Then
                MsgBox("Keine layout liste")
                val = False
            Else
                'Lese values aus dict
                Dim CurrentLayout As myLayout = LayoutDict(LayoutName)
                pAppForm.PG_Layout.SelectedObject = CurrentLayout
            End If
        Catch ex As System.Exception
            Debug.Print("Error: " & ex.Message)
            val = False
        End Try
        Return val
    End Function
    ''' <summary>
    ''' Prompts for an interactive selection, using the same model space INSERT filter as the
    ''' fallback in Main. The result is returned unchecked, so the caller must test its Status for
    ''' cancel or error.
    ''' </summary>
    Public Function selectBlock() As PromptSelectionResult
        Dim selresult As PromptSelectionResult = Nothing
        ' Setup
        Dim acDoc As Document = Core.Application.DocumentManager.MdiActiveDocument

        Dim pmptSelOpts As New PromptSelectionOptions()
        pmptSelOpts.MessageForAdding = "Add Block"
        pmptSelOpts.MessageForRemoval = "Remove Block"
        ' Create and assign result of the filter
        Dim tTv(0 To 1) As TypedValue
        tTv(0) = New TypedValue(DxfCode.Start, "INSERT")
        tTv(1) = New TypedValue(DxfCode.LayoutName, "Model")

        Dim sFilter As New SelectionFilter(tTv)
        ' Objects that do not match the filter cannot be added to the selection.
        selresult = acDoc.Editor.GetSelection(pmptSelOpts, sFilter)

        Return selresult
    End Function

    ' Elemente der Selektion ermitteln und in Liste übertragen
    Public Shared Function generateCarpetList(ByVal Selection As PromptSelectionResult, ByVal TrAct As Autodesk.AutoCAD.DatabaseServices.Transaction, Optional ByVal FilterList As List(Of String) = Nothing) As SortedList(Of String, Carpet)
        Dim List As SortedList(Of String, Carpet) = Nothing
        List = New SortedList(Of String, Carpet)
        Try

            ' Loop through selected Items
            Dim ObjIDs As ObjectId() = Selection.Value.GetObjectIds()
            For Each Obj As ObjectId In ObjIDs
                If Obj.IsValid AndAlso Not Obj.IsErased Then
                    ' Read mode is enough, because nothing on the reference is changed. The real
                    ' reference is only stored in the Carpet.
                    Dim BlRef As BlockReference = TryCast(TrAct.GetObject(Obj, OpenMode.ForRead), BlockReference)
                    Dim Length As Double = 0.0
                    Dim Width As Double = 0.0
                    Dim Color As String = ""
                    Dim Name As String = ""
                    Dim CurrentInsUnit As String = ""
                    '//bevor Ma.ss ermittel wird, muss die Einheiten bekannt sein
                    Select Case BlRef.Database.Insunits
                        Case UnitsValue.Millimeters
                            CurrentInsUnit = "mm"
                        Case UnitsValue.Centimeters
                            CurrentInsUnit = "cm"
                        Case UnitsValue.Meters
                            CurrentInsUnit = "m"
                        Case UnitsValue.Undefined
                            CurrentInsUnit = ""
                        Case UnitsValue.Feet
                            CurrentInsUnit = "ft"
                        Case UnitsValue.Inches
                            CurrentInsUnit = "inch"
                        Case Else
                            CurrentInsUnit = ""
                    End Select


                    If Not BlRef Is Nothing Then
                        Dim BlockName As String = BlRef.Name
                        ' Applying the inverse of BlockTransform to the clone leaves it with an
                        ' identity transform, which removes insertion point, rotation and scale.
                        ' Length and Width are therefore measured in block definition units. A
                        ' block inserted at scale 2 measures the same as one inserted at scale 1.
                        Dim BlockRef As BlockReference = BlRef.Clone
                        '//entferne rotation and transformation
                        BlockRef.TransformBy(BlockRef.BlockTransform.Inverse)
                        '//Rotation dynamischer block
                        If BlRef.IsDynamicBlock = True Then
                            Dim DynProps As DynamicBlockReferencePropertyCollection = BlRef.DynamicBlockReferencePropertyCollection
                            For Each Prop As DynamicBlockReferenceProperty In DynProps
                                If Prop.UnitsType = DynamicBlockReferencePropertyUnitsType.Angular Then
                                    ' Only the first angular dynamic property counts. Its value is
                                    ' negated and set as the clone's rotation, which turns the
                                    ' block's internal rotation parameter back before the extents
                                    ' are taken. For example, a property value of 0.5 gives a
                                    ' rotation of -0.5.
                                    BlockRef.Rotation = -Val(Prop.Value)
                                    Exit For '//1 rotation parameter is enough
                                End If
                            Next
                        End If
                        '//Get extends
                        Dim BlockExt As Extents3d = myTools.getExtents(BlockRef)
                        ' Length is the X span and Width is the Y span of the returned extents.
                        ' Extents from (0,0) to (4000,3000) give Length 4000 and Width 3000.
                        Length = BlockExt.MaxPoint.X - BlockExt.MinPoint.X
                        Width = BlockExt.MaxPoint.Y - BlockExt.MinPoint.Y
                        ' The clone belongs to no database, so it is disposed here.
                        BlockRef.Dispose()
                        ' Rounding to 6 decimals removes floating point noise, so 3999.9999999997
                        ' is stored as 4000.
                        Length = Math.Round(Length, 6)
                        Width = Math.Round(Width, 6)
                        If Length > 0 AndAlso Width > 0 Then
                            '//Größe: L x W
                        End If
                        ' FilterOK is cleared only when filter tags are given, and it becomes True
                        ' again only once every tag has been matched. A block without attributes
                        ' therefore fails any non-empty filter.
                        Dim FilterOK As Boolean = True '//alle Filter müssen 'true' erfüllen, sonst Object nicht dem Dict hinzufügen
                        If Not FilterList Is Nothing AndAlso FilterList.Count > 0 Then
                            FilterOK = False
                        End If

                        '//Welcher attribut Wert wird für Label gebraucht?
                        Dim TagWert As String = Nothing
                        If pAppForm.TB_DisplayName.Text.Length > 0 Then
                            TagWert = pAppForm.TB_DisplayName.Text
                        ElseIf My.Settings.DisplayName.Length > 0 Then
                            '//gespeicherter eigenschaft oder anlagen Hinweis
                            TagWert = My.Settings.DisplayName
                        Else
                            TagWert = "Unbekannt" '//Anlagen Hinweis
                        End If
                        '//Zusatz Attribute
                        Dim FilterAttributes As List(Of String) = New List(Of String)
                        If Not FilterList Is Nothing Then
                            For Each Fa As String In FilterList
                                FilterAttributes.Add(Fa)
                            Next
                        End If
                        ' TagName is not reset between attributes. When an attribute matches no
                        ' filter, Remove is called with an earlier value, which is no longer in
                        ' the list, so nothing changes.
                        Dim TagName As String = ""
                        If Not BlRef.AttributeCollection Is Nothing Then
                            For Each AttributeReferenceId As ObjectId In BlRef.AttributeCollection
                                If AttributeReferenceId.IsValid AndAlso Not AttributeReferenceId.IsErased Then
                                    Dim AttRef As AttributeReference = TrAct.GetObject(AttributeReferenceId, OpenMode.ForRead)
                                    ' The tag is compared case-insensitively. If several
                                    ' attributes are tagged FARBE, the last one read sets the
                                    ' color.
                                    If AttRef.Tag.ToUpper() = "FARBE" Then
                                        Color = AttRef.TextString '//herausfinden schreibweise "Farbe"
                                    End If
                                    ' When no attribute carries the label tag, Name stays empty,
                                    ' and the carpet is keyed by its id text instead.
                                    If AttRef.Tag.ToUpper() = TagWert.ToUpper Then
                                        Name = AttRef.TextString
                                    End If

                                    '//Zusatz Attribute checken
                                    If Not FilterAttributes Is Nothing AndAlso FilterAttributes.Count > 0 Then
                                        ' Only the tag is compared, never the attribute value.
                                        ' A found tag is removed; a block passes once every filter
                                        ' tag is found among its attributes, in any order.
                                        For Each FilterAttr As String In FilterAttributes
                                            '//Ist der Wert für das Attribut leer?
                                            If AttRef.Tag.ToUpper = FilterAttr.ToUpper Then
                                                ' The filter's own spelling is stored because
                                                ' List.Remove compares strings by exact case.
                                                ' Storing the attribute's tag could fail to remove a
                                                ' differently cased entry.
                                                TagName = FilterAttr
                                                Exit For
                                            End If
                                        Next
                                        FilterAttributes.Remove(TagName)
                                        ' This is recalculated after every attribute. With filters
                                        ' RAUM and NR and attributes RAUM, FARBE and NR, the
                                        ' remaining count goes 1, 1, 0, so the block passes after
                                        ' the last one. A tag listed twice in the filter needs two
                                        ' attributes with that tag.
                                        FilterOK = FilterAttributes.Count = 0
                                    End If
                                End If
                            Next
                        End If

                        ' The Carpet is built before the checks below, so it is simply dropped
                        ' when the block fails the filter or the key is taken.
                        Dim CurrentCarpet As New Carpet(BlRef, Length, Width, Color, Name, CurrentInsUnit)
                        ' Only entries stored under their id text, by the unnamed fallback below,
                        ' can match here. Named entries are keyed by their label.
                        If List.ContainsKey(Obj.OldId.ToString()) Then
                            Debug.Print("Key existiert schon ...")
                        Else
                            If FilterOK = True Then
                                '//Wenn kein Name zugewiesen, dann nimm handle als name
                                If Not Name Is Nothing AndAlso Name.Length > 0 Then
                                    ' The first block with a given label keeps the plain name, and
                                    ' later ones get suffixes. With Raum and Raum#001 taken, n
                                    ' stops at 2 and the key becomes Raum#002, because Format(n,
                                    ' "#000") pads to three digits. When all suffixes up to 999
                                    ' are taken, the block is left out.
                                    If List.ContainsKey(Name) Then
                                        '//Check ob value nummern hat und erhöhe wert
                                        Dim n As Integer = 1
                                        While List.ContainsKey(Name & "#" & Format(n, "#000"))
                                            n += 1
                                            If n >= 1000 Then
                                                Exit While
                                            End If
                                        End While
                                        If n < 1000 Then
                                            List.Add(Name & "#" & Format(n, "#000"), CurrentCarpet)
                                        End If
                                    Else
                                        List.Add(Name, CurrentCarpet)
                                    End If
                                Else



                                    ' Keys are the OldId value as text, so they sort as text
                                    ' within the SortedList order.
                                    List.Add(Obj.OldId.ToString(), CurrentCarpet)
                                End If
                            End If


                        End If
                    End If
                End If
            Next
        Catch ex As System.Exception
            Debug.Print("error: " & ex.Message)
            List = Nothing
        End Try

        Return List

    End Function
    '//Import Layouts
    Public Shared Function importLayouts(tPath As String) As Dictionary(Of String, myLayout)
        Dim ImportDB As Database = Nothing
        Dim ImportedLayouts As Dictionary(Of String, myLayout) = Nothing
        If Not tPath Is Nothing AndAlso tPath.Length > 0 Then
            Try
                '//Script: Printvorgang ist durch CTB dateiendung anhalten.
                '//Daher wird dem Nutzer nur erlaubt *.DWG Dateien zu öffnen
                ImportDB = returnDWGDB(tPath)
                ImportedLayouts = readLayouts(ImportDB)

            Catch ex As System.Exception
                Debug.Print("import Layouts fehler: " & ex.Message)
                ImportedLayouts = Nothing
            Finally
                If Not ImportDB Is Nothing Then
                    ' CloseInput(True) finishes reading and closes the file before Dispose
                    ' releases the database.
                    ImportDB.CloseInput(True)
                    ImportDB.Dispose()
                    ImportDB = Nothing
                End If
            End Try

        Else
            ImportedLayouts = Nothing
        End If
        Return ImportedLayouts
    End Function

    ''' <summary>
    ''' Reads the file into a new database, letting others read the file at the same time, without
    ''' code page conversion and with an empty password. When reading fails the database is disposed
    ''' and the error is rethrown to the caller. On success the caller owns the returned database.
    ''' </summary>
    Public Shared Function returnDWGDB(Path As String) As Database
        Dim tDB As Database = New Database
        Try
            tDB.ReadDwgFile(Path, FileShare.Read, False, "")
        Catch
            tDB.Dispose()
            Throw
        End Try
        Return tDB
    End Function

    '//Lese Layouts der Datenbank
    Public Shared Function readLayouts(DB As Database) As Dictionary(Of String, myLayout)
        Dim TrAct As Autodesk.AutoCAD.DatabaseServices.Transaction = Nothing
        Dim LayoutDict As DBDictionary
        Dim LayoutId As ObjectId
        Dim tLayout As Layout
        Dim Layouts As Dictionary(Of String, myLayout) = New Dictionary(Of String, myLayout)
        Dim VpWidth As Double
        Dim VpHeight As Double
        Dim VpScale As Double
        Dim VpId As ObjectId
        Try
            TrAct = DB.TransactionManager.StartTransaction()
            LayoutDict = TryCast(TrAct.GetObject(DB.LayoutDictionaryId, OpenMode.ForRead), DBDictionary)
            ' This sets the session-wide PLOTOFFSET system variable on every call. It changes the
            ' application's state, not the database being read.
            Core.Application.SetSystemVariable("PLOTOFFSET", 1)
            For Each Entry As DBDictionaryEntry In LayoutDict
                LayoutId = Entry.Value
                tLayout = TryCast(TrAct.GetObject(LayoutId, OpenMode.ForRead), Layout)
                Dim LayoutName As String = tLayout.LayoutName
                ' The comparison is case-sensitive. The Model layout has no paper space viewports
                ' to measure, so it is skipped.
                If LayoutName <> "Model" Then
                    Dim CurrentLayout As myLayout = Nothing
                    Dim Valid As Boolean = True
                    Dim MaxVpArea As Double = 0.0
                    ' Reset for each layout, so one without a floating viewport takes no values
                    ' of the layout read before it.
                    VpWidth = 0.0
                    VpHeight = 0.0
                    VpScale = 0.0
                    VpId = ObjectId.Null
                    ' PlotPaperSize is in the layout's plot paper units. Its X value becomes
                    ' PaperWidth and its Y value becomes PaperHeight.
                    Dim PaperWidth As Double = tLayout.PlotPaperSize.X
                    Dim PaperHeight As Double = tLayout.PlotPaperSize.Y
                    Dim PaperArea As Double = PaperHeight * PaperWidth
                    Dim PaperUnits As String = ""
                    If tLayout.PlotPaperUnits = PlotPaperUnit.Inches Then
                        PaperUnits = "inch"
                    ElseIf tLayout.PlotPaperUnits = PlotPaperUnit.Millimeters Then
                        PaperUnits = "mm"
                    ElseIf tLayout.PlotPaperUnits = PlotPaperUnit.Pixels Then
                        PaperUnits = "px"
                    End If
                    ' A custom scale of 1 paper unit to 100 drawing units gives 0.01. Because this
                    ' is Double division, a zero denominator gives infinity or NaN instead of
                    ' throwing.
                    Dim PaperScale As Double = tLayout.CustomPrintScale.Numerator / tLayout.CustomPrintScale.Denominator

                    Dim objIdColl As ObjectIdCollection = New ObjectIdCollection
                    Dim vportCount As Integer = 0
                    Dim btr As BlockTableRecord = TrAct.GetObject(tLayout.BlockTableRecordId, OpenMode.ForRead)
                    ' The first VIEWPORT met in the layout's block record is treated as the
                    ' layout's own overall viewport and skipped. Every later one is collected as a
                    ' floating viewport.
                    For Each vport As ObjectId In btr
                        If vport.ObjectClass.DxfName.ToUpper = "VIEWPORT" Then
                            If vportCount = 0 Then
                                vportCount += 1
                                Continue For ' Skip "model space" viewport
                            End If
                            objIdColl.Add(vport)
                            vportCount += 1
                        End If
                    Next

                    '//größtes Ansichtsfenster suchen
                    For Each v As ObjectId In objIdColl
                        Dim vp As Viewport = TrAct.GetObject(v, OpenMode.ForRead)
                        Dim VpArea As Double = vp.Width * vp.Height
                        If MaxVpArea = 0 Then
                            MaxVpArea = VpArea
                            VpWidth = vp.Width
                            VpHeight = vp.Height
                            VpScale = vp.CustomScale
                            VpId = v
                        ElseIf VpArea >= MaxVpArea AndAlso (vp.Height <= PaperHeight AndAlso vp.Width <= PaperWidth) Then
                            MaxVpArea = VpArea
                            VpScale = vp.CustomScale
                            VpWidth = vp.Width
                            VpHeight = vp.Height
                            VpId = v
                            Valid = True
                        ElseIf VpArea >= MaxVpArea Then
                            Valid = False
                        End If
                    Next
                    '//Papier muss größer als Ansichtsfenster sein
                    ' A layout without a floating viewport has nothing to show a carpet in.
                    If MaxVpArea = 0 OrElse MaxVpArea > PaperArea OrElse VpHeight > PaperHeight OrElse VpWidth > PaperWidth Then
                        Valid = False
                    End If
                    ' Frozen layers are read only for the chosen viewport. A layout without a
                    ' floating viewport gets an empty list.
                    Dim Frozen As List(Of String) = If(VpId.IsValid, getFrozenLayers(TrAct, VpId), New List(Of String))
                    CurrentLayout = New myLayout(LayoutName, VpHeight, VpWidth, PaperHeight, PaperWidth, VpScale, Valid, PaperScale, PaperUnits, Frozen)
                    Layouts.Add(LayoutName, CurrentLayout)
                End If
            Next
        Catch ex As System.Exception
            MsgBox("Read Layouts error: " & ex.Message)
        Finally
            If Not TrAct Is Nothing Then
                TrAct.Dispose()
                TrAct = Nothing
            End If
        End Try
        Return Layouts
    End Function


    '//Lese Declarations
    Public Class myLayout
        ''' <summary>
        ''' Height and Width describe the chosen floating viewport in paper space, not the paper
        ''' itself. The paper size is kept separately in PaperHeight and PaperWidth.
        ''' </summary>
        Private pName As String
        Private pHeight As Double
        Private pWidth As Double
        Private pPaperHeight As Double
        Private pPaperWidth As Double
        Private pPaperScale As Double
        Private pPaperUnits As String
        Private pVPScale As Double
        Private pValid As Boolean
        Private pFrozen As List(Of String)

        ''' <summary>
        ''' Height comes before Width in the parameter list, and readLayouts passes its values in
        ''' that order. Frozen is Nothing when it is omitted.
        ''' </summary>
        Public Sub New(Name As String, Height As Double, Width As Double, PaperHeight As Double, PaperWidth As Double, VPScale As Double, Valid As Boolean, Optional PaperScale As Double = 1.0, Optional PaperUnits As String = "", Optional Frozen As List(Of String) = Nothing)
            Me.pName = Name
            Me.pHeight = Height
            Me.pWidth = Width
            Me.pPaperHeight = PaperHeight
            Me.pPaperWidth = PaperWidth
            Me.pPaperScale = PaperScale
            Me.pPaperUnits = PaperUnits
            Me.pVPScale = VPScale
            Me.pValid = Valid
            Me.pFrozen = Frozen
        End Sub
        ''' <summary>
        ''' The ReadOnly attribute only stops editing in the property grid. Code can still use every
        ''' setter.
        ''' </summary>
        <DisplayName("Ansichtsfenster Breite")>
        <Description("Ansichtsfenster Breite")>
        <[ReadOnly](True)>
        Public Property Width() As Double
            Get
                Return Me.pWidth
            End Get
            Set(Value As Double)
                Me.pWidth = Value
            End Set
        End Property
        <DisplayName("Ansichtsfenster Höhe")>
        <Description("Ansichtsfenster Höhe")>
        <[ReadOnly](True)>
        Public Property Height() As Double
            Get
                Return Me.pHeight
            End Get
            Set(Value As Double)
                Me.pHeight = Value
            End Set
        End Property
        <DisplayName("Layout Name")>
        <Description("Name des Layouts")>
        <[ReadOnly](True)>
        Public Property Name() As String
            Get
                Return Me.pName
            End Get
            Set(ByVal Value As String)
                ' Only the setter trims the name; the constructor stores it as passed. Assigning
                ' Nothing here throws.
                Me.pName = Value.Trim
            End Set
        End Property
        <DisplayName("PapierHöhe")>
        <Description("Papier Höhe")>
        <[ReadOnly](True)>
        Public Property PaperHeight() As Double
            Get
                Return Me.pPaperHeight
            End Get
            Set(Value As Double)
                Me.pPaperHeight = Value
            End Set
        End Property
        <DisplayName("PapierBreite")>
        <Description("Papier Breite")>
        <[ReadOnly](True)>
        Public Property PaperWidth() As Double
            Get
                Return Me.pPaperWidth
            End Get
            Set(Value As Double)
                Me.pPaperWidth = Value
            End Set
        End Property
        <DisplayName("Skalierfaktor Ansichtsfenster")>
        <Description("Skalierfaktor Ansichtsfenster")>
        <[ReadOnly](True)>
        Public Property VPScale() As Double
            Get
                Return Me.pVPScale
            End Get
            Set(Value As Double)
                Me.pVPScale = Value
            End Set
        End Property
        <DisplayName("Skalierfaktor Papier")>
        <Description("Skalierfaktor Ansichtsfenster")>
        <[ReadOnly](True)>
        Public Property PaperScale() As Double
            Get
                Return Me.pPaperScale
            End Get
            Set(Value As Double)
                Me.pPaperScale = Value
            End Set
        End Property
        <DisplayName("Papier Einheiten")>
        <Description("Maßeinheit Papier")>
        <[ReadOnly](True)>
        Public Property PaperUnits() As String
            Get
                Return Me.pPaperUnits
            End Get
            Set(Value As String)
                Me.pPaperUnits = Value
            End Set
        End Property
        <DisplayName("Valid")>
        <Description("Papier ist größer als Ansichtsfenster")>
        <[ReadOnly](True)>
        Public Property Valid() As Boolean
            Get
                Return Me.pValid
            End Get
            Set(Value As Boolean)
                Me.pValid = Value
            End Set
        End Property
        ''' <summary>
        ''' This property has no grid attributes, so the grid shows it under its own name and lets
        ''' it be edited.
        ''' </summary>
        Public Property Frozen() As List(Of String)
            Get
                Return Me.pFrozen
            End Get
            Set(Value As List(Of String))
                Me.pFrozen = Value
            End Set
        End Property

    End Class

    '//Carpet Definition:
    Public Class Carpet
        'private variables:
        Private pName As String
        ''' <summary>
        ''' Properties are shown in the form's property grid. BlRef is the reference opened in
        ''' generateCarpetList's transaction; createLayout and zoomToObject reopen it by Id in their
        ''' own transactions.
        ''' </summary>
        Private pColor As String
        ''' <summary>
        ''' Length and Width are the X and Y spans of the block measured without its insertion
        ''' transform, in definition units.
        ''' </summary>
        Private pLength As Double = 0.0
        Private pWidth As Double = 0.0
        ''' <summary>
        ''' createLayout and redirectLayout compare this object with the wrapper type's = operator
        ''' to find the layouts made for a carpet.
        ''' </summary>
        Private pBLRef As BlockReference
        Private pID As String
        Private pHandle As Handle
        ''' <summary>
        ''' This holds the unit text chosen by generateCarpetList, such as mm, or an empty string.
        ''' </summary>
        Private pUnits As Object
        Public Sub New(BlRef As BlockReference, Length As Double, Width As Double, Optional Color As String = "", Optional Name As String = "", Optional Units As Object = Nothing)
            Me.pName = Name
            Me.pColor = Color
            Me.pLength = Length
            Me.pWidth = Width
            Me.pBLRef = BlRef
            ' This is the same text that generateCarpetList uses as the key for unnamed carpets,
            ' so for those carpets ID equals the list key.
            Me.pID = BlRef.ObjectId.OldId.ToString
            ' The handle stays the same when the drawing is reopened, while ObjectId values belong
            ' to one session.
            Me.pHandle = BlRef.Handle
            Me.pUnits = Units
        End Sub
        <DisplayName("Länge")>
        <Description("Länge des Teppichblocks")>
        <[ReadOnly](True)>
        Public Property Length() As Double
            Get
                Return pLength
            End Get
            Set(value As Double)
                pLength = value
            End Set
        End Property
        <DisplayName("Breite")>
        <Description("Breite des Teppichblocks")>
        <[ReadOnly](True)>
        Public Property Width() As Double
            Get
                Return pWidth
            End Get
            Set(value As Double)
                pWidth = value
            End Set
        End Property

        <DisplayName("Name")>
        <Description("Name des Teppichblocks")>
        <[ReadOnly](True)>
        Public Property Name() As String
            Get
                Return pName
            End Get
            Set(value As String)
                ' The setter trims and throws on Nothing. The constructor stores the name
                ' untrimmed.
                pName = value.Trim()
            End Set
        End Property
        <DisplayName("Farbe")>
        <Description("Farbe des Teppich")>
        <[ReadOnly](True)>
        Public Property Color() As String
            Get
                Return pColor
            End Get
            Set(value As String)
                pColor = value.Trim()
            End Set
        End Property
        <DisplayName("Object ID")>
        <Description("Objekt ID des Teppichblocks")>
        <[ReadOnly](True)>
        Public Property ID() As String
            Get
                Return pID
            End Get
            Set(value As String)
                pID = value
            End Set
        End Property
        <DisplayName("Object Handle")>
        <Description("")>
        <[ReadOnly](True)>
        Public Property Handle() As Handle
            Get
                Return pHandle
            End Get
            Set(value As Handle)
                pHandle = value
            End Set
        End Property
        <DisplayName("Block Reference")>
        <Description("")>
        <[ReadOnly](True)>
        Public Property BlRef() As BlockReference
            Get
                Return pBLRef
            End Get
            Set(value As BlockReference)
                pBLRef = value
            End Set
        End Property
        <DisplayName("Zeichnungs Einheiten")>
        <Description("")>
        <[ReadOnly](True)>
        Public Property Units() As Object
            Get
                Return pUnits
            End Get
            Set(value As Object)
                pUnits = value
            End Set
        End Property

    End Class
    ''' <summary>
    ''' Returns the names of the layers frozen in one viewport only, read through the caller's open
    ''' transaction, which must belong to the viewport's database. Layer names that are blank after
    ''' trimming are left out.
    ''' </summary>
    Public Shared Function getFrozenLayers(ByRef TrAct As Autodesk.AutoCAD.DatabaseServices.Transaction, VPID As ObjectId) As List(Of String)
        Dim Layers As List(Of String) = New List(Of String)
        Dim vp As Viewport = TrAct.GetObject(VPID, OpenMode.ForRead)
        Dim oc As ObjectIdCollection = vp.GetFrozenLayers()

        For Each tOBJ As ObjectId In oc
            Dim ltr As LayerTableRecord = TrAct.GetObject(tOBJ, OpenMode.ForRead)
            If ltr.Name.Trim.Length > 0 Then Layers.Add(ltr.Name)
        Next
        Return Layers
    End Function
    '//toggle freeze  layer in Viewport
    Public Shared Function freezeVPLayers(LayoutName As String, LayersToFreeze As List(Of String)) As List(Of String)
        Dim notFoundLayers As List(Of String) = New List(Of String)
        Dim acDoc As Document = Core.Application.DocumentManager.MdiActiveDocument
        Dim acCurDb As Database = acDoc.Database
        Dim Layeract As Autodesk.AutoCAD.DatabaseServices.Transaction = Nothing
        Dim notFoundLayerList As List(Of String) = New List(Of String)
        Dim DocLock As DocumentLock = Nothing
        Try
            DocLock = acDoc.LockDocument()
            Layeract = acCurDb.TransactionManager.StartTransaction()
            ' LayoutManager.Current works on the working database, which here is the active
            ' document's database.
            Dim layoutMgr As LayoutManager = LayoutManager.Current
            Dim layoutId As ObjectId = layoutMgr.GetLayoutId(LayoutName)

            Dim layOut As Layout = Layeract.GetObject(layoutId, OpenMode.ForWrite)
            Dim objIdColl As ObjectIdCollection = New ObjectIdCollection
            '  Get the IDs of the non-model-space viewports
            ' in the layout, if there are any.

            Dim btr As BlockTableRecord = Layeract.GetObject(layOut.BlockTableRecordId, OpenMode.ForRead)
            ' As in readLayouts, the first VIEWPORT in the layout's block is skipped, and every
            ' later one is changed.
            Dim vportCount As Integer = 0
            For Each vport As ObjectId In btr
                If vport.ObjectClass.DxfName.ToUpper = "VIEWPORT" Then
                    If vportCount = 0 Then
                        vportCount += 1
                        Continue For ' Skip "model space" viewport
                    End If
                    objIdColl.Add(vport)
                    vportCount += 1
                End If
            Next


            For Each v As ObjectId In objIdColl
                If v.IsValid AndAlso Not v.IsErased Then

                    Dim vp As Viewport = Layeract.GetObject(v, OpenMode.ForWrite)

                    If Not vp Is Nothing Then

                        '  Freeze the layer ID values within the viewport.
                        Dim layerTable As LayerTable = Layeract.GetObject(acCurDb.LayerTableId, OpenMode.ForWrite)

                        ' The collection is rebuilt for each viewport. A missing layer name is
                        ' therefore recorded once for each floating viewport, so two viewports
                        ' list it twice.
                        Dim viewPortLayers As ObjectIdCollection = New ObjectIdCollection

                        For Each LayerToFreeze As String In LayersToFreeze
                            ' Empty names are skipped and are not reported as missing.
                            If LayerToFreeze.Length > 0 Then
                                '  Get the ID for the layer, and append to the collection.
                                If layerTable.Has(LayerToFreeze) Then
                                    Dim id As ObjectId = layerTable(LayerToFreeze)
                                    viewPortLayers.Add(id)
                                Else
                                    '//layer nicht vorhanden
                                    notFoundLayerList.Add(LayerToFreeze)
                                End If
                            End If
                        Next

                        vp.FreezeLayersInViewport(viewPortLayers.GetEnumerator())
                    End If
                End If

            Next

            notFoundLayers = notFoundLayerList
            ' The freezes take effect only when this commit runs. After an exception the
            ' transaction is disposed without a commit, and nothing is frozen.
            Layeract.Commit()
        Catch ex As System.Exception
            Debug.Print("fehler: " & ex.Message)
            notFoundLayers = Nothing
        Finally
            If Not Layeract Is Nothing Then
                Layeract.Dispose() 'Waechter needs disposal
                Layeract = Nothing
            End If
            If Not DocLock Is Nothing Then
                DocLock.Dispose()
                DocLock = Nothing
            End If
        End Try
        Return notFoundLayers
    End Function
    '//Update Liste im Form (auf Basis der eingestellten Werte)
    Public Shared Function formUpdateCurrentDrawing(FilterList As List(Of String), LayerFilter As String) As SortedList(Of String, Carpet)
        '//Programmstart: Lade Zeichnung und lese daraus Carpet-Liste

        Dim List As SortedList(Of String, Carpet) = Nothing '//Liste aller carpets

        Dim selResult As PromptSelectionResult = Nothing
        ' This is the highest array index, so the filter holds three conditions, at indexes 0 to
        ' 2.
        Dim filterCount As Integer = 2 'Anzahl der Filter (Layer, LayoutModel, BlockType, Kassen BLock)
        ' An empty layer filter becomes the wildcard *, which matches every layer. A selection
        ' filter string also accepts wildcard patterns, such as A*.
        If LayerFilter.Length <= 0 Then
            LayerFilter = "*"
        End If
        Dim acDoc As Document = Core.Application.DocumentManager.MdiActiveDocument
        Dim DocLock As DocumentLock = Nothing
        Dim acCurDb As Database = acDoc.Database
        Dim trAct As Autodesk.AutoCAD.DatabaseServices.Transaction = Nothing

        Try
            '//object lock:
            DocLock = acDoc.LockDocument()
            '//create transaction manager
            trAct = acCurDb.TransactionManager.StartTransaction()
            pAppForm.TB_Current.Text = Path.GetFileName(acDoc.Name)

            Dim tTv(0 To filterCount) As TypedValue
            tTv(0) = New TypedValue(DxfCode.Start, "INSERT")
            tTv(1) = New TypedValue(DxfCode.LayoutName, "Model")
            'Layer erstmal nach Namen:
            '------------------------
            tTv(2) = New TypedValue(DxfCode.LayerName, LayerFilter)

            Dim sFilter As New SelectionFilter(tTv)
            ' When nothing matches, SelectAll returns a result whose Value is Nothing. The test
            ' below then skips generation, and List stays Nothing.
            selResult = acDoc.Editor.SelectAll(sFilter)

            '//generate List
            '--------------
            If Not selResult Is Nothing AndAlso Not selResult.Value Is Nothing Then
                List = generateCarpetList(selResult, trAct, FilterList)
            End If

        Catch ex As System.Exception
            selResult = Nothing
            Debug.Print("error: " & ex.Message)
        Finally
            '//dispose:
            If Not trAct Is Nothing Then
                ' The transaction is never committed. Only reads took place, so disposing it loses
                ' nothing.
                trAct.Dispose()
                trAct = Nothing
            End If
            If Not DocLock Is Nothing Then
                DocLock.Dispose()
                DocLock = Nothing
            End If
        End Try
        Return List
    End Function
    '//create new layout
    'Eigenschaften layout: siehe prototyp; hier liegen alle anderen Einstellungen wie Papierformat etc...

    '//Check if block fits on ANY layout
    Public Shared Function fitsOnPaper(BlockIndex As Integer, ByVal CarpetList As SortedList(Of String, Carpet), LayoutDict As Dictionary(Of String, myLayout)) As String
        Dim Available_Layout As String = ""
        '//Get current carpet (block) to fit to layout(s)
        '////////////////////////////////////////////////
        Dim CurrentCarpet = CarpetList.ElementAt(BlockIndex).Value
        If CurrentCarpet.Length > 0 AndAlso CurrentCarpet.Width > 0 Then
            If Commands.isDebugON Then
                TORTERIOAcConn.AcSendMessage("fitsOnPaper ==> (1)", True, False, True)
            End If

        Else
            Available_Layout = "NoValues"
            Return Available_Layout
        End If
        Dim TotalDifference As Double
        '//Read layout(s)
        '////////////////
        Try

            If Commands.isDebugON Then
                TORTERIOAcConn.AcSendMessage("fitsOnPaper ==> (2)", True, False, True)
            End If
            ' A layout whose scaled carpet area exceeds the viewport area is skipped first, and
            ' then any invalid layout is skipped.
            For Each Layout As myLayout In LayoutDict.Values
                Dim LayoutSize As Double = Layout.Height * Layout.Width
                ' The checks below compare carpet Length against viewport Width and carpet Width
                ' against viewport Height. Length 4000, Width 3000 at VPScale 0.01 must fit a
                ' viewport at least 40 wide and 30 high. No turned fit is tried, so a carpet that
                ' fits only at 90 degrees is rejected.
                Dim TargetCarpetWidth As Double = CurrentCarpet.Width * Layout.VPScale
                Dim TargetCarpetLength As Double = CurrentCarpet.Length * Layout.VPScale '//Länge und Breite im layout = [carpet] 1:1
                Dim TargetCarpetSize As Double = TargetCarpetLength * TargetCarpetWidth

                If TargetCarpetSize > LayoutSize Then
                    Continue For
                Else
                    '//Layout ist viel kleiner > könnte passen
                End If
                If Not Layout.Valid Then
                    Continue For
                End If
                'Erste Kriterien erfüllt: Layout ist valide:
                'Loop through - find best layout
                'Kleiner als vogabe der größe des teppiches im vp (teppich = nicht größer)

                If TargetCarpetSize <= LayoutSize Then
                    'Kleiner als vorgabe
                    'target carpet length und breite (am vp) müssen zwingend kleiner sein als das Ansichtsfenster
                    If TargetCarpetLength <= Layout.Width AndAlso TargetCarpetWidth <= Layout.Height Then '//Break solange länge breite nicht erfüllt sind

                        '//Size is OK=> suche das passende Layout mit der kleinsten Fläche:
                        If Available_Layout = "" Then
                            ' For a 40 by 30 target, a 50 by 40 viewport leaves 800 and a 45 by 35
                            ' viewport leaves 375, so the second wins. On an equal difference, the
                            ' layout met first keeps the place, because only a strictly smaller
                            ' difference replaces it.
                            TotalDifference = LayoutSize - TargetCarpetSize
                            Available_Layout = Layout.Name
                        Else
                            If LayoutSize - TargetCarpetSize < TotalDifference Then
                                TotalDifference = LayoutSize - TargetCarpetSize
                                Available_Layout = Layout.Name
                            ElseIf LayoutSize - TargetCarpetSize >= TotalDifference Then
                                'Nothing
                            End If
                        End If
                    Else

                    End If
                End If

            Next
        Catch ex As System.Exception
            Debug.Print("Error: " & ex.Message)
            Available_Layout = ""
        End Try
        Return Available_Layout
    End Function
    ''' <summary>
    ''' Creates a layout in the active drawing from a template layout in SourceFile, then aims its
    ''' floating viewports at one carpet. First it drops recorded layouts that no longer exist. When
    ''' overwriting is on, it deletes the layouts already made for this carpet. It returns the new
    ''' layout's name, or an empty string on any failure.
    ''' </summary>
    Public Shared Function createLayout(
                                       SourceFile As String,
                                       SourceLayoutName As String,
                                       TargetLayoutName As String,
                                       CarpetBlock As Carpet,
                                       Optional Overwrite As Boolean = True) As String
        '//Lese Carpet-Liste
        '//------------------
        Dim ResultName As String = ""
        ' The checkbox can only turn overwriting off. When the box is unchecked, a True argument
        ' is ignored.
        If Not pAppForm.CB_Overwrite.Checked = True Then
            Overwrite = False
        End If
        Dim tmp_layouts As Dictionary(Of String, Carpet) = pAppForm.tCreatedLayouts
        Try

            Dim acDoc As Document = Core.Application.DocumentManager.MdiActiveDocument
            Dim acCurDb As Database = acDoc.Database


            '//Lese Layout
            '//-------------
            Dim trAct As Autodesk.AutoCAD.DatabaseServices.Transaction = Nothing
            Dim NewLayoutID As ObjectId = ObjectId.Null
            '//check if layout already exists
            Dim tLayoutName As String = TargetLayoutName


            ' The arguments build no default drawing and tie the database to no document, so
            ' ReadDwgFile can fill it.
            Dim SourceDB As New Database(False, True)
            Dim SourceTrAct As Autodesk.AutoCAD.DatabaseServices.Transaction = Nothing

            Dim DocLock As DocumentLock = Nothing
            Try
                DocLock = acDoc.LockDocument()
                trAct = acCurDb.TransactionManager.StartTransaction()


                Dim layoutMgr As LayoutManager = LayoutManager.Current

                Dim LayoutDict As DBDictionary = TryCast(trAct.GetObject(acCurDb.LayoutDictionaryId, OpenMode.ForRead), DBDictionary)

                Dim RemoveLayouts As List(Of String) = New List(Of String)

                ' Keys are collected first and removed after the loop, because a dictionary cannot
                ' be changed while it is being enumerated.
                For Each L As KeyValuePair(Of String, Carpet) In tmp_layouts


                    '//layout nicht in dictionary oder geloescht
                    If Not LayoutDict.Contains(L.Key) OrElse Not layoutMgr.GetLayoutId(L.Key).IsValid Then
                        RemoveLayouts.Add(L.Key)
                    Else

                        '//delete old layout if overwrite = true
                        '/////////////////////////////////////////
                        If Overwrite = True AndAlso tmp_layouts.ContainsValue(CarpetBlock) AndAlso L.Value.BlRef = CarpetBlock.BlRef Then
                            layoutMgr.DeleteLayout(L.Key)
                            RemoveLayouts.Add(L.Key)
                        End If
                    End If
                Next
                '//remove layouts
                For Each K As String In RemoveLayouts
                    tmp_layouts.Remove(K)
                Next
                ' This caps the drawing at 255 layouts. At the cap, nothing is created and an
                ' empty string is returned.
                If layoutMgr.LayoutCount < 255 Then
                    '//Layout name checken und index hochzählen wenn schon vorhanden
                    Dim layoutIdx = 1

                    ' A free name is found by adding a suffix. With Plan taken, the next tries are
                    ' Plan#001 and then Plan#002, until GetLayoutId finds no layout. When 255 is
                    ' reached, the plain name is kept.
                    If LayoutDict.Contains(TargetLayoutName) Then
                        If layoutMgr.GetLayoutId(TargetLayoutName).IsValid Then
                            While layoutMgr.GetLayoutId(TargetLayoutName & "#" & Format(layoutIdx, "#000")).IsValid
                                layoutIdx = layoutIdx + 1
                                If layoutIdx >= 255 Then
                                    Exit While
                                End If
                            End While
                            If layoutIdx < 255 Then
                                tLayoutName = TargetLayoutName & "#" & Format(layoutIdx, "#000")
                            End If
                        End If
                    End If

                    ' The new layout is opened for write so that CopyFrom can give it the
                    ' template's plot settings.
                    NewLayoutID = layoutMgr.CreateLayout(tLayoutName)
                    Dim TargetLayout As Layout = TryCast(trAct.GetObject(NewLayoutID, OpenMode.ForWrite), Layout)

                    '//Source Daten
                    Try
                        SourceTrAct = SourceDB.TransactionManager.StartTransaction()
                        '//Load Source DB
                        SourceDB.ReadDwgFile(SourceFile, FileOpenMode.OpenForReadAndReadShare, True, "")
                        '//Set Working DB TargetFile
                        HostApplicationServices.WorkingDatabase = SourceDB
                        Dim SourcelayoutDict As DBDictionary = TryCast(SourceTrAct.GetObject(SourceDB.LayoutDictionaryId, OpenMode.ForRead), DBDictionary)
                        ' This Return still runs both Finally blocks, so the working database is
                        ' restored, and both transactions and the source database are disposed.
                        If Not SourcelayoutDict.Contains(SourceLayoutName) Then
                            Debug.Print("source layer existiert nicht")
                            ResultName = ""
                            Return ResultName
                        End If

                        Dim SourcelayoutMgr As LayoutManager = LayoutManager.Current
                        Dim SourceLayoutId As ObjectId = SourcelayoutMgr.GetLayoutId(SourceLayoutName)
                        Dim SourceLayout As Layout = TryCast(SourceTrAct.GetObject(SourceLayoutId, OpenMode.ForRead), Layout)
                        '//Switch back to TargetFile:
                        HostApplicationServices.WorkingDatabase = acCurDb
                        ' target data
                        TargetLayout.CopyFrom(SourceLayout)
                        '//complete all other settings: like paper size, orientation
                        'Now delicate, copy AutoCAD entities from one database to other
                        Dim ObjID As ObjectIdCollection = New ObjectIdCollection
                        Dim SrcBTR As BlockTableRecord = TryCast(SourceTrAct.GetObject(SourceLayout.BlockTableRecordId, OpenMode.ForRead), BlockTableRecord)
                        ' Every entity in the template's paper space is copied, including its
                        ' viewports.
                        For Each id As ObjectId In SrcBTR
                            ObjID.Add(id)
                        Next
                        Dim trnsMap As IdMapping = New IdMapping
                        ' WblockCloneObjects brings the entities and whatever they reference into
                        ' the new layout. Ignore keeps the target's existing records of the same
                        ' name, such as layers or block definitions.
                        acCurDb.WblockCloneObjects(
                                           ObjID,
                                           TargetLayout.BlockTableRecordId,
                                           trnsMap,
                                           DuplicateRecordCloning.Ignore, False)

                        '//evaluate [rotation of CarpetBlock block and rotate target viewport]
                        Dim CarpetBR As BlockReference = TryCast(trAct.GetObject(CarpetBlock.BlRef.Id, OpenMode.ForRead), BlockReference)
                        Dim CarpetBR_ViewportRotation As Double = CarpetBR.Rotation
                        Dim SourceViewportCount = 0
                        Dim SourceViewports As List(Of ObjectId) = New List(Of ObjectId)


                        Dim TBR As BlockTableRecord = trAct.GetObject(TargetLayout.BlockTableRecordId, OpenMode.ForRead)

                        ' The cloned viewports are found again in the target block. As in
                        ' readLayouts, the first VIEWPORT is skipped.
                        For Each vp As ObjectId In TBR
                            If vp.ObjectClass.DxfName.ToUpper = "VIEWPORT" Then
                                If SourceViewportCount = 0 Then
                                    SourceViewportCount += 1
                                    Continue For ' Skip "model space" viewport
                                End If

                                SourceViewports.Add(vp)
                                SourceViewportCount += 1
                            End If
                        Next

                        Dim BrBounds As Extents3d = myTools.getExtents(CarpetBR)
                        Dim BrMax As Point3d = BrBounds.MaxPoint
                        Dim BrMin As Point3d = BrBounds.MinPoint
                        ' BrMid is the center of the real, rotated reference's extents in world
                        ' coordinates, and every viewport is aimed at it.
                        Dim BrMid As Point2d = New Point2d((BrMin.X + BrMax.X) / 2, (BrMin.Y + BrMax.Y) / 2)
                        '//
                        'evaluate "carpet-rotation"
                        'set viewports againts model coordinate system
                        '//iterate layout viewports and set them to target viewport center
                        '//Target viewports are (except 'modelspace'  viewport)
                        For Each VpId As ObjectId In SourceViewports

                            Dim vp As Viewport = trAct.GetObject(VpId, OpenMode.ForWrite)
                            ' The viewport is unlocked so its view can change, and it is locked
                            ' again once the view is set.
                            vp.Locked = False
                            ' With ViewCenter at the origin, the ViewTarget point appears at the
                            ' center of the viewport.
                            vp.ViewCenter = Autodesk.AutoCAD.Geometry.Point2d.Origin
                            ' This stays 0 for a block that is not dynamic. Otherwise it is the
                            ' negated value of the block's first angular property, as in
                            ' generateCarpetList.
                            Dim CarpetBlkAngle As Double
                            If CarpetBR.IsDynamicBlock Then
                                Dim DynProps As DynamicBlockReferencePropertyCollection = CarpetBR.DynamicBlockReferencePropertyCollection
                                For Each Prop As DynamicBlockReferenceProperty In DynProps
                                    If Prop.UnitsType = DynamicBlockReferencePropertyUnitsType.Angular Then
                                        CarpetBlkAngle = -Val(Prop.Value)
                                        Exit For '//1 rotation parameter is enough
                                    End If
                                Next
                            End If

                            ' Rotation 0.3 and a dynamic angle of 0.2 give a twist of -0.2 - 0.3 =
                            ' -0.5. That turns the view so the carpet shows without its insertion
                            ' rotation or its dynamic rotation.
                            vp.TwistAngle = CarpetBlkAngle - CarpetBR_ViewportRotation '//layout rotation, counter carpet block
                            If pAppForm.CB_Centered.Checked Then
                                vp.ViewTarget = New Point3d(BrMid.X, BrMid.Y, 0)

                            ElseIf pAppForm.CB_Centered.Checked = False Then
                                Dim VpWidth As Double = vp.Width
                                Dim VpHeight As Double = vp.Height
                                ' Dividing by the viewport's CustomScale gives the model area
                                ' shown. A 40 by 30 viewport at 0.01 shows 4000 by 3000 units.
                                Dim PWidth As Double = VpWidth / vp.CustomScale
                                Dim Pheight As Double = VpHeight / vp.CustomScale
                                Dim CBlRef_Length As Double = CarpetBlock.Length
                                Dim CBlRef_Width As Double = CarpetBlock.Width


                                ' These are half the spare room along each axis. A 3000 by 2000
                                ' carpet in a 4000 by 3000 view gives 500 and 500.
                                Dim WidthDiff As Double = (PWidth - CBlRef_Length) / 2
                                Dim HeightDiff As Double = (Pheight - CBlRef_Width) / 2


                                Dim v As Vector2d = New Vector2d(-WidthDiff, -HeightDiff)
                                ' Rotating (-500, -500) by PI minus the twist gives (500, 500)
                                ' when there is no twist. The target then lies 500 right of and
                                ' above the carpet's center, so the carpet fills the lower left
                                ' corner of the view.
                                Dim v2 = v.RotateBy(Math.PI - vp.TwistAngle)

                                vp.ViewTarget = New Point3d(BrMid.X + v2.X, BrMid.Y + v2.Y, 0)

                            End If
                            vp.Locked = True
                            vp.UpdateDisplay()

                        Next

                        Debug.Print("SUB CREATELAYOUT reached")
                        '//Wechsel zum neuen Layout
                        If NewLayoutID.IsValid Then layoutMgr.SetCurrentLayoutId(NewLayoutID)

                        ' The layout is recorded only after a successful commit. On a failure it
                        ' is not recorded, and the name comes back empty.
                        trAct.Commit()
                        pAppForm.tCreatedLayouts.Add(tLayoutName, CarpetBlock)
                        ResultName = tLayoutName
                    Catch ex As System.Exception
                        Debug.Print("error: " & ex.Message)
                        ResultName = ""
                    Finally
                        ' This runs on success, on error and on the early Return alike, so the
                        ' active drawing stays the working database.
                        HostApplicationServices.WorkingDatabase = acCurDb
                        If Not SourceTrAct Is Nothing Then
                            SourceTrAct.Dispose() 'Waechter needs disposal
                            SourceTrAct = Nothing
                        End If
                    End Try
                Else
                    '//Max Layouts
                    ResultName = ""
                End If


            Catch ex As System.Exception
                Debug.Print("error: " & ex.Message)
                ResultName = ""
                Return ResultName
            Finally
                If Not trAct Is Nothing Then
                    trAct.Dispose()
                    trAct = Nothing
                End If
                If Not SourceTrAct Is Nothing Then
                    SourceTrAct.Dispose()
                    SourceTrAct = Nothing
                End If
                ' The source database is disposed on every path through the outer Try.
                SourceDB.Dispose()
                If Not DocLock Is Nothing Then
                    DocLock.Dispose()
                    DocLock = Nothing
                End If
            End Try
        Catch ex As System.Exception
            Debug.Print("Fehler: " & ex.Message)
            ResultName = ""
        Finally
        End Try
        Return ResultName
    End Function

    '//zoom to object/carpet
    Public Shared Function zoomToObject(TargetCarpet As Carpet) As Boolean
        Dim val As Boolean = True
        Dim acDoc As Document = Core.Application.DocumentManager.MdiActiveDocument
        Dim acCurDb As Database = acDoc.Database
        Dim DocLock As DocumentLock = Nothing
        Dim Trans As Autodesk.AutoCAD.DatabaseServices.Transaction = Nothing
        Dim ed As Editor = acDoc.Editor

        Try
            DocLock = acDoc.LockDocument()
            Trans = acCurDb.TransactionManager.StartTransaction()
            '//switch to modelspace
            Dim layoutMgr As LayoutManager = LayoutManager.Current
            layoutMgr.CurrentLayout = "model"

            ' The stored reference is reopened by its Id, as in createLayout.
            Dim _BlRef As BlockReference = TryCast(Trans.GetObject(TargetCarpet.BlRef.Id, OpenMode.ForRead), BlockReference)
            If Commands.isDebugON Then
                TORTERIOAcConn.AcSendMessage("zoomToObject ==> (1 found " & _BlRef.ToString & ")", True, False, True)
            End If
            Dim NewView As ViewTableRecord = New ViewTableRecord
            Dim BoundsMax As Point3d = _BlRef.GeometricExtents.MaxPoint
            Dim BoundsMin As Point3d = _BlRef.GeometricExtents.MinPoint

            Dim BoundsCenter As Point2d = New Point2d((BoundsMax.X + BoundsMin.X) / 2, (BoundsMax.Y + BoundsMin.Y) / 2)
            ' 2) --> Set the height and width to 10/7 of Block extents X, Y
            NewView.Height = (BoundsMax.Y - BoundsMin.Y) * (10 / 7)
            NewView.Width = (BoundsMax.X - BoundsMin.X) * (10 / 7)
            '3) --> Set the view target to the center of the block
            NewView.Target = New Point3d(BoundsCenter.X, BoundsCenter.Y, 0.0)
            ' CenterPoint at the origin centers the view on the Target set above.
            NewView.CenterPoint = Point2d.Origin

            '4) --> Zoom into the block
            ed.SetCurrentView(NewView)
            ' Highlight changes only the display, and it is not stored in the drawing.
            _BlRef.Highlight()
            Trans.Commit()
        Catch ex As System.Exception
            Debug.Print("zoom fehler: " & ex.Message)
            val = False
        Finally
            If Not Trans Is Nothing Then
                Trans.Dispose() 'Waechter needs disposal
                Trans = Nothing
            End If
            If Not DocLock Is Nothing Then
                DocLock.Dispose()
                DocLock = Nothing
            End If
        End Try
        Return val
    End Function


    '//wechsel layout
    Public Shared Function redirectLayout(TargetCarpet As Carpet) As Boolean
        Dim val As Boolean = True
        Dim layout_found As Boolean = False
        Dim layoutname As String = ""
        For Each lbRef As KeyValuePair(Of String, Carpet) In pAppForm.tCreatedLayouts

            '//bereits erstellte layouts..
            If lbRef.Value.BlRef = TargetCarpet.BlRef Then
                layoutname = lbRef.Key
                layout_found = True
                Exit For
            End If
        Next

        Dim acDoc As Document = Core.Application.DocumentManager.MdiActiveDocument
        Dim acCurDb As Database = acDoc.Database
        Dim DocLock As DocumentLock = Nothing
        Dim LayoutTrAct As Autodesk.AutoCAD.DatabaseServices.Transaction = Nothing


        If layout_found Then
            Try
                DocLock = acDoc.LockDocument()
                LayoutTrAct = acCurDb.TransactionManager.StartTransaction()
                Dim layoutMgr As LayoutManager = LayoutManager.Current

                layoutMgr.CurrentLayout = layoutname
                LayoutTrAct.Commit()
            Catch ex As System.Exception
                Debug.Print("Layoutwechsel fehler: " & ex.Message)
                val = False
            Finally
                If Not LayoutTrAct Is Nothing Then
                    LayoutTrAct.Dispose()
                    LayoutTrAct = Nothing
                End If
                If Not DocLock Is Nothing Then
                    DocLock.Dispose()
                    DocLock = Nothing
                End If
            End Try
        Else
            '//Layout wurde nicht erstellt...

            val = False
        End If


        Return val

    End Function

End Class
