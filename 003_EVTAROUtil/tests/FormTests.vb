Imports EVTARO.Util

''' <summary>Form helpers.</summary>
Public Class FormTests
    ''' <summary>
    ''' xUnit builds a new test-class instance for each test, so every test gets a fresh clsMyApp
    ''' and any global it changes does not carry over to other tests.
    ''' </summary>
    Private ReadOnly app As New clsMyApp

    <Fact>
    Public Sub TimControl_VaKichThuocForm()
        Dim frm As New Form
        Dim panel As New Panel With {.Name = "pnl"}
        Dim nhom As New GroupBox With {.Name = "grp"}
        Dim txt As New TextBox With {.Name = "txtSO_TK"}
        nhom.Controls.Add(txt)
        panel.Controls.Add(nhom)
        frm.Controls.Add(panel)
        ' FindControlInForm searches nested containers: the TextBox sits two levels down (Panel,
        ' then GroupBox) and is still found, while a name that matches nothing gives Nothing.
        Assert.Same(txt, app.FindControlInForm(frm.Controls, "txtSO_TK"))
        Assert.Null(app.FindControlInForm(frm.Controls, "txtKhac"))
        Dim ds As New List(Of Object)
        app.AddControlInForm(frm.Controls, ds)
        ' AddControlInForm walks depth-first and adds each container before its children, which
        ' gives the order pnl, grp, txtSO_TK.
        Assert.Equal({"pnl", "grp", "txtSO_TK"}, ds.Select(Function(c) CType(c, Control).Name))

        Assert.Same(frm, app.FormStyle_Size(frm))
        Assert.Equal(New Drawing.Size(950, 600), frm.Size)
        ' FormStyle_Size sets the size to 950x600, centres the form horizontally on its own screen
        ' and puts the top at 4 pixels. For example, on a 1920-wide screen Left is (1920 - 950) /
        ' 2 = 485.
        Assert.Equal(CInt((Screen.GetBounds(frm).Width - 950) / 2), frm.Left)
        Assert.Equal(4, frm.Top)
    End Sub

    <Fact>
    Public Sub ComboBox_ViTriVaMa()
        Dim cbo As New ComboBox
        cbo.Items.AddRange({"0", "1", "PA1", "PA2", "2", "3"})
        app.PosComboBox(cbo, 3)
        Assert.Equal(3, cbo.SelectedIndex)
        ' An index past the six items does not throw; the earlier selection (3) stays.
        app.PosComboBox(cbo, 9)
        Assert.Equal(3, cbo.SelectedIndex)
        app.PosComboBox(cbo, 0)
        Assert.Equal(0, app.GetItemData(cbo))
        ' GetItemData gives back the selected index itself. GetItemDataKBNPL gives 0 and 1 for "0"
        ' and "1", 11 and 12 for "PA1" and "PA2" (indices 2 and 3), and 2 and 3 for "2" and "3"
        ' (indices 4 and 5).
        Assert.Equal({0, 1, 11, 12, 2, 3}, Enumerable.Range(0, 6).Select(
            Function(i)
                cbo.SelectedIndex = i
                Assert.Equal(i, app.GetItemData(cbo))
                Return CInt(app.GetItemDataKBNPL(cbo))
            End Function))
    End Sub
End Class
