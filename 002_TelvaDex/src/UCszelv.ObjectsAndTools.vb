' Adds stationing tools to a user control for a reference polyline whose handle text is kept in
' Label12. Button9 reduces each selected object to XY points and calls polypont2 on the reference
' polyline for each point. For each point whose returned length falls inside the polyline it draws
' an offset line, tags it with "TelmetorStation" XData holding the polyline handle, and places a
' LEFT or RIGHT label through feliratlerakasaPONTRA. Button10 and Button11 pass the same XData
' name and handle to xdatareaddel and xdatariport, Button13 zooms to the polyline, and Button12
' opens a web page. Every handler first checks iscadbusy and only shows a message if the drawing
' is busy.
Imports Autodesk.AutoCAD.Interop
Imports Autodesk.AutoCAD.Interop.Common
Imports Autodesk.AutoCAD.Geometry

Partial Public Class UCszelv
    Inherits System.Windows.Forms.UserControl

    ''' <summary>
    ''' Turns each selected object into a 2-row array keditpont (row 0 X, row 1 Y, one column per
    ''' point) and then processes the columns against the reference polyline. Z values are dropped
    ''' throughout.
    ''' </summary>
    Private Sub Button9_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button9.Click
        Dim acDoc As AcadDocument = AcadThisDrawing()
        Dim objSelSetC As AcadSelectionSet

        Dim ANYLine As AcadLine, ANYLine2 As AcadLine, ACADPLine As AcadLWPolyline, ACADBLOCK As AcadBlockReference

        Dim i As Integer, p1(0 To 2) As Double, p1z(0 To 2) As Double, sA1, tpoint As Double, basePoint(0 To 2) As Double
        Dim klpont(0 To 2) As Double, forgpont(0 To 2) As Double
        Dim c5, c6, stvpont, endvpont, A3Dpoints As Object, offset_distance As Double, forgszog As Double, valaszfeli As String
        Dim dblLineWidth As Double
        Dim strLayer As String

        Dim ColorIndex As Integer
        Dim localPlace As Integer, localScale As Integer, Placeintext As String
        Dim xform As Double
        Dim lastes, lastent, lasenty
        Dim rVal0 As String, rVal1 As String
        Dim bn1, bn2, bn3
        Dim pspace As Integer, angle As Double, rVal2
        Dim atributes As Object, attri1 As AcadAttributeReference
        Dim pont1, pont2, i1
        Dim hosszpont As Double, pont0(0 To 4)
        Dim p2fok(0 To 2) As Double
        Dim kp2(0 To 2) As Double
        Dim kt1(0 To 2) As Double
        Dim kt2(0 To 2) As Double
        Dim distance0, distancetol0, distancetol20
        Dim alppfok(0 To 2) As Double
        Dim klpont2(0 To 2) As Double
        Dim vonalszog As Double
        Dim keditpont(2, 0) As Double
        Dim Objektum As AcadObject
        Dim Point0 As AcadPoint
        Dim Block0 As AcadBlockReference
        Dim Line0 As AcadLine
        Dim Polyline0a As AcadLWPolyline
        Dim polyline3d As Acad3DPolyline
        Dim CircleA As AcadCircle, ArcA As AcadArc
        Dim koord3d As Object, maxj2 As Integer, maxj0 As Integer

        Dim Point2 As Point3d, vector2 As Vector3d, enttype0 As String, milyenObjektum As String
        Dim nextstationT As Double, kiirasokkoza As Double
        Dim VectorPSPincelevel(0 To 2) As Double
        ' TryParse leaves 0 when the text is not a number, so an empty TextBox1 adds no station
        ' offset.
        Double.TryParse(TextBox4.Text, kiirasokkoza)
        Double.TryParse(TextBox1.Text, nextstationT)
        Dim AttributeString As String, valid As String
        Dim atrib3 As String, segedvonal As String

        Dim acblRefColl As Object
        Dim ii As Integer

        If iscadbusy() = True Then
            MsgBox("Please cancel the previous command [ESC] !!!")
        Else
            ' Label11 reads "Not selected" until a polyline has been picked, and Label12 then
            ' holds that polyline's handle.
            If Label11.Text <> "Not selected" Then
                'Polyline megnyitása
                Try
                    ' A stale handle, or one that is not a lightweight polyline, fails here or in
                    ' the cast and ends the command.
                    ACADPLine = acDoc.HandleToObject(Label12.Text)
                Catch ex As Exception
                    MsgBox("Please select one polyline !!!")
                    Exit Sub
                End Try

                Try
                    segedvonal = "NEM"

                    ' An empty, unreadable or zero tick length in TextBox4 becomes 0.1 and sets
                    ' segedvonal to "IGEN". That later deletes every offset line, so only the labels
                    ' remain.
                    If kiirasokkoza = 0 Then
                        kiirasokkoza = 0.1
                        segedvonal = "IGEN"
                    End If
                    ' Objects are chosen through the named selection set "K0011X".
                    objSelSetC = ssselectSCRALL("K0011X", "Select objects (point, block, circle, arc, line, polyline, 3D polyline) along the polyline: [ESC] :")
                    ' feliratrakas pontkerészítés

                    For Each Objektum In objSelSetC
                        ' enttype0 stays "NEM" for any object type not matched below, so that
                        ' object is skipped. Each matched branch resizes keditpont so that no
                        ' columns are left over from the previous object.
                        enttype0 = "NEM"
                        milyenObjektum = ""
                        If Objektum.ObjectName.ToString = "AcDbPoint" Then
                            Point0 = Objektum
                            ReDim keditpont(2, 0)
                            klpont2 = Point0.Coordinates
                            keditpont(0, 0) = klpont2(0)
                            keditpont(1, 0) = klpont2(1)
                            enttype0 = "IGEN"
                            milyenObjektum = "POINT"
                        End If
                        If Objektum.ObjectName.ToString = "AcDbLine" Then
                            Line0 = Objektum
                            ReDim keditpont(2, 1)
                            klpont2 = Line0.StartPoint
                            keditpont(0, 0) = klpont2(0)
                            keditpont(1, 0) = klpont2(1)
                            klpont2 = Line0.EndPoint
                            keditpont(0, 1) = klpont2(0)
                            keditpont(1, 1) = klpont2(1)
                            enttype0 = "IGEN"
                            milyenObjektum = "LINE"
                        End If
                        If Objektum.ObjectName.ToString = "AcDbPolyline" Then
                            Polyline0a = Objektum
                            A3Dpoints = Polyline0a.Coordinates
                            ReDim keditpont(2, 0)
                            maxj0 = 0

                            ' Lightweight polyline coordinates are flat X,Y pairs. For example, 3
                            ' vertices give 6 values, so i = 0, 2, 4 fill columns 0 to 2.
                            For i = 0 To A3Dpoints.length - 1 Step 2
                                ReDim Preserve keditpont(2, maxj0)
                                keditpont(0, maxj0) = A3Dpoints(i)
                                keditpont(1, maxj0) = A3Dpoints(i + 1)
                                maxj0 = maxj0 + 1
                            Next
                            milyenObjektum = "POLYLINE"
                            enttype0 = "IGEN"
                            ' The reference polyline itself may be in the selection and is
                            ' excluded.
                            If Polyline0a.Handle = ACADPLine.Handle Then
                                enttype0 = "NEM"
                            End If
                        End If
                        If Objektum.ObjectName.ToString = "AcDb3dPolyline" Then
                            polyline3d = Objektum
                            A3Dpoints = polyline3d.Coordinates
                            ReDim keditpont(2, 0)
                            maxj0 = 0

                            ' 3D polyline coordinates are flat X,Y,Z triples, so Z is skipped. For
                            ' example, 9 values give i = 0, 3, 6.
                            For i = 0 To A3Dpoints.length - 2 Step 3
                                ReDim Preserve keditpont(2, maxj0)
                                keditpont(0, maxj0) = A3Dpoints(i)
                                keditpont(1, maxj0) = A3Dpoints(i + 1)
                                maxj0 = maxj0 + 1
                            Next
                            enttype0 = "IGEN"
                            milyenObjektum = "3D POLYLINE"
                        End If
                        If Objektum.ObjectName.ToString = "AcDbBlockReference" Then
                            Block0 = Objektum
                            ReDim keditpont(2, 0)
                            klpont2 = Block0.InsertionPoint
                            keditpont(0, 0) = klpont2(0)
                            keditpont(1, 0) = klpont2(1)
                            enttype0 = "IGEN"
                            ' The label type becomes "BLOCK;name" followed by ";value" for each
                            ' attribute in order, for example "BLOCK;VALVE;12;DN100".
                            atrib3 = ""
                            If Block0.HasAttributes Then
                                atributes = Block0.GetAttributes
                                For i = 0 To atributes.length - 1
                                    attri1 = atributes(i)
                                    atrib3 = atrib3 & ";" & attri1.TextString
                                Next
                                milyenObjektum = "BLOCK;" & Block0.EffectiveName & atrib3
                            Else
                                milyenObjektum = "BLOCK;" & Block0.EffectiveName
                            End If
                        End If
                        If Objektum.ObjectName.ToString = "AcDbCircle" Then
                            CircleA = Objektum
                            ReDim keditpont(2, 0)
                            klpont2 = CircleA.Center
                            keditpont(0, 0) = klpont2(0)
                            keditpont(1, 0) = klpont2(1)
                            enttype0 = "IGEN"
                            milyenObjektum = "CIRCLE"
                        End If
                        If Objektum.ObjectName.ToString = "AcDbArc" Then
                            ArcA = Objektum
                            ReDim keditpont(2, 1)
                            klpont2 = ArcA.StartPoint
                            keditpont(0, 0) = klpont2(0)
                            keditpont(1, 0) = klpont2(1)
                            klpont2 = ArcA.EndPoint
                            keditpont(0, 1) = klpont2(0)
                            keditpont(1, 1) = klpont2(1)
                            enttype0 = "IGEN"
                            milyenObjektum = "ARC"
                        End If


                        If enttype0 = "IGEN" Then
                            ' Column count = element count / 3 rows. For example, a line's
                            ' keditpont(2,1) has 6 elements, so 6 / 3 = 2 points are processed.
                            For i = 0 To (keditpont.Length / (UBound(keditpont, 1) + 1)) - 1
                                p1(0) = keditpont(0, i)
                                p1(1) = keditpont(1, i)

                                pont0 = polypont2(ACADPLine.Handle, New Point3d(p1(0), p1(1), 0)) 'Ez nagyon fontos function, polypont2-be különösen ügyelni kell a pont értékére!!!

                                ' Element 2 of the result is compared with the polyline length.
                                ' Element 0 is read as a Point3d and element 1 as a Vector3d.
                                hosszpont = pont0(2)
                                ' Only results strictly between 0 and the polyline length are
                                ' labelled, so results at the ends or beyond them are skipped.
                                If hosszpont < ACADPLine.Length And hosszpont > 0 Then
                                    Point2 = pont0(0)
                                    klpont(0) = Point2.X ' X CONVERT
                                    klpont(1) = Point2.Y ' Y CONVERT

                                    vector2 = pont0(1)
                                    ' kt1 is the point reached by adding the returned vector to
                                    ' the returned point, and it fixes the direction used for kt2.
                                    kt1(0) = vector2.X + Point2.X
                                    kt1(1) = vector2.Y + Point2.Y

                                    ' offset_distance comes from tavketpont applied to the object
                                    ' point and the returned point.
                                    offset_distance = tavketpont(p1, klpont)
                                    'RAKJUK ÁT XY_BAN

                                    kt2 = pontvisszafromszogtavolsag(klpont(0), klpont(1), offset_distance, vonalszogfromtwopoints(klpont, kt1))
                                    ' Both lines are drawn from the returned point to kt2. ANYLine
                                    ' becomes the offset line, and ANYLine2 is only a temporary
                                    ' direction reference.
                                    ANYLine = acDoc.ModelSpace.AddLine(klpont, kt2)
                                    ANYLine2 = acDoc.ModelSpace.AddLine(klpont, kt2)
                                    ' Only ANYLine carries the XData, so Button10 and Button11 can
                                    ' find it by the reference polyline's handle.
                                    ObjSetXData(ANYLine, "TelmetorStation", ACADPLine.Handle)
                                    forgszog = ANYLine.Angle

                                    ' Moving the end point to the object makes ANYLine's angle
                                    ' point from the returned point toward the object. The
                                    ' forgszog value read just before this is replaced in both
                                    ' branches below.
                                    ANYLine.EndPoint = p1

                                    ANYLine2.Rotate(klpont, (Math.PI / 2))
                                    ' Rotating the tangent copy by +90° about the foot gives the
                                    ' left-hand normal. If the offset line's angle is within
                                    ' 90° of it either way round 0 (the cosine of the
                                    ' difference is positive), the object counts as LEFT,
                                    ' otherwise RIGHT.
                                    If Math.Cos(ANYLine.Angle - ANYLine2.Angle) > 0 Then
                                        ' The label is turned a quarter turn from the offset line.
                                        ' Its station is hosszpont - globkhossz + nextstationT.
                                        ' For example, 125 - 25 + 1000 gives 1100, while hosszpont
                                        ' itself is also passed on.
                                        forgszog = ANYLine.Angle - (Math.PI / 2)
                                        feliratlerakasaPONTRA(ANYLine, forgszog, (hosszpont - globkhossz + nextstationT), hosszpont, "LEFT", ACADPLine.Handle, milyenObjektum)
                                    Else
                                        forgszog = ANYLine.Angle + (Math.PI / 2)
                                        feliratlerakasaPONTRA(ANYLine, forgszog, (hosszpont - globkhossz + nextstationT), hosszpont, "RIGHT", ACADPLine.Handle, milyenObjektum)
                                    End If
                                    ' The reference copy is always removed. The offset line is
                                    ' also removed when ComboBox3 has index 2.
                                    ANYLine2.Delete()
                                    If segedvonal = "IGEN" Or ComboBox3.SelectedIndex = 2 Then
                                        ANYLine.Delete()
                                    End If
                                End If
                            Next
                        End If
                    Next
                    ' feliratrakás vége

                Catch ex As System.Exception
                    ' Any error stops the remaining objects, but lines and labels already placed
                    ' stay in the drawing. globaCADbusy is reset to "0" so later commands are not
                    ' blocked.
                    globaCADbusy = "0"
                End Try
            Else
                MsgBox("Please select one polyline !!!")
            End If
        End If
    End Sub

    ''' <summary>
    ''' Casts the handle in Label12 only to confirm that it is still a lightweight polyline, then
    ''' passes that handle and the XData name to xdatareaddel. The confirmation message is shown
    ''' once the call returns.
    ''' </summary>
    Private Sub Button10_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button10.Click
        Dim acDoc As AcadDocument = AcadThisDrawing()

        If iscadbusy() = True Then
            MsgBox("Please cancel the previous command [ESC] !!!")
        Else
            Try
                Dim ACADPLine As AcadLWPolyline
                ACADPLine = acDoc.HandleToObject(Label12.Text)
            Catch ex As Exception
                MsgBox("Please select one polyline !!!")
                Exit Sub
            End Try
            xdatareaddel("TelmetorStation", Label12.Text)
            MsgBox("Station lines & labels erased !!!")
        End If
    End Sub
    ''' <summary>
    ''' Uses the same handle check as Button10 and then passes the XData name and handle to
    ''' xdatariport.
    ''' </summary>
    Private Sub Button11_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button11.Click
        Dim acDoc As AcadDocument = AcadThisDrawing()

        If iscadbusy() = True Then
            MsgBox("Please cancel the previous command [ESC] !!!")
        Else
            Try
                Dim ACADPLine As AcadLWPolyline
                ACADPLine = acDoc.HandleToObject(Label12.Text)
            Catch ex As Exception
                MsgBox("Please select one polyline !!!")
                Exit Sub
            End Try
            xdatariport("TelmetorStation", Label12.Text)
        End If
    End Sub

    ''' <summary>
    ''' Zooms to the polyline's bounding box. A failure in the lookup, the bounding box or the zoom
    ''' is reported as a missing polyline selection.
    ''' </summary>
    Private Sub Button13_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button13.Click
        Dim acDoc As AcadDocument
        Dim ACADPLine As AcadLWPolyline
        Dim LL(0 To 2), UR(0 To 2) As Double

        acDoc = AcadThisDrawing()

        If iscadbusy() = True Then
            MsgBox("Please cancel the previous command [ESC] !!!")
        Else
            Try
                ACADPLine = acDoc.HandleToObject(Label12.Text)
                ACADPLine.GetBoundingBox(LL, UR)
                acDoc.Application.ZoomWindow(LL, UR)
            Catch ex As Exception
                MsgBox("Please select one polyline !!!")
            End Try
        End If
    End Sub
    ''' <summary>
    ''' Opens the help page with the system's default handler for the address. Nothing opens while a
    ''' command is still running.
    ''' </summary>
    Private Sub Button12_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button12.Click
        If iscadbusy() = True Then
            MsgBox("Please cancel the previous command [ESC] !!!")
        Else
            Process.Start("https://tutorial.example/polyline-stationing")
        End If
    End Sub

End Class
