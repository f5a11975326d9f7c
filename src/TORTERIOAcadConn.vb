Imports Autodesk.AutoCAD.ApplicationServices

Namespace TORTERIOAcadConn
    Public Class TORTERIOAcConn
        ''' <summary>
        ''' Writes Message to the command line of the active drawing, with a new line before and
        ''' after as asked; ShowAlert also shows it in a message box.
        ''' </summary>
        Public Shared Sub AcSendMessage(Message As String, NewLineBefore As Boolean, ShowAlert As Boolean, NewLineAfter As Boolean)
            Dim ed = Core.Application.DocumentManager.MdiActiveDocument.Editor
            ed.WriteMessage(If(NewLineBefore, vbLf, "") & Message & If(NewLineAfter, vbLf, ""))
            If ShowAlert Then MsgBox(Message)
        End Sub
    End Class
End Namespace
