' Supports a Windows Forms control hosted in AutoCAD that lets the user pick one lightweight
' polyline and then measures and formats positions along it. Button2 stores the picked polyline's
' handle as hexadecimal text in Label12 and resets the length state that Load also sets up. The
' polyline helpers take such a hex handle, resolve it in the working database and open the
' polyline read-only inside a transaction. They return loosely typed arrays of points, tangent
' vectors and distances. Two formatting functions turn distances into plus-separated strings such
' as 12+345, shaped by the format chosen in ComboBox4, and a semicolon-separated file beside the
' assembly is loaded into blokkokGLOB as a column-by-row table.
Imports Autodesk.AutoCAD.DatabaseServices
Imports Autodesk.AutoCAD.Geometry
Imports Autodesk.AutoCAD.Runtime
Imports acadApp = Autodesk.AutoCAD.ApplicationServices.Application
Imports Autodesk.AutoCAD.ApplicationServices
Imports Autodesk.AutoCAD.Interop
Imports Autodesk.AutoCAD.Interop.Common

Partial Public Class UCszelv
    Inherits System.Windows.Forms.UserControl

    Friend WithEvents TextBox1 As System.Windows.Forms.TextBox
    ''' <summary>
    ''' Holds the fifteen number formats added in Load; szelvkonverttostringOK reads its
    ''' SelectedIndex and moves the plus sign when the index is above 9.
    ''' </summary>
    Friend WithEvents ComboBox4 As System.Windows.Forms.ComboBox
    Friend WithEvents TextBox3 As System.Windows.Forms.TextBox
    ''' <summary>
    ''' Filled in Load with the names of the drawing's text styles, skipping unnamed ones.
    ''' </summary>
    Friend WithEvents ComboBox2 As System.Windows.Forms.ComboBox
    Friend WithEvents ComboBox1 As System.Windows.Forms.ComboBox
    Friend WithEvents ComboBox3 As System.Windows.Forms.ComboBox

#Region "Változók"
    ''' <summary>
    ''' Late-bound table from adatokbeolvasaALT, indexed as (column, row), set by blokkparameterek.
    ''' </summary>
    Dim blokkokGLOB
    ''' <summary>
    ''' Zeroed together with TextBox1 and Label14, both in Load and whenever a new polyline is
    ''' picked.
    ''' </summary>
    Dim globkhossz As Double
    Dim globaCADbusy As String
