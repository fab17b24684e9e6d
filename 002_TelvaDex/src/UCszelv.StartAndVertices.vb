' Validates the sample line length box, sets the stationing start point on the selected polyline,
' and draws station marks at the vertices, at the start point and at the polyline's end. The start
' button stores the start distance in globkhossz and the marker circle's handle in Label13. The
' marking button subtracts globkhossz from every distance it labels, so the start should be set
' first; otherwise it uses whatever value globkhossz already holds. Label12 holds the polyline
' handle, and Label11 reports whether one is selected.
Imports Autodesk.AutoCAD.Interop
Imports Autodesk.AutoCAD.Interop.Common
Imports Autodesk.AutoCAD.Geometry


Partial Public Class UCszelv
    Inherits System.Windows.Forms.UserControl

    Private Sub TextBox4_Leave(sender As Object, e As EventArgs) Handles TextBox4.Leave

        Dim regiszin As Color
        Dim Str As String
        Dim OKK As String, H As String, i As Integer

        ' OKK stays "OK" only when every character is a digit, dot or comma. An empty box passes
        ' because the loop does not run and Val gives 0.
        OKK = "OK"
        Str = "0123456789.,"
        For i = 1 To Len(TextBox4.Text)
            H = Mid(TextBox4.Text, i, 1)
            If InStr(Str, H, CompareMethod.Text) <= 0 Then OKK = "NEM"
        Next
        ' Rejects a non-numeric character or a negative value. The red background shows only while
        ' the modal message box is open, then the old colour returns. Focus is not held and the
        ' text is left as typed.
        If ((Val(TextBox4.Text) < 0) Or (OKK = "NEM")) Then

            regiszin = TextBox4.BackColor
            TextBox4.BackColor = Color.Red
            MsgBox("Sample line length must be greater or equal than zero.")
            TextBox4.BackColor = regiszin

            Exit Sub

        End If


    End Sub


    ''' <summary>
    ''' Lets the user pick the stationing start near the polyline, snaps it onto the polyline
    ''' through polypont, marks it with a small circle and keeps its distance along the polyline in
    ''' globkhossz.
    ''' </summary>
    Private Sub Button6_Click(sender As Object, e As EventArgs) Handles Button6.Click

        Dim acadDoc As Autodesk.AutoCAD.Interop.AcadDocument
        acadDoc = AcadThisDrawing()
        Dim pontkezdo(0 To 2) As Double
        Dim pontvege(0 To 2) As Double
        Dim Acadcircle1, Acadcircle2 As Autodesk.AutoCAD.Interop.Common.AcadCircle
        Dim polyline1 As Autodesk.AutoCAD.Interop.Common.AcadLWPolyline
        Dim tomb(0 To 4)
        Dim polykezdopont As Point3d

        Try
            ' The polyline is looked up from the handle kept in Label12. An invalid handle throws
            ' and ends the handler.
            polyline1 = acadDoc.HandleToObject(Label12.Text)
        Catch ex As Exception
            MsgBox("Please select one polyline !!!")
            Exit Sub
        End Try

        If Not (Label11.Text = "Not selected") Then
            Try
                acadDoc.Utility.Prompt("Specify start point of stationing (near to polyline) :")
                ' GetPoint returns a three-element array. Cancelling the prompt throws into the
                ' outer Catch, which shows the polyline message. Z is dropped for the Point3d
                ' passed to polypont.
                pontkezdo = acadDoc.Utility.GetPoint()
                Dim Point1 As New Autodesk.AutoCAD.Geometry.Point3d(pontkezdo(0), pontkezdo(1), 0)
                tomb = polypont(Label12.Text, Point1)
                ' Element 0 is the snapped point on the polyline. Element 1 becomes globkhossz,
                ' which the marking button uses as the start distance along the polyline.
                polykezdopont = tomb(0)
                ' The pick is accepted only within 2 drawing units of the snapped point. For
                ' example, a pick 1.5 units away is snapped, and one 3 units away is rejected.
                If tavketpont(pontkezdo, polykezdopont) < 2 Then
                    pontvege(0) = polykezdopont.X
                    pontvege(1) = polykezdopont.Y
                    ' pontvege(2) stays 0, so the marker circle of radius 0.5 is drawn at Z=0 on
                    ' the snapped point.
                    Acadcircle1 = acadDoc.ModelSpace.AddCircle(pontvege, 0.5)
                    ' "KH" means no marker exists yet. Otherwise the old circle is deleted so only
                    ' one start marker remains; errors such as an already erased circle are
                    ' ignored.
                    If Not (Label13.Text = "KH") Then
                        Try
                            Acadcircle2 = acadDoc.HandleToObject(Label13.Text)
                            Acadcircle2.Delete()
                        Catch ex As Exception

                        End Try
                    End If
                    globkhossz = tomb(1)
                    Label10.Text = "Specified"
                    ' Label13 keeps the new circle's handle so the next pick can replace it.
                    Label13.Text = Acadcircle1.Handle
                    Label14.Text = tomb(1)
                Else
                    MsgBox("Please specify the start point of stationing on polyline or near to polyline !!!")
                    Exit Sub
                End If

            Catch ex As Exception
                MsgBox("Please select one polyline !!!")
                Exit Sub
            End Try

        Else
            MsgBox("Please select one polyline !!!")
            Exit Sub

        End If
    End Sub

    ''' <summary>
    ''' Draws a perpendicular mark line and a label at every vertex, at the start distance and at
    ''' the end of the polyline named in Label12.
    ''' </summary>
    Private Sub Button7_Click(sender As Object, e As EventArgs) Handles Button7.Click

        Dim acadDoc As Autodesk.AutoCAD.Interop.AcadDocument
        acadDoc = AcadThisDrawing()
        Dim Acadline1 As Autodesk.AutoCAD.Interop.Common.AcadLine 'Base line
        Dim Acadline2 As Autodesk.AutoCAD.Interop.Common.AcadLine 'Divide line
        Dim polyline1 As Autodesk.AutoCAD.Interop.Common.AcadLWPolyline
        Dim blokkrefhiv As Autodesk.AutoCAD.Interop.Common.AcadBlockReference
        Dim blokkrefhiv3
        Dim seged As Integer
        Dim kezdopont(0 To 2) As Double
        Dim vegpont(0 To 2) As Double
        Dim hossz As Double
        Dim vegpont2(0 To 2) As Double
        Dim normalvector
        Dim szamitottont(0 To 2) As Double
        Dim ujkezdopont(0 To 2) As Double
        Dim ujvegpont(0 To 2) As Double
        Dim tomb(0 To 4)
        Dim Point1 As Point3d
        Dim Point2 As Point3d
        Dim Vector1 As Vector3d
        Dim seg1, seg2, seg3, seg4, seg5 As Integer
        Dim segged2, seged3, seged4 As String
        Dim max, ossz As Integer
        Dim hanyszogletmegoszt, tavvegpont As Double
        Dim segedvonal As String
        Dim obj As Object
        Dim Objattrhivkord3 As Autodesk.AutoCAD.Interop.Common.AcadAttributeReference
        Dim AcadPoint As Autodesk.AutoCAD.Interop.Common.AcadPoint
        Dim DBPoint, DBPoint2 As Object
        Dim szogj As Double
        Dim valasztotthosszszam As Double
        Dim FelirattavnoveltB As Double

        ' The message asks the user to cancel a running command first, so no entities are added
        ' while iscadbusy reports true.
        If iscadbusy() = True Then
            MsgBox("Please cancel the previous command [ESC] !!!")
            Exit Sub
        End If

        ' Text that does not parse leaves 0. A zero line length is turned into 0.1 below, and a
        ' zero offset adds nothing to the labels.
        Double.TryParse(TextBox4.Text, valasztotthosszszam)
        Double.TryParse(TextBox1.Text, FelirattavnoveltB)

        If Not (Label11.Text = "Not selected") Then
            Try
                polyline1 = acadDoc.HandleToObject(Label12.Text)
                segedvonal = "NEM"
                ' With zero length, a 0.1 long helper line is still built so feliratlerakasa has a
                ' line to place the label against. segedvonal = "IGEN" then makes it get deleted
                ' afterwards.
                If valasztotthosszszam = 0 Then valasztotthosszszam = 0.1 : segedvonal = "IGEN"
                ' Coordinates of a lightweight polyline are flat X,Y pairs, so the loop steps by 2
                ' and seg1 indexes each vertex's X.
                Dim coords As Object = polyline1.Coordinates
                For seg1 = 0 To coords.length - 1 Step 2
                    'kezdőpontot egyesével aktuálissá teszi
                    Point1 = New Point3d(coords(seg1), coords(seg1 + 1), 0)
                    'Sarokpont ponthoz tartozó ható távolság számítása valósághoz közeli értékben
                    tomb = polytorest(polyline1.Handle, Point1)
                    ' polytorest gives the point on the polyline in element 0, a direction vector
                    ' in element 1 and the distance along the polyline in element 2.
                    tavvegpont = tomb(2)
                    ' The end vertex, whose distance equals Length, is skipped here and drawn
                    ' after the loop. When globkhossz is 0, the first vertex at distance 0
                    ' supplies the start label in this loop.
                    If tavvegpont < polyline1.Length Then
                        Point2 = tomb(0)
                        kezdopont(0) = Point2.X
                        kezdopont(1) = Point2.Y
                        Vector1 = tomb(1)
                        vegpont2(0) = Vector1.X + Point2.X
                        vegpont2(1) = Vector1.Y + Point2.Y
                        ' vegpont2 lies one direction vector ahead, so the angle to it is the
                        ' tangent, and szamitottont lies valasztotthosszszam along it. For
                        ' example, a length of 5 with a tangent along +X gives a line from (x,y)
                        ' to (x+5,y).
                        szamitottont = pontvisszafromszogtavolsag(kezdopont(0), kezdopont(1), valasztotthosszszam, vonalszogfromtwopoints(kezdopont, vegpont2))
                        Acadline1 = acadDoc.ModelSpace.AddLine(kezdopont, szamitottont)
                        ' Every mark line is tagged with the polyline handle under the "DalbeVel"
                        ' xdata application name.
                        ObjSetXData(Acadline1, "DalbeVel", polyline1.Handle)
                        ' szogj is read before the rotation, so it holds the tangent angle.
                        szogj = Acadline1.Angle
                        If ComboBox3.SelectedIndex = 1 Then
                            Acadline2 = acadDoc.ModelSpace.AddLine(kezdopont, szamitottont)
                            ObjSetXData(Acadline2, "DalbeVel", polyline1.Handle)
                        End If

                        ' For ComboBox1 indices 0–3, the main line turns +90° and the optional
                        ' second line turns -90°. Higher indices mirror this, and the side is
                        ' passed on as "LEFT" or "RIGHT".
                        If ComboBox1.SelectedIndex < 4 Then
                            'Felirat mindig ABBBBBBBBBBBBB
                            Acadline1.Rotate(kezdopont, Math.PI / 2)
                            If ComboBox3.SelectedIndex = 1 Then
                                Acadline2.Rotate(kezdopont, -Math.PI / 2)
                            End If
                            ' The label value is the vertex distance minus the start distance plus
                            ' the offset. For example, a vertex at 150, a start at 30 and an
                            ' offset of 1000 give 1120; tavvegpont is passed as the actual
                            ' distance.
                            feliratlerakasa(Acadline1, szogj, tavvegpont - globkhossz + FelirattavnoveltB, tavvegpont, "LEFT", polyline1.Handle)
                        Else
                            'Felirat mindig BAAAAAAAAAAAAAA
                            Acadline1.Rotate(kezdopont, -Math.PI / 2)
                            If ComboBox3.SelectedIndex = 1 Then
                                Acadline2.Rotate(kezdopont, Math.PI / 2)
                            End If
                            feliratlerakasa(Acadline1, szogj, tavvegpont - globkhossz + FelirattavnoveltB, tavvegpont, "RIGHT", polyline1.Handle)
                        End If
                        ' ComboBox3 index 2, or a zero line length, keeps only the labels and
                        ' removes the lines.
                        If (segedvonal = "IGEN") Or (ComboBox3.SelectedIndex = 2) Then
                            Acadline1.Delete()
                            If ComboBox3.SelectedIndex = 1 Then Acadline2.Delete()
                        End If

                    End If
                Next

                'első rajzolás

                If globkhossz > 0 Then

                    ' A start beyond the polyline's beginning gets its own mark. polybeoszt
                    ' returns the point and direction at distance globkhossz, and the label value
                    ' is just the offset, i.e. station zero.
                    tomb = polybeoszt(polyline1.Handle, globkhossz)
                    Point2 = tomb(0) 'kezdő beosztó pont helye
                    kezdopont(0) = Point2.X
                    kezdopont(1) = Point2.Y
                    Vector1 = tomb(1) 'vektorhely
                    vegpont2(0) = Vector1.X + Point2.X
                    vegpont2(1) = Vector1.Y + Point2.Y
                    szamitottont = pontvisszafromszogtavolsag(kezdopont(0), kezdopont(1), valasztotthosszszam, vonalszogfromtwopoints(kezdopont, vegpont2))
                    Acadline1 = acadDoc.ModelSpace.AddLine(kezdopont, szamitottont)
                    ObjSetXData(Acadline1, "DalbeVel", polyline1.Handle)
                    szogj = Acadline1.Angle
                    If ComboBox3.SelectedIndex = 1 Then
                        Acadline2 = acadDoc.ModelSpace.AddLine(kezdopont, szamitottont)
                        ObjSetXData(Acadline2, "DalbeVel", polyline1.Handle)
                    End If
                    If ComboBox1.SelectedIndex < 4 Then
                        'Felirat mindig ABBBBBBBBBBBBB
                        Acadline1.Rotate(kezdopont, Math.PI / 2)
                        If ComboBox3.SelectedIndex = 1 Then
                            Acadline2.Rotate(kezdopont, -Math.PI / 2)
                        End If
                        feliratlerakasa(Acadline1, szogj, FelirattavnoveltB, globkhossz, "LEFT", polyline1.Handle)
                    Else
                        'Felirat mindig BAAAAAAAAAAAAAA
                        Acadline1.Rotate(kezdopont, -Math.PI / 2)
                        If ComboBox3.SelectedIndex = 1 Then
                            Acadline2.Rotate(kezdopont, Math.PI / 2)
                        End If
                        feliratlerakasa(Acadline1, szogj, FelirattavnoveltB, globkhossz, "RIGHT", polyline1.Handle)
                    End If

                    If (segedvonal = "IGEN") Or (ComboBox3.SelectedIndex = 2) Then
                        Acadline1.Delete()
                        If ComboBox3.SelectedIndex = 1 Then Acadline2.Delete()
                    End If
                End If

                'utolsó rajzolás
                Point1 = New Point3d(coords(coords.length - 2), coords(coords.length - 1), 0)
                ' The end vertex comes from the last X,Y pair and is labelled Length minus
                ' globkhossz plus the offset.
                tomb = polytorest(polyline1.Handle, Point1)
                tavvegpont = tomb(2)
                Point2 = tomb(0)
                kezdopont(0) = Point2.X
                kezdopont(1) = Point2.Y
                Vector1 = tomb(1)
                vegpont2(0) = Vector1.X + Point2.X
                vegpont2(1) = Vector1.Y + Point2.Y
                szamitottont = pontvisszafromszogtavolsag(kezdopont(0), kezdopont(1), valasztotthosszszam, vonalszogfromtwopoints(kezdopont, vegpont2))
                Acadline1 = acadDoc.ModelSpace.AddLine(kezdopont, szamitottont)
                ObjSetXData(Acadline1, "DalbeVel", polyline1.Handle)
                ' Here the line is rotated before szogj is read, so szogj is the tangent plus 90°.
                ' The calls below therefore pass szogj - π/2, the same tangent angle the other
                ' marks pass.
                Acadline1.Rotate(kezdopont, Math.PI / 2)
                szogj = Acadline1.Angle
                If ComboBox3.SelectedIndex = 1 Then
                    Acadline2 = acadDoc.ModelSpace.AddLine(kezdopont, szamitottont)
                    ObjSetXData(Acadline2, "DalbeVel", polyline1.Handle)
                End If
                If ComboBox1.SelectedIndex < 4 Then
                    'Felirat mindig ABBBBBBBBBBBBB
                    If ComboBox3.SelectedIndex = 1 Then
                        Acadline2.Rotate(kezdopont, -Math.PI / 2)
                    End If
                    feliratlerakasa(Acadline1, szogj - Math.PI / 2, polyline1.Length - globkhossz + FelirattavnoveltB, polyline1.Length, "LEFT", polyline1.Handle)
                Else
                    'Felirat mindig BAAAAAAAAAAAAAA
                    Acadline1.Rotate(kezdopont, -Math.PI)
                    If ComboBox3.SelectedIndex = 1 Then
                        Acadline2.Rotate(kezdopont, Math.PI / 2)
                    End If
                    feliratlerakasa(Acadline1, szogj - Math.PI / 2, polyline1.Length - globkhossz + FelirattavnoveltB, polyline1.Length, "RIGHT", polyline1.Handle)
                End If
                If (segedvonal = "IGEN") Or (ComboBox3.SelectedIndex = 2) Then
                    Acadline1.Delete()
                    If ComboBox3.SelectedIndex = 1 Then Acadline2.Delete()
                End If

            Catch ex As Exception
                ' Any failure in the block lands here. Lines drawn before the failure stay in the
                ' drawing.
                MsgBox("Please select one polyline !!!")
                Exit Sub
            End Try
        Else
            MsgBox("Please select one polyline !!!")
            Exit Sub
        End If

    End Sub

End Class
