' Helpers for a form that drives AutoCAD through its COM interop. They compute line angles and
' polar points, attach and read string xdata, delete objects tagged with a given key, show tagged
' records in a RiportStation grid, and build on-screen selection sets. Every drawing operation
' first gets the active document through AcadThisDrawing. Any method that creates a named
' selection set first removes an existing set of that name with SelectionSetdelete, and only then
' calls SelectionSets.Add. The tagged-object routines keep only objects whose xdata is registered
' under TelmetorStation, and they split the xdata string on ";", using the first field as the key.
Imports System.Runtime.InteropServices
Imports System.Runtime.InteropServices.Marshal
Imports System.Math
Imports Microsoft.VisualBasic.Constants
Imports System.Drawing.Color
Imports Autodesk.AutoCAD.Interop
Imports Autodesk.AutoCAD.Interop.Common

Partial Public Class UCszelv
    Inherits System.Windows.Forms.UserControl

    ''' <summary>
    ''' The controls are declared WithEvents, so handlers elsewhere in the class can attach to them
    ''' with Handles clauses.
    ''' </summary>
    Friend WithEvents TextBox4 As System.Windows.Forms.TextBox
    Friend WithEvents Button6 As System.Windows.Forms.Button
    Friend WithEvents Label10 As System.Windows.Forms.Label
    Friend WithEvents Panel1 As System.Windows.Forms.Panel
    Friend WithEvents Panel2 As System.Windows.Forms.Panel
    Friend WithEvents Panel3 As System.Windows.Forms.Panel
    Friend WithEvents Label11 As System.Windows.Forms.Label
    Friend WithEvents Label12 As System.Windows.Forms.Label
    Friend WithEvents Panel4 As System.Windows.Forms.Panel
    Friend WithEvents TextBox5 As System.Windows.Forms.TextBox
    Friend WithEvents Label14 As System.Windows.Forms.Label
    Friend WithEvents Label13 As System.Windows.Forms.Label
    Friend WithEvents CheckBox4 As System.Windows.Forms.CheckBox
    Friend WithEvents Button7 As System.Windows.Forms.Button
    Friend WithEvents Button1 As System.Windows.Forms.Button
    Friend WithEvents Button3 As System.Windows.Forms.Button
    Friend WithEvents Button8 As System.Windows.Forms.Button
    Friend WithEvents CheckBox1 As System.Windows.Forms.CheckBox
    Friend WithEvents Button9 As System.Windows.Forms.Button
    Friend WithEvents PictureBox1 As System.Windows.Forms.PictureBox
    Friend WithEvents ToolTip1 As System.Windows.Forms.ToolTip
    Friend WithEvents PictureBox2 As System.Windows.Forms.PictureBox
    Friend WithEvents PictureBox3 As System.Windows.Forms.PictureBox
    Friend WithEvents PictureBox4 As System.Windows.Forms.PictureBox
    Friend WithEvents PictureBox5 As System.Windows.Forms.PictureBox
    Friend WithEvents PictureBox6 As System.Windows.Forms.PictureBox
    Friend WithEvents Panel5 As System.Windows.Forms.Panel
    Friend WithEvents Button11 As System.Windows.Forms.Button
    Friend WithEvents Button10 As System.Windows.Forms.Button
    Friend WithEvents Panel6 As System.Windows.Forms.Panel
    Friend WithEvents Button12 As System.Windows.Forms.Button
    Friend WithEvents Button13 As System.Windows.Forms.Button
    Friend WithEvents Label2 As System.Windows.Forms.Label

    ''' <summary>
    ''' Returns the direction from kpont to vpont as an angle in radians, measured counterclockwise.
    ''' Only indices 0 and 1 of each point are read.
    ''' </summary>
    Public Function vonalszogfromtwopoints(kpont, vpont)
        ' itt Az X tengelytol nézve muttatja a szöget
        Dim dx As Double
        Dim dy As Double
        Dim vanszog As Double

        dy = (vpont(1) - kpont(1))
        dx = (vpont(0) - kpont(0))

        vanszog = Atan2(dy, dx)


        ' Atan2 returns a value in (-π, π], so adding 2π to negatives gives the range [0, 2π). For
        ' example, from (0,0) to (0,-1) Atan2 gives -π/2, which becomes 3π/2.
        If vanszog < 0 Then
            vanszog = 2 * PI + vanszog
        End If

        Return vanszog

    End Function

    ''' <summary>
    ''' Offsets (x, y) by tavolsag along angle szog, given in radians. For example, x=1, y=2,
    ''' tavolsag=2 and szog=π/2 give (1, 4).
    ''' </summary>
    Public Function pontvisszafromszogtavolsag(ByVal x As Double, ByVal y As Double, ByVal tavolsag As Double, ByVal szog As Double)

        ' Temp(2) has three elements, so the result is a 3D point whose Z stays 0.
        Dim Temp(2) As Double

        Temp(0) = x + Cos(szog) * tavolsag
        Temp(1) = y + Sin(szog) * tavolsag

        Return Temp


    End Function

    ''' <summary>
    ''' Writes a two-item xdata list: group code 1001 names the registered application (XDataType),
    ''' and group code 1000 holds one string value. This replaces any xdata the object already had
    ''' for that application.
    ''' </summary>
    Public Sub ObjSetXData(ByVal ObjXdata As AcadObject, ByVal XDataType As Object, ByVal XDataValue As Object)
        'helyi változók inicializálása-Controls
        Dim intCode(0 To 1) As Short
        Dim varValue(0 To 1) As Object

        intCode(0) = 1001
        varValue(0) = XDataType

        intCode(1) = 1000
        varValue(1) = XDataValue
        'XData hozzárendelése az objektumhoz
        ObjXdata.SetXData(intCode, varValue)

    End Sub

    ''' <summary>
    ''' Deletes every TelmetorStation-tagged object whose XDataType xdata string has a first
    ''' ";"-field equal to torlendo.
    ''' </summary>
    Public Sub xdatareaddel(ByVal XDataType As Object, ByVal torlendo As String)

        'helyi változók inicializálása-Controls

        Dim valxdataType(0 To 1) As Short
        Dim valxdataValue(0 To 1) As Object

        'output változók
        'lekérdezés változók
        Dim intCode(0) As Short
        Dim varValue(0) As Object

        'AcadObject típusú változók
        'helyi változók
        Dim myObject As AcadObject
        Dim xdataszoveg As String
        Dim xdatamezok As Object

        Dim DWGFile As AcadDocument = AcadThisDrawing()
        intCode(0) = 1001
        varValue(0) = "TelmetorStation"

        ' The old SSXD set is removed before the Add below, so the set can be created again under
        ' the same name.
        SelectionSetdelete("SSXD")

        Dim SSetObj As AcadSelectionSet = DWGFile.SelectionSets.Add("SSXD")

        ' The 1001 filter keeps only objects carrying xdata under the TelmetorStation application
        ' name.
        SSetObj.Select(ACSELECT.acSelectionSetAll, , , intCode, varValue)
        For Each myObject In SSetObj

            ' A failure on one object skips that object only, for example when it has no xdata
            ' under XDataType and index 1 cannot be read.
            Try

                myObject.GetXData(XDataType, valxdataType, valxdataValue)
                'xdata szöveges lekérdezése
                xdataszoveg = valxdataValue(1)
                xdatamezok = xdataszoveg.Split(";")

                ' The comparison is on the whole first field. "A1;x" matches torlendo "A1", but
                ' "A10;x" does not.
                If xdatamezok(0) = torlendo Then

                    myObject.Delete()
                Else
                End If
            Catch ex As Exception

            End Try
        Next


    End Sub

    ''' <summary>
    ''' Bubble-sorts the records, which are stored as columns of a 51-row array, by the numeric
    ''' value of field 1. Passes repeat until one pass makes no swap. sorok is the index of the last
    ''' record, not the record count.
    ''' </summary>
    Public Function rendezesTOMB(ByVal tablein As Object, ByVal sorok As Integer)

        Dim tomb2(50, 0) As String
        Dim j As Integer
        Dim i As Integer

        Dim valasz As String
        valasz = "NEM"

        Do While valasz = "NEM"
            valasz = "OK"

            For i = 0 To sorok - 1
                ' Val compares the fields as numbers, so "2" sorts before "10", and text with no
                ' leading number counts as 0. A swap moves all 51 fields of both records through
                ' tomb2.
                If Val(tablein(1, i)) > Val(tablein(1, i + 1)) Then
                    valasz = "NEM"
                    For j = 0 To 50
                        tomb2(j, 0) = tablein(j, i)
                    Next

                    For j = 0 To 50
                        tablein(j, i) = tablein(j, i + 1)
                    Next

                    For j = 0 To 50
                        tablein(j, i + 1) = tomb2(j, 0)
                    Next

                End If
            Next
        Loop

        Return tablein

    End Function

    ''' <summary>
    ''' Collects the matching records into a string table, sorts them by field 1 and shows them in a
    ''' new RiportStation grid. Unlike xdatareaddel, an object whose xdata can't be read here stops
    ''' the whole report.
    ''' </summary>
    Public Sub xdatariport(ByVal XDataType As Object, ByVal torlendo As String)

        'helyi változók inicializálása-Controls

        Dim valxdataType(0 To 1) As Short
        Dim valxdataValue(0 To 1) As Object

        'output változók
        'lekérdezés változók
        Dim intCode(0) As Short
        Dim varValue(0) As Object

        'AcadObject típusú változók
        'helyi változók
        Dim myObject As AcadObject
        Dim xdataszoveg As String
        Dim xdatamezok As Object

        Dim TelmetorStation(50, 0) As String
        Dim MAXMEZO As Integer
        Dim i As Integer
        Dim j As Integer
        Dim k As Integer
        Dim riport As New RiportStation

        Dim DWGFile As AcadDocument = AcadThisDrawing()
        intCode(0) = 1001
        varValue(0) = "TelmetorStation"

        SelectionSetdelete("SSXD")

        Dim SSetObj As AcadSelectionSet = DWGFile.SelectionSets.Add("SSXD")

        SSetObj.Select(ACSELECT.acSelectionSetAll, , , intCode, varValue)

        MAXMEZO = 0
        j = 0

        For Each myObject In SSetObj

            myObject.GetXData(XDataType, valxdataType, valxdataValue)
            'xdata szöveges lekérdezése
            xdataszoveg = valxdataValue(1)
            xdatamezok = xdataszoveg.Split(";")

            If xdatamezok(0) = torlendo Then

                ' Records with only the key field are not stored, but their field count still
                ' counts toward MAXMEZO below.
                If xdatamezok.length > 1 Then


                    ' ReDim Preserve can only grow the last dimension, so each record is a column
                    ' and the 51 fields are rows.
                    ReDim Preserve TelmetorStation(50, j)

                    For k = 0 To xdatamezok.length - 1
                        ' Fields past index 50 are dropped.
                        If k < 51 Then
                            TelmetorStation(k, j) = xdatamezok(k)
                        End If
                    Next
                    j = j + 1
                End If

                If xdatamezok.length > MAXMEZO Then
                    MAXMEZO = xdatamezok.length
                End If

            Else

            End If

        Next

        If MAXMEZO > 51 Then
            MAXMEZO = 51
        End If

        If j > 0 Then

            ' There are MAXMEZO-8 columns: the first is headed BNAME and the rest ATT. For
            ' example, if the longest record has 12 fields, k runs 0 to 3 and four columns are
            ' made. If no record reaches 9 fields, no columns are added.
            For k = 0 To MAXMEZO - 9


                Dim txtTablaColumn As New System.Windows.Forms.DataGridViewTextBoxColumn
                If k = 0 Then
                    txtTablaColumn.HeaderText = "BNAME"
                Else
                    txtTablaColumn.HeaderText = "ATT"
                End If


                txtTablaColumn.AutoSizeMode = DataGridViewAutoSizeColumnMode.AllCells
                txtTablaColumn.Name = "ATT" + k.ToString
                txtTablaColumn.DefaultCellStyle.Alignment = DataGridViewContentAlignment.MiddleCenter
                riport.DataGridView1.Columns.Add(txtTablaColumn)

            Next

            For k = 0 To j - 1
                riport.DataGridView1.Rows.Add()
            Next


            ' itt kell rendezés

            TelmetorStation = rendezesTOMB(TelmetorStation, j - 1)

            ' Rows are filled in sorted order. Fields 3, 2, 4, 5, 6 and 7 go to cells 0 to 5, in
            ' that order, so the key (field 0) and the sort field (field 1) are not shown. Fields
            ' from 8 on fill the cells from 6 on.
            For k = 0 To j - 1


                riport.DataGridView1.Rows(k).Cells(0).Value = TelmetorStation(3, k)
                riport.DataGridView1.Rows(k).Cells(1).Value = TelmetorStation(2, k)
                riport.DataGridView1.Rows(k).Cells(2).Value = TelmetorStation(4, k)
                riport.DataGridView1.Rows(k).Cells(3).Value = TelmetorStation(5, k)
                riport.DataGridView1.Rows(k).Cells(4).Value = TelmetorStation(6, k)
                riport.DataGridView1.Rows(k).Cells(5).Value = TelmetorStation(7, k)

                For i = 0 To MAXMEZO - 9

                    riport.DataGridView1.Rows(k).Cells(6 + i).Value = TelmetorStation(8 + i, k)

                Next

            Next

            ' The window is opened modelessly. When no record matched, no window is created.
            riport.Show()
        Else


        End If


    End Sub

    ''' <summary>
    ''' Builds a copy of the string with each comma replaced by a period, so "3,14" becomes "3.14".
    ''' Mid is 1-based, so i runs from 1 to Length, and an empty input returns "".
    ''' </summary>
    Public Function STringVesszo(ByVal SzamBe2 As String) As String
        Dim elvalasztjel As String
        Dim i As Integer
        Dim ujta As String

        elvalasztjel = ","

        ujta = ""

        For i = 1 To SzamBe2.Length

            If elvalasztjel.Contains(Mid(SzamBe2, i, 1)) Then

                ujta = ujta + "."

            Else
                ujta = ujta + Mid(SzamBe2, i, 1)
            End If

        Next

        Return ujta

    End Function

    ''' <summary>
    ''' The return type is not declared, so callers get the document as Object and rely on late
    ''' binding or an implicit conversion.
    ''' </summary>
    Public Function AcadThisDrawing()
        '  TheApp. runs Acad if necessary
        TheApp.Initialize()

        Dim DWGFile As AcadDocument = TheApp.Acad.Application.ActiveDocument
        Try
            ' Brings the AutoCAD window to the front by its caption. If that fails, the document
            ' is still returned.
            AppActivate(TheApp.Acad.Application.Caption)
        Catch ex As Exception

        End Try

        Return DWGFile

    End Function

    ''' <summary>
    ''' Deletes at most one set: the first one whose name matches. If no set has that name, nothing
    ''' happens.
    ''' </summary>
    Public Sub SelectionSetdelete(ByVal ssname As String)

        Dim DWGFile As AcadDocument = AcadThisDrawing()

        Dim SSetObj As AcadSelectionSet
        For Each SSetObj In DWGFile.SelectionSets
            If SSetObj.Name = ssname Then
                SSetObj.Delete()
                Exit For
            End If
        Next
    End Sub

    ''' <summary>
    ''' Lets the user pick objects after showing promptAC. The filter keeps only entities whose DXF
    ''' type name (group code 0) matches dataValStr. An existing set named kivhalm is replaced.
    ''' </summary>
    Public Function ssselectSCR(dataValStr As String, ByVal kivhalm As String, ByVal promptAC As String)

        Dim DWGFile As AcadDocument = AcadThisDrawing()

        Dim dataType(0) As Short
        Dim dataValue(0) As Object

        dataType(0) = 0
        dataValue(0) = dataValStr
        Dim ssetobj As AcadSelectionSet = Nothing
        Try
            SelectionSetdelete(kivhalm)
            ssetobj = DWGFile.SelectionSets.Add(kivhalm)
            DWGFile.Utility.Prompt(promptAC)
            ssetobj.SelectOnScreen(dataType, dataValue)

        Catch ex As Exception

        End Try

        ' If creating or selecting fails, the error is swallowed. The caller then gets Nothing, or
        ' a set that may be empty.
        Return ssetobj

    End Function

    ''' <summary>
    ''' Works like ssselectSCR without a filter, so any picked object is added to the kivhalm set.
    ''' </summary>
    Public Function ssselectSCRALL(ByVal kivhalm As String, ByVal promptAC As String)

        Dim DWGFile As AcadDocument = AcadThisDrawing()

        Dim ssetobj As AcadSelectionSet = Nothing
        Try
            SelectionSetdelete(kivhalm)
            ssetobj = DWGFile.SelectionSets.Add(kivhalm)
            DWGFile.Utility.Prompt(promptAC)
            ssetobj.SelectOnScreen()

        Catch ex As Exception

        End Try

        Return ssetobj

    End Function

End Class
