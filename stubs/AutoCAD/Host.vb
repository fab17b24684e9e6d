' Stand-in for AutoCAD: the host program, `acad <drawing file> <plug-in assembly> <command>`, the
' command attribute, the modeless dialogs, and GetObject attaching to the running stand-in.
Imports System.Reflection
Imports Autodesk.AutoCAD.Interop

' Mono's Interaction.GetObject cannot attach to a running program, so this one, in the global
' namespace, is bound ahead of it.
Public Module AcadGetObject
    Public Function GetObject(Optional PathName As String = Nothing, Optional [Class] As String = Nothing) As Object
        If AcadApplication.Running IsNot Nothing AndAlso [Class] IsNot Nothing AndAlso
           [Class].StartsWith("AutoCAD.Application", StringComparison.OrdinalIgnoreCase) Then
            Return AcadApplication.Running
        End If
        Throw New Exception("Cannot create ActiveX component.")
    End Function
End Module

Namespace Autodesk.AutoCAD.Runtime
    <AttributeUsage(AttributeTargets.Method)>
    Public Class CommandMethodAttribute
        Inherits Attribute

        Public ReadOnly Property GlobalName As String

        Public Sub New(globalName As String)
            Me.GlobalName = globalName
        End Sub
    End Class
End Namespace

Namespace Autodesk.AutoCAD.ApplicationServices
    Public NotInheritable Class Application
        Private Shared openDialogs As Integer
        ' Set while the host's message loop runs (Mono's Application.MessageLoop turns False after a
        ' message box).
        Friend Shared HostLoop As Boolean

        ' Shows the form without blocking; the host's message loop ends when the last one closes.
        Public Shared Sub ShowModelessDialog(formToShow As Form)
            openDialogs += 1
            AddHandler formToShow.FormClosed,
                Sub()
                    openDialogs -= 1
                    If openDialogs = 0 AndAlso HostLoop Then System.Windows.Forms.Application.ExitThread()
                End Sub
            formToShow.Show()
        End Sub

        Friend Shared ReadOnly Property HasDialogs As Boolean
            Get
                Return openDialogs > 0
            End Get
        End Property
    End Class
End Namespace

Public Module Host
    Public Function Main(args As String()) As Integer
        If args.Length <> 3 Then
            Console.Error.WriteLine("usage: acad <drawing file> <plug-in assembly> <command>")
            Return 2
        End If
        Dim app = AcadApplication.Start(args(0))
        If Not RunCommand(Assembly.LoadFrom(args(1)), args(2)) Then
            Console.Error.WriteLine("Unknown command: " & args(2))
            Return 1
        End If
        If Autodesk.AutoCAD.ApplicationServices.Application.HasDialogs Then
            Autodesk.AutoCAD.ApplicationServices.Application.HostLoop = True
            System.Windows.Forms.Application.Run()
        End If
        app.ActiveDocument.Print(Console.Out)
        Return 0
    End Function

    ' Runs the method whose CommandMethod names the command; False where none does.
    Public Function RunCommand(plugIn As Assembly, command As String) As Boolean
        For Each t In plugIn.GetTypes()
            For Each m In t.GetMethods()
                Dim a = m.GetCustomAttribute(Of Autodesk.AutoCAD.Runtime.CommandMethodAttribute)()
                If a IsNot Nothing AndAlso String.Equals(a.GlobalName, command, StringComparison.OrdinalIgnoreCase) Then
                    m.Invoke(If(m.IsStatic, Nothing, Activator.CreateInstance(t)), Nothing)
                    Return True
                End If
            Next
        Next
        Return False
    End Function
End Module
