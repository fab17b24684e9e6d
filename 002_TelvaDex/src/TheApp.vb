''' <summary>
''' Keeps one shared COM handle to an already running AutoCAD, attached once by Initialize and
''' dropped by Close.
''' </summary>
Public Class TheApp

    Public Shared Acad As Autodesk.AutoCAD.Interop.IAcadApplication
    Public Shared Function Initialize() As Boolean
        Try
            If IsNothing(Acad) Then
                Acad = GetObject(, "Autocad.Application.19.1")
            End If
        Catch ex As Exception
            ' Reached when no matching instance is running, which leaves Acad unset.
            Return False
        End Try

        Return True

    End Function

    Public Shared Sub Close()
        Acad = Nothing
    End Sub

End Class
