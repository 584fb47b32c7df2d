''' <summary>
''' Hộp thông báo thứ hai (clsMyApp.MsgBox1): cùng giao diện và cách trả lời như frmMsgBox.
''' </summary>
Public Class frmMsgBox1
    Inherits frmMsgBox

    Public Sub New()
        MyBase.New()
        Me.Name = "frmMsgBox1"
    End Sub
End Class