#End Region

    ''' <summary>
    ''' Builds a named selection set from an on-screen pick limited to one entity type and returns
    ''' it late-bound.
    ''' </summary>
    Function ssselectSCR_V(ByVal dataValStr As String, ByVal kivhalm As String)
        Dim acadDocument As Autodesk.AutoCAD.Interop.AcadDocument
        acadDocument = AcadThisDrawing()
        ' Filter group code 0 is the DXF entity type, so dataValStr limits what SelectOnScreen
        ' accepts; one-element arrays give a single condition.
        Dim filtertype(0 To 0) As Short
        Dim filterData(0 To 0)
        filtertype(0) = 0 'ALL
        filterData(0) = dataValStr
        Dim usersSS As Autodesk.AutoCAD.Interop.AcadSelectionSet = Nothing

        Try
            ' SelectionSets.Add raises an error when the name is already taken, so a set left
            ' under kivhalm from an earlier pick is removed first.
            SelectionSetdelete(kivhalm)
            usersSS = acadDocument.SelectionSets.Add(kivhalm)

            acadDocument.Utility.Prompt("Válassza ki a vonalakat :")
            usersSS.SelectOnScreen(filtertype, filterData)
        Catch ex As System.Exception

        End Try
        ' Errors are swallowed: if Add failed the caller gets Nothing, and if the on-screen pick
        ' failed it gets the set as it stood.
        ssselectSCR_V = usersSS
    End Function
    ''' <summary>
    ''' Reads a semicolon-separated text file into a two-dimensional Object array whose first index
    ''' is the column and second the line number.
    ''' </summary>
    Function adatokbeolvasaALT(ByVal fileOK As String)
        Dim aText As System.IO.StreamReader
        aText = New System.IO.StreamReader(fileOK)
        Dim i, j As Integer
        Dim hanydb As Integer = 0
        Dim vaneea As Integer
        Dim sor As String
        Dim oszlopok
        Dim tabla(,) As Object
        ' The first line fixes the column count: hanydb is its number of semicolons, so "a;b;c"
        ' gives hanydb 2 and columns 0 to 2; this line is also stored as row 0.
        sor = aText.ReadLine()
        For i = 1 To sor.Length()
            If Mid(sor, i, 1) = ";" Then
                hanydb = hanydb + 1
            End If
        Next

        i = 0
        Try
            Do While sor IsNot Nothing
                If sor IsNot Nothing Then
                    ' Blank lines are skipped but i still advances, so their row slots stay
                    ' Nothing.
                    If sor <> "" Then
                        oszlopok = sor.Split(New Char() {";"c})
                        ' ReDim Preserve may only grow the last dimension, which is why rows are
                        ' the second index.
                        ReDim Preserve tabla(hanydb, i)
                        For vaneea = 0 To hanydb
                            ' A line with fewer fields than the first raises an index error that
                            ' ends reading with the message box; extra fields are dropped.
                            tabla(vaneea, i) = oszlopok(vaneea)
                        Next
                        ' The result is reassigned after each stored row, so when reading stops on
                        ' an error the function returns the table as it was after the last
                        ' complete row, or Nothing if none was stored.
                        adatokbeolvasaALT = tabla
                    End If
                End If
                i = i + 1
                sor = aText.ReadLine()
            Loop
            aText.Close()
        Catch ex As Exception
            MsgBox("Hibás bementi file !!!")
            aText.Close()
            Exit Function
        End Try
    End Function

    ''' <summary>
    ''' Planar distance using only indexes 0 and 1, so any Z is ignored; (0,0) to (3,4) gives 5.
    ''' </summary>
    Public Function tavketpont(ByVal pont1, ByVal pont2)
        Dim tav As Double

        tav = Math.Sqrt((pont1(0) - pont2(0)) * (pont1(0) - pont2(0)) + (pont1(1) - pont2(1)) * (pont1(1) - pont2(1)))

        Return tav
    End Function
    ''' <summary>
    ''' Estimates the distance along a polyline given as a flat x,y coordinate array by finding a
    ''' segment whose bounding box holds pont and adding the straight distance from that segment's
    ''' start to pont to the lengths of all earlier segments.
    ''' </summary>
    Public Function szelvszam(ByVal polykoords, ByVal pont)

        Dim i As Integer
        Dim p1(2), d1, p3(2), dsum, d2, d3, dputott As Double
        Dim iputott As Integer
        Dim ures(2) As Double

        dputott = 0
        dsum = 0
        dsum = 0
        iputott = 0
        ' Each pass takes one segment from vertex (i, i+1) to (i+2, i+3); stepping by 2 and
        ' stopping at length-3 keeps i+3 inside the array.
        For i = 0 To polykoords.length - 3 Step 2
            p1(0) = polykoords(i)
            p1(1) = polykoords(i + 1)
            p3(0) = polykoords(i + 2)
            p3(1) = polykoords(i + 3)

            d1 = tavketpont(p1, p3)
            iputott = 0
            ' One count per axis on which pont lies between the endpoints; an axis where both
            ' endpoints share a coordinate scores twice, so for coordinates 0,0,10,0,10,10 and
            ' pont (10,4) the first segment scores 1 and the second scores 2, giving 10 + 4 = 14.
            If pont(0) >= p1(0) And pont(0) <= p3(0) Then iputott = iputott + 1
            If pont(0) <= p1(0) And pont(0) >= p3(0) Then iputott = iputott + 1
            If pont(1) >= p1(1) And pont(1) <= p3(1) Then iputott = iputott + 1
            If pont(1) <= p1(1) And pont(1) >= p3(1) Then iputott = iputott + 1
            ' A later matching segment overwrites an earlier match; with no match the result stays
            ' 0.
            If iputott >= 2 Then dputott = dsum + tavketpont(p1, pont)


            dsum = dsum + d1
        Next
        szelvszam = dputott

    End Function
    ''' <summary>
    ''' Rounds a length and writes it with three digits after a plus and three before, padding with
    ''' zeros: 7 gives 000+007, 1234 gives 001+234, 123456 gives 123+456.
    ''' </summary>
    Function szelvkonverttostring(ByVal szelvenyertekOK As Double)
        Dim szelvenyertekOK_I As Integer
        ' Math.Round rounds halves to even by default, so 2.5 becomes 2.
        szelvenyertekOK_I = Math.Round(szelvenyertekOK)
        Dim szelvenyertek As String = szelvenyertekOK_I.ToString

        ' The checks run in order on the changing string; once padded to seven characters no later
        ' branch fires, and results of seven or more digits pass through unchanged.
        If szelvenyertek.Length = 1 Then szelvenyertek = "000+00" + szelvenyertek
        If szelvenyertek.Length = 2 Then szelvenyertek = "000+0" + szelvenyertek
        If szelvenyertek.Length = 3 Then szelvenyertek = "000+" + szelvenyertek

        If szelvenyertek.Length = 4 Then
            szelvenyertek = "00" + Mid(szelvenyertek, 1, 1) + "+" + Mid(szelvenyertek, 2, 3)
        End If



        If szelvenyertek.Length = 5 Then
            szelvenyertek = "0" + Mid(szelvenyertek, 1, 2) + "+" + Mid(szelvenyertek, 3, 3)
        End If

        If szelvenyertek.Length = 6 Then
            szelvenyertek = Mid(szelvenyertek, 1, 3) + "+" + Mid(szelvenyertek, 4, 3)
        End If

        szelvkonverttostring = szelvenyertek

    End Function
    ''' <summary>
    ''' Formats a numeric string with a plus before its last three integer digits, keeping any
    ''' fraction and leading minus: "12345.67" gives 12+345.67 and "5" gives 0+005.
    ''' </summary>
    Function szelvkonverttostringOK(ByVal szelvenyertekOK As String)
        Dim kozitag As String
        Dim szelvenyertek As String
        Dim specjel As String
        Dim masodikszelv As String
        Dim szelvenyertekDARAB
        Dim forditottvoltE As String = ""

        ' The sign is taken off before splitting and put back in front of the finished string.
        If Mid(szelvenyertekOK, 1, 1) = "-" Then
            forditottvoltE = "-"
            szelvenyertekOK = Mid(szelvenyertekOK, 2, szelvenyertekOK.Length - 1)
        End If

        szelvenyertekDARAB = szelvenyertekOK.Split(New Char() {"."c})

        ' Only a string with exactly one dot keeps a fraction; otherwise the whole text is treated
        ' as the integer part.
        If szelvenyertekDARAB.length = 2 Then

            szelvenyertek = szelvenyertekDARAB(0)
            specjel = "." & szelvenyertekDARAB(1)
            kozitag = ""

            If szelvenyertek.Length = 1 Then masodikszelv = "0+00" + szelvenyertek
            If szelvenyertek.Length = 2 Then masodikszelv = "0+0" + szelvenyertek
            If szelvenyertek.Length = 3 Then masodikszelv = "0+" + szelvenyertek
            ' With more than three digits the last three follow the plus and the rest precede it,
            ' so "12345" gives kozitag "12+" and masodikszelv "345".
            If szelvenyertek.Length > 3 Then
                masodikszelv = Mid(szelvenyertek, szelvenyertek.Length - 2, 3)
                kozitag = Mid(szelvenyertek, 1, szelvenyertek.Length - 3) + "+"
            End If
        Else
            specjel = ""
            szelvenyertek = szelvenyertekOK
            If szelvenyertek.Length = 1 Then masodikszelv = "0+00" + szelvenyertek
            If szelvenyertek.Length = 2 Then masodikszelv = "0+0" + szelvenyertek
            If szelvenyertek.Length = 3 Then masodikszelv = "0+" + szelvenyertek
            If szelvenyertek.Length > 3 Then
                masodikszelv = Mid(szelvenyertek, szelvenyertek.Length - 2, 3)
                kozitag = Mid(szelvenyertek, 1, szelvenyertek.Length - 3) + "+"
            End If
        End If
        szelvkonverttostringOK = forditottvoltE + kozitag + masodikszelv + specjel
        szelvenyertek = kozitag + masodikszelv + specjel
        ' Indexes above 9 are the "0+00" formats: all plus signs are removed and one is reinserted
        ' one character later, leaving two digits after it.
        If Me.ComboBox4.SelectedIndex > 9 Then
            szelvenyertek = szelvenyertek.Replace("++", "+")

            szelvkonverttostringOK = ""

            Dim str As String
            Dim i As Integer
            Dim stringelotag As Integer = 0
            For i = 1 To Len(szelvenyertek)
                str = Mid(szelvenyertek, i, 1)
                If str = "+" Then
                    ' Keeps the position of the last plus in the original string, counted from 1.
                    stringelotag = i
                Else
                    szelvkonverttostringOK = szelvkonverttostringOK + str
                End If
            Next
            ' For "12+345.67" the plus was at position 3, the digits become "12345.67", and the
            ' result is 123+45.67; "0+005" becomes 00+05.
            szelvkonverttostringOK = Mid(szelvkonverttostringOK, 1, stringelotag) + "+" + Mid(szelvkonverttostringOK, stringelotag + 1, Len(szelvkonverttostringOK) - stringelotag)
            ' Drops one leading zero, so 00+05 becomes 0+05.
            If Mid(szelvkonverttostringOK, 1, 1) = "0" Then
                szelvkonverttostringOK = Mid(szelvkonverttostringOK, 2, Len(szelvkonverttostringOK) - 1)
            End If

            szelvkonverttostringOK = forditottvoltE & szelvkonverttostringOK

        End If
    End Function

    ''' <summary>
    ''' Loads blokkattrib.txt from the folder holding the running assembly into blokkokGLOB.
    ''' </summary>
    Public Sub blokkparameterek()
        Dim ASSEM As System.Reflection.Assembly
        ASSEM = System.Reflection.Assembly.GetExecutingAssembly()
        Dim astring As String
        Dim fileOK As String
        astring = ASSEM.CodeBase
        astring = Mid(astring, 9, (astring.LastIndexOf("/") - 7))
        fileOK = "blokkattrib.txt"
        blokkokGLOB = adatokbeolvasaALT(astring + fileOK)
    End Sub


    Private Sub UCszelv_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        Dim acadDocument As Autodesk.AutoCAD.Interop.AcadDocument
        acadDocument = AcadThisDrawing()
        Dim index As Integer
        Me.ComboBox2.Items.Clear()
        For index = 0 To acadDocument.TextStyles.Count - 1
            If acadDocument.TextStyles.Item(index).Name <> "" Then
                ComboBox2.Items.Add(acadDocument.TextStyles.Item(index).Name)

            End If
        Next
        ' Needs at least one named text style.
        Me.ComboBox2.SelectedIndex = 0


        ' Three groups of five: indexes 0 to 4 are plain decimals, 5 to 9 use three digits after
        ' the plus, and 10 to 14 use two.
        Me.ComboBox4.Items.Add("0")
        Me.ComboBox4.Items.Add("0.0")
        Me.ComboBox4.Items.Add("0.00")
        Me.ComboBox4.Items.Add("0.000")
        Me.ComboBox4.Items.Add("0.0000")


        Me.ComboBox4.Items.Add("0+000")
        Me.ComboBox4.Items.Add("0+000.0")
        Me.ComboBox4.Items.Add("0+000.00")
        Me.ComboBox4.Items.Add("0+000.000")
        Me.ComboBox4.Items.Add("0+000.0000")


        Me.ComboBox4.Items.Add("0+00")
        Me.ComboBox4.Items.Add("0+00.0")
        Me.ComboBox4.Items.Add("0+00.00")
        Me.ComboBox4.Items.Add("0+00.000")
        Me.ComboBox4.Items.Add("0+00.0000")

        ' Index 7 is "0+000.00".
        Me.ComboBox4.SelectedIndex = 7

        Me.TextBox3.Text = "1"

        ComboBox1.Items.Add("Left perpendicular")
        ComboBox1.Items.Add("Left perpendicular reverse")
        ComboBox1.Items.Add("Left parallel")
        ComboBox1.Items.Add("Left parallel reverse")
        ComboBox1.Items.Add("Right perpendicular")
        ComboBox1.Items.Add("Right perpendicular reverse")
        ComboBox1.Items.Add("Right parallel")
        ComboBox1.Items.Add("Right parallel reverse")

        Me.ComboBox1.SelectedIndex = 0

        ComboBox3.Items.Add("One side")
        ComboBox3.Items.Add("Both sides")
        ComboBox3.Items.Add("None")
        Me.ComboBox3.SelectedIndex = 0

        ' The same label texts and zero length are set again in Button2_Click when a new polyline
        ' is chosen.
        Me.Label11.Text = "Not selected"
        Me.Label12.Text = "HANDLE"
        Me.Label10.Text = "Starting point"
        Me.Label13.Text = "KH"
        Me.Label14.Text = "0"
        Me.TextBox1.Text = "0"


        globkhossz = 0
        globaCADbusy = "0"
    End Sub

    ''' <summary>
    ''' Lets the user pick exactly one lightweight polyline and records its handle, clearing the
    ''' length state of any earlier pick.
    ''' </summary>
    Private Sub Button2_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button2.Click
        Dim acadDocument As Autodesk.AutoCAD.Interop.AcadDocument
        acadDocument = AcadThisDrawing()

        If iscadbusy() = True Then
            MsgBox("Please cancel the previous command [ESC] !!!")
            Exit Sub
        End If

        Dim kivhalm As String
        kivhalm = "K001"
        Dim usersSS As Autodesk.AutoCAD.Interop.AcadSelectionSet

        ' The selection set is named "K001" and requested with the LWPOLYLINE entity type, so
        ' Item(0) below can be taken as an AcadLWPolyline.
        usersSS = ssselectSCR("LWPOLYLINE", kivhalm, "Select polyline :")


        If usersSS.Count <> 1 Then
            MsgBox("Please select one polyline !!!")
            Exit Sub
        End If


        Dim arrTextObj
        Dim arrTextObj2

        Dim acadPoly As Autodesk.AutoCAD.Interop.Common.AcadLWPolyline

        acadPoly = usersSS.Item(0)
        Me.Label11.Text = "Selected"

        ' The handle is hexadecimal text, the form the polyline helpers below parse.
        Me.Label12.Text = acadPoly.Handle
        Me.Label10.Text = "Starting point"

        Me.Label13.Text = "KH"
        Me.Label14.Text = "0"
        globkhossz = 0
        Me.TextBox1.Text = "0"
    End Sub
    ''' <summary>
    ''' Returns a five-slot array for the polyline with the given handle: the point on it closest to
    ''' basePt, the distance along it to that point, the parameter and point 100 drawing units along
    ''' it, and the second derivative there, which is also shown in a message box.
    ''' </summary>
    Public Function Per2Poly(ByVal polyhandle As String, ByVal basePt As Point3d)
        ' AutoCAD drawing database

        Dim acCurDb As Database

        acCurDb = HostApplicationServices.WorkingDatabase()


        Dim acTrans As Transaction = acCurDb.TransactionManager.StartTransaction()

        Dim lngGripID As Long
        Dim ObjId As ObjectId
        ' Handles arrive as hexadecimal text, so "2F" parses to 47; GetObjectId with False looks
        ' up an existing object only.
        lngGripID = Convert.ToInt32(polyhandle, 16)

        Dim handle As New Handle(lngGripID)
        Dim Point11 As Point3d

        Dim pontok(4)

        Dim Leadingdistance As Double
        Dim Parameterdistance As Double
        Dim Pointdistance As Point3d

        Try
            ObjId = acCurDb.GetObjectId(False, handle, 0)
            Dim acLWPoly As Polyline = acTrans.GetObject(ObjId, OpenMode.ForRead)
            Point11 = acLWPoly.GetClosestPointTo(basePt, False)
            pontok(0) = Point11
            Leadingdistance = acLWPoly.GetDistAtPoint(Point11)
            ' A polyline shorter than 100 units makes this call throw, leaving slots 2 to 4 as
            ' Nothing.
            Pointdistance = acLWPoly.GetPointAtDist(100)
            Parameterdistance = acLWPoly.GetParameterAtPoint(Pointdistance)

            pontok(1) = Leadingdistance
            pontok(2) = Parameterdistance
            pontok(3) = Pointdistance
            Dim Secondderivative As Vector3d
            Secondderivative = acLWPoly.GetSecondDerivative(Parameterdistance)
            MsgBox(Secondderivative.X & "-" & Secondderivative.Y)
            pontok(4) = Secondderivative
        Catch
            acTrans.Abort()
        Finally
            ' Nothing is written, so the transaction is never committed; disposing it without
            ' Commit rolls it back.
            acTrans.Dispose()
        End Try
        Per2Poly = pontok
    End Function
    ''' <summary>
    ''' Returns the point on the polyline closest to basePt and its distance from the polyline
    ''' start: for vertices (0,0), (10,0), (10,10) and basePt (12,4), slot 0 is (10,4) and slot 1 is
    ''' 14.
    ''' </summary>
    Public Function polypont(ByVal polyhandle As String, ByVal basePt As Point3d)
        ' AutoCAD drawing database

        Dim acCurDb As Database

        acCurDb = HostApplicationServices.WorkingDatabase()


        Dim acTrans As Transaction = acCurDb.TransactionManager.StartTransaction()

        Dim lngGripID As Long
        Dim ObjId As ObjectId
        lngGripID = Convert.ToInt32(polyhandle, 16)

        Dim handle As New Handle(lngGripID)
        Dim Point11 As Point3d

        Dim pontok(4)

        Dim hosszpont As Double
        Dim Parameterdistance As Double
        Dim Pointdistance As Point3d
        Dim Firstderivative As Vector3d

        Try
            ObjId = acCurDb.GetObjectId(False, handle, 0)
            Dim acLWPoly As Polyline = acTrans.GetObject(ObjId, OpenMode.ForRead)
            ' False keeps the nearest point on the polyline itself rather than on an extension of
            ' its ends.
            Point11 = acLWPoly.GetClosestPointTo(basePt, False)
            pontok(0) = Point11
            hosszpont = acLWPoly.GetDistAtPoint(Point11)

            pontok(1) = hosszpont

        Catch
            acTrans.Abort()
        Finally
            acTrans.Dispose()
        End Try
        polypont = pontok
    End Function
    ''' <summary>
    ''' Returns the point at a given distance along the polyline and the first derivative there,
    ''' whose direction is the tangent; a distance outside 0 to the polyline length leaves both
    ''' slots Nothing.
    ''' </summary>
    Public Function polybeoszt(ByVal polyhandle As String, ByVal Hosszszelvszam As Double)
        ' AutoCAD drawing database

        Dim acCurDb As Database

        acCurDb = HostApplicationServices.WorkingDatabase()


        Dim acTrans As Transaction = acCurDb.TransactionManager.StartTransaction()

        Dim lngGripID As Long
        Dim ObjId As ObjectId
        lngGripID = Convert.ToInt32(polyhandle, 16)

        Dim handle As New Handle(lngGripID)
        Dim Point11 As Point3d

        Dim pontok(4)

        Dim Firstderivative As Vector3d
        Dim Parameterdistance As Double


        Try
            ObjId = acCurDb.GetObjectId(False, handle, 0)
            Dim acLWPoly As Polyline = acTrans.GetObject(ObjId, OpenMode.ForRead)
            Point11 = acLWPoly.GetPointAtDist(Hosszszelvszam)
            ' GetFirstDerivative takes a curve parameter, not a distance, so the point is
            ' converted to its parameter first.
            Parameterdistance = acLWPoly.GetParameterAtPoint(Point11)
            Firstderivative = acLWPoly.GetFirstDerivative(Parameterdistance)
            pontok(0) = Point11
            pontok(1) = Firstderivative
        Catch
            acTrans.Abort()
        Finally
            acTrans.Dispose()
        End Try
        polybeoszt = pontok
    End Function
    ''' <summary>
    ''' Returns a point lying on the polyline, the tangent derivative there and its distance from
    ''' the start; the point is returned as given.
    ''' </summary>
    Public Function polytorest(ByVal polyhandle As String, ByVal torespont As Point3d)
        ' AutoCAD drawing database

        Dim acCurDb As Database

        acCurDb = HostApplicationServices.WorkingDatabase()


        Dim acTrans As Transaction = acCurDb.TransactionManager.StartTransaction()

        Dim lngGripID As Long
        Dim ObjId As ObjectId
        lngGripID = Convert.ToInt32(polyhandle, 16)

        Dim handle As New Handle(lngGripID)

        Dim pontok(4)
        Dim Firstderivative As Vector3d
        Dim Parameterdistance As Double

        Dim Leadingdistance As Double
        Dim Derivativepoint As Point3d

        Try
            ObjId = acCurDb.GetObjectId(False, handle, 0)
            Dim acLWPoly As Polyline = acTrans.GetObject(ObjId, OpenMode.ForRead)
            ' GetDistAtPoint expects a point on the polyline; any other point fails into the Catch
            ' and leaves the array slots Nothing.
            Leadingdistance = acLWPoly.GetDistAtPoint(torespont)
            Derivativepoint = acLWPoly.GetPointAtDist(Leadingdistance)
            Parameterdistance = acLWPoly.GetParameterAtPoint(Derivativepoint)
            Firstderivative = acLWPoly.GetFirstDerivative(Parameterdistance)

            pontok(0) = torespont
            pontok(1) = Firstderivative
            pontok(2) = Leadingdistance
        Catch
            acTrans.Abort()
        Finally
            acTrans.Dispose()
        End Try


        polytorest = pontok
    End Function
    ''' <summary>
    ''' Like polytorest but snaps KIVpont to the nearest point on the polyline first, so any picked
    ''' point works; slot 0 holds the snapped point.
    ''' </summary>
    Public Function polypont2(ByVal polyhandle As String, ByVal KIVpont As Point3d)

        Dim acCurDb As Database

        acCurDb = HostApplicationServices.WorkingDatabase()


        Dim acTrans As Transaction = acCurDb.TransactionManager.StartTransaction()

        Dim lngGripID As Long
        Dim ObjId As ObjectId
        lngGripID = Convert.ToInt32(polyhandle, 16)

        Dim handle As New Handle(lngGripID)

        Dim pontok(4)
        Dim Firstderivative As Vector3d
        Dim Parameterdistance As Double

        Dim Leadingdistance As Double
        Dim Derivativepoint As Point3d
        Dim kozelpont As Point3d

        Try
            ObjId = acCurDb.GetObjectId(False, handle, 0)
            Dim acLWPoly As Polyline = acTrans.GetObject(ObjId, OpenMode.ForRead)
            kozelpont = acLWPoly.GetClosestPointTo(KIVpont, False)
            Leadingdistance = acLWPoly.GetDistAtPoint(kozelpont)
            Derivativepoint = acLWPoly.GetPointAtDist(Leadingdistance)
            Parameterdistance = acLWPoly.GetParameterAtPoint(Derivativepoint)
            Firstderivative = acLWPoly.GetFirstDerivative(Parameterdistance)

            pontok(0) = kozelpont
            pontok(1) = Firstderivative
            pontok(2) = Leadingdistance
        Catch
            acTrans.Abort()
        Finally
            acTrans.Dispose()
        End Try


        polypont2 = pontok
    End Function


End Class
