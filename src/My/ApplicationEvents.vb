Namespace My

    Partial Friend Class MyApplication

        ''' <summary>
        ''' theAppを作成する。ゲームデータが読めずECOフォルダーも選ばれなければ終了する
        ''' </summary>
        Private Sub MyApplication_Startup(ByVal sender As Object, ByVal e As ApplicationServices.StartupEventArgs) Handles Me.Startup
            theApp = New EcoDresserverApp
            ' Cancelling Startup ends the application before the main form opens; that happens
            ' when Start returns False.
            e.Cancel = Not theApp.Start()
        End Sub
    End Class
End Namespace
