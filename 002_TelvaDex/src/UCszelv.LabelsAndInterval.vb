' Builds station ticks and station labels along a chosen lightweight polyline in the active
' AutoCAD drawing, driven by the settings on this user control. Button4_Click walks the polyline
' at a fixed interval and draws a short line at each stop. It turns that line across the path and
' passes it to feliratlerakasa, which formats the station number, places an aligned text past the
' line's far end and stores a semicolon-separated record on the text as XData.
' feliratlerakasaPONTRA does the same for one given line and can add a second text with that
' line's length. Button3_Click draws the results of Per2Poly for one picked point, Button5_Click
' fills the text style list both label routines read, and the Leave handlers check the height and
' start-station boxes.
Imports System.Math
Imports Autodesk.AutoCAD.Interop
Imports Autodesk.AutoCAD.Interop.Common
Imports Autodesk.AutoCAD.Interop.Common.AcAlignment

Partial Public Class UCszelv
    Inherits System.Windows.Forms.UserControl

    ''' <summary>
    ''' Needs one polyline and at least one point; when several points are picked, the For Each
    ''' leaves the last one in kivalsztottponit. Per2Poly's result is drawn, not stored: a line from
    ''' the point to arr(0), message boxes for arr(1) and arr(2), and points at arr(3) and at the X,
    ''' Y of the vector arr(4).
    ''' </summary>
    Private Sub Button3_Click(sender As System.Object, e As System.EventArgs)
        Dim acaddoc As AcadDocument = AcadThisDrawing()
        Dim kijeloltlinessel As AcadSelectionSet
        Dim kijeloltpointsel As AcadSelectionSet
        Dim valasztottpolyline As AcadLWPolyline


        Dim kivalsztottponit As AcadPoint
        Dim hanyadikSzelv As Integer

        Dim kezdoPontP(2) As Double
        Dim vegPontP(2) As Double

        Dim vissza As Object

        Dim visszaPoint(2) As Double
        Dim vegpontvonal(2) As Double
        Dim garatsz, polyhossz As Object

        Dim pontSZI(2) As Double
        Dim vonalVegSZI(2) As Double
        Dim kimenopont(2) As Double
        Dim iniPont(2) As Double

        Dim szam As Integer
        Dim csillag As String
        Dim allster As Integer

        Dim kerdes, kikitoltes As String
        Dim ciklusVonal1, ciklusVonal2, ciklus3 As Integer
        Dim blokkFelirat, fname As String
        Dim fvalue As Integer
        Dim mycaption As String
        Dim kitoltve As Double

        Dim nagyRef As Object
        Dim kisRef As Object
        Dim attribu As Object
        Dim kivalasztottBlock As AcadBlockReference

        Dim pontKezd(2), pontVeg(2)
        Dim pontKoord As Object

        Dim arr(4) As Object
        Dim pont2, pont0 As Autodesk.AutoCAD.Geometry.Point3d
        Dim kiirVektor As Autodesk.AutoCAD.Geometry.Vector3d

        Dim kezdoPont(2) As Double
        Dim vegPont(2) As Double

        kijeloltlinessel = ssselectSCR("LWPOLYLINE", "K001", "Válassza ki a tengely vonalláncot :")

        kijeloltpointsel = ssselectSCR("POINT", "K0011", "Válassza ki a pontot :")

        Dim kiHeges As Double

        ' Only the polyline count is checked here; an empty point set falls through to the Nothing
        ' test below.
        If kijeloltlinessel.Count = 1 Then

            For Each kivalsztottPont In kijeloltpointsel
                kivalsztottponit = kivalsztottPont
            Next

            For Each selectedpolyline In kijeloltlinessel
                valasztottpolyline = selectedpolyline
            Next
        Else
            MsgBox("Please select one polyline !!!")
            Exit Sub
        End If
        If kivalsztottponit Is Nothing Then Exit Sub


        pontKoord = kivalsztottponit.Coordinates
        kezdoPont(0) = pontKoord(0)
        kezdoPont(1) = pontKoord(1)

        ' The picked point's elevation is dropped, so Per2Poly gets it at Z = 0.
        pont0 = New Autodesk.AutoCAD.Geometry.Point3d(pontKoord(0), pontKoord(1), 0)
        arr = Per2Poly(valasztottpolyline.Handle, pont0)
        pont2 = arr(0)
        vegPont(0) = pont2.X
        vegPont(1) = pont2.Y
        acaddoc.ModelSpace.AddLine(kezdoPont, vegPont)


        MsgBox(arr(1))
        MsgBox(arr(2))

        pont2 = arr(3)
        vegPont(0) = pont2.X
        vegPont(1) = pont2.Y
        acaddoc.ModelSpace.AddPoint(vegPont)

        ' arr(4) is a vector, yet its X and Y are placed as a point in model space, so it appears
        ' relative to the origin, not to the picked point.
        kiirVektor = arr(4)
        vegPont(0) = kiirVektor.X
        vegPont(1) = kiirVektor.Y
        acaddoc.ModelSpace.AddPoint(vegPont)


    End Sub
    ''' <summary>
    ''' Places one station label for the tick line svonal. forgszogP is the polyline's direction at
    ''' the tick and drives the centred alignments, while the middle alignments follow svonal's own
    ''' angle. szelvszam is the value shown, polyhossz the distance along the polyline kept in
    ''' XData, and centerpolihandle the polyline's handle. No value is returned.
    ''' </summary>
    Function feliratlerakasa(svonal As AcadLine, forgszogP As Double, szelvszam As Double, polyhossz As Double, oldal As String, centerpolihandle As String)
        Dim acaddoc As AcadDocument = AcadThisDrawing()

        Dim iniTavolsag As Double
        Dim garatSzam1(2), pSZI(2), vonalVegSZI(2), kimenopont(2), iniPont(2) As Double
        Dim kiFelirat As AcadText

        Dim kiText As String
        Dim valosInsert, valosEnd(2), valOsStart(2) As Double
        Dim sztHossz, CCvalosInsert, rvectoriq(2) As Double
        Dim pont0(2), pontct1(2), pontct2(2), pontct3(2), rightpont(2), leftpont(2) As Double, csillag As String

        pont0(0) = 0
        pont0(1) = 0
        pont0(2) = 0
        ' A height that does not parse leaves iniTavolsag at 0, which is then used both as the
        ' text height and for the gap below.
        Double.TryParse(TextBox3.Text, iniTavolsag)


        iniPont = svonal.StartPoint
        kimenopont = svonal.EndPoint
        ' The anchor lies on the line's own direction, half a text height past its end: for a 5
        ' unit line and height 2 it is 6 units from the start point.
        garatSzam1 = pontvisszafromszogtavolsag(iniPont(0), iniPont(1), svonal.Length + iniTavolsag / 2, vonalszogfromtwopoints(iniPont, kimenopont))

        ' ComboBox4 has three bands that reuse its first five items as format suffixes: indexes 0
        ' to 4 use their own item, 5 to 9 use item index−5, and 10 and up use item index−10, so 7
        ' and 12 both use item 2. Only the two upper bands pass the number through
        ' szelvkonverttostringOK. The pattern "###" plus that item also formats the numbers
        ' written to XData.
        If ComboBox4.SelectedIndex > 4 Then
            csillag = "###" & ComboBox4.Items(ComboBox4.SelectedIndex - 5).ToString
            If ComboBox4.SelectedIndex > 9 Then
                csillag = "###" & ComboBox4.Items(ComboBox4.SelectedIndex - 10).ToString
            End If
            kiText = STringVesszo(Strings.Format(szelvszam, csillag))
            kiText = szelvkonverttostringOK(kiText)
        Else
            csillag = "###" & ComboBox4.Items(ComboBox4.SelectedIndex).ToString
            kiText = STringVesszo(Strings.Format(szelvszam, csillag))
        End If


        ' The text starts at the origin, so Move from the origin to the anchor shifts it by
        ' exactly the anchor's coordinates once the alignment is set.
        kiFelirat = acaddoc.ModelSpace.AddText(kiText, pont0, iniTavolsag)

        ' ComboBox1 picks alignment and rotation: 0 and 4 middle-left along the tick, 1 and 5
        ' middle-right turned by PI, 2 bottom-centred and 6 top-centred along forgszogP, 3
        ' top-centred and 7 bottom-centred turned by PI. Any other index leaves the text at the
        ' origin with its default alignment.
        If ComboBox1.SelectedIndex = 0 Or ComboBox1.SelectedIndex = 4 Then
            kiFelirat.Alignment = acAlignmentMiddleLeft
            kiFelirat.Move(pont0, garatSzam1)
            kiFelirat.Rotation = svonal.Angle
        End If
        If ComboBox1.SelectedIndex = 2 Then
            kiFelirat.Alignment = acAlignmentBottomCenter
            kiFelirat.Move(pont0, garatSzam1)
            kiFelirat.Rotation = forgszogP
        End If
        If ComboBox1.SelectedIndex = 6 Then
            kiFelirat.Alignment = acAlignmentTopCenter
            kiFelirat.Move(pont0, garatSzam1)
            kiFelirat.Rotation = forgszogP
        End If
        '''''''''''''''''''''''''''JOBB OLDALRA ÍRTUNK
        If ComboBox1.SelectedIndex = 1 Or ComboBox1.SelectedIndex = 5 Then
            kiFelirat.Alignment = acAlignmentMiddleRight
            kiFelirat.Move(pont0, garatSzam1)
            kiFelirat.Rotation = svonal.Angle + PI
        End If
        If ComboBox1.SelectedIndex = 3 Then
            kiFelirat.Alignment = acAlignmentTopCenter
            kiFelirat.Move(pont0, garatSzam1)
            kiFelirat.Rotation = forgszogP + PI
        End If
        If ComboBox1.SelectedIndex = 7 Then
            kiFelirat.Alignment = acAlignmentBottomCenter
            kiFelirat.Move(pont0, garatSzam1)
            kiFelirat.Rotation = forgszogP + PI
        End If

        ' The style is the item selected in ComboBox2; with nothing selected the index is −1 and
        ' this lookup throws.
        kiFelirat.StyleName = ComboBox2.Items(ComboBox2.SelectedIndex).ToString
        Dim object_string As String
        ' Record layout: polyline handle; distance along the polyline; the literal CENTER; label
        ' text; X and Y of the tick's start point. The numbers use the same format pattern and
        ' pass through STringVesszo.
        object_string = centerpolihandle & ";" & STringVesszo(Strings.Format(polyhossz, csillag)) & ";CENTER;" & kiText & ";" & STringVesszo(Strings.Format(iniPont(0), csillag)) & ";" & STringVesszo(Strings.Format(iniPont(1), csillag))
        ObjSetXData(kiFelirat, "TelmetorStation", object_string)

    End Function

    ''' <summary>
    ''' Variant for one given line: oldal, LEFT or RIGHT, decides which way the centred alignments
    ''' face, and milyenObjektum is appended to the XData record. The middle alignments 0, 1, 4 and
    ''' 5 follow the line angle as in feliratlerakasa, whatever oldal is.
    ''' </summary>
    Function feliratlerakasaPONTRA(svonal As AcadLine, forgszogP As Double, szelvszam As Double, polyhossz As Double, oldal As String, centerpolihandle As String, milyenObjektum As String)
        Dim acaddoc As AcadDocument = AcadThisDrawing()

        Dim iniTavolsag As Double
        Dim garatSzam1(2), pSZI(2), vonalVegSZI(2), kimenopont(2), iniPont(2), polykezdPont(2), polyvegpont(2) As Double
        Dim kiFelirat, masodFelirat As AcadText

        Dim kiText As String
        Dim valosInsert, valosEnd(2), valOsStart(2) As Double
        Dim sztHossz, CCvalosInsert, rvectoriq(2) As Double
        Dim pont0(2), pontct1(2), pontct2(2), pontct3(2), rightpont(2), leftpont(2) As Double, csillag As String

        pont0(0) = 0
        pont0(1) = 0
        pont0(2) = 0
        Double.TryParse(TextBox3.Text, iniTavolsag)


        polykezdPont = svonal.StartPoint
        polyvegpont = svonal.EndPoint
        ' Same anchor rule as feliratlerakasa: half a text height past the end of svonal, along
        ' its direction.
        garatSzam1 = pontvisszafromszogtavolsag(polykezdPont(0), polykezdPont(1), svonal.Length + iniTavolsag / 2, vonalszogfromtwopoints(polykezdPont, polyvegpont))

        Dim polyLength As String
        If ComboBox4.SelectedIndex > 4 Then
            csillag = "###" & ComboBox4.Items(ComboBox4.SelectedIndex - 5).ToString
            If ComboBox4.SelectedIndex > 9 Then
                csillag = "###" & ComboBox4.Items(ComboBox4.SelectedIndex - 10).ToString
            End If
            kiText = STringVesszo(Strings.Format(szelvszam, csillag))
            kiText = szelvkonverttostringOK(kiText)

            ' polyLength is the length of svonal itself, not a distance along the polyline, and
            ' becomes the text of the optional second label.
            polyLength = STringVesszo(Strings.Format(svonal.Length, csillag))
        Else
            csillag = "###" & ComboBox4.Items(ComboBox4.SelectedIndex).ToString
            kiText = STringVesszo(Strings.Format(szelvszam, csillag))

            polyLength = STringVesszo(Strings.Format(svonal.Length, csillag))
        End If


        ' Created at the origin and moved to the anchor, as in feliratlerakasa.
        kiFelirat = acaddoc.ModelSpace.AddText(kiText, pont0, iniTavolsag)

        ' For the centred alignments the PI turn depends on the side: on LEFT, indexes 3 and 6 are
        ' turned; on RIGHT, 2 and 7 are. An oldal other than these two leaves those alignments
        ' unset and the text at the origin.
        If oldal = "LEFT" Then
            If ComboBox1.SelectedIndex = 2 Then
                kiFelirat.Alignment = acAlignmentBottomCenter
                kiFelirat.Move(pont0, garatSzam1)
                kiFelirat.Rotation = forgszogP
            End If
            If ComboBox1.SelectedIndex = 6 Then
                kiFelirat.Alignment = acAlignmentTopCenter
                kiFelirat.Move(pont0, garatSzam1)
                kiFelirat.Rotation = forgszogP + PI
            End If
            If ComboBox1.SelectedIndex = 3 Then
                kiFelirat.Alignment = acAlignmentTopCenter
                kiFelirat.Move(pont0, garatSzam1)
                kiFelirat.Rotation = forgszogP + PI
            End If
            If ComboBox1.SelectedIndex = 7 Then
                kiFelirat.Alignment = acAlignmentBottomCenter
                kiFelirat.Move(pont0, garatSzam1)
                kiFelirat.Rotation = forgszogP
            End If
        End If
        If oldal = "RIGHT" Then
            If ComboBox1.SelectedIndex = 2 Then
                kiFelirat.Alignment = acAlignmentBottomCenter
                kiFelirat.Move(pont0, garatSzam1)
                kiFelirat.Rotation = forgszogP + PI
            End If
            If ComboBox1.SelectedIndex = 6 Then
                kiFelirat.Alignment = acAlignmentTopCenter
                kiFelirat.Move(pont0, garatSzam1)
                kiFelirat.Rotation = forgszogP
            End If
            If ComboBox1.SelectedIndex = 3 Then
                kiFelirat.Alignment = acAlignmentTopCenter
                kiFelirat.Move(pont0, garatSzam1)
                kiFelirat.Rotation = forgszogP
            End If
            If ComboBox1.SelectedIndex = 7 Then
                kiFelirat.Alignment = acAlignmentBottomCenter
                kiFelirat.Move(pont0, garatSzam1)
                kiFelirat.Rotation = forgszogP + PI
            End If

        End If

        '''''''''''LEFT SIDE MIDLE' IS

        If ComboBox1.SelectedIndex = 0 Or ComboBox1.SelectedIndex = 4 Then
            kiFelirat.Alignment = acAlignmentMiddleLeft
            kiFelirat.Move(pont0, garatSzam1)
            kiFelirat.Rotation = svonal.Angle
        End If
        '''''''''''''''''''''''''''JOBB OLDALRA ÍRTUNK
        If ComboBox1.SelectedIndex = 1 Or ComboBox1.SelectedIndex = 5 Then
            kiFelirat.Alignment = acAlignmentMiddleRight
            kiFelirat.Move(pont0, garatSzam1)
            kiFelirat.Rotation = svonal.Angle + PI
        End If

        ' The second label sits 1.5 text heights from the anchor, at the main label's rotation
        ' minus PI/2, so this must run after that rotation is final; with height 2 it lies 3 units
        ' to that side.
        If CheckBox1.Checked Then
            rightpont = pontvisszafromszogtavolsag(garatSzam1(0), garatSzam1(1), iniTavolsag * 1.5, kiFelirat.Rotation - PI / 2)
            ' The copy is taken before the main label's style is set below, so it gets its style
            ' separately; its XData holds only the polyline handle.
            masodFelirat = kiFelirat.Copy()
            masodFelirat.Move(garatSzam1, rightpont)
            masodFelirat.TextString = polyLength
            masodFelirat.StyleName = ComboBox2.Items(ComboBox2.SelectedIndex).ToString
            ObjSetXData(masodFelirat, "TelmetorStation", centerpolihandle)
        End If


        kiFelirat.StyleName = ComboBox2.Items(ComboBox2.SelectedIndex).ToString
        Dim object_string As String
        ' Record layout here: handle; distance; side; label text; X and Y of the line's end point;
        ' length of svonal; milyenObjektum. Unlike feliratlerakasa, it stores the end point, not
        ' the start.
        object_string = centerpolihandle & ";" & STringVesszo(Strings.Format(polyhossz, csillag)) & ";" & oldal & ";" & kiText & ";" & STringVesszo(Strings.Format(polyvegpont(0), csillag)) & ";" & STringVesszo(Strings.Format(polyvegpont(1), csillag)) & ";" & STringVesszo(Strings.Format(svonal.Length, csillag)) & ";" & milyenObjektum
        ObjSetXData(kiFelirat, "TelmetorStation", object_string)

    End Function


    ''' <summary>
    ''' Ticks and labels the polyline whose handle is in Label12. For every tick, the shown station
    ''' equals the distance along the polyline minus globkhossz plus the start station from
    ''' TextBox1, so globkhossz is the distance where the start station sits. Each call below keeps
    ''' this rule.
    ''' </summary>
    Private Sub Button4_Click(sender As System.Object, e As System.EventArgs) Handles Button4.Click
        Dim acaddoc As AcadDocument = AcadThisDrawing()
        Dim kijeloltlinessel As AcadSelectionSet
        Dim kijeloltpointsel As AcadSelectionSet
        Dim valasztottpolyline As AcadLWPolyline
        Dim kezdoPont(2) As Double
        Dim vegPont(2) As Double
        Dim vegPontSecond(2) As Double
        Dim garatsz, polyhossz As Object
        Dim kivalsztottponit As AcadPoint
        Dim hanyadikSzelv As Integer
        Dim insertValtoz(2), endValtozo(2) As Double
        Dim insVAL, endVAL As Double
        Dim nagyRef As Object
        Dim kisRef As Object
        Dim attribu As Object
        Dim kivalasztottBlock As AcadBlockReference
        Dim pontKezd(2), pontVeg(2)
        Dim pontKoord As Object
        Dim arr(4) As Object
        Dim kiirVektor As Autodesk.AutoCAD.Geometry.Vector3d
        Dim vonalLine As AcadLine
        Dim vonalangle, vonalLine2 As AcadLine

        Dim vonalSzelvTav, masik_vonal_eltolasa, SzelvSort As Double
        Dim iniBek, egesziniSzam As Integer

        ' These two checks run before the Try, so they show their own messages.
        If iscadbusy() = True Then
            MsgBox("Please cancel the previous command [ESC] !!!")
            Exit Sub
        End If

        Dim ellenrzoss As Boolean


        Dim masikVonalDist, vonalSzelvSort As Double


        Dim masik_vonal_kis_eltolas As Double
        Dim kisdiffnem As Double
        Dim pontSzelv, pontAdott, pontkozepe(2), pont1(2), pont2(2), bal_jobb As String
        Dim pont0(2), pontct1(2), pontct2(2), pontct3(2) As Double
        Dim pDuplacsP_0(2), pDuplacsP_1(2), pDuplacsP_2(2), pDuplacsP_3(2), Pavonalpontkezdete(2), Pavonalpontvege(2)


        Dim Kiszamol1, Kiszamol2(2), pont_x As Double
        Dim elsoDAR, masodikDAR As Integer
        Double.TryParse(TextBox4.Text, masikVonalDist)


        Dim atlpDir1(2), atlpDir2(2) As Object
        Dim pontSZI, vonalVegSZI, A_vegpont(2), B_vegpont(2), kimenoSZI0, kimenoSZI As Object
        Dim pDirekt3(2), pKis_ut_1(2), pKis_ut_2(2), pKis_ut_3(2), pKis_ut_4(2) As Double
        Dim iniPont(2), kimenopont(2) As Double
        Dim iniPont2(2), kimenopont2(2) As Double
        Dim iniPont3(2), kimenopont3(2) As Double
        Dim I_startPointBlock(2), I_endPointBlock(2) As Object


        Dim pontGarat As Autodesk.AutoCAD.Geometry.Point3d
        Dim iranGarat As Autodesk.AutoCAD.Geometry.Vector3d

        Dim kivalaztottTavolsag As Double
        Dim elsoIras(1), masodIras(1) As Double
        Dim feliratIranygarat As Object

        Dim vegVonalLine As AcadLine
        Dim segedvonal As String

        Dim forgszog, vonalangle2 As Double
        Dim harmadIras(1) As Double

        Double.TryParse(TextBox1.Text, kivalaztottTavolsag)

        If Label11.Text = "Not selected" Then
            MsgBox("Please select one polyline !!!")
            Exit Sub
        End If
        Try


            Dim tav As AcadLWPolyline
            Double.TryParse(TextBox5.Text, vonalSzelvTav)
            ' A handle in Label12 that no longer resolves throws here and lands in the catch
            ' below.
            tav = acaddoc.HandleToObject(Label12.Text)

            Dim kisloop_inrange As Integer

            Dim Polychange As AcadLWPolyline
            Dim morethanoneline As String

            Dim hanyatDarab As Integer

            Dim volteline As Integer
            Dim darab As Double


            segedvonal = "NEM"

            ' A zero tick length becomes 0.1, so there is still a line to place the label from;
            ' segedvonal "IGEN" then marks every tick line for deletion once its label is placed.
            If masikVonalDist = 0 Then
                masikVonalDist = 0.1
                segedvonal = "IGEN"
            End If
            ' Number of whole intervals; length 105 and interval 10 give 10. A zero interval makes
            ' the quotient infinite, and the Integer assignment throws into the catch.
            hanyatDarab = Int(tav.Length / vonalSzelvTav)

            ' The loop runs to hanyatDarab+1 because globkhossz shifts the stops, and stops at or
            ' past the end are skipped. With length 105, interval 10 and globkhossz 3 the stops
            ' are 3, 13 … 103, and 113 is dropped.
            For kisloop_inrange = 0 To hanyatDarab + 1
                darab = kisloop_inrange * vonalSzelvTav + globkhossz
                If darab < tav.Length Then

                    ' arr(0) is read as the point at distance darab and arr(1) as a vector there;
                    ' adding the vector to the point gives a second point, so
                    ' vonalszogfromtwopoints yields the vector's angle.
                    arr = polybeoszt(tav.Handle, darab)


                    pontGarat = arr(0)
                    pDirekt3(0) = pontGarat.X
                    pDirekt3(1) = pontGarat.Y

                    iranGarat = arr(1)
                    pKis_ut_4(0) = iranGarat.X + pontGarat.X
                    pKis_ut_4(1) = iranGarat.Y + pontGarat.Y


                    masik_vonal_kis_eltolas = vonalszogfromtwopoints(pDirekt3, pKis_ut_4)
                    kiszamol2 = pontvisszafromszogtavolsag(pDirekt3(0), pDirekt3(1), masikVonalDist, masik_vonal_kis_eltolas)


                    Dim tt_vonas, tt_vonas2 As Integer

                    ' The tick, masikVonalDist long, is first drawn along the path direction, and
                    ' that angle is saved as k_forgszog before the line is turned across the path.
                    vonalLine = acaddoc.ModelSpace.AddLine(pDirekt3, kiszamol2)
                    ObjSetXData(vonalLine, "TelmetorStation", tav.Handle)

                    Dim k_forgszog As Double
                    k_forgszog = vonalLine.Angle


                    ' ComboBox3 index 1 adds a second line from the same start, turned the
                    ' opposite way below, so the tick spans both sides of the polyline.
                    If ComboBox3.SelectedIndex = 1 Then
                        vegVonalLine = acaddoc.ModelSpace.AddLine(pDirekt3, kiszamol2)
                        ObjSetXData(vegVonalLine, "TelmetorStation", tav.Handle)
                    End If


                    ' ComboBox1 indexes 0 to 3 turn the tick +90° and label LEFT, indexes 4 and up
                    ' turn it −90° and label RIGHT, matching the alignment groups in
                    ' feliratlerakasa.
                    If ComboBox1.SelectedIndex < 4 Then
                        vonalLine.Rotate(pDirekt3, PI / 2)
                        If ComboBox3.SelectedIndex = 1 Then
                            vegVonalLine.Rotate(pDirekt3, -PI / 2)
                        End If


                        ' feliratlerakasa reads the turned line's end point and angle, so any
                        ' deletion must stay after this call.
                        Call feliratlerakasa(vonalLine, k_forgszog, kisloop_inrange * vonalSzelvTav + kivalaztottTavolsag, darab, "LEFT", tav.Handle)
                    Else
                        vonalLine.Rotate(pDirekt3, -PI / 2)
                        If ComboBox3.SelectedIndex = 1 Then
                            vegVonalLine.Rotate(pDirekt3, PI / 2)
                        End If
                        Call feliratlerakasa(vonalLine, k_forgszog, kisloop_inrange * vonalSzelvTav + kivalaztottTavolsag, darab, "RIGHT", tav.Handle)
                    End If

                    ' ComboBox3 index 2 keeps only the labels; the lines are removed after they
                    ' have placed them.
                    If segedvonal = "IGEN" Or ComboBox3.SelectedIndex = 2 Then
                        vonalLine.Delete()
                        If ComboBox3.SelectedIndex = 1 Then vegVonalLine.Delete()
                    End If

                End If

            Next kisloop_inrange

            ' The polyline's end always gets a tick, even between interval stops; with length 100,
            ' interval 10 and globkhossz 0 the loop skips 100 and this covers it.
            arr = polybeoszt(tav.Handle, tav.Length)
            pontGarat = arr(0)
            pDirekt3(0) = pontGarat.X
            pDirekt3(1) = pontGarat.Y
            iranGarat = arr(1)
            pKis_ut_4(0) = iranGarat.X + pontGarat.X
            pKis_ut_4(1) = iranGarat.Y + pontGarat.Y

            masik_vonal_kis_eltolas = vonalszogfromtwopoints(pDirekt3, pKis_ut_4)
            kiszamol2 = pontvisszafromszogtavolsag(pDirekt3(0), pDirekt3(1), masikVonalDist, masik_vonal_kis_eltolas)
            vonalLine = acaddoc.ModelSpace.AddLine(pDirekt3, kiszamol2)
            ObjSetXData(vonalLine, "TelmetorStation", tav.Handle)

            Dim k_forgszog_ujra As Double
            ' Here the angle is read after the +90° turn, so subtracting PI/2 in the call restores
            ' the path direction, the same forgszogP the loop passes. For RIGHT the line is then
            ' turned by −PI, ending at −90°.
            vonalLine.Rotate(pDirekt3, PI / 2)
            k_forgszog_ujra = vonalLine.Angle


            If ComboBox3.SelectedIndex = 1 Then
                vegVonalLine = acaddoc.ModelSpace.AddLine(pDirekt3, kiszamol2)
                ObjSetXData(vegVonalLine, "TelmetorStation", tav.Handle)
            End If


            If ComboBox1.SelectedIndex < 4 Then
                If ComboBox3.SelectedIndex = 1 Then
                    vegVonalLine.Rotate(pDirekt3, -PI / 2)
                End If
                ' Station = length − globkhossz + start; length 105, globkhossz 3 and start 1000
                ' give 1102.
                feliratlerakasa(vonalLine, k_forgszog_ujra - PI / 2, tav.Length - globkhossz + kivalaztottTavolsag, tav.Length, "LEFT", tav.Handle)
            Else
                vonalLine.Rotate(pDirekt3, -PI)
                If ComboBox3.SelectedIndex = 1 Then
                    vegVonalLine.Rotate(pDirekt3, PI / 2)
                End If

                feliratlerakasa(vonalLine, k_forgszog_ujra - PI / 2, tav.Length - globkhossz + kivalaztottTavolsag, tav.Length, "RIGHT", tav.Handle)
            End If

            If segedvonal = "IGEN" Or ComboBox3.SelectedIndex = 2 Then
                vonalLine.Delete()
                If ComboBox3.SelectedIndex = 1 Then vegVonalLine.Delete()
            End If

            ' CheckBox4 also labels the stretch before globkhossz, stepping back by the interval
            ' while the distance stays above zero, then ticks distance 0. With globkhossz 25 and
            ' interval 10 the backward stops are 15 and 5, labelled start−10 and start−20, and the
            ' start tick start−25.
            If CheckBox4.Checked Then

                If globkhossz > 0 Then
                    For kisloop_inrange = 1 To hanyatDarab + 1
                        darab = globkhossz - kisloop_inrange * vonalSzelvTav

                        If darab > 0 Then

                            arr = polybeoszt(tav.Handle, darab)


                            pontGarat = arr(0)
                            pDirekt3(0) = pontGarat.X
                            pDirekt3(1) = pontGarat.Y

                            iranGarat = arr(1)
                            pKis_ut_4(0) = iranGarat.X + pontGarat.X
                            pKis_ut_4(1) = iranGarat.Y + pontGarat.Y


                            masik_vonal_kis_eltolas = vonalszogfromtwopoints(pDirekt3, pKis_ut_4)
                            kiszamol2 = pontvisszafromszogtavolsag(pDirekt3(0), pDirekt3(1), masikVonalDist, masik_vonal_kis_eltolas)


                            Dim tt_vonas_ketto, tt_vonas2_ketto As Integer

                            vonalLine = acaddoc.ModelSpace.AddLine(pDirekt3, kiszamol2)
                            ObjSetXData(vonalLine, "TelmetorStation", tav.Handle)

                            Dim k_forgszog_ketto As Double
                            k_forgszog_ketto = vonalLine.Angle


                            If ComboBox3.SelectedIndex = 1 Then
                                vegVonalLine = acaddoc.ModelSpace.AddLine(pDirekt3, kiszamol2)
                                ObjSetXData(vegVonalLine, "TelmetorStation", tav.Handle)
                            End If


                            If ComboBox1.SelectedIndex < 4 Then
                                vonalLine.Rotate(pDirekt3, PI / 2)
                                If ComboBox3.SelectedIndex = 1 Then
                                    vegVonalLine.Rotate(pDirekt3, -PI / 2)
                                End If


                                Call feliratlerakasa(vonalLine, k_forgszog_ketto, kivalaztottTavolsag - kisloop_inrange * vonalSzelvTav, darab, "LEFT", tav.Handle)
                            Else
                                vonalLine.Rotate(pDirekt3, -PI / 2)
                                If ComboBox3.SelectedIndex = 1 Then
                                    vegVonalLine.Rotate(pDirekt3, PI / 2)
                                End If
                                Call feliratlerakasa(vonalLine, k_forgszog_ketto, kivalaztottTavolsag - kisloop_inrange * vonalSzelvTav, darab, "RIGHT", tav.Handle)
                            End If

                            If segedvonal = "IGEN" Or ComboBox3.SelectedIndex = 2 Then
                                vonalLine.Delete()
                                If ComboBox3.SelectedIndex = 1 Then vegVonalLine.Delete()
                            End If
                        End If

                    Next kisloop_inrange
                End If

                arr = polybeoszt(tav.Handle, 0)

                pontGarat = arr(0)
                pDirekt3(0) = pontGarat.X
                pDirekt3(1) = pontGarat.Y

                iranGarat = arr(1)
                pKis_ut_4(0) = iranGarat.X + pontGarat.X
                pKis_ut_4(1) = iranGarat.Y + pontGarat.Y

                masik_vonal_kis_eltolas = vonalszogfromtwopoints(pDirekt3, pKis_ut_4)
                kiszamol2 = pontvisszafromszogtavolsag(pDirekt3(0), pDirekt3(1), masikVonalDist, masik_vonal_kis_eltolas)
                vonalLine = acaddoc.ModelSpace.AddLine(pDirekt3, kiszamol2)
                ObjSetXData(vonalLine, "TelmetorStation", tav.Handle)


                Dim k_forgszog_kezdo As Double
                k_forgszog_kezdo = vonalLine.Angle

                If ComboBox3.SelectedIndex = 1 Then
                    vegVonalLine = acaddoc.ModelSpace.AddLine(pDirekt3, kiszamol2)
                    ObjSetXData(vegVonalLine, "TelmetorStation", tav.Handle)
                End If

                If ComboBox1.SelectedIndex < 4 Then
                    vonalLine.Rotate(pDirekt3, PI / 2)
                    If ComboBox3.SelectedIndex = 1 Then
                        vegVonalLine.Rotate(pDirekt3, -PI / 2)
                    End If
                    ' The distance kept in the label's XData is 0 here.
                    Call feliratlerakasa(vonalLine, k_forgszog_kezdo, kivalaztottTavolsag - globkhossz, 0, "LEFT", tav.Handle)
                Else
                    vonalLine.Rotate(pDirekt3, -PI / 2)
                    If ComboBox3.SelectedIndex = 1 Then
                        vegVonalLine.Rotate(pDirekt3, PI / 2)
                    End If
                    Call feliratlerakasa(vonalLine, k_forgszog_kezdo, kivalaztottTavolsag - globkhossz, 0, "RIGHT", tav.Handle)
                End If

                If segedvonal = "IGEN" Or ComboBox3.SelectedIndex = 2 Then
                    vonalLine.Delete()
                    If ComboBox3.SelectedIndex = 1 Then vegVonalLine.Delete()
                End If

            End If

        Catch ex As Exception
            ' Any exception inside the Try ends in this message, and whatever was drawn before the
            ' failure stays in the drawing.
            MsgBox("Please select one polyline !!!")
        End Try

    End Sub

    ''' <summary>
    ''' Rebuilds the style list from the drawing's text styles, skipping unnamed ones, which also
    ''' drops any earlier selection.
    ''' </summary>
    Private Sub Button5_Click(sender As System.Object, e As System.EventArgs) Handles Button5.Click
        Dim scount As Integer
        Dim acaddoc As AcadDocument = AcadThisDrawing()
        ComboBox2.Items.Clear()
        For scount = 0 To (acaddoc.TextStyles.Count - 1)

            If acaddoc.TextStyles.Item(scount).Name <> "" Then
                ComboBox2.Items.Add(acaddoc.TextStyles.Item(scount).Name)
            End If
        Next
        ' Index 0 is the first style. This throws if no style was added.
        ComboBox2.SelectedIndex = 0
    End Sub

    ''' <summary>
    ''' Only digits, '.' and ',' pass, and the height must be above zero, so 0 or an empty box
    ''' is flagged too. A ',' counts as the decimal point here, so 0,5 passes.
    ''' </summary>
    Private Sub TextBox3_Leave(sender As System.Object, e As System.EventArgs) Handles TextBox3.Leave
        Dim ncolor As System.Drawing.Color
        Dim dmoded As String = "OK"
        Dim L0 As String = "0123456789.,"
        Dim L0char As String

        For scount As Integer = 1 To Len(TextBox3.Text)
            L0char = Mid(TextBox3.Text, scount, 1)
            If InStr(L0, L0char, CompareMethod.Text) <= 0 Then dmoded = "NEM"
        Next
        ' Val reads only the leading number, so a text such as 1.2.3 passes the character test and
        ' counts as 1.2.
        If Val(Replace(TextBox3.Text, ",", ".")) <= 0 Or dmoded = "NEM" Then
            ncolor = TextBox3.BackColor
            ' The red shows only while the modal message box is open; after it closes, the colour
            ' is restored.
            TextBox3.BackColor = System.Drawing.Color.Red
            MsgBox("Label height must be greater than zero.")
            TextBox3.BackColor = ncolor
        End If
    End Sub

    Private Sub TextBox1_Leave(sender As System.Object, e As System.EventArgs) Handles TextBox1.Leave
        Dim ncolor As System.Drawing.Color
        Dim dmoded As String = "OK"
        ' The minus sign is allowed so a start station can be negative; there is no range check,
        ' and an empty box passes.
        Dim L0 As String = "0123456789.,-"
        Dim L0char As String

        For scount As Integer = 1 To Len(TextBox1.Text)
            L0char = Mid(TextBox1.Text, scount, 1)
            If InStr(L0, L0char, CompareMethod.Text) <= 0 Then dmoded = "NEM"
        Next
        ' Only the characters are tested, so a text like 1-2 passes here, and Double.TryParse in
        ' Button4_Click then leaves the start station at 0.
        If dmoded = "NEM" Then
            ncolor = TextBox1.BackColor
            TextBox1.BackColor = System.Drawing.Color.Red
            MsgBox("The starting station is a valid double !!!")
            TextBox1.BackColor = ncolor
        End If

    End Sub

End Class
