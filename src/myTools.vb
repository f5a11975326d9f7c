' Computes a bounding box for a block reference from the parts it explodes into, leaving out text,
' attributes, rays, dimensions and hatches, and disposes each part after use.
Imports System.Runtime.InteropServices
Imports Autodesk.AutoCAD.ApplicationServices.Core
Imports Autodesk.AutoCAD.ApplicationServices.Application
Imports Autodesk.AutoCAD.Colors
Imports Autodesk.AutoCAD.GraphicsInterface
Imports Autodesk.AutoCAD.ApplicationServices
Imports Autodesk.AutoCAD.EditorInput
Imports Autodesk.AutoCAD.DatabaseServices
Imports Autodesk.AutoCAD.Geometry

Public Class myTools
    Public Shared Function getExtents(ByRef BlRef As BlockReference) As Extents3d
        Dim extt As Extents3d = Nothing
        Dim ents As New DBObjectCollection
        Dim first As Boolean = True

        ' Explode fills ents with new entities that are not added to the drawing, so this method
        ' owns and must dispose them.
        BlRef.Explode(ents)
        If Not ents Is Nothing AndAlso ents.Count > 0 Then
            For Each obj As Entity In ents

                ' Dimension is only a base class: every concrete dimension is skipped under its name.
                Dim oName As String = If(TypeOf obj Is Dimension, GetType(Dimension).Name, obj.GetType().Name)
                Select Case (oName)
                    Case (GetType(DBText).Name)
                    Case (GetType(MText).Name)
                    Case (GetType(AttributeDefinition).Name)
                    Case (GetType(AttributeReference).Name)
                    Case (GetType(Ray).Name)
                    Case (GetType(Dimension).Name)
                    Case (GetType(Hatch).Name)

                    Case Else
                        ' A part whose extents throw is simply left out of the box.
                        Try
                            Dim e As Extents3d = obj.GeometricExtents
                            ' The first measured part seeds the box, so the default value never
                            ' joins the union; parts (1,1)-(2,2) then (5,0)-(6,3) give
                            ' (1,0)-(6,3).
                            If first = True Then
                                extt = New Extents3d(e.MinPoint, e.MaxPoint)
                                first = False
                            Else
                                extt.AddExtents(e)
                            End If
                        Catch ex As Exception
                        End Try
                End Select
                obj.Dispose()

            Next
        End If
        ' If no part gave extents, the default Extents3d comes back unchanged.
        Return extt

    End Function

End Class
