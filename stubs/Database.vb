' Stand-in for AutoCAD's Database. A drawing is read from a line-based text file, still named
' *.dwg (the format is in the README): one record a line, fields split at blanks, numbers with a
' '.' decimal point, lines starting with ' are comments.
Imports System.Globalization
Imports System.IO
Imports Autodesk.AutoCAD.Geometry

Namespace Global.Autodesk.AutoCAD.DatabaseServices
    Public Class Database
        Implements IDisposable
        Private lastHandle As Long
        Friend ReadOnly Layouts As New List(Of Layout)
        Friend ReadOnly Layers As New List(Of LayerTableRecord)
        Private ReadOnly blocks As New Dictionary(Of String, BlockTableRecord)(StringComparer.OrdinalIgnoreCase)
        Private ReadOnly layoutDictionary As New DBDictionary
        Private ReadOnly layerTable As New LayerTable
        Friend ReadOnly ModelSpace As BlockTableRecord
        Friend CurrentLayout As String = "Model"
        Public Property Insunits As UnitsValue
        Public ReadOnly Property TransactionManager As New TransactionManager

        Public Sub New()
            Me.New(True, False)
        End Sub
        ''' <summary>Every database starts with Model and layer 0, which take the first handles.</summary>
        Public Sub New(buildDefaultDrawing As Boolean, noDocument As Boolean)
            layoutDictionary.Register(Me)
            layerTable.Register(Me)
            GetLayer("0")
            ModelSpace = AddLayout("Model").Space
        End Sub

        Public ReadOnly Property LayoutDictionaryId As ObjectId
            Get
                Return layoutDictionary.ObjectId
            End Get
        End Property
        Public ReadOnly Property LayerTableId As ObjectId
            Get
                Return layerTable.ObjectId
            End Get
        End Property

        Friend Function NextHandle() As Long
            lastHandle += 1
            Return lastHandle
        End Function
        Friend Function FindLayout(name As String) As Layout
            Return Layouts.FirstOrDefault(Function(l) String.Equals(l.LayoutName, name, StringComparison.OrdinalIgnoreCase))
        End Function
        Friend Function AddLayout(name As String) As Layout
            Dim created As New Layout With {.LayoutName = name, .Space = New BlockTableRecord With {.Name = "*Paper_Space"}}
            created.Space.Layout = created
            created.Register(Me)
            created.Space.Register(Me)
            Layouts.Add(created)
            Return created
        End Function
        Friend Function FindLayer(name As String) As LayerTableRecord
            Return Layers.FirstOrDefault(Function(l) String.Equals(l.Name, name, StringComparison.OrdinalIgnoreCase))
        End Function
        ''' <summary>The layer of that name, added when missing.</summary>
        Friend Function GetLayer(name As String) As LayerTableRecord
            Dim layer As LayerTableRecord = FindLayer(name)
            If layer Is Nothing Then
                layer = New LayerTableRecord With {.Name = name}
                layer.Register(Me)
                Layers.Add(layer)
            End If
            Return layer
        End Function
        Friend Sub AddEntity(space As BlockTableRecord, e As Entity)
            e.Owner = space
            e.Layer = GetLayer(e.Layer).Name
            If TypeOf e Is Viewport Then
                Dim vp As Viewport = CType(e, Viewport)
                vp.Frozen = vp.Frozen.Select(Function(l) GetLayer(l.Name)).ToList()
            End If
            e.Register(Me)
            space.Entities.Add(e)
        End Sub
        ''' <summary>The entities of model space and of every layout.</summary>
        Friend Function AllEntities() As IEnumerable(Of Entity)
            Return Layouts.SelectMany(Function(l) l.Space.Entities).Where(Function(e) Not e.IsErased)
        End Function

        ''' <summary>
        ''' Sharing mode, code page conversion and password are ignored, and the file is read as
        ''' this text format rather than as a DWG file.
        ''' </summary>
        Public Sub ReadDwgFile(fileName As String, fileSharing As FileShare, allowCPConversion As Boolean, password As String)
            Read(fileName)
        End Sub
        Public Sub ReadDwgFile(fileName As String, mode As FileOpenMode, allowCPConversion As Boolean, password As String)
            Read(fileName)
        End Sub
        ''' <summary>
        ''' Does nothing, since Read has already taken in the whole file; in AutoCAD this loads
        ''' every object still on disk so that the file can be released.
        ''' </summary>
        Public Sub CloseInput(closeFile As Boolean)
        End Sub
        Public Sub Dispose() Implements IDisposable.Dispose
        End Sub

        Private Shared Function Number(text As String) As Double
            Return Double.Parse(text, CultureInfo.InvariantCulture)
        End Function
        Private Shared Function Point(x As String, y As String) As Point3d
            Return New Point3d(Number(x), Number(y), 0)
        End Function
        ''' <summary>The text after the first count fields of a record.</summary>
        Private Shared Function Rest(record As String, count As Integer) As String
            Dim parts As String() = record.Split(New Char() {" "c}, count + 1, StringSplitOptions.RemoveEmptyEntries)
            Return If(parts.Length > count, parts(count).Trim(), "")
        End Function

        Private Sub Read(fileName As String)
            Dim space As BlockTableRecord = ModelSpace
            Dim insert As BlockReference = Nothing
            For Each raw As String In File.ReadAllLines(fileName)
                Dim record As String = raw.Trim()
                If record.Length = 0 OrElse record.StartsWith("'") Then Continue For
                Dim f As String() = record.Split(New Char() {" "c, ControlChars.Tab}, StringSplitOptions.RemoveEmptyEntries)
                Select Case f(0).ToUpperInvariant()
                    Case "INSUNITS"
                        Insunits = CType([Enum].Parse(GetType(UnitsValue), f(1), True), UnitsValue)
                    Case "LAYER"
                        GetLayer(f(1))
                    Case "BLOCK"
                        space = New BlockTableRecord With {.Name = f(1)}
                        space.Register(Me)
                        blocks(f(1)) = space
                    Case "LAYOUT"
                        Dim created As Layout = AddLayout(f(1))
                        created.PlotPaperSize = New Point2d(Number(f(2)), Number(f(3)))
                        created.PlotPaperUnits = CType([Enum].Parse(GetType(PlotPaperUnit), f(4), True), PlotPaperUnit)
                        created.CustomPrintScale = New CustomScale(Number(f(5)), Number(f(6)))
                        space = created.Space
                    Case "END"
                        space = ModelSpace
                    Case "LINE"
                        AddEntity(space, New Line With {.StartPoint = Point(f(1), f(2)), .EndPoint = Point(f(3), f(4))})
                    Case "TEXT"
                        AddEntity(space, New DBText With {.TextString = Rest(record, 3)})
                    Case "INSERT"
                        insert = New BlockReference With {.Definition = blocks(f(1)), .Layer = f(2), .Position = Point(f(3), f(4)),
                                                          .Rotation = Number(f(5)), .ScaleFactor = Number(f(6))}
                        AddEntity(space, insert)
                    Case "ATTRIB"
                        Dim attribute As New AttributeReference With {.Tag = f(1), .TextString = Rest(record, 2), .Owner = space}
                        attribute.Register(Me)
                        insert.AttributeCollection.Add(attribute.ObjectId)
                    Case "PARAM"
                        insert.DynamicBlockReferencePropertyCollection.Add(
                            New DynamicBlockReferenceProperty(DynamicBlockReferencePropertyUnitsType.Angular, Number(f(2))))
                    Case "VIEWPORT"
                        Dim vp As New Viewport With {.Center = Point(f(1), f(2)), .Width = Number(f(3)), .Height = Number(f(4)), .CustomScale = Number(f(5))}
                        vp.Frozen.AddRange(f.Skip(6).Select(Function(name) New LayerTableRecord With {.Name = name}))
                        AddEntity(space, vp)
                    Case Else
                        Throw New InvalidDataException(fileName & ": unknown record " & f(0))
                End Select
            Next
        End Sub

        ''' <summary>
        ''' Copies each entity of the ids' own database into the owner's block, in order; a layer
        ''' that a copy uses or freezes is found by name in the owner's database, else added there.
        ''' </summary>
        Public Sub WblockCloneObjects(identifiers As ObjectIdCollection, id As ObjectId, mapping As IdMapping, cloning As DuplicateRecordCloning, deferTranslation As Boolean)
            ' The mapping is left empty, and cloning and deferTranslation are ignored, unlike
            ' AutoCAD, which records each pair of source and clone ids in the mapping; a layer of
            ' the same name is reused rather than settled by the cloning rule.
            Dim owner As BlockTableRecord = CType(id.Obj, BlockTableRecord)
            For Each source As ObjectId In identifiers
                Dim copy As Entity = CType(source.Obj.Clone(), Entity)
                owner.Db.AddEntity(owner, copy)
            Next
        End Sub
    End Class
End Namespace
