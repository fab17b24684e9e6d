''' <summary>
''' Keeps one shared handle to a running AutoCAD instance; Initialize attaches once and reports
''' success, and Close drops it so Initialize reattaches.
''' </summary>
Public Class TheApp

    Public Shared Acad As Autodesk.AutoCAD.Interop.IAcadApplication

    Public Shared Function Initialize() As Boolean

        Try
            If IsNothing(Acad) Then
                Acad = GetObject(, "Autocad.Application.19")
            End If

        Catch e As Exception
            ' When no instance is running, Acad stays Nothing and the caller gets False.
            Return False
        End Try

        Return True

    End Function

    Public Shared Sub Close()

        Acad = Nothing

    End Sub

End Class
