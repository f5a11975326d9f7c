Imports System.Configuration
Imports System.IO
Imports System.Reflection
Imports System.Windows.Forms
Imports Autodesk.AutoCAD.ApplicationServices
Imports Autodesk.AutoCAD.DatabaseServices
Imports Xunit

<Assembly: CollectionBehavior(DisableTestParallelization:=True)>

''' <summary>
''' Opens a sample drawing of stubs/ in the AutoCAD stand-in and starts the form behind the expiry
''' check, at BlockEditor.Main, with the settings at their defaults but the display name NAME; the
''' command line is captured.
''' </summary>
Public MustInherit Class FormTest
    Implements IDisposable
    Protected Shared ReadOnly Samples As String = AppDomain.CurrentDomain.BaseDirectory
    Protected Shared ReadOnly Template As String = Path.Combine(Samples, "Vorlage.dwg")
    Protected ReadOnly CommandLine As New StringWriter
    Private ReadOnly console0 As TextWriter = Console.Out
    Protected Form As F_DynBlock

    Protected Sub New()
        ' Settings.Reset keeps what a former run saved under Mono, so each default is put back here.
        For Each setting As SettingsProperty In TORTERIO.My.MySettings.Default.Properties
            TORTERIO.My.MySettings.Default(setting.Name) = Convert.ChangeType(setting.DefaultValue, setting.PropertyType)
        Next
        ' The sample's carpets are named by their NAME attribute.
        TORTERIO.My.MySettings.Default.DisplayName = "NAME"
        Console.SetOut(CommandLine)
    End Sub

    ''' <summary>picks: the handles typed at the selection prompt; empty picks everything.</summary>
    Protected Function Start(Optional picks As String = "") As F_DynBlock
        Console.SetIn(New StringReader(picks & vbLf))
        Core.Application.DocumentManager.Open(Path.Combine(Samples, "Wohnung.dwg"))
        Call New BlockEditor().Main()
        Form = BlockEditor.pAppForm
        Return Form
    End Function

    Protected ReadOnly Property Drawing As Database
        Get
            Return Core.Application.DocumentManager.MdiActiveDocument.Database
        End Get
    End Property

    Protected Function Carpet(key As String) As BlockEditor.Carpet
        Return Form.tBlockRefList(key)
    End Function

    Protected Function Opened(id As ObjectId) As DBObject
        Return Drawing.TransactionManager.StartTransaction().GetObject(id, OpenMode.ForRead)
    End Function

    Protected Function LayoutNames() As List(Of String)
        Return CType(Opened(Drawing.LayoutDictionaryId), DBDictionary).Cast(Of DBDictionaryEntry)().Select(Function(e) e.Key).ToList()
    End Function

    Protected Function LayoutNamed(name As String) As Layout
        Return CType(Opened(LayoutManager.Current.GetLayoutId(name)), Layout)
    End Function

    ''' <summary>The viewports of a layout's paper space after its overall one.</summary>
    Protected Function Viewports(layoutName As String) As List(Of Viewport)
        Dim space As IEnumerable = CType(Opened(LayoutNamed(layoutName).BlockTableRecordId), IEnumerable)
        Return space.Cast(Of ObjectId)().Select(Function(id) Opened(id)).OfType(Of Viewport)().Skip(1).ToList()
    End Function

    ''' <summary>Imports the template's layouts as the user does: path typed, button pressed.</summary>
    Protected Sub ImportTemplate()
        Form.TB_LayoutsPath.Text = Template
        Form.B_ImportLayouts.PerformClick()
    End Sub

    Private Shared Function Field(target As Object, name As String) As Object
        Dim type As Type = target.GetType()
        While type.GetField(name, BindingFlags.NonPublic Or BindingFlags.Instance) Is Nothing
            type = type.BaseType
        End While
        Return type.GetField(name, BindingFlags.NonPublic Or BindingFlags.Instance).GetValue(target)
    End Function

    ''' <summary>
    ''' Runs action and answers what it opens modally: each message box is closed and its text
    ''' returned; a file dialog gets fileName typed in and Open clicked.
    ''' </summary>
    Protected Shared Function Messages(action As Action, Optional fileName As String = Nothing) As List(Of String)
        Dim texts As New List(Of String)
        Using timer As New Timer With {.Interval = 50}
            AddHandler timer.Tick,
                Sub()
                    For Each open As Form In System.Windows.Forms.Application.OpenForms.Cast(Of Form)().ToList()
                        If open.GetType().Name = "MessageBoxForm" Then
                            texts.Add(CStr(Field(open, "msgbox_text")))
                            open.Close()
                        ElseIf open.GetType().Name = "DialogForm" Then
                            Dim dialog As Object = Field(open, "owner")
                            CType(Field(dialog, "fileNameComboBox"), ComboBox).Text = fileName
                            CType(Field(dialog, "openSaveButton"), Button).PerformClick()
                        End If
                    Next
                End Sub
            timer.Start()
            action()
        End Using
        Return texts
    End Function

    Public Sub Dispose() Implements IDisposable.Dispose
        If Form IsNot Nothing Then Form.Close()
        Commands.isDebugON = False
        Console.SetOut(console0)
    End Sub
End Class
