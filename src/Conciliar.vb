' Copies the settings form's checkboxes and tolerance into shared Variables fields, then checks
' that at least one option is chosen, reporting through Variables.seguir; run Valor_Parametros
' before Parametros.
Imports Microsoft.Office.Interop

Partial Module Conciliar
    Public Sub Valor_Parametros()
        Variables.parametro1 = Variables.parametro.CheckBox1.Checked
        Variables.parametro2 = Variables.parametro.CheckBox2.Checked
        Variables.parametro3 = Variables.parametro.CheckBox3.Checked
        Variables.parametro4 = Variables.parametro.CheckBox4.Checked
        Variables.parametro5 = Variables.parametro.CheckBox5.Checked
        Variables.parametro6 = Variables.parametro.CheckBox6.Checked
        Variables.parametro7 = Variables.parametro.CheckBox7.Checked

        ' Double.Parse throws if the tolerance box holds no number; the value is then rounded to
        ' two decimals.
        Variables.ValorTolerancia = Variables.formula.Round(Double.Parse(Variables.parametro.TextBoxTolerancia.Text), 2)
    End Sub
    Public Sub Parametros()
        Variables.seguir = True
        Do While Variables.seguir
            Globals.ThisWorkbook.Activate()
            ' parametro7 is not tested here, so ticking only it counts as no selection.
            If Variables.parametro1 = False And Variables.parametro2 = False And Variables.parametro3 = False And Variables.parametro4 = False _
                    And Variables.parametro5 = False And Variables.parametro6 = False Then
                MsgBox("Seleccione algún parámetro.", MsgBoxStyle.MsgBoxSetForeground, "Conciliar Mayor")
                Variables.HojaMayor.Select()
                Variables.HojaMayor.Cells(1, 1).select
                ' False tells the caller to stop; the loop always leaves on its first pass.
                Variables.seguir = False
                Exit Sub
            End If

            Variables.seguir = True
            Exit Do
        Loop
    End Sub
End Module
