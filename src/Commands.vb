Imports System.Windows.Forms
Imports Autodesk.AutoCAD.ApplicationServices
Imports Autodesk.AutoCAD.DatabaseServices
Imports Autodesk.AutoCAD.EditorInput
Imports Autodesk.AutoCAD.Runtime

Public Class Commands
    ''' <summary>
    ''' Shared flag that other code in the assembly can read; once LorviTec_ActivateDebug sets it,
    ''' nothing here clears it.
    ''' </summary>
    Friend Shared isDebugON As Boolean = False
    'Autocad Command 
    <CommandMethod("LorviTec")>
    Shared Sub LorviTec()
        ' Throwing past the later cutoff aborts the command before any BlockEditor is created.
        If Now > #3/31/2023# Then Throw New Exception("Testversion abgelaufen, bitte nehmen Sie mit Planungsbüro Beispiel Kontakt auf (office@beispiel.example)")
        ' Reached only when the line above did not throw, so this warning appears only between the
        ' two cutoffs.
        If Now > #2/28/2023# Then

            MsgBox("Testversion läuft in 1 Monat aus, bitte nehmen Sie mit Planungsbüro Beispiel Kontakt auf (office@beispiel.example)")

        End If
        ' Each command run builds a fresh editor instance and hands control to its Main.
        Dim En As New BlockEditor
        En.Main()
    End Sub

    <CommandMethod("LorviTec_ActivateDebug")>
    Shared Sub LorviTec_ActivateDebug()
        isDebugON = True
    End Sub

End Class
