Namespace My

    Partial Friend Class MyApplication

        Protected Overrides Sub OnCreateMainForm()
            Me.MainForm = Global.Convertir_BBDD_Cobros_Milenio_a_ASCII.frmEntrada
        End Sub
    End Class
End Namespace
