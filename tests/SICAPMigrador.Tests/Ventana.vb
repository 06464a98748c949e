''' <summary>
''' Drives frmPrincipal as its user does, on a thread of its own: opens the window, types into its
''' fields, ticks boxes and clicks buttons. Every message box that opens is read into Mensajes and
''' answered with Respuesta.
''' </summary>
Public Class Ventana
    ''' <summary>
    ''' Responder fills this with one text per message box, in the order the boxes are seen.
    ''' </summary>
    Public ReadOnly Mensajes As New List(Of String)
    ''' <summary>
    ''' Result given to every message box. Usar sets it from its argument.
    ''' </summary>
    Public Respuesta As DialogResult = DialogResult.Yes
    Public Form As Form
    ''' <summary>The grid as it was when the window closed.</summary>
    Public Filas As List(Of String)

    ''' <summary>
    ''' A new STA thread builds the form, runs the action and reads the grid. That thread is joined
    ''' before returning, so the caller sees Mensajes and Filas complete, and an exception on it is
    ''' rethrown here with its full text.
    ''' </summary>
    Public Shared Function Usar(servidor As Servidor, accion As Action(Of Ventana), Optional respuesta As DialogResult = DialogResult.Yes) As Ventana
        Dim v As New Ventana With {.Respuesta = respuesta}
        Dim fallo As Exception = Nothing
        Dim hilo As New Threading.Thread(
            Sub()
                Try
                    v.Form = New frmPrincipal()
                    v.Form.Show()
                    ' Ticks every 20 ms on the form's thread. Modal message boxes keep pumping
                    ' messages, so Responder runs while a box is open and can read and close it.
                    Dim reloj As New Timer With {.Interval = 20}
                    AddHandler reloj.Tick, AddressOf v.Responder
                    reloj.Start()
                    ' With no servidor, the fields keep the values the form starts with.
                    If servidor IsNot Nothing Then
                        v.Escribir("txtServidor", servidor.Direccion)
                        v.Escribir("txtUsuario", Servidor.Usuario)
                        v.Escribir("txtClave", Servidor.Clave)
                        v.Escribir("txtBaseDestino", "SICAP")
                        v.Escribir("txtBaseFinal", "SICAPv2")
                    End If
                    accion(v)
                    ' The timer is stopped before the grid is read and the form disposed, so no
                    ' later tick runs against a disposed form.
                    reloj.Stop()
                    v.Filas = v.Grilla()
                    v.Form.Dispose()
                Catch ex As Exception
                    fallo = ex
                End Try
            End Sub)
        hilo.SetApartmentState(Threading.ApartmentState.STA)
        hilo.Start()
        hilo.Join()
        If fallo IsNot Nothing Then Throw New Exception(fallo.ToString())
        Return v
    End Function

    ''' <summary>Ticks one module box and clicks Iniciar Migracion.</summary>
    Public Shared Function Migrar(servidor As Servidor, modulo As String, Optional respuesta As DialogResult = DialogResult.Yes) As Ventana
        Return Usar(servidor, Sub(w)
                                  w.Marcar(modulo)
                                  w.Clic("btnDatosSQLServer")
                              End Sub, respuesta)
    End Function

    Private Sub Responder(sender As Object, e As EventArgs)
        For Each f As Form In Application.OpenForms
            ' A box is matched by type name and its text read through the private field
            ' msgbox_text by reflection. Only the first visible box is handled per tick.
            If f.GetType().Name = "MessageBoxForm" AndAlso f.Visible Then
                Mensajes.Add(CStr(f.GetType().GetField("msgbox_text", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance).GetValue(f)))
                ' Setting DialogResult closes the modal box and becomes the value the program's
                ' MessageBox call returns.
                f.DialogResult = Respuesta
                Exit For
            End If
        Next
    End Sub

    Public Function Control(Of T As Control)(nombre As String) As T
        ' Searches all nested controls. A missing name throws at index 0, and a control of another
        ' type throws in CType.
        Return CType(Form.Controls.Find(nombre, True)(0), T)
    End Function

    Public Sub Escribir(nombre As String, texto As String)
        Control(Of TextBox)(nombre).Text = texto
    End Sub

    Public Sub Marcar(nombre As String)
        Control(Of CheckBox)(nombre).Checked = True
    End Sub

    Public Sub Clic(nombre As String)
        Control(Of Button)(nombre).PerformClick()
    End Sub

    ''' <summary>The summary grid's rows, each as "table|read|in destination|difference".</summary>
    Public Function Grilla() As List(Of String)
        Dim filas As New List(Of String)
        For Each fila As DataGridViewRow In Control(Of DataGridView)("dgvTablas").Rows
            ' The new-row placeholder is skipped. Cells are joined in column order, so a row reads
            ' like Usuarios|2|2| when its last cell is empty.
            If Not fila.IsNewRow Then filas.Add(String.Join("|", fila.Cells.Cast(Of DataGridViewCell).Select(Function(c) CStr(c.Value))))
        Next
        Return filas
    End Function
End Class
