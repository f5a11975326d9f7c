' Stand-in for AutoCAD's Autodesk.AutoCAD.DatabaseServices: the objects of a drawing read from the
' stand-in's text format (see README and Database.vb), with only the members that src/ calls.
Imports System.Text.RegularExpressions
Imports Autodesk.AutoCAD.Geometry

Namespace Global.Autodesk.AutoCAD.DatabaseServices
    Public Enum OpenMode
        ForRead
        ForWrite
    End Enum
    Public Enum DxfCode
        Start = 0
        LayerName = 8
        LayoutName = 410
    End Enum
    Public Enum UnitsValue
        Undefined = 0
        Inches = 1
        Feet = 2
        Millimeters = 4
        Centimeters = 5
        Meters = 6
    End Enum
    Public Enum PlotPaperUnit
        Inches
        Millimeters
        Pixels
    End Enum
    Public Enum DuplicateRecordCloning
        Ignore = 1
    End Enum
    Public Enum FileOpenMode
        OpenForReadAndReadShare = 3
    End Enum
    Public Enum DynamicBlockReferencePropertyUnitsType
        NoUnits
        Angular
    End Enum

    Public Class RXClass
        Public ReadOnly Property DxfName As String
        Friend Sub New(name As String)
            DxfName = name
        End Sub
    End Class

    Public Structure Handle
        Friend ReadOnly Value As Long
        Friend Sub New(value As Long)
            Me.Value = value
        End Sub
        Public Overrides Function ToString() As String
            Return Value.ToString("X")
        End Function
    End Structure

    Public Structure ObjectId
        Friend ReadOnly Obj As DBObject
        Friend Sub New(obj As DBObject)
            Me.Obj = obj
        End Sub
        Public Shared ReadOnly Property Null As ObjectId
        Public ReadOnly Property IsValid As Boolean
            Get
                Return Obj IsNot Nothing
            End Get
        End Property
        Public ReadOnly Property IsErased As Boolean
            Get
                Return Obj IsNot Nothing AndAlso Obj.IsErased
            End Get
        End Property
        ''' <summary>A number unique in the process, given in the order the objects were made.</summary>
        Public ReadOnly Property OldId As Long
            Get
                Return If(Obj Is Nothing, 0, Obj.Number)
            End Get
        End Property
        Public ReadOnly Property ObjectClass As RXClass
            Get
                ' A new RXClass is made at each call, so two results match only by DxfName;
                ' AutoCAD gives one shared RXClass per class.
                Return New RXClass(Obj.DxfName)
            End Get
        End Property
    End Structure

    Public Class ObjectIdCollection
        Inherits List(Of ObjectId)
    End Class
    Public Class DBObjectCollection
        Inherits List(Of DBObject)
    End Class
    Public Class AttributeCollection
        Inherits List(Of ObjectId)
    End Class
    Public Class IdMapping
    End Class

    Public Class DBObject
        Implements IDisposable
        Private Shared lastNumber As Long
        Friend Number As Long
        Friend Db As Database
        Friend HandleValue As Long
        Friend Erased As Boolean
        Public ReadOnly Property IsErased As Boolean
            Get
                Return Erased
            End Get
        End Property
        Friend Overridable ReadOnly Property DxfName As String
            Get
                Return ""
            End Get
        End Property
        ''' <summary>Gives the object its id and handle in db.</summary>
        Friend Sub Register(owner As Database)
            Db = owner
            Number = Threading.Interlocked.Increment(lastNumber)
            HandleValue = owner.NextHandle()
        End Sub
        Public ReadOnly Property ObjectId As ObjectId
            Get
                Return If(Db Is Nothing, ObjectId.Null, New ObjectId(Me))
            End Get
        End Property
        Public ReadOnly Property Id As ObjectId
            Get
                Return ObjectId
            End Get
        End Property
        Public ReadOnly Property Database As Database
            Get
                Return Db
            End Get
        End Property
        Public ReadOnly Property Handle As Handle
            Get
                Return New Handle(HandleValue)
            End Get
        End Property
        ''' <summary>A copy that belongs to no database.</summary>
        Public Overridable Function Clone() As Object
            Dim copy As DBObject = CType(MemberwiseClone(), DBObject)
            copy.Db = Nothing
            copy.Number = 0
            copy.HandleValue = 0
            Return copy
        End Function
        Public Sub Dispose() Implements IDisposable.Dispose
        End Sub
        Public Shared Operator =(a As DBObject, b As DBObject) As Boolean
            Return a Is b
        End Operator
        Public Shared Operator <>(a As DBObject, b As DBObject) As Boolean
            Return a IsNot b
        End Operator
    End Class

    Public Class Entity
        Inherits DBObject
        Friend Owner As BlockTableRecord
        Friend Layer As String = "0"
        ''' <summary>Only lines have geometry here; other entities throw, as AutoCAD does for null extents.</summary>
        Public Overridable ReadOnly Property GeometricExtents As Extents3d
            Get
                Throw New InvalidOperationException("eNullExtents")
            End Get
        End Property
        ''' <summary>
        ''' Does nothing for every entity except lines and inserts, so other copies placed by
        ''' Explode stay where they are; AutoCAD moves every entity.
        ''' </summary>
        Public Overridable Sub TransformBy(transform As Matrix3d)
        End Sub
        ''' <summary>
        ''' Writes the handle to the console instead of highlighting the entity on screen.
        ''' </summary>
        Public Sub Highlight()
            Console.WriteLine("[highlight] " & Handle.ToString())
        End Sub
    End Class

    Public Class Line
        Inherits Entity
        Friend StartPoint, EndPoint As Point3d
        Friend Overrides ReadOnly Property DxfName As String
            Get
                Return "LINE"
            End Get
        End Property
        Public Overrides ReadOnly Property GeometricExtents As Extents3d
            Get
                Return New Extents3d(New Point3d(Math.Min(StartPoint.X, EndPoint.X), Math.Min(StartPoint.Y, EndPoint.Y), 0),
                                     New Point3d(Math.Max(StartPoint.X, EndPoint.X), Math.Max(StartPoint.Y, EndPoint.Y), 0))
            End Get
        End Property
        Public Overrides Sub TransformBy(transform As Matrix3d)
            StartPoint = transform.Apply(StartPoint)
            EndPoint = transform.Apply(EndPoint)
        End Sub
    End Class

    Public Class DBText
        Inherits Entity
        Public Property TextString As String
        Friend Overrides ReadOnly Property DxfName As String
            Get
                Return "TEXT"
            End Get
        End Property
    End Class
    Public Class AttributeReference
        Inherits DBText
        Public Property Tag As String
        Friend Overrides ReadOnly Property DxfName As String
            Get
                Return "ATTRIB"
            End Get
        End Property
    End Class
    Public Class AttributeDefinition
        Inherits DBText
    End Class
    Public Class MText
        Inherits Entity
    End Class
    Public Class Ray
        Inherits Entity
    End Class
    Public Class Dimension
        Inherits Entity
    End Class
    Public Class Hatch
        Inherits Entity
    End Class

    Public Class DynamicBlockReferenceProperty
        Public ReadOnly Property UnitsType As DynamicBlockReferencePropertyUnitsType
        Public ReadOnly Property Value As Object
        Friend Sub New(unitsType As DynamicBlockReferencePropertyUnitsType, value As Object)
            Me.UnitsType = unitsType
            Me.Value = value
        End Sub
    End Class
    Public Class DynamicBlockReferencePropertyCollection
        Inherits List(Of DynamicBlockReferenceProperty)
    End Class

    Public Class BlockReference
        Inherits Entity
        Friend Definition As BlockTableRecord
        Friend Position As Point3d
        Friend ScaleFactor As Double = 1
        Public Property Rotation As Double
        Public ReadOnly Property AttributeCollection As New AttributeCollection
        Public ReadOnly Property DynamicBlockReferencePropertyCollection As New DynamicBlockReferencePropertyCollection
        Friend Overrides ReadOnly Property DxfName As String
            Get
                Return "INSERT"
            End Get
        End Property
        Public ReadOnly Property Name As String
            Get
                Return Definition.Name
            End Get
        End Property
        ''' <summary>
        ''' True only when this insert carries dynamic properties from PARAM records; in AutoCAD it
        ''' depends on whether the block definition is dynamic.
        ''' </summary>
        Public ReadOnly Property IsDynamicBlock As Boolean
            Get
                Return DynamicBlockReferencePropertyCollection.Count > 0
            End Get
        End Property
        Public ReadOnly Property BlockTransform As Matrix3d
            Get
                Return Matrix3d.Placement(Position, Rotation, ScaleFactor)
            End Get
        End Property
        ''' <summary>
        ''' Keeps one uniform scale and a rotation about Z taken from the combined matrix, so a
        ''' mirroring or non-uniform transform is lost, where AutoCAD keeps separate X, Y and Z
        ''' scale factors.
        ''' </summary>
        Public Overrides Sub TransformBy(transform As Matrix3d)
            Dim m As Matrix3d = transform * BlockTransform
            ScaleFactor = Math.Sqrt(m.A * m.A + m.C * m.C)
            Rotation = Math.Atan2(m.C, m.A)
            Position = New Point3d(m.TX, m.TY, 0)
        End Sub
        ''' <summary>Copies of the definition's entities, placed as this insert places them.</summary>
        Public Sub Explode(entitySet As DBObjectCollection)
            For Each e As Entity In Definition.Entities
                Dim copy As Entity = CType(e.Clone(), Entity)
                copy.TransformBy(BlockTransform)
                entitySet.Add(copy)
            Next
        End Sub
        Public Overrides ReadOnly Property GeometricExtents As Extents3d
            Get
                Dim parts As New DBObjectCollection
                Explode(parts)
                Dim boxes = parts.OfType(Of Line)().Select(Function(l) l.GeometricExtents).ToList()
                If boxes.Count = 0 Then Return MyBase.GeometricExtents
                Dim result As Extents3d = boxes(0)
                For Each box In boxes.Skip(1)
                    result.AddExtents(box)
                Next
                Return result
            End Get
        End Property
    End Class

    Public Class Viewport
        Inherits Entity
        Friend Center As Point3d
        Friend Frozen As New List(Of LayerTableRecord)
        Public Property Width As Double
        Public Property Height As Double
        Public Property CustomScale As Double
        Public Property ViewCenter As Point2d
        Public Property ViewTarget As Point3d
        Public Property TwistAngle As Double
        Public Property Locked As Boolean
        Friend Overrides ReadOnly Property DxfName As String
            Get
                Return "VIEWPORT"
            End Get
        End Property
        Public Function GetFrozenLayers() As ObjectIdCollection
            Dim ids As New ObjectIdCollection
            ids.AddRange(Frozen.Select(Function(l) l.ObjectId))
            Return ids
        End Function
        Public Sub FreezeLayersInViewport(layerIds As IEnumerator)
            While layerIds.MoveNext()
                Dim layer As LayerTableRecord = CType(layerIds.Current, ObjectId).Obj
                If Not Frozen.Contains(layer) Then Frozen.Add(layer)
            End While
        End Sub
        ''' <summary>
        ''' Prints the viewport's settings instead of redrawing it.
        ''' </summary>
        Public Sub UpdateDisplay()
            Console.WriteLine(String.Format(Globalization.CultureInfo.InvariantCulture,
                "[viewport] {0} target {1} twist {2:0.######} scale {3} locked {4} frozen {5}",
                Handle, ViewTarget, TwistAngle, CustomScale, Locked, String.Join(",", Frozen.Select(Function(l) l.Name))))
        End Sub
    End Class

    Public Class BlockTableRecord
        Inherits DBObject
        Implements IEnumerable
        Friend Name As String
        ''' <summary>The layout whose space this is; Nothing for a block definition.</summary>
        Friend Layout As Layout
        Friend ReadOnly Entities As New List(Of Entity)
        Public Function GetEnumerator() As IEnumerator Implements IEnumerable.GetEnumerator
            Return Entities.Where(Function(e) Not e.IsErased).Select(Function(e) e.ObjectId).GetEnumerator()
        End Function
    End Class

    Public Structure CustomScale
        Public ReadOnly Property Numerator As Double
        Public ReadOnly Property Denominator As Double
        Friend Sub New(numerator As Double, denominator As Double)
            Me.Numerator = numerator
            Me.Denominator = denominator
        End Sub
    End Structure

    Public Class Layout
        Inherits DBObject
        Friend Space As BlockTableRecord
        Public Property LayoutName As String
        Public Property PlotPaperSize As Point2d
        Public Property PlotPaperUnits As PlotPaperUnit = PlotPaperUnit.Millimeters
        Public Property CustomPrintScale As New CustomScale(1, 1)
        Public ReadOnly Property BlockTableRecordId As ObjectId
            Get
                Return Space.ObjectId
            End Get
        End Property
        ''' <summary>Takes the other layout's plot settings, not its name or entities.</summary>
        Public Sub CopyFrom(other As DBObject)
            Dim source As Layout = CType(other, Layout)
            PlotPaperSize = source.PlotPaperSize
            PlotPaperUnits = source.PlotPaperUnits
            CustomPrintScale = source.CustomPrintScale
        End Sub
    End Class

    Public Structure DBDictionaryEntry
        Public ReadOnly Property Key As String
        Public ReadOnly Property Value As ObjectId
        Friend Sub New(key As String, value As ObjectId)
            Me.Key = key
            Me.Value = value
        End Sub
    End Structure

    ''' <summary>The layout dictionary of a drawing, in name order.</summary>
    Public Class DBDictionary
        Inherits DBObject
        Implements IEnumerable
        Public Function Contains(name As String) As Boolean
            Return Db.FindLayout(name) IsNot Nothing
        End Function
        Public Function GetEnumerator() As IEnumerator Implements IEnumerable.GetEnumerator
            Return Db.Layouts.OrderBy(Function(l) l.LayoutName, StringComparer.OrdinalIgnoreCase) _
                .Select(Function(l) New DBDictionaryEntry(l.LayoutName, l.ObjectId)).GetEnumerator()
        End Function
    End Class

    Public Class LayerTableRecord
        Inherits DBObject
        Public Property Name As String
    End Class
    Public Class LayerTable
        Inherits DBObject
        Public Function Has(name As String) As Boolean
            Return Db.FindLayer(name) IsNot Nothing
        End Function
        Default Public ReadOnly Property Item(name As String) As ObjectId
            Get
                ' An unknown name fails here with a NullReferenceException, where AutoCAD throws
                ' its own exception for a missing key.
                Return Db.FindLayer(name).ObjectId
            End Get
        End Property
    End Class

    Public Class ViewTableRecord
        Inherits DBObject
        Public Property Height As Double
        Public Property Width As Double
        Public Property Target As Point3d
        Public Property CenterPoint As Point2d
    End Class

    Public Class Transaction
        Implements IDisposable
        ''' <summary>
        ''' The mode is ignored, so an object opened ForRead can be changed and an erased object is
        ''' returned; AutoCAD throws on a write to an object not opened for write and, by default,
        ''' on an erased id.
        ''' </summary>
        Public Function GetObject(id As ObjectId, mode As OpenMode) As DBObject
            If Not id.IsValid Then Throw New ArgumentNullException(NameOf(id), "eNullObjectId")
            Return id.Obj
        End Function
        Public Sub Commit()
        End Sub
        ''' <summary>
        ''' Changes already sit in the objects, so they stay even without Commit; AutoCAD rolls back
        ''' a transaction that is disposed uncommitted.
        ''' </summary>
        Public Sub Dispose() Implements IDisposable.Dispose
        End Sub
    End Class
    Public Class TransactionManager
        Public Function StartTransaction() As Transaction
            Return New Transaction
        End Function
    End Class

    Public NotInheritable Class HostApplicationServices
        Public Shared Property WorkingDatabase As Database
    End Class

    ''' <summary>Works on HostApplicationServices.WorkingDatabase at each call.</summary>
    Public Class LayoutManager
        Public Shared ReadOnly Property Current As New LayoutManager
        Private ReadOnly Property Db As Database
            Get
                Return HostApplicationServices.WorkingDatabase
            End Get
        End Property
        Public Function GetLayoutId(name As String) As ObjectId
            Dim found As Layout = Db.FindLayout(name)
            Return If(found Is Nothing, ObjectId.Null, found.ObjectId)
        End Function
        Public Function CreateLayout(name As String) As ObjectId
            If Db.FindLayout(name) IsNot Nothing Then Throw New ArgumentException("eDuplicateRecordName: " & name)
            Return Db.AddLayout(name).ObjectId
        End Function
        ''' <summary>
        ''' Any layout can be deleted here, Model included, and an unknown name fails with a
        ''' NullReferenceException; AutoCAD refuses to delete the Model layout.
        ''' </summary>
        Public Sub DeleteLayout(name As String)
            Dim found As Layout = Db.FindLayout(name)
            Db.Layouts.Remove(found)
            found.Erased = True
            found.Space.Erased = True
            found.Space.Entities.ForEach(Sub(e) e.Erased = True)
            If found.LayoutName = Db.CurrentLayout Then Db.CurrentLayout = "Model"
        End Sub
        Public ReadOnly Property LayoutCount As Integer
            Get
                Return Db.Layouts.Count
            End Get
        End Property
        Public Sub SetCurrentLayoutId(layoutId As ObjectId)
            CurrentLayout = CType(layoutId.Obj, Layout).LayoutName
        End Sub
        Public Property CurrentLayout As String
            Get
                Return Db.CurrentLayout
            End Get
            Set(value As String)
                Dim found As Layout = Db.FindLayout(value)
                If found Is Nothing Then Throw New ArgumentException("eKeyNotFound: " & value)
                Db.CurrentLayout = found.LayoutName
                Console.WriteLine("[layout] " & found.LayoutName)
            End Set
        End Property
    End Class

    Public Class TypedValue
        Friend ReadOnly TypeCode As Integer
        Friend ReadOnly Value As Object
        Public Sub New(typeCode As Integer, value As Object)
            Me.TypeCode = typeCode
            Me.Value = value
        End Sub
    End Class

    Public Class SelectionFilter
        Private ReadOnly values As TypedValue()
        Public Sub New(value As TypedValue())
            values = value
        End Sub
        ''' <summary>True when e matches every value, strings with AutoCAD's wildcards * and ?.</summary>
        Friend Function Matches(e As Entity) As Boolean
            ' Only DXF codes 0, 8 and 410 and the wildcards * and ? are understood; AutoCAD's
            ' filters take many more codes, and also #, @, ~, brackets and comma-separated
            ' alternatives.
            For Each tv As TypedValue In values
                Dim actual As String
                Select Case tv.TypeCode
                    Case DxfCode.Start : actual = e.DxfName
                    Case DxfCode.LayerName : actual = e.Layer
                    Case DxfCode.LayoutName : actual = e.Owner.Layout.LayoutName
                    Case Else : Throw New NotSupportedException("DXF code " & tv.TypeCode)
                End Select
                Dim pattern As String = "^" & Regex.Escape(CStr(tv.Value)).Replace("\*", ".*").Replace("\?", ".") & "$"
                If Not Regex.IsMatch(actual, pattern, RegexOptions.IgnoreCase) Then Return False
            Next
            Return True
        End Function
    End Class
End Namespace
