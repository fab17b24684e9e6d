' Stand-in for AutoCAD: the application, its one drawing, selection sets and the command line
' (Autodesk.AutoCAD.Interop). Picks and selections are typed on standard input.
Imports System.Globalization
Imports System.IO
Imports Autodesk.AutoCAD.DatabaseServices
Imports Autodesk.AutoCAD.Interop.Common

Namespace Autodesk.AutoCAD.Interop

    Public Interface IAcadApplication
        ReadOnly Property Application As AcadApplication
        ReadOnly Property ActiveDocument As AcadDocument
        ReadOnly Property Caption As String
        Sub ZoomWindow(LowerLeft As Object, UpperRight As Object)
    End Interface

    Public Class AcadApplication
        Implements IAcadApplication

        ' The running AutoCAD that GetObject attaches to; Nothing while none runs.
        Public Shared Property Running As AcadApplication

        Private ReadOnly doc As AcadDocument

        ' The lower-left and upper-right corners of the last zoom window.
        Public Property View As Double()()

        ' Opens the drawing file and becomes the running AutoCAD.
        Public Shared Function Start(drawingFile As String) As AcadApplication
            Running = New AcadApplication(AcadDocument.Open(drawingFile))
            Return Running
        End Function

        Private Sub New(doc As AcadDocument)
            Me.doc = doc
            doc.Application = Me
        End Sub

        Public ReadOnly Property Application As AcadApplication Implements IAcadApplication.Application
            Get
                Return Me
            End Get
        End Property

        Public ReadOnly Property ActiveDocument As AcadDocument Implements IAcadApplication.ActiveDocument
            Get
                Return doc
            End Get
        End Property

        Public ReadOnly Property Caption As String Implements IAcadApplication.Caption
            Get
                Return "AutoCAD stand-in - [" & doc.Name & "]"
            End Get
        End Property

        Public Sub ZoomWindow(LowerLeft As Object, UpperRight As Object) Implements IAcadApplication.ZoomWindow
            ' AutoCAD changes the view on screen and writes nothing to standard output; this stub
            ' only stores the two corners in View and prints them.
            View = {AcadObject.ToPoint(LowerLeft), AcadObject.ToPoint(UpperRight)}
            Console.WriteLine("Zoom window: " & AcadObject.Fmt(View(0)) & " - " & AcadObject.Fmt(View(1)))
        End Sub
    End Class

    Public Class AcadDocument
        Private ReadOnly list As New List(Of AcadObject)
        Private nextHandle As Integer = 1

        Public Property Name As String
        Public Property Application As AcadApplication
        Public ReadOnly Property ModelSpace As New AcadModelSpace(Me)
        Public ReadOnly Property SelectionSets As New AcadSelectionSets(Me)
        Public ReadOnly Property Utility As New AcadUtility()
        Public ReadOnly Property TextStyles As New AcadTextStyles()

        Public ReadOnly Property Database As Database
            Get
                Return New Database(Me)
            End Get
        End Property

        ' The entities not erased, in the order they were added.
        Public ReadOnly Property Entities As AcadObject()
            Get
                Return list.ToArray()
            End Get
        End Property

        Friend Function Add(Of T As AcadObject)(entity As T) As T
            entity.Document = Me
            entity.Handle = nextHandle.ToString("X")
            nextHandle += 1
            list.Add(entity)
            Return entity
        End Function

        Friend Sub Remove(entity As AcadObject)
            list.Remove(entity)
            entity.Erased = True
        End Sub

        ' The entity under the handle (hexadecimal text), or Nothing where none is in the drawing.
        Friend Function Find(handle As String) As AcadObject
            Return list.FirstOrDefault(Function(e) String.Equals(e.Handle, handle, StringComparison.OrdinalIgnoreCase))
        End Function

        ' An unknown or erased handle throws.
        Public Function HandleToObject(Handle As String) As AcadObject
            Dim e = Find(Handle)
            If e Is Nothing Then Throw New ArgumentException("Unknown handle: " & Handle)
            Return e
        End Function

        ' Reads a drawing file: one entity a line, points as x,y or x,y,z, angles in degrees.
        Public Shared Function Open(path As String) As AcadDocument
            ' Unlike AutoCAD, which opens drawings in its own file formats, this stub reads a
            ' plain text list, and any keyword it does not know throws InvalidDataException.
            Dim doc As New AcadDocument With {.Name = IO.Path.GetFileName(path)}
            For Each line In File.ReadAllLines(path)
                Dim w = line.Split(New Char() {" "c, ControlChars.Tab}, StringSplitOptions.RemoveEmptyEntries)
                If w.Length = 0 Then Continue For
                Dim pts = w.Skip(1).Select(AddressOf ParsePoint).ToArray()
                Select Case w(0).ToUpperInvariant()
                    Case "STYLE" : doc.TextStyles.Add(w(1))
                    Case "LWPOLYLINE" : doc.Add(New AcadLWPolyline(pts.SelectMany(Function(p) p.Take(2)).ToArray()))
                    Case "POINT" : doc.ModelSpace.AddPoint(pts(0))
                    Case "LINE" : doc.ModelSpace.AddLine(pts(0), pts(1))
                    Case "CIRCLE" : doc.ModelSpace.AddCircle(pts(0), Num(w(2)))
                    Case "ARC" : doc.Add(New AcadArc(pts(0), Num(w(2)), Num(w(3)) * Math.PI / 180, Num(w(4)) * Math.PI / 180))
                    Case "3DPOLY" : doc.Add(New Acad3DPolyline(pts.SelectMany(Function(p) p).ToArray()))
                    Case "INSERT" : doc.Add(New AcadBlockReference(w(1), ParsePoint(w(2)), w.Skip(3).ToArray()))
                    Case Else : Throw New InvalidDataException("Unknown entity in drawing: " & line)
                End Select
            Next
            Return doc
        End Function

        Private Shared Function Num(s As String) As Double
            Return Double.Parse(s, CultureInfo.InvariantCulture)
        End Function

        Friend Shared Function ParsePoint(s As String) As Double()
            Dim c = s.Split(","c)
            If c.Length < 2 Then Return Nothing
            Return New Double() {Num(c(0)), Num(c(1)), If(c.Length > 2, Num(c(2)), 0)}
        End Function

        ' Prints the drawing, a line an entity, then its extended data.
        Public Sub Print(output As TextWriter)
            output.WriteLine("Drawing " & Name & ":")
            For Each e In list
                output.WriteLine(e.Handle & " " & e.DxfName & " " & e.Describe())
                For Each app In e.XData
                    output.WriteLine("    xdata " & app.Key & ": " & String.Join(" | ", app.Value.Skip(1).Select(Function(v) v.Value)))
                Next
            Next
        End Sub
    End Class

    Public Class AcadSelectionSets
        Implements IEnumerable

        Private ReadOnly doc As AcadDocument
        Friend ReadOnly Sets As New List(Of AcadSelectionSet)

        Friend Sub New(doc As AcadDocument)
            Me.doc = doc
        End Sub

        ' AutoCAD refuses a name that exists already.
        Public Function Add(Name As String) As AcadSelectionSet
            If Sets.Any(Function(s) String.Equals(s.Name, Name, StringComparison.OrdinalIgnoreCase)) Then
                Throw New ArgumentException("Duplicate selection set name: " & Name)
            End If
            Dim ss As New AcadSelectionSet(doc, Name)
            Sets.Add(ss)
            Return ss
        End Function

        Public Function GetEnumerator() As IEnumerator Implements IEnumerable.GetEnumerator
            Return Sets.ToArray().GetEnumerator()
        End Function
    End Class

    Public Class AcadSelectionSet
        Implements IEnumerable

        Private ReadOnly doc As AcadDocument
        Private ReadOnly items As New List(Of AcadObject)

        Public ReadOnly Property Name As String

        Friend Sub New(doc As AcadDocument, name As String)
            Me.doc = doc
            Me.Name = name
        End Sub

        Public ReadOnly Property Count As Integer
            Get
                Return items.Count
            End Get
        End Property

        Public Function Item(Index As Object) As AcadObject
            Return items(CInt(Index))
        End Function

        Public Function GetEnumerator() As IEnumerator Implements IEnumerable.GetEnumerator
            Return items.ToArray().GetEnumerator()
        End Function

        Public Sub Delete()
            doc.SelectionSets.Sets.Remove(Me)
        End Sub

        ' Only acSelectionSetAll is known: every entity that passes the filter.
        Public Sub [Select](Mode As AcSelect, Optional Point1 As Object = Nothing, Optional Point2 As Object = Nothing,
                            Optional FilterType As Object = Nothing, Optional FilterData As Object = Nothing)
            ' Mode, Point1 and Point2 are ignored here, so window and crossing modes also take the
            ' whole drawing, unlike AutoCAD, which limits them to the given corners.
            items.AddRange(doc.Entities.Where(Function(e) Passes(e, FilterType, FilterData) AndAlso Not items.Contains(e)))
        End Sub

        ' Takes the handles typed on one line, separated by spaces; those that pass the filter.
        Public Sub SelectOnScreen(Optional FilterType As Object = Nothing, Optional FilterData As Object = Nothing)
            Dim line = Console.In.ReadLine()
            If line Is Nothing Then Return
            For Each h In line.Split(New Char() {" "c, ","c}, StringSplitOptions.RemoveEmptyEntries)
                Dim e = doc.Find(h)
                If e IsNot Nothing AndAlso Passes(e, FilterType, FilterData) AndAlso Not items.Contains(e) Then items.Add(e)
            Next
        End Sub

        ' Group code 0 is the DXF type name, 1001 an application that has extended data on it.
        Private Shared Function Passes(e As AcadObject, codes As Object, values As Object) As Boolean
            If codes Is Nothing Then Return True
            For i = 0 To codes.Length - 1
                Select Case CInt(codes(i))
                    ' The type name is compared as whole text; AutoCAD also takes wildcards and
                    ' comma-separated lists such as LINE,ARC in this value, which never match
                    ' here.
                    Case 0 : If Not String.Equals(e.DxfName, CStr(values(i)), StringComparison.OrdinalIgnoreCase) Then Return False
                    Case 1001 : If Not e.XData.ContainsKey(CStr(values(i))) Then Return False
                    ' AutoCAD filters on many more group codes, such as 8 for the layer; here any
                    ' code other than 0 or 1001 throws.
                    Case Else : Throw New NotSupportedException("Filter group code " & codes(i))
                End Select
            Next
            Return True
        End Function
    End Class

    Public Class AcadUtility
        Public Sub Prompt(Message As String)
            Console.Write(Message)
        End Sub

        ' Reads x,y or x,y,z from standard input; an empty line or the end of input cancels, as ESC.
        Public Function GetPoint(Optional Point As Object = Nothing, Optional Prompt As Object = Nothing) As Object
            ' The Point and Prompt arguments are ignored, so no prompt text appears and no base
            ' point is used, unlike AutoCAD, which shows Prompt on the command line.
            Dim line = Console.In.ReadLine()
            If String.IsNullOrWhiteSpace(line) Then Throw New OperationCanceledException("Cancelled")
            Dim p = AcadDocument.ParsePoint(line.Trim())
            If p Is Nothing Then Throw New FormatException("Not a point: " & line)
            Return p
        End Function
    End Class

End Namespace
