' Stand-in for AutoCAD itself: opens a drawing, loads a plug-in and runs its commands, read from
' standard input as from AutoCAD's command line.
Imports System.Reflection
Imports Autodesk.AutoCAD.Runtime
Imports AcadApplication = Autodesk.AutoCAD.ApplicationServices.Application

Public Module Host
    ''' <summary>Arguments: the drawing, the plug-in's path.</summary>
    Public Function Main(args As String()) As Integer
        Autodesk.AutoCAD.ApplicationServices.Core.Application.DocumentManager.Open(args(0))
        Dim commands As New Dictionary(Of String, MethodInfo)(StringComparer.OrdinalIgnoreCase)
        For Each t As Type In Assembly.LoadFrom(args(1)).GetTypes()
            For Each m As MethodInfo In t.GetMethods(BindingFlags.Public Or BindingFlags.NonPublic Or BindingFlags.Static Or BindingFlags.Instance)
                Dim command As CommandMethodAttribute = m.GetCustomAttribute(Of CommandMethodAttribute)()
                If command IsNot Nothing Then commands(command.GlobalName) = m
            Next
        Next
        Do
            Console.Write("Befehl: ")
            Dim name As String = Console.ReadLine()
            If name Is Nothing Then Return 0
            name = name.Trim()
            If name.Length = 0 Then Continue Do
            Dim method As MethodInfo = Nothing
            If Not commands.TryGetValue(name, method) Then
                Console.WriteLine("Unbekannter Befehl """ & name.ToUpperInvariant() & """.")
                Continue Do
            End If
            Try
                ' This stub makes a fresh instance for each call, whereas AutoCAD keeps one
                ' instance per document for a command method that is not Shared.
                method.Invoke(If(method.IsStatic, Nothing, Activator.CreateInstance(method.DeclaringType)), Nothing)
            Catch ex As TargetInvocationException
                Console.WriteLine(ex.InnerException.Message)
            End Try
            Dim form As Windows.Forms.Form = AcadApplication.ModelessForm
            If form IsNot Nothing AndAlso Not form.IsDisposed AndAlso form.Visible Then Windows.Forms.Application.Run(form)
        Loop
    End Function
End Module
