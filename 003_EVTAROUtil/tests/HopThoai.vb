''' <summary>
''' Test helper: runs an action and answers every modal dialog it opens. Each dialog's caption and
''' the text of its controls are recorded; the dialog is then answered by clicking the button whose
''' text is nutBam, or closed. The text of its default (Accept) button ends the record in [ ].
''' </summary>
Module HopThoai
    Function TraLoi(ByVal hanhDong As Action, Optional ByVal nutBam As String = Nothing) As List(Of String)
        Dim daThay As New List(Of String)
        Dim t As New Timer With {.Interval = 50}
        AddHandler t.Tick,
            Sub()
                For Each f As Form In Application.OpenForms.Cast(Of Form).ToList()
                    If Not f.Modal OrElse Not f.Visible Then Continue For
                    daThay.Add(f.Name & "|" & f.Text & "|" & NoiDung(f) & "[" & If(f.AcceptButton Is Nothing, "", CType(f.AcceptButton, Control).Text) & "]")
                    Dim nut As Control = TimNut(f, nutBam)
                    If nut IsNot Nothing Then CType(nut, Button).PerformClick() Else f.Close()
                Next
            End Sub
        t.Start()
        Try
            hanhDong()
        Finally
            t.Dispose()
        End Try
        Return daThay
    End Function

    Private Function NoiDung(ByVal c As Control) As String
        Dim s As String = ""
        For Each con As Control In c.Controls
            s &= con.Text & "|" & NoiDung(con)
        Next
        Return s
    End Function

    Private Function TimNut(ByVal c As Control, ByVal nutBam As String) As Control
        If nutBam Is Nothing Then Return Nothing
        For Each con As Control In c.Controls
            If TypeOf con Is Button AndAlso con.Visible AndAlso con.Text = nutBam Then Return con
            Dim kq As Control = TimNut(con, nutBam)
            If kq IsNot Nothing Then Return kq
        Next
        Return Nothing
    End Function

    Function ThuMucTam() As String
        Dim dir As String = Path.Combine(Path.GetTempPath(), "evtaro_" & Guid.NewGuid().ToString("N"))
        Directory.CreateDirectory(dir)
        Return dir
    End Function
End Module
