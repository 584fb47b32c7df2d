''' <summary>
''' Shared app object and settings; InitApp copies the startup path into myApp.
''' </summary>
Module mdGlobal
    Public myApp As New EVTARO.Util.clsMyApp
    Public strSQL As String
    Public colorOddRow As String = "#EEEEEE"



    Public Sub InitApp()
        myApp.AppStartupPath = Application.StartupPath
    End Sub
End Module
