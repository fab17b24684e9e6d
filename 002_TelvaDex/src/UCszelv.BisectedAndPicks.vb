' Places station ticks and their labels along a lightweight polyline of the active AutoCAD
' drawing, through the COM interop API. Button1 covers the whole polyline: a tick at each vertex,
' one at distance globkhossz when that is positive, and one at the last vertex. Button3 and
' Button8 keep asking for picked points until something in the pick loop throws. Every tick
' follows the same path. A helper (polytorest, polybeoszt or polypont2) returns an array whose
' slots 0, 1 and 2 hold a Point3d on the polyline, a Vector3d direction and a distance. An
' AcadLine is built along that direction, tagged, turned to the chosen side, and handed to
' feliratlerakasa or feliratlerakasaPONTRA with a station value. The polyline is looked up again
' from the handle text in Label12. The shared string globaCADbusy, read through iscadbusy, stops
' any of the three buttons from starting once a pick loop has set it.
Imports Autodesk.AutoCAD.Interop

Partial Public Class UCszelv
    Inherits System.Windows.Forms.UserControl

    ''' <summary>
    ''' Draws one tick and label per polyline vertex, one at globkhossz and one at the end, in three
    ''' sections that share the same build, rotate, label and delete steps.
    ''' </summary>
    Private Sub Button1_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button1.Click
        Dim oDoc As Autodesk.AutoCAD.Interop.AcadDocument = AcadThisDrawing()
        Dim selsset As Autodesk.AutoCAD.Interop.AcadSelectionSet
        Dim selsset2 As Autodesk.AutoCAD.Interop.AcadSelectionSet
        Dim Vonalszelveny As Autodesk.AutoCAD.Interop.Common.AcadLine
        Dim Vonalszelveny2 As Autodesk.AutoCAD.Interop.Common.AcadLine
        Dim pline As Autodesk.AutoCAD.Interop.Common.AcadLWPolyline
        Dim objBlockRef As Autodesk.AutoCAD.Interop.Common.AcadBlockReference
        Dim objObject As Object
        Dim j As Integer
        Dim v(2) As Double
        Dim v2(2) As Double
        Dim dbl As Double
        Dim alpha1(2) As Double
        Dim alpha2(2) As Double
        Dim allatszog As Double
        Dim dbl2 As Object
        Dim beta1(2) As Double
        Dim beta2(2) As Double
        Dim ref As Object
        Dim vonalszog As Double
        Dim pdbl1(2) As Double
        Dim pdbl2(2) As Double
        Dim pdbl3(2) As Double
        Dim n As Integer
        Dim p As Integer
        Dim ii As Integer
        Dim segedvonal As String
        Dim jj As Integer
        Dim vonalszam As Integer
        Dim vonalszam0 As Double
        Dim vonalszam1 As String
        Dim lnXDataType As Object
        Dim lnXDataValue As Autodesk.AutoCAD.Interop.Common.AcadAttributeReference
        Dim csap As Autodesk.AutoCAD.Interop.Common.AcadPoint
        Dim ocs As Object
        Dim tempArr(0 To 4) As Object 'temporary array to store return values

        Dim szog As Double

        Dim selpoint(2) As Double
        Dim selAngle As Double
        Dim selpdbl1(2) As Double
        Dim selpdbl2(2) As Double
        Dim vonalrajz As Integer
        Dim distance As Double
        Dim kiirasokkoza As Double
        Dim extend As Double
        Dim totalDistance As Double
        ' TryParse leaves 0 when the text is not a number, so an empty tick length box falls into
        ' the 0.1 replacement below and an empty offset adds nothing to the station values.
        Double.TryParse(TextBox4.Text, kiirasokkoza)
        Double.TryParse(TextBox1.Text, extend)
        ' A pick loop in Button3 or Button8 leaves globaCADbusy at "1" until its Catch runs, so
        ' this refuses to start a second command over a pending GetPoint.
        If iscadbusy() = True Then
            MsgBox("Please cancel the previous command [ESC] !!!")
            Exit Sub
        End If

        ' Label11 carries the selection status and Label12 the handle text, both filled elsewhere;
        ' only the status text is tested here.
        If Label11.Text = "Not selected" Then
            MsgBox("Please select one polyline !!!")
            Exit Sub
        Else
            ' The whole drawing sequence sits in this Try, so a bad handle, an object that is not
            ' an AcadLWPolyline, or a failing helper all show the same message; lines and labels
            ' already added before the failure stay in the drawing.
            Try
                pline = oDoc.HandleToObject(Label12.Text)

                segedvonal = "NEM"
                ' A zero tick length is swapped for 0.1 so the line still has a direction for
                ' Angle and Rotate, and "IGEN" marks every tick to be deleted once its label is
                ' placed.
                If kiirasokkoza = 0 Then
                    kiirasokkoza = 0.1
                    segedvonal = "IGEN"
                End If

                ' Coordinates is a flat x, y array (x0, y0, x1, y1, …), so stepping by 2 visits
                ' each vertex once and j / 2 is that vertex's index.
                ocs = pline.Coordinates
                ' allatszog holds the rotated tick angle of the previous vertex; 0 stands for no
                ' previous vertex, which keeps the first vertex out of the bisection.
                allatszog = 0
                For j = 0 To ocs.length - 1 Step 2
                    '----------------------------------------------------
                    'I Vonalszakasz kiírása
                    '----------------------------------------------------
                    tempArr = polytorest(pline.Handle, New Autodesk.AutoCAD.Geometry.Point3d(ocs(j), ocs(j + 1), 0.0))
                    ' tempArr(0) is used as the Point3d on the polyline, tempArr(1) as the
                    ' direction Vector3d there, and tempArr(2) as the distance along the polyline
                    ' from its start.
                    distance = tempArr(2) 'Get distance to point from start point selected

                    ' The strict comparison skips a vertex whose distance equals the full length,
                    ' as the end vertex of an open polyline does; section III draws that tick
                    ' instead.
                    If distance < pline.Length Then
                        selpoint(0) = CType(tempArr(0), Autodesk.AutoCAD.Geometry.Point3d).X
                        selpoint(1) = CType(tempArr(0), Autodesk.AutoCAD.Geometry.Point3d).Y
                        ' Adding the vector to the point gives a second point along the direction,
                        ' so vonalszogfromtwopoints can return the direction angle. Example: point
                        ' (10, 5) with vector (0.6, 0.8) gives (10.6, 5.8).
                        selpdbl2(0) = CType(tempArr(1), Autodesk.AutoCAD.Geometry.Vector3d).X + CType(tempArr(0), Autodesk.AutoCAD.Geometry.Point3d).X
                        selpdbl2(1) = CType(tempArr(1), Autodesk.AutoCAD.Geometry.Vector3d).Y + CType(tempArr(0), Autodesk.AutoCAD.Geometry.Point3d).Y

                        ' pdbl2 is built from the tick length and that angle, so the new line
                        ' starts on the polyline and its Angle is the direction there.
                        pdbl2 = pontvisszafromszogtavolsag(selpoint(0), selpoint(1), kiirasokkoza, vonalszogfromtwopoints(selpoint, selpdbl2))

                        Vonalszelveny = oDoc.ModelSpace.AddLine(selpoint, pdbl2) 'Utolsó vonal felvitele

                        ' Tags the tick with the polyline handle under "TelmetorStation".
                        ObjSetXData(Vonalszelveny, "TelmetorStation", pline.Handle)

                        ' vonalszog keeps the direction before any rotation; this is the label
                        ' angle unless the bisection below replaces it.
                        vonalszog = Vonalszelveny.Angle


                        ' ComboBox3 index 1 adds a second line over the same two points, turned to
                        ' the opposite side below so the pair crosses the polyline.
                        If ComboBox3.SelectedIndex = 1 Then
                            Vonalszelveny2 = oDoc.ModelSpace.AddLine(selpoint, pdbl2) 'Utolsó vonal felvitele

                            ObjSetXData(Vonalszelveny2, "TelmetorStation", pline.Handle)
                        End If

                        ' ComboBox1 indexes below 4 put the tick on the left, a +π/2 turn from the
                        ' direction; the others use the Else branch for the right.
                        If ComboBox1.SelectedIndex < 4 Then

                            Vonalszelveny.Rotate(selpoint, Math.PI / 2)


                            ' The normal angle is kept before bisection because it becomes
                            ' allatszog, so the next vertex bisects against this unadjusted
                            ' normal.
                            v2(2) = Vonalszelveny.Angle
                            If allatszog <> 0 Then
                                ' GetBulge(j / 2 - 1) is the bulge of the segment that ends at
                                ' this vertex; only a straight incoming segment (bulge 0) is
                                ' bisected, so after an arc the tick stays on the normal from the
                                ' helper's direction.
                                If 0 = pline.GetBulge(j / 2 - 1) Then
                                    ' Half the turn between the previous and current normals.
                                    ' Example: previous 1.0, current 1.6 gives v(2) = 0.3, and
                                    ' rotating by -0.3 leaves the tick at 1.3, midway between
                                    ' them.
                                    v(2) = (Vonalszelveny.Angle - allatszog) / 2
                                    Vonalszelveny.Rotate(selpoint, -v(2))
                                    ' Angle lies in 0 to 2π, so the two normals can straddle 0.
                                    ' Example: previous 6.1, current 0.3 gives v(2) = -2.9; the
                                    ' tick turns to 3.2, and the extra π brings it to about 0.058,
                                    ' the true midpoint across the wrap.
                                    If Math.Abs(v(2)) > Math.PI / 2 Then
                                        Vonalszelveny.Rotate(selpoint, Math.PI)
                                    End If
                                    ' The label angle is taken back a quarter turn from the
                                    ' bisected tick, so it lines up with the mean direction at the
                                    ' corner.
                                    vonalszog = Vonalszelveny.Angle - Math.PI / 2
                                End If
                            End If
                            If Me.ComboBox3.SelectedIndex = 1 Then
                                ' The second line turns the other way and gets the same v(2)
                                ' correction, so both halves stay on one straight line through the
                                ' vertex.
                                Vonalszelveny2.Rotate(selpoint, -Math.PI / 2)
                                If allatszog <> 0 Then
                                    If 0 = pline.GetBulge(j / 2 - 1) Then
                                        Vonalszelveny2.Rotate(selpoint, -v(2))
                                        If Math.Abs(v(2)) > Math.PI / 2 Then
                                            Vonalszelveny2.Rotate(selpoint, Math.PI)
                                        End If

                                    End If
                                End If
                            End If

                            allatszog = v2(2)
                            ' The station value is distance - globkhossz + extend; for example,
                            ' distance 250 with globkhossz 100 and extend 1000 labels 1150. The
                            ' raw distance, the side and the polyline handle go along with it.
                            feliratlerakasa(Vonalszelveny, vonalszog, distance - globkhossz + extend, distance, "LEFT", pline.Handle)
                        Else
                            ' The right side mirrors the left branch: -π/2 for the tick and +π/2
                            ' for the second line.
                            Vonalszelveny.Rotate(selpoint, -Math.PI / 2)

                            v2(2) = Vonalszelveny.Angle
                            If allatszog <> 0 Then
                                If 0 = pline.GetBulge(j / 2 - 1) Then
                                    v(2) = (Vonalszelveny.Angle - allatszog) / 2
                                    Vonalszelveny.Rotate(selpoint, -v(2))
                                    If Math.Abs(v(2)) > Math.PI / 2 Then
                                        Vonalszelveny.Rotate(selpoint, Math.PI)
                                    End If

                                    ' For a right-side tick the label angle comes forward a
                                    ' quarter turn instead of back.
                                    vonalszog = Vonalszelveny.Angle + Math.PI / 2

                                End If
                            End If

                            If Me.ComboBox3.SelectedIndex = 1 Then
                                Vonalszelveny2.Rotate(selpoint, Math.PI / 2)
                                If allatszog <> 0 Then
                                    If 0 = pline.GetBulge(j / 2 - 1) Then
                                        Vonalszelveny2.Rotate(selpoint, -v(2))
                                        If Math.Abs(v(2)) > Math.PI / 2 Then
                                            Vonalszelveny2.Rotate(selpoint, Math.PI)
                                        End If

                                    End If
                                End If
                            End If

                            allatszog = v2(2)
                            feliratlerakasa(Vonalszelveny, vonalszog, distance - globkhossz + extend, distance, "RIGHT", pline.Handle)
                        End If

                        ' Only the lines are deleted, so the label placed by feliratlerakasa
                        ' stays. ComboBox3 index 2 keeps labels only. The second line exists only
                        ' under index 1, so it is deleted only then.
                        If segedvonal = "IGEN" Or Me.ComboBox3.SelectedIndex = 2 Then
                            Vonalszelveny.Delete()
                            If Me.ComboBox3.SelectedIndex = 1 Then Vonalszelveny2.Delete()
                        End If
                    End If
                Next

                '----------------------------------------------------
                'II Vonalszakasz kiírása
                '----------------------------------------------------

                If globkhossz > 0 Then
                    ' Section II runs only for a positive globkhossz and asks polybeoszt for the
                    ' point at that distance along the polyline; tempArr(2) is not read here.
                    tempArr = polybeoszt(pline.Handle, globkhossz)

                    ' The same point and direction steps as in the vertex loop.
                    selpoint(0) = CType(tempArr(0), Autodesk.AutoCAD.Geometry.Point3d).X
                    selpoint(1) = CType(tempArr(0), Autodesk.AutoCAD.Geometry.Point3d).Y

                    selpdbl2(0) = CType(tempArr(1), Autodesk.AutoCAD.Geometry.Vector3d).X + CType(tempArr(0), Autodesk.AutoCAD.Geometry.Point3d).X
                    selpdbl2(1) = CType(tempArr(1), Autodesk.AutoCAD.Geometry.Vector3d).Y + CType(tempArr(0), Autodesk.AutoCAD.Geometry.Point3d).Y

                    pdbl2 = pontvisszafromszogtavolsag(selpoint(0), selpoint(1), kiirasokkoza, vonalszogfromtwopoints(selpoint, selpdbl2))


                    Vonalszelveny = oDoc.ModelSpace.AddLine(selpoint, pdbl2) 'Utolsó vonal felvitele

                    ObjSetXData(Vonalszelveny, "TelmetorStation", pline.Handle)

                    vonalszog = Vonalszelveny.Angle

                    If ComboBox3.SelectedIndex = 1 Then
                        Vonalszelveny2 = oDoc.ModelSpace.AddLine(selpoint, pdbl2) 'Utolsó vonal felvitele

                        ObjSetXData(Vonalszelveny2, "TelmetorStation", pline.Handle)
                    End If


                    ' No bisection here and allatszog is not updated; the tick is a plain normal
                    ' on the chosen side.
                    If ComboBox1.SelectedIndex < 4 Then
                        Vonalszelveny.Rotate(selpoint, Math.PI / 2)
                        If ComboBox3.SelectedIndex = 1 Then
                            Vonalszelveny2.Rotate(selpoint, -Math.PI / 2)
                        End If
                        ' With distance equal to globkhossz, the loop's formula distance -
                        ' globkhossz + extend reduces to extend, which is the value passed here.
                        feliratlerakasa(Vonalszelveny, vonalszog, extend, globkhossz, "LEFT", pline.Handle)
                    Else

                        Vonalszelveny.Rotate(selpoint, -Math.PI / 2)
                        If Me.ComboBox3.SelectedIndex = 1 Then
                            Vonalszelveny2.Rotate(selpoint, Math.PI / 2)
                        End If
                        feliratlerakasa(Vonalszelveny, vonalszog, extend, globkhossz, "RIGHT", pline.Handle)
                    End If

                    If segedvonal = "IGEN" Or Me.ComboBox3.SelectedIndex = 2 Then
                        Vonalszelveny.Delete()
                        If Me.ComboBox3.SelectedIndex = 1 Then Vonalszelveny2.Delete()
                    End If
                End If
                '----------------------------------------------------
                'II Vonalszakasz kiírásának a vége
                '----------------------------------------------------

                '----------------------------------------------------
                'III Vonalszakasz kiírása
                '----------------------------------------------------

                tempArr = polytorest(pline.Handle, New Autodesk.AutoCAD.Geometry.Point3d(ocs(ocs.length - 2), ocs(ocs.length - 1), 0.0)) 'Call polylineből kilépni
                ' The last x, y pair sits at the final two slots of Coordinates. No distance check
                ' guards this section, so the end tick is drawn even though the loop skipped it.
                distance = tempArr(2)

                selpoint(0) = CType(tempArr(0), Autodesk.AutoCAD.Geometry.Point3d).X
                selpoint(1) = CType(tempArr(0), Autodesk.AutoCAD.Geometry.Point3d).Y
                selpdbl2(0) = CType(tempArr(1), Autodesk.AutoCAD.Geometry.Vector3d).X + CType(tempArr(0), Autodesk.AutoCAD.Geometry.Point3d).X
                selpdbl2(1) = CType(tempArr(1), Autodesk.AutoCAD.Geometry.Vector3d).Y + CType(tempArr(0), Autodesk.AutoCAD.Geometry.Point3d).Y

                pdbl2 = pontvisszafromszogtavolsag(selpoint(0), selpoint(1), kiirasokkoza, vonalszogfromtwopoints(selpoint, selpdbl2))

                Vonalszelveny = oDoc.ModelSpace.AddLine(selpoint, pdbl2) 'Utolsó vonal felvitele

                ObjSetXData(Vonalszelveny, "TelmetorStation", pline.Handle)

                ' Here the rotation comes before Angle is read, so vonalszog is the left normal,
                ' and the labels below get vonalszog - π/2, the direction angle again.
                Vonalszelveny.Rotate(selpoint, Math.PI / 2)
                vonalszog = Vonalszelveny.Angle

                If ComboBox3.SelectedIndex = 1 Then
                    Vonalszelveny2 = oDoc.ModelSpace.AddLine(selpoint, pdbl2) 'Utolsó vonal felvitele

                    ObjSetXData(Vonalszelveny2, "TelmetorStation", pline.Handle)
                End If


                ' The left tick is already in place; the Else branch turns it by -π for a net -π/2
                ' on the right. The second line turns only by -π/2 or +π/2 from the direction.
                If ComboBox1.SelectedIndex < 4 Then

                    If Me.ComboBox3.SelectedIndex = 1 Then
                        Vonalszelveny2.Rotate(selpoint, -Math.PI / 2)
                    End If
                    ' The end station is pline.Length - globkhossz + extend, the same formula as
                    ' the vertex ticks with distance equal to the full length.
                    feliratlerakasa(Vonalszelveny, vonalszog - Math.PI / 2, pline.Length - globkhossz + extend, pline.Length, "LEFT", pline.Handle)
                Else
                    Vonalszelveny.Rotate(selpoint, -Math.PI)

                    If Me.ComboBox3.SelectedIndex = 1 Then
                        Vonalszelveny2.Rotate(selpoint, Math.PI / 2)
                    End If

                    feliratlerakasa(Vonalszelveny, vonalszog - Math.PI / 2, pline.Length - globkhossz + extend, pline.Length, "RIGHT", pline.Handle)
                End If
                ' The same deletion rule as the other two sections.
                If segedvonal = "IGEN" Or Me.ComboBox3.SelectedIndex = 2 Then
                    Vonalszelveny.Delete()
                    If Me.ComboBox3.SelectedIndex = 1 Then Vonalszelveny2.Delete()
                End If

            Catch ex As Exception
                MsgBox("Please select one polyline !!!")
                Exit Sub
            End Try

        End If
    End Sub

    ''' <summary>
    ''' Repeats a pick, snap and tick cycle on one polyline, with no corner bisection, until a pick
    ''' or drawing step throws.
    ''' </summary>
    Private Sub Button3_Click_1(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button3.Click
        Dim oDoc As Autodesk.AutoCAD.Interop.AcadDocument = AcadThisDrawing()
        Dim selsset As Autodesk.AutoCAD.Interop.AcadSelectionSet
        Dim selsset2 As Autodesk.AutoCAD.Interop.AcadSelectionSet
        Dim Vonalszelveny As Autodesk.AutoCAD.Interop.Common.AcadLine
        Dim Vonalszelveny2 As Autodesk.AutoCAD.Interop.Common.AcadLine
        Dim pline As Autodesk.AutoCAD.Interop.Common.AcadLWPolyline
        Dim objBlockRef As Autodesk.AutoCAD.Interop.Common.AcadBlockReference
        Dim objObject As Object
        Dim j As Integer
        Dim v(2) As Double
        Dim v2(2) As Double
        Dim dbl As Double
        Dim alpha1(2) As Double
        Dim alpha2(2) As Double
        Dim allatszog As Object
        Dim dbl2 As Object
        Dim beta1(2) As Double
        Dim beta2(2) As Double
        Dim ref As Object
        Dim vonalszog As Double
        Dim pdbl1(2) As Double
        Dim pdbl2(2) As Double
        Dim pdbl3(2) As Double
        Dim n As Integer
        Dim p As Integer
        Dim ii As Integer
        Dim segedvonal As String
        Dim jj As Integer
        Dim vonalszam As Integer
        Dim vonalszam0 As Double
        Dim vonalszam1 As String
        Dim lnXDataType As Object
        Dim lnXDataValue As Autodesk.AutoCAD.Interop.Common.AcadAttributeReference
        Dim csap As Autodesk.AutoCAD.Interop.Common.AcadPoint
        Dim ocs As Object
        Dim tempArr(0 To 4) As Object 'temporary array to store return values

        Dim szog As Double

        Dim selpoint(2) As Double
        Dim selAngle As Double
        Dim selpdbl1(2) As Double
        Dim selpdbl2(2) As Double
        Dim vonalrajz As Integer
        Dim distance As Double
        Dim kiirasokkoza As Double
        Dim extend As Double
        Dim totalDistance As Double
        Double.TryParse(TextBox4.Text, kiirasokkoza)
        Double.TryParse(TextBox1.Text, extend)
        If iscadbusy() = True Then
            MsgBox("Please cancel the previous command [ESC] !!!")
            Exit Sub
        End If

        If Label11.Text = "Not selected" Then
            MsgBox("Please select one polyline !!!")
            Exit Sub
        Else
            Try
                ' The handle is resolved once, before the loop, so a bad selection is reported
                ' before any prompt appears.
                pline = oDoc.HandleToObject(Label12.Text)
            Catch ex As Exception
                MsgBox("Please select one polyline !!!")
                Exit Sub
            End Try

            ' Label12 is not changed inside the loop, so the loop ends through its Catch, for
            ' example when GetPoint raises on [ESC].
            While Label12.Text <> ""
                Try
                    segedvonal = "NEM"
                    If kiirasokkoza = 0 Then
                        kiirasokkoza = 0.1
                        segedvonal = "IGEN"
                    End If

                    oDoc.Utility.Prompt("Specify point along the polyline: [ESC] :")
                    ' GetPoint returns the point as x, y, z. Z is dropped and the point is
                    ' projected at 0.
                    selpdbl1 = oDoc.Utility.GetPoint()
                    Dim point As New Autodesk.AutoCAD.Geometry.Point3d(selpdbl1(0), selpdbl1(1), 0.0)
                    ' polypont2 maps the picked point onto the polyline and fills tempArr in the
                    ' same layout as polytorest.
                    tempArr = polypont2(pline.Handle, point) 'Call polylineből kilépni

                    distance = tempArr(2) 'Get distance to point from start point selected

                    ' The busy flag is raised after the first successful pick and cleared only by
                    ' the Catch below, so the other buttons are refused while this loop waits for
                    ' picks.
                    globaCADbusy = "1"

                    ' A pick whose distance reaches the full length draws nothing, and the loop
                    ' prompts again.
                    If distance < pline.Length Then

                        selpoint(0) = CType(tempArr(0), Autodesk.AutoCAD.Geometry.Point3d).X
                        selpoint(1) = CType(tempArr(0), Autodesk.AutoCAD.Geometry.Point3d).Y
                        selpdbl2(0) = CType(tempArr(1), Autodesk.AutoCAD.Geometry.Vector3d).X + CType(tempArr(0), Autodesk.AutoCAD.Geometry.Point3d).X
                        selpdbl2(1) = CType(tempArr(1), Autodesk.AutoCAD.Geometry.Vector3d).Y + CType(tempArr(0), Autodesk.AutoCAD.Geometry.Point3d).Y

                        pdbl2 = pontvisszafromszogtavolsag(selpoint(0), selpoint(1), kiirasokkoza, vonalszogfromtwopoints(selpoint, selpdbl2))

                        Vonalszelveny = oDoc.ModelSpace.AddLine(selpoint, pdbl2) 'Utolsó vonal felvitele

                        ObjSetXData(Vonalszelveny, "TelmetorStation", pline.Handle)

                        vonalszog = Vonalszelveny.Angle

                        If ComboBox3.SelectedIndex = 1 Then
                            Vonalszelveny2 = oDoc.ModelSpace.AddLine(selpoint, pdbl2) 'Utolsó vonal felvitele

                            ObjSetXData(Vonalszelveny2, "TelmetorStation", pline.Handle)
                        End If


                        If ComboBox1.SelectedIndex < 4 Then
                            ' The picked spot is treated as a plain station, so the tick is only
                            ' turned to the normal, with no bisection.
                            Vonalszelveny.Rotate(selpoint, Math.PI / 2)

                            If Me.ComboBox3.SelectedIndex = 1 Then
                                Vonalszelveny2.Rotate(selpoint, -Math.PI / 2)
                            End If

                            ' The station formula matches Button1: distance - globkhossz + extend.
                            feliratlerakasa(Vonalszelveny, vonalszog, distance - globkhossz + extend, distance, "LEFT", pline.Handle)
                        Else

                            Vonalszelveny.Rotate(selpoint, -Math.PI / 2)

                            If Me.ComboBox3.SelectedIndex = 1 Then
                                Vonalszelveny2.Rotate(selpoint, Math.PI / 2)
                            End If

                            feliratlerakasa(Vonalszelveny, vonalszog, distance - globkhossz + extend, distance, "RIGHT", pline.Handle)

                        End If
                        ' A deleted tick leaves its label in place, as in Button1.
                        If segedvonal = "IGEN" Or Me.ComboBox3.SelectedIndex = 2 Then
                            Vonalszelveny.Delete()
                            If Me.ComboBox3.SelectedIndex = 1 Then Vonalszelveny2.Delete()
                        End If

                    End If

                Catch ex As Exception
                    ' Clearing the flag here is the only way this handler leaves the busy state.
                    globaCADbusy = "0"
                    Exit Sub
                End Try
            End While

        End If
    End Sub

    ''' <summary>
    ''' Returns True only when globaCADbusy is exactly "1". The pick loops set it, and their Catch
    ''' blocks reset it to "0".
    ''' </summary>
    Public Function iscadbusy()
        Dim busy As Boolean = False
        If globaCADbusy = "1" Then busy = True
        Return busy

    End Function

    ''' <summary>
    ''' Draws a leader from the polyline to each picked point, labels the station there, and picks
    ''' the label side from where the point lies.
    ''' </summary>
    Private Sub Button8_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button8.Click
        Dim oDoc As Autodesk.AutoCAD.Interop.AcadDocument = AcadThisDrawing()
        Dim selsset As Autodesk.AutoCAD.Interop.AcadSelectionSet
        Dim selsset2 As Autodesk.AutoCAD.Interop.AcadSelectionSet
        Dim Vonalszelveny As Autodesk.AutoCAD.Interop.Common.AcadLine
        Dim Vonalszelveny2 As Autodesk.AutoCAD.Interop.Common.AcadLine
        Dim pline As Autodesk.AutoCAD.Interop.Common.AcadLWPolyline
        Dim objBlockRef As Autodesk.AutoCAD.Interop.Common.AcadBlockReference
        Dim objObject As Object
        Dim j As Integer
        Dim v(2) As Double
        Dim v2(2) As Double
        Dim dbl As Double
        Dim alpha1(2) As Double
        Dim alpha2(2) As Double
        Dim allatszog As Object
        Dim dbl2 As Object
        Dim beta1(2) As Double
        Dim beta2(2) As Double
        Dim ref As Object
        Dim vonalszog As Double
        Dim pdbl1(2) As Double
        Dim pdbl2(2) As Double
        Dim pdbl3(2) As Double
        Dim n As Integer
        Dim p As Integer
        Dim ii As Integer
        Dim segedvonal As String
        Dim jj As Integer
        Dim vonalszam As Integer
        Dim vonalszam0 As Double
        Dim vonalszam1 As String
        Dim lnXDataType As Object
        Dim lnXDataValue As Autodesk.AutoCAD.Interop.Common.AcadAttributeReference
        Dim csap As Autodesk.AutoCAD.Interop.Common.AcadPoint
        Dim ocs As Object
        Dim tempArr(0 To 4) As Object 'temporary array to store return values

        Dim szog As Double

        Dim selpoint(2) As Double
        Dim selAngle As Double
        Dim selpdbl1(2) As Double
        Dim selpdbl2(2) As Double
        Dim vonalrajz As Integer
        Dim distance As Double
        Dim kiirasokkoza As Double
        Dim extend As Double
        Dim totalDistance As Double
        Double.TryParse(TextBox4.Text, kiirasokkoza)
        Double.TryParse(TextBox1.Text, extend)
        If iscadbusy() = True Then
            MsgBox("Please cancel the previous command [ESC] !!!")
            Exit Sub
        End If

        If Label11.Text = "Not selected" Then
            MsgBox("Please select one polyline !!!")
            Exit Sub
        Else
            Try
                pline = oDoc.HandleToObject(Label12.Text)
            Catch ex As Exception
                MsgBox("Please select one polyline !!!")
                Exit Sub
            End Try

            While Label12.Text <> ""
                Try
                    segedvonal = "NEM"
                    If kiirasokkoza = 0 Then
                        kiirasokkoza = 0.1
                        segedvonal = "IGEN"
                    End If

                    oDoc.Utility.Prompt("Specify point along the polyline: [ESC] :")
                    selpdbl1 = oDoc.Utility.GetPoint()
                    ' Here the flag is raised right after the pick, before the projection.
                    globaCADbusy = "1"
                    Dim point As New Autodesk.AutoCAD.Geometry.Point3d(selpdbl1(0), selpdbl1(1), 0.0)
                    tempArr = polypont2(pline.Handle, point) 'Call polylineből kilépni

                    distance = tempArr(2) 'Get distance to point from start point selected

                    ' Besides the full length, distance 0 is also rejected, so picks that snap to
                    ' either end draw nothing.
                    If distance < pline.Length And distance > 0 Then

                        selpoint(0) = CType(tempArr(0), Autodesk.AutoCAD.Geometry.Point3d).X
                        selpoint(1) = CType(tempArr(0), Autodesk.AutoCAD.Geometry.Point3d).Y
                        selpdbl2(0) = CType(tempArr(1), Autodesk.AutoCAD.Geometry.Vector3d).X + CType(tempArr(0), Autodesk.AutoCAD.Geometry.Point3d).X
                        selpdbl2(1) = CType(tempArr(1), Autodesk.AutoCAD.Geometry.Vector3d).Y + CType(tempArr(0), Autodesk.AutoCAD.Geometry.Point3d).Y

                        ' The tick length becomes the gap between the pick and its snapped point,
                        ' overriding TextBox4. segedvonal was set from the typed value, so a zero
                        ' there still deletes the leader.
                        kiirasokkoza = tavketpont(selpdbl1, selpoint) 'ATVEZETÉS A MÉRÉS KEZDŐ PONTJÁIG
                        pdbl2 = pontvisszafromszogtavolsag(selpoint(0), selpoint(1), kiirasokkoza, vonalszogfromtwopoints(selpoint, selpdbl2))

                        ' Both lines start along the direction; the first becomes the leader, and
                        ' the second only serves as the left-normal reference.
                        Vonalszelveny = oDoc.ModelSpace.AddLine(selpoint, pdbl2)
                        Vonalszelveny2 = oDoc.ModelSpace.AddLine(selpoint, pdbl2)

                        ' Only the leader is tagged, because the reference line is always deleted
                        ' below.
                        ObjSetXData(Vonalszelveny, "TelmetorStation", pline.Handle)

                        vonalszog = Vonalszelveny.Angle

                        ' Moving EndPoint onto the pick makes the leader run from the polyline to
                        ' the picked point, and its Angle now points toward that point.
                        Vonalszelveny.EndPoint = selpdbl1 'set endpoin to use selected point

                        ' The reference turns a quarter turn to the left normal, the side that the
                        ' leader's angle is tested against.
                        Vonalszelveny2.Rotate(selpoint, Math.PI / 2)

                        ' The angles are compared through the cosine of their difference, so
                        ' the wrap at 0 counts. For example, 6.2 and 0.3 lie under π/2 apart, and
                        ' the label goes LEFT.
                        If Math.Cos(Vonalszelveny.Angle - Vonalszelveny2.Angle) > 0 Then
                            ' Example: with direction 0 and a pick straight to the left, the
                            ' leader angle is π/2, so the label angle is 0. A pick straight to the
                            ' right gives 3π/2 and takes the Else branch, where 3π/2 + π/2 is
                            ' again 0 mod 2π.
                            vonalszog = Vonalszelveny.Angle - Math.PI / 2
                            feliratlerakasaPONTRA(Vonalszelveny, vonalszog, distance - globkhossz + extend, distance, "LEFT", pline.Handle, "Jelölt pont")
                        Else
                            vonalszog = Vonalszelveny.Angle + Math.PI / 2
                            feliratlerakasaPONTRA(Vonalszelveny, vonalszog, distance - globkhossz + extend, distance, "RIGHT", pline.Handle, "Jelölt pont")
                        End If

                        ' The reference line is deleted on every pass, whichever side was chosen.
                        Vonalszelveny2.Delete()

                        ' ComboBox3 index 1 draws no second line in this handler, so only the
                        ' leader can be removed here.
                        If segedvonal = "IGEN" Or Me.ComboBox3.SelectedIndex = 2 Then
                            Vonalszelveny.Delete()
                        End If

                    End If

                Catch ex As Exception
                    ' Ends the pick loop and frees the busy flag for the next command.
                    globaCADbusy = "0"
                    Exit Sub
                End Try
            End While

        End If
    End Sub


End Class
