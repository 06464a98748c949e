' Sets up the main form and handles its buttons for running per-module data migrations over two
' SQL Server connections and for wiping the final database. The start handler opens BaseDestino
' and BaseFinal from the same server, user and password fields, totals the expected tables of the
' checked modules, then calls each module's migration routine in a fixed order. One TablaActual
' counter is passed by reference through every routine so that IndicadorMigracionSQLServer can
' report progress against that total. The lookup helpers at the end share the ComaSQL command
' object on BaseFinal, so they overwrite its text and connection and clear its parameters.
' CancelarProceso and blnError are shared flags that the start handler resets before every run.
Partial Public Class frmPrincipal
    Inherits System.Windows.Forms.Form

    Public WithEvents lblAvanceRegistros As System.Windows.Forms.Label
    Public WithEvents lblAvanceTablas As System.Windows.Forms.Label
    Public WithEvents lblTablaActual As System.Windows.Forms.Label
    Public WithEvents lblTablas As System.Windows.Forms.Label
    Public WithEvents lblRegistros As System.Windows.Forms.Label
    Public WithEvents btnSalir As System.Windows.Forms.Button
    Public WithEvents lblClave As System.Windows.Forms.Label
    Public WithEvents lblUsuario As System.Windows.Forms.Label
    Public WithEvents lblServidor As System.Windows.Forms.Label
    Public WithEvents lblBaseDestino As System.Windows.Forms.Label
    Public WithEvents lblTablaDestino As System.Windows.Forms.Label
    Public WithEvents lblDestino As System.Windows.Forms.Label
    Public WithEvents btnDatosSQLServer As System.Windows.Forms.Button
    Public WithEvents lblBaseFinal As System.Windows.Forms.Label
    Public WithEvents btnCancelar As System.Windows.Forms.Button
    Public WithEvents lblOdbcOrigen As System.Windows.Forms.Label
    Public WithEvents btnBorrarDatos As System.Windows.Forms.Button
    Public WithEvents btnRefrescarGrilla As System.Windows.Forms.Button

    ''' <summary>
    ''' Appends the application version to the title, then replaces the UI thread's culture with a
    ''' modified copy: '.' as decimal separator, ',' as group separator, two decimals, and
    ''' dd/MM/yyyy dates. With this culture, 1234.5 formatted as "N" gives "1,234.50" whatever the
    ''' regional settings are. Finally it defines the columns of _TablasAMigrar.
    ''' </summary>
    Protected Overrides Sub OnLoad(e As EventArgs)
        MyBase.OnLoad(e)

        Me.Text = Me.Text + " " + My.Application.Info.Version.ToString

        ' CultureInfo.CurrentCulture can be read-only, and Clone returns a writable copy whose
        ' formats can be changed.
        Dim customCulture = DirectCast(Globalization.CultureInfo.CurrentCulture.Clone(), Globalization.CultureInfo)
        ' Passing False for useUserOverride takes the culture's default number format and ignores
        ' the user's Control Panel overrides. A newly built culture is writable, so the
        ' assignments below are allowed.
        Dim nfinf As Globalization.NumberFormatInfo = New Globalization.CultureInfo(Globalization.CultureInfo.CurrentCulture.ToString(), False).NumberFormat
        nfinf.NumberDecimalSeparator = "."
        nfinf.NumberGroupSeparator = ","
        nfinf.NumberDecimalDigits = 2
        nfinf.CurrencyDecimalDigits = 2
        nfinf.CurrencyDecimalSeparator = "."
        nfinf.CurrencyGroupSeparator = ","

        customCulture.NumberFormat = nfinf

        customCulture.DateTimeFormat.DateSeparator = "/"
        customCulture.DateTimeFormat.ShortDatePattern = "dd/MM/yyyy"
        customCulture.DateTimeFormat.ShortTimePattern = "HH:mm:ss"
        ' Only the current thread is affected, and other threads keep their own culture.
        Threading.Thread.CurrentThread.CurrentCulture = customCulture

        ' Columns for a source table name, its source row count, its migrated row count, and a
        ' text flag. Type.GetType resolves each column type from its full name.
        With _TablasAMigrar
            .Columns.Add("TablaOrigen", Type.GetType("System.String"))
            .Columns.Add("CantRegOrigen", Type.GetType("System.Int32"))
            .Columns.Add("CantRegMigrados", Type.GetType("System.Int32"))
            .Columns.Add("Distintas", Type.GetType("System.String"))
        End With
    End Sub

    ''' <summary>
    ''' Raises the shared cancel flag and empties the grid. DataSource must be a DataTable, or the
    ''' CType cast throws.
    ''' </summary>
    Private Sub btnCancelar_Click(sender As Object, e As EventArgs) Handles btnCancelar.Click

        CancelarProceso = True

        If dgvTablas.DataSource IsNot Nothing Then
            CType(dgvTablas.DataSource, DataTable).Rows.Clear()
        End If
    End Sub

    Private Sub cmdSalir_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnSalir.Click
        Me.Close()
    End Sub

    ''' <summary>
    ''' Runs the selected migrations over both connections, shows one result message, then resets
    ''' progress and buttons whether the run succeeded or failed.
    ''' </summary>
    Private Sub cmdDatosSQLServer_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnDatosSQLServer.Click

        If Not AbrirCnxDestino() Then Exit Sub
        ' If the second connection fails, the first one is closed before leaving, so neither
        ' connection is left open.
        If Not AbrirCnxFinal() Then BaseDestino.Close() : Exit Sub

        ' _sql uses the same connection string as BaseFinal, but it is a separate object with its
        ' own connection.
        _sql = New SQLServer(GetCadenaFinal())

        ' The total is the denominator for the table progress bar. For example, General plus
        ' Accesos gives 26 + 3 = 29. When nothing is checked the total stays 0 and no migration
        ' routine runs. Counting more tables through IndicadorMigracionSQLServer than this sum
        ' pushes the percentage above 100.
        CantTablasSQLServer = 0
        If chbGeneral.Checked Then CantTablasSQLServer += 26
        If chbModuloReservasInfracciones.Checked Then CantTablasSQLServer += 6
        If chbModuloContratistas.Checked Then CantTablasSQLServer += 9
        If chbModuloAccesos.Checked Then CantTablasSQLServer += 3
        If chbModuloExpensas.Checked Then CantTablasSQLServer += 12
        If chbModuloCtaCte.Checked Then CantTablasSQLServer += 8
        If chbModuloCtaCteProv.Checked Then CantTablasSQLServer += 11
        If chbModuloSeguridad.Checked Then CantTablasSQLServer += 7
        If chbProveedores.Checked Then CantTablasSQLServer += 1
        If chbTipoDocControl.Checked Then CantTablasSQLServer += 1
        If chbPersonasHuellas.Checked Then CantTablasSQLServer += 1


        ' While the run is in progress, Start and Exit are disabled and Cancel is enabled. The end
        ' of this handler reverses these settings.
        Me.btnDatosSQLServer.Enabled = False
        Me.btnCancelar.Enabled = True
        Me.btnSalir.Enabled = False

        Me.prgTablas.Value = 0
        Me.prgRegistros.Value = 0

        ' Both flags are reset so that a cancel or error from an earlier run does not carry into
        ' this one.
        blnError = False
        CancelarProceso = False
        Try
            _sql.OpenConection()
            ' Passed by reference into each routine, so table numbering keeps counting across
            ' modules instead of restarting at each one.
            Dim TablaActual As Long = 0

            ' Modules run in this fixed order, which is not the order in which their counts were
            ' added above.
            If Me.chbModuloSeguridad.Checked Then
                MigrarSQLSeguridad(TablaActual)
            End If
            If Me.chbGeneral.Checked Then
                MigrarSQLGeneral(TablaActual)
            End If
            If Me.chbModuloReservasInfracciones.Checked Then
                MigrarSQLReservasInfracciones(TablaActual)
            End If
            If Me.chbModuloAccesos.Checked Then
                MigrarSQLAccesos(TablaActual)
            End If
            If Me.chbModuloContratistas.Checked Then
                MigrarSQLContratistas(TablaActual)
            End If
            If Me.chbModuloExpensas.Checked Then
                MigrarSQLExpensas(TablaActual)
            End If
            If Me.chbModuloCtaCte.Checked Then
                MigrarSQLCtaCte(TablaActual)
            End If
            If Me.chbModuloCtaCteProv.Checked Then
                MigrarSQLCtaCteProv(TablaActual)
            End If
            If Me.chbProveedores.Checked Then
                MigrarSQLProv(TablaActual)
            End If

            If Me.chbTipoDocControl.Checked Then
                MigrarTablaTiposDocumentosControl(TablaActual)
            End If

            If Me.chbPersonasHuellas.Checked Then
                MigrarTablaPersonasHuellas(TablaActual)
            End If

        Catch ex As Exception
            ' The first exception from any module stops all later modules; the message is shown
            ' and the run is marked as failed.
            MsgBox("Problemas: " + ex.Message)
            blnError = True
        End Try

        ' Both connections and _sql are closed after the Try on both paths. Closing an already
        ' closed SqlConnection does nothing.
        BaseDestino.Close()
        BaseFinal.Close()

        _sql.CloseConection()

        If Not blnError Then
            MsgBox("!!! PROCESO FINALIZADO EXITOSAMENTE !!!", MsgBoxStyle.Exclamation)
        Else
            MsgBox("!!! PROCESO CANCELA POR ERROR !!!", MsgBoxStyle.Critical)
            ' After a failure the grid is emptied, so partial counts from an incomplete run are
            ' not left on screen.
            If dgvTablas.DataSource IsNot Nothing Then
                CType(dgvTablas.DataSource, DataTable).Rows.Clear()
            End If
        End If


        Me.prgTablas.Value = 0
        Me.prgRegistros.Value = 0

        Me.lblTablaActual.Text = ""
        Me.lblTablaDestino.Text = ""

        Me.lblAvanceRegistros.Text = ""
        Me.lblAvanceTablas.Text = ""

        Me.btnDatosSQLServer.Enabled = True
        Me.btnCancelar.Enabled = False
        Me.btnSalir.Enabled = True
    End Sub

    ''' <summary>
    ''' Wipes the final database in a single batch sent over BaseFinal, with the wait cursor shown.
    ''' Only BaseFinal and _sql are opened here; BaseDestino is not used.
    ''' </summary>
    Private Sub btnBorrarDatos_Click(sender As Object, e As EventArgs) Handles btnBorrarDatos.Click

        Try

            If Not AbrirCnxFinal() Then Exit Sub

            Cursor = Cursors.WaitCursor

            _sql = New SQLServer(GetCadenaFinal())
            _sql.OpenConection()

            ' ComaSQL is pointed at BaseFinal, but the batch itself runs through the newly created
            ' Comma command.
            ComaSQL.Connection = BaseFinal
            ' SQL Server accepts these statements one after another in a single batch. Dependent
            ' tables appear before the tables they reference, for example InmueblesPropietarios
            ' before Inmuebles and Ventas detail tables before Ventas. VentasNumeros rows that
            ' have an IdTipoComprobanteRelacionado are kept with Numero reset to 0. The WHERE
            ' clause limits only the Cajas delete, so Cajas rows with NumeroPlanilla 1 or lower
            ' survive with their final balances set to 0. There is no explicit transaction, so
            ' statements completed before a failing one stay applied.
            Comma = New SqlClient.SqlCommand("DELETE IngresosEgresos DELETE InmueblesPropietarios DELETE InmueblesAdicionales DELETE Inmuebles " & _
                "DELETE MovimientosComprasProductos DELETE MovimientosCompras DELETE PedidosEstadosProveedores DELETE PedidosProductosProveedores " & _
                "DELETE PedidosProveedores DELETE ComprasObservaciones DELETE ComprasLiquidaciones DELETE ComprasProductos DELETE ComprasCheques " & _
                "DELETE Compras DELETE ComprasNumeros DELETE TurnoCancha " & _
                "DELETE CuentasCorrientesProvRetenciones DELETE CuentasCorrientesProvPagos DELETE CuentasCorrientesProvCheques DELETE CuentasCorrientesProv " & _
                "DELETE CuentasCorrientesTarjetas DELETE CuentasCorrientesRetenciones DELETE CuentasCorrientesPagos DELETE CuentasCorrientesCheques " & _
                "DELETE CuentasCorrientes DELETE MovimientosVentasProductos DELETE MovimientosVentas DELETE MovimientosNumeros DELETE CartasAClientes " & _
                "DELETE FichasPagosAjustes DELETE FichasPagosDetalle DELETE FichasPagos DELETE FichasProductos DELETE Fichas " & _
                "DELETE RecepcionNotasProveedores DELETE RecepcionNotasEstados DELETE RecepcionNotas " & _
                "DELETE RecepcionNotasProveedoresF DELETE RecepcionNotasEstadosF DELETE RecepcionNotasF " & _
                "DELETE PedidosEstados DELETE PedidosProductos DELETE Pedidos DELETE VentasPercepciones DELETE VentasTarjetas " & _
                "DELETE VentasProductosLotes DELETE VentasImpuestos DELETE VentasObservaciones DELETE VentasProductosLotes DELETE VentasProductos " & _
                "DELETE VentasCheques DELETE VentasChequesRechazados DELETE Ventas " & _
                "Update VentasNumeros SET Numero = 0 " & _
                "DELETE VentasNumeros WHERE IdTipoComprobanteRelacionado Is NULL " & _
                "DELETE PeriodosFiscales DELETE LibrosBancos " & _
                "DELETE DepositosCheques DELETE Depositos DELETE ChequesHistorial DELETE Cheques DELETE PercepcionVentas DELETE Retenciones " & _
                "DELETE RetencionesCompras DELETE CajasDetalle DELETE Cajas WHERE NumeroPlanilla>1 " & _
                "Update Cajas SET PesosSaldoFinal=0, ChequesSaldoFinal = 0, TarjetasSaldoFinal = 0, TicketsSaldoFinal = 0, DolaresSaldoFinal = 0, EurosSaldoFinal = 0 " & _
                "DELETE HistorialPrecios DELETE HistorialConsultaProductos DELETE ProductosNrosSerie DELETE ProductosLotes " & _
                "DELETE ProduccionProductosComponentes DELETE ProduccionProductos DELETE Produccion " & _
                "DELETE Alquileres DELETE ContabilidadAsientosCuentasTmp DELETE ContabilidadAsientosTmp DELETE ContabilidadAsientosCuentas DELETE ContabilidadAsientos " & _
                "DELETE ProductosConceptos DELETE ProductosSucursalesPrecios DELETE ProductosSucursales DELETE ProductosProveedores " & _
                "DELETE ProductosComponentes DELETE ProductosFormulas DELETE Novedades DELETE AccesosVisitantes DELETE Accesos DELETE Vehiculos " & _
                "DELETE EmpleadosComisionesProductos DELETE ClientesDescuentosProductos DELETE ClientesDescuentosSubRubros  DELETE ClientesDescuentosMarcas " & _
                "DELETE ClientesMarcasListasDePrecios DELETE ProductosWeb DELETE Productos DELETE TurnosCalendarios DELETE Clientes " & _
                "DELETE AuditoriaClientes DELETE Proveedores " & _
                "DELETE Tareas DELETE UsuariosRoles DELETE Textos DELETE UsuariosAccesos DELETE Bitacora DELETE CalendariosUsuarios " & _
                "DELETE UsuariosClaves DELETE CajasUsuarios DELETE Usuarios ", BaseFinal)
            ' Closing the reader drains the batch's remaining results, so an error from a later
            ' statement can surface here and go to the Catch.
            Reader = Comma.ExecuteReader
            Reader.Read()
            Reader.Close()

            Reader = Nothing
            Comma = Nothing

            MsgBox("!!! DATOS BORRADOS EXITOSAMENTE !!!", MsgBoxStyle.Exclamation)

            BaseFinal.Close()

            _sql.CloseConection()

            Cursor = Cursors.Default
        Catch ex As Exception
            BaseFinal.Close()
            _sql.CloseConection()
            MsgBox("Problemas: " + ex.Message)
        Finally
            Cursor = Cursors.Default
        End Try
    End Sub

    ''' <summary>
    ''' Only empties the grid rows and does not reload any data.
    ''' </summary>
    Private Sub btnRefrescarGrilla_Click(sender As Object, e As EventArgs) Handles btnRefrescarGrilla.Click
        If dgvTablas.DataSource IsNot Nothing Then
            CType(dgvTablas.DataSource, DataTable).Rows.Clear()
        End If
    End Sub

    ''' <summary>
    ''' Builds a SQL-authentication connection string from the form's text fields and opens
    ''' BaseDestino. It returns False after showing the error, and the caller is responsible for
    ''' closing the connection on success.
    ''' </summary>
    Private Function AbrirCnxDestino() As Boolean
        BaseDestino.ConnectionString = "Data Source=" & Me.txtServidor.Text & ";Initial Catalog=" & Me.txtBaseDestino.Text & _
            ";Integrated Security=False;User Id=" & Me.txtUsuario.Text & "; Password=" & Me.txtClave.Text
        Try
            BaseDestino.Open()
        Catch ex1 As Exception
            MsgBox("Imposible abrir conexion Destino" + ex1.Message)
            Return False
        End Try
        Return True
    End Function

    ''CADENA CONEXION A BASEFINAL
    Private Function GetCadenaFinal() As String
        ' Uses the same server and credentials as the destination connection but the database from
        ' txtBaseFinal. Both BaseFinal and _sql are built from this string.
        Return "Data Source=" & Me.txtServidor.Text & ";Initial Catalog=" & Me.txtBaseFinal.Text & _
            ";Integrated Security=False;User Id=" & Me.txtUsuario.Text & "; Password=" & Me.txtClave.Text
    End Function
    ''' <summary>
    ''' Setting ConnectionString on an open SqlConnection throws InvalidOperationException, so
    ''' BaseFinal must be closed before this is called.
    ''' </summary>
    Private Function AbrirCnxFinal() As Boolean
        BaseFinal.ConnectionString = GetCadenaFinal()

        Try
            BaseFinal.Open()
        Catch ex1 As Exception
            MsgBox("Imposible abrir conexion Final" + ex1.Message)
            Return False
        End Try
        Return True
    End Function
    ''' <summary>
    ''' Advances the shared counter, shows "n / total", and sets the bar to the truncated
    ''' percentage. With a total of 29, moving from table 2 to 3 gives Int(300 / 29) = 10.
    ''' CantTablasSQLServer must already be above zero.
    ''' </summary>
    Private Sub IndicadorMigracionSQLServer(ByRef TablaActual As Long)

        TablaActual += 1
        lblAvanceTablas.Text = TablaActual.ToString & " / " & CantTablasSQLServer.ToString
        prgTablas.Value = Int((TablaActual * 100) / CantTablasSQLServer)
    End Sub
    ''' <summary>
    ''' Looks up a client in Clientes on BaseFinal by document type and number, returning the first
    ''' IdCliente found or 0. The type is passed as a parameter, with Nothing sent as "". The
    ''' number, being Int64, is written into the SQL as a plain integer literal, for example
    ''' "NroDocCliente = 20123456".
    ''' </summary>
    Public Function GetIdClientexPropietario(TipoDocPropietario As String, NroDocPropietario As Int64) As Int64
        Dim sql As New System.Text.StringBuilder("")
        Dim sqlDa As New SqlClient.SqlDataAdapter
        With sql
            .Length = 0
            .Append("SELECT IdCliente  FROM Clientes WHERE TipoDocCliente = @TipoDocCliente AND NroDocCliente = " & NroDocPropietario)
        End With

        Dim dtID As New DataTable()

        ComaSQL.Connection = BaseFinal
        ComaSQL.CommandText = sql.ToString
        ComaSQL.Parameters.Clear()
        ' Parameters are cleared before and after use, because ComaSQL is shared and another
        ' caller would otherwise inherit them.
        ComaSQL.Parameters.AddWithValue("@TipoDocCliente", If(TipoDocPropietario, ""))
        sqlDa.SelectCommand = ComaSQL
        ' If BaseFinal is closed, Fill opens it for the query and then returns it to its earlier
        ' state.
        sqlDa.Fill(dtID)
        ComaSQL.Parameters.Clear()

        Dim IdCliente As Int64 = 0

        If dtID.Rows.Count > 0 Then
            ' A NULL IdCliente converts to "" through DBNull.ToString, so this check returns 0 in
            ' that case instead of parsing.
            If Not String.IsNullOrEmpty(dtID.Rows(0).Item("IdCliente").ToString) Then
                IdCliente = Int64.Parse(dtID.Rows(0).Item("IdCliente").ToString)
            End If
        End If
        Return IdCliente
    End Function
    ''' <summary>
    ''' Works the same way as the client lookup, but against Proveedores. It has no empty-string
    ''' check, so a NULL IdProveedor would reach Int64.Parse as "" and throw FormatException.
    ''' </summary>
    Public Function GetIdProveedor(TipoDocProveedor As String, NroDocProveedor As Int64) As Int64
        Dim sql As New System.Text.StringBuilder("")
        Dim sqlDa As New SqlClient.SqlDataAdapter
        With sql
            .Length = 0
            .Append("SELECT IdProveedor  FROM Proveedores WHERE TipoDocProveedor = @TipoDocProveedor AND NroDocProveedor = " & NroDocProveedor)
        End With

        Dim dtID As New DataTable()

        ComaSQL.Connection = BaseFinal
        ComaSQL.CommandText = sql.ToString
        ComaSQL.Parameters.Clear()
        ComaSQL.Parameters.AddWithValue("@TipoDocProveedor", If(TipoDocProveedor, ""))
        sqlDa.SelectCommand = ComaSQL
        sqlDa.Fill(dtID)
        ComaSQL.Parameters.Clear()

        Dim IdProveedor As Int64 = 0

        If dtID.Rows.Count > 0 Then
            IdProveedor = Int64.Parse(dtID.Rows(0).Item("IdProveedor").ToString)
        End If
        Return IdProveedor
    End Function
    ''' <summary>
    ''' Returns the highest IdCliente in Clientes, or 0 when it has no clients.
    ''' </summary>
    Public Function GetCodigoMaximo() As Int64
        Dim sqlDa As New SqlClient.SqlDataAdapter
        Dim dtID As New DataTable()

        ComaSQL.Connection = BaseFinal
        ComaSQL.CommandText = "SELECT MAX(IdCliente) AS IdCliente FROM Clientes"
        sqlDa.SelectCommand = ComaSQL
        ' An aggregate query with no GROUP BY always returns exactly one row, so Rows(0) always
        ' exists here.
        sqlDa.Fill(dtID)

        ' MAX over an empty table gives a NULL.
        If IsDBNull(dtID.Rows(0).Item("IdCliente")) Then Return 0
        Return CLng(dtID.Rows(0).Item("IdCliente"))
    End Function
    ''' <summary>
    ''' Counts a table's rows by loading every row into a DataTable and returning Rows.Count, so the
    ''' cost grows with the table's size. The tabla argument is inserted into the SQL exactly as
    ''' given and must be a valid table name on BaseFinal.
    ''' </summary>
    Public Function GetCantidadRegistros(tabla As String) As Integer
        Dim sql As New System.Text.StringBuilder("")
        Dim sqlDa As New SqlClient.SqlDataAdapter
        With sql
            .Length = 0
            .Append("SELECT * FROM " & tabla)
        End With

        Dim dtID As New DataTable()

        ComaSQL.Connection = BaseFinal
        ComaSQL.CommandText = sql.ToString
        sqlDa.SelectCommand = ComaSQL
        sqlDa.Fill(dtID)

        Dim RegistrosDevueltos As Int64 = 0

        RegistrosDevueltos = dtID.Rows.Count

        Return RegistrosDevueltos
    End Function
End Class
