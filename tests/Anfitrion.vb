Imports System.Collections.Concurrent
Imports System.IO
Imports System.Reflection
Imports System.Threading
Imports ClosedXML.Excel

<Assembly: CollectionBehavior(DisableTestParallelization:=True)>

''' <summary>
''' The host window, opened once for the whole run on one UI thread, on a workbook with the sheets
''' "Mayor Contable" and "Lista" that each test refills. Variables binds those two sheets once per process.
''' </summary>
Friend Module Anfitrion
    Private ReadOnly trabajos As New BlockingCollection(Of Action)
    Private ReadOnly hilo As Thread = IniciarHilo()
    Private ventanaAbierta As Excel.Ventana

    Private Function IniciarHilo() As Thread
        Dim h As New Thread(Sub()
                                For Each trabajo As Action In trabajos.GetConsumingEnumerable()
                                    trabajo()
                                Next
                            End Sub) With {.IsBackground = True}
        h.SetApartmentState(ApartmentState.STA)
        h.Start()
        Return h
    End Function

    ''' <summary>Runs the action on the UI thread and waits for it.</summary>
    Friend Sub EnHilo(accion As Action)
        Dim fallo As Exception = Nothing
        Using hecho As New ManualResetEventSlim
            trabajos.Add(Sub()
                             Try
                                 accion()
                             Catch ex As Exception
                                 fallo = ex
                             End Try
                             hecho.Set()
                         End Sub)
            hecho.Wait()
        End Using
        If fallo IsNot Nothing Then Throw New TargetInvocationException(fallo)
    End Sub

    ''' <summary>Starts the host as Excel.exe starts it, on a new workbook file that holds these sheets
    ''' with their headers.</summary>
    Friend Function Abrir(ParamArray hojas As String()) As List(Of String)
        Dim encabezados As New Dictionary(Of String, Object()) From {
            {"Mayor Contable", {"FECHA", "NRO", "TIPO", "DESCRIPCION", "DEBE", "HABER", "SALDO", "REFERENCIA 1", "REFERENCIA 2"}},
            {"Lista", {"REFERENCIA/LISTA 1", "REFERENCIA/LISTA 2"}}, {"Hoja1", {}}}
        Dim ruta As String = Path.Combine(Path.GetTempPath(), "ConciliarMayor-" & Guid.NewGuid().ToString("N") & ".xlsx")
        Using libro As New XLWorkbook()
            For Each nombre As String In hojas
                libro.AddWorksheet(nombre).Cell(1, 1).InsertData({encabezados(nombre)})
            Next
            libro.SaveAs(ruta)
        End Using
        Return Mensajes(Sub() ventanaAbierta = New Excel.Ventana(ruta))
    End Function

    Friend ReadOnly Property Ventana As Excel.Ventana
        Get
            If ventanaAbierta Is Nothing Then Abrir("Mayor Contable", "Lista")
            Return ventanaAbierta
        End Get
    End Property

    Friend Function Hoja(nombre As String) As IXLWorksheet
        Return Ventana.Workbook.Libro.Worksheet(nombre)
    End Function

    Friend Function Existe(nombre As String) As Boolean
        Return Ventana.Workbook.Libro.Worksheets.Contains(nombre)
    End Function

    ''' <summary>Refills the ledger below its header, empties Lista, removes the result sheets and leaves
    ''' "Mayor Contable" active, as a user would before a run. Each row holds columns A to I.</summary>
    Friend Sub Mayor(ParamArray filas As Object()())
        Dim libro As XLWorkbook = Ventana.Workbook.Libro
        For Each nombre As String In {"Conciliados", "No Conciliados"}
            If libro.Worksheets.Contains(nombre) Then libro.Worksheet(nombre).Delete()
        Next
        For Each nombre As String In {"Mayor Contable", "Lista"}
            libro.Worksheet(nombre).Range("A2:Z200").Clear()
        Next
        If filas.Length > 0 Then Hoja("Mayor Contable").Cell(2, 1).InsertData(filas)
        Ventana.Workbook.Worksheets("Mayor Contable").Select()
    End Sub

    ''' <summary>Fills Lista below its header: each row holds columns A and B.</summary>
    Friend Sub Lista(ParamArray filas As Object()())
        Hoja("Lista").Cell(2, 1).InsertData(filas)
    End Sub

    ''' <summary>Runs the action on the UI thread, closing each message box it shows and answering the
    ''' Parámetros dialog with dialogo. Returns the messages as "caption: text".</summary>
    Friend Function Mensajes(accion As Action, Optional dialogo As Action(Of FormParametros) = Nothing) As List(Of String)
        Dim vistos As New List(Of String)
        EnHilo(Sub()
                   Using reloj As New System.Windows.Forms.Timer With {.Interval = 50}
                       AddHandler reloj.Tick,
                           Sub()
                               For Each abierto As Form In Application.OpenForms.Cast(Of Form)().Where(Function(f) f.Visible).ToList()
                                   If abierto.GetType().Name = "MessageBoxForm" Then
                                       vistos.Add(abierto.Text & ": " & CStr(abierto.GetType().GetField("msgbox_text", BindingFlags.NonPublic Or BindingFlags.Instance).GetValue(abierto)))
                                       abierto.Close()
                                   ElseIf TypeOf abierto Is FormParametros Then
                                       dialogo(abierto)
                                   End If
                               Next
                           End Sub
                       reloj.Start()
                       accion()
                   End Using
               End Sub)
        Return vistos
    End Function

    ''' <summary>Clicks a ribbon button as the host does.</summary>
    Friend Function Pulsar(boton As Microsoft.Office.Tools.Ribbon.RibbonButton, Optional dialogo As Action(Of FormParametros) = Nothing) As List(Of String)
        Return Mensajes(Sub() Ventana.Pulsar(boton), dialogo)
    End Function

    ''' <summary>Ticks the criteria given (1 to 7) in the dialog, as the ribbon's Load or a user leaves them.</summary>
    Friend Sub Criterios(tolerancia As String, ParamArray marcados As Integer())
        For n As Integer = 1 To 7
            CType(parametro.Controls("CheckBox" & n), CheckBox).Checked = marcados.Contains(n)
        Next
        parametro.TextBoxTolerancia.Text = tolerancia
    End Sub

    ''' <summary>The reconciliation as the Conciliar button runs it in a trial: the button's settings, then ConciliadorMayor.</summary>
    Friend Function Conciliar(tolerancia As String, ParamArray marcados As Integer()) As List(Of String)
        Return Mensajes(Sub()
                            Criterios(tolerancia, marcados)
                            Conciliar_Mayor.Globals.ThisWorkbook.Application.DecimalSeparator = "."
                            Conciliar_Mayor.Globals.ThisWorkbook.Application.ThousandsSeparator = ","
                            Conciliar_Mayor.Globals.ThisWorkbook.Application.UseSystemSeparators = False
                            ConciliadorMayor()
                        End Sub)
    End Function

    ''' <summary>Column D (DESCRIPCION) of the sheet's data rows, the rows below it left out.</summary>
    Friend Function Descripciones(nombre As String) As String()
        Return Hoja(nombre).Column(4).CellsUsed().Skip(1).Select(Function(c) c.GetString()).ToArray()
    End Function
End Module
