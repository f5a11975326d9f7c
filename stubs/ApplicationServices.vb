' Stand-in for AutoCAD's Autodesk.AutoCAD.ApplicationServices, .EditorInput and .Runtime: the
' documents, the command line and the commands, with only the members that src/ calls.
Imports System.Globalization
Imports System.Text.RegularExpressions
Imports System.Windows.Forms
Imports Autodesk.AutoCAD.DatabaseServices
Imports Autodesk.AutoCAD.EditorInput

Namespace Global.Autodesk.AutoCAD.Runtime
    <AttributeUsage(AttributeTargets.Method)>
    Public Class CommandMethodAttribute
        Inherits Attribute
        Public ReadOnly Property GlobalName As String
        Public Sub New(globalName As String)
            Me.GlobalName = globalName
        End Sub
    End Class
End Namespace

Namespace Global.Autodesk.AutoCAD.ApplicationServices
    Public Class DocumentLock
        Implements IDisposable
        ''' <summary>
        ''' Releases nothing, since LockDocument locks nothing; in AutoCAD, disposing the lock ends
        ''' the exclusive access that LockDocument took.
        ''' </summary>
        Public Sub Dispose() Implements IDisposable.Dispose
        End Sub
    End Class

    Public Class Document
        Public ReadOnly Property Name As String
        Public ReadOnly Property Database As New Database
        Public ReadOnly Property Editor As Editor
        Friend Sub New(fileName As String)
            Name = fileName
            Database.ReadDwgFile(fileName, FileOpenMode.OpenForReadAndReadShare, True, "")
            Editor = New Editor(Database)
        End Sub
        Public Function LockDocument() As DocumentLock
            Return New DocumentLock
        End Function
    End Class

    Public Class DocumentCollection
        Public Property MdiActiveDocument As Document
        ''' <summary>The host's part: opens a drawing as the active document and working database.</summary>
        Public Function Open(fileName As String) As Document
            MdiActiveDocument = New Document(fileName)
            HostApplicationServices.WorkingDatabase = MdiActiveDocument.Database
            Return MdiActiveDocument
        End Function
    End Class

    Public NotInheritable Class Application
        ''' <summary>The form last shown modeless; the host runs its message loop until it closes.</summary>
        Friend Shared ModelessForm As Form
        Public Shared Sub ShowModelessDialog(formToShow As Form)
            ModelessForm = formToShow
            formToShow.Show()
        End Sub
    End Class
End Namespace

Namespace Global.Autodesk.AutoCAD.ApplicationServices.Core
    Public NotInheritable Class Application
        Private Shared ReadOnly systemVariables As New Dictionary(Of String, Object)(StringComparer.OrdinalIgnoreCase)
        Public Shared ReadOnly Property DocumentManager As New DocumentCollection
        ''' <summary>
        ''' Any name and value are stored without a check and change nothing else, unlike AutoCAD,
        ''' which rejects an unknown variable name or a value of the wrong type and applies the
        ''' setting to the drawing.
        ''' </summary>
        Public Shared Sub SetSystemVariable(name As String, value As Object)
            systemVariables(name) = value
        End Sub
    End Class
End Namespace

Namespace Global.Autodesk.AutoCAD.EditorInput
    Public Enum PromptStatus
        [Error] = -5001
        Cancel = -5002
        OK = 5100
    End Enum

    Public Class SelectionSet
        Private ReadOnly ids As ObjectId()
        Friend Sub New(ids As ObjectId())
            Me.ids = ids
        End Sub
        Public Function GetObjectIds() As ObjectId()
            Return ids
        End Function
    End Class

    Public Class PromptSelectionResult
        Public ReadOnly Property Status As PromptStatus
        Public ReadOnly Property Value As SelectionSet
        Friend Sub New(status As PromptStatus, entities As IEnumerable(Of Entity))
            Me.Status = status
            If status = PromptStatus.OK Then Value = New SelectionSet(entities.Select(Function(e) e.ObjectId).ToArray())
        End Sub
    End Class

    Public Class PromptSelectionOptions
        Public Property MessageForAdding As String
        Public Property MessageForRemoval As String
    End Class

    ''' <summary>The command line is the console.</summary>
    Public Class Editor
        Private ReadOnly db As Database
        Friend Sub New(db As Database)
            Me.db = db
        End Sub
        Public Sub WriteMessage(message As String)
            Console.Write(message)
        End Sub
        Private Shared Function Result(entities As List(Of Entity)) As PromptSelectionResult
            Return New PromptSelectionResult(If(entities.Count > 0, PromptStatus.OK, PromptStatus.Error), entities)
        End Function
        Public Function SelectAll(filter As SelectionFilter) As PromptSelectionResult
            Return Result(db.AllEntities().Where(Function(e) filter.Matches(e)).ToList())
        End Function
        ''' <summary>Picking on a console: one line of handles; an empty line or no input cancels.</summary>
        Public Function GetSelection(options As PromptSelectionOptions, filter As SelectionFilter) As PromptSelectionResult
            Console.Write(options.MessageForAdding & ": ")
            Dim picked As String = Console.ReadLine()
            If String.IsNullOrWhiteSpace(picked) Then Return New PromptSelectionResult(PromptStatus.Cancel, Nothing)
            Dim picks As String() = Regex.Split(picked.Trim().ToUpperInvariant(), "[\s,]+")
            Return Result(db.AllEntities().Where(Function(e) picks.Contains(e.Handle.ToString()) AndAlso filter.Matches(e)).ToList())
        End Function
        ''' <summary>
        ''' Only prints the view's centre, taken as target plus centre point, and its size; the view
        ''' of the drawing is not changed as it is in AutoCAD.
        ''' </summary>
        Public Sub SetCurrentView(view As ViewTableRecord)
            Console.WriteLine(String.Format(CultureInfo.InvariantCulture, "[view] centre ({0},{1}) size {2} x {3}",
                view.Target.X + view.CenterPoint.X, view.Target.Y + view.CenterPoint.Y, view.Width, view.Height))
        End Sub
    End Class
End Namespace
