Imports System.Reflection
Imports Autodesk.AutoCAD.Interop

Public Class PanelTests
    Implements IDisposable

    Public Sub Dispose() Implements IDisposable.Dispose
        ' xUnit creates a new instance of this class for each test and disposes it afterwards, so
        ' any forms a test opened are closed before the next test runs.
        CloseForms()
    End Sub

    <Fact>
    Public Sub TelvaDexOpensPanelWithDrawingStylesAndDefaults()
        Dim uc = OpenPanel("STYLE Standard", "STYLE Romans", "LWPOLYLINE 0,0 100,0")
        ' The style combo lists the drawing's styles in the order given, and the first one is
        ' preselected.
        Assert.Equal({"Standard", "Romans"}, DirectCast(Find(uc, "ComboBox2"), ComboBox).Items.Cast(Of String)())
        Assert.Equal("Standard", Find(uc, "ComboBox2").Text)
        Assert.Equal("0+000.00", Find(uc, "ComboBox4").Text)
        Assert.Equal("Left perpendicular", Find(uc, "ComboBox1").Text)
        Assert.Equal("One side", Find(uc, "ComboBox3").Text)
        Assert.Equal("1", Find(uc, "TextBox3").Text)
        Assert.Equal("Not selected", Find(uc, "Label11").Text)
    End Sub

    <Fact>
    Public Sub ReloadListsAStyleTheDrawingGained()
        Dim uc = OpenPanel(Sample)
        ' A style added after the panel opened shows up only once Button5 rebuilds the list; the
        ' expected result shows that Sample itself held only Standard.
        AcadApplication.Running.ActiveDocument.TextStyles.Add("Romans")
        Click(uc, "Button5")
        Assert.Equal({"Standard", "Romans"}, DirectCast(Find(uc, "ComboBox2"), ComboBox).Items.Cast(Of String)())
    End Sub

    <Fact>
    Public Sub StationTextFollowsTheChosenFormat()
        Dim uc = OpenPanel(Sample)
        ' In the default format the plus sign comes before the hundreds, a negative value keeps
        ' its minus in front of the leading zero, and trailing zeros are not padded (12.5 stays
        ' .5).
        Assert.Equal("1+234.56", uc.szelvkonverttostringOK("1234.56"))
        Assert.Equal("-0+012.5", uc.szelvkonverttostringOK("-12.5"))
        ' Index 12 picks the format that splits at the tens, so 1234.56 becomes 12+34.56.
        Find(uc, "ComboBox4").SelectedIndex = 12
        Assert.Equal("0+00.00", Find(uc, "ComboBox4").Text)
        Assert.Equal("12+34.56", uc.szelvkonverttostringOK("1234.56"))
        Assert.Equal("-0+12.5", uc.szelvkonverttostringOK("-12.5"))
    End Sub

    <Fact>
    Public Sub LeaveChecksFlagALetterAndPassAGoodValue()
        Dim uc = OpenPanel(Sample)
        ' OnLeave is protected on Control, so reflection is used to raise Leave as if focus had
        ' left the box.
        Dim leave = GetType(Control).GetMethod("OnLeave", BindingFlags.NonPublic Or BindingFlags.Instance)
        For Each c In {({"TextBox3", "Label height must be greater than zero.", "2,5"}),
                       ({"TextBox1", "The starting station is a valid double !!!", "-12.5"}),
                       ({"TextBox4", "Sample line length must be greater or equal than zero.", "5"})}
            Using boxes As New MessageBoxes()
                ' Each box first gets "1a", which must raise exactly one message, then a valid
                ' value, which must raise none; "2,5" shows a comma is accepted for the label
                ' height.
                Find(uc, c(0)).Text = "1a"
                leave.Invoke(Find(uc, c(0)), {EventArgs.Empty})
                Find(uc, c(0)).Text = c(2)
                leave.Invoke(Find(uc, c(0)), {EventArgs.Empty})
                Assert.Equal({c(1)}, boxes.Texts)
            End Using
        Next
    End Sub
End Class
