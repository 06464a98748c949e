''' <summary>
''' Starts the program through its own entry point in the application domain it is created in,
''' reads its main window, then closes it with the Salir button or by closing the window.
''' </summary>
Public Class Sonda
    Inherits MarshalByRefObject

    Public Function Arrancar(exe As String, conSalir As Boolean) As String()
        Dim programa As New Threading.Thread(Sub() AppDomain.CurrentDomain.ExecuteAssembly(exe))
        programa.SetApartmentState(Threading.ApartmentState.STA)
        programa.Start()
        Dim f As Form = Nothing
        Do While f Is Nothing OrElse Not f.IsHandleCreated
            Threading.Thread.Sleep(100)
            f = Application.OpenForms.Cast(Of Form).FirstOrDefault()
        Loop
        Dim leido As New List(Of String)
        f.Invoke(Sub()
                     leido.Add(f.Text)
                     For Each nombre In {"txtServidor", "txtUsuario", "txtClave", "txtBaseDestino", "txtBaseFinal"}
                         leido.Add(f.Controls.Find(nombre, True)(0).Text)
                     Next
                     leido.Add(String.Join(",", f.Controls.Find("grbModulos", True)(0).Controls.OfType(Of CheckBox).Select(Function(c) c.Name).OrderBy(Function(n) n)))
                     leido.Add(String.Join(",", CType(f.Controls.Find("dgvTablas", True)(0), DataGridView).Columns.Cast(Of DataGridViewColumn).Select(Function(c) c.Name)))
                     leido.Add(String.Join(",", {"btnDatosSQLServer", "btnCancelar", "btnSalir", "btnRefrescarGrilla"}.Select(Function(b) CType(f.Controls.Find(b, True)(0), Button).Image IsNot Nothing)))
                     If conSalir Then CType(f.Controls.Find("btnSalir", True)(0), Button).PerformClick() Else f.Close()
                 End Sub)
        leido.Add(If(programa.Join(20000), "terminado", "abierto"))
        Return leido.ToArray()
    End Function
End Class
