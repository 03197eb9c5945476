''' <summary>
''' Parámetros dialog: the criteria to reconcile by and the tolerance. Aceptar saves them for the next
''' start and shows the Conciliar button.
''' </summary>
Public Class FormParametros

    Private Sub ButtonAceptar_Click(sender As Object, e As EventArgs) Handles ButtonAceptar.Click
        My.Settings.Check1 = CheckBox1.Checked
        My.Settings.Check2 = CheckBox2.Checked
        My.Settings.Check3 = CheckBox3.Checked
        My.Settings.Check4 = CheckBox4.Checked
        My.Settings.Check5 = CheckBox5.Checked
        My.Settings.Check6 = CheckBox6.Checked
        My.Settings.Check7 = CheckBox7.Checked
        My.Settings.Text1 = TextBoxTolerancia.Text
        My.Settings.Save()
        Globals.Ribbons.RibbonConciliar.ButtonConciliar.Visible = True
        Close()
    End Sub

End Class
