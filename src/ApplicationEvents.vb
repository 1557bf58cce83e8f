Namespace My

    Partial Friend Class MyApplication

        ' Under Mono, when F1 closes the main form inside the template's modal loop, the main loop's
        ' quit message goes to the closed window and the process stays. So once the main form has
        ' closed, the main loop is ended a timer tick later, after the modal loop is over.
        Protected Overrides Sub OnRun()
            AddHandler Global.H0204MT.frmH0204MT.FormClosed, AddressOf MainForm_FormClosed
            MyBase.OnRun()
        End Sub

        Private Sub MainForm_FormClosed(ByVal sender As Object, ByVal e As FormClosedEventArgs)
            Dim tmrQuit As New Timer With {.Interval = 10}
            ApplicationContext.MainForm = Nothing
            AddHandler tmrQuit.Tick, Sub()
                                         tmrQuit.Stop()
                                         System.Windows.Forms.Application.ExitThread()
                                     End Sub
            tmrQuit.Start()
        End Sub

    End Class

End Namespace
