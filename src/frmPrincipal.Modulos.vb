' Copies table contents from the catalog named in txtBaseDestino, read through BaseDestino, into
' the database behind BaseFinal, one table at a time. Group routines call per-table migrators in a
' fixed order, and each migrator reads the whole source table and then, row by row, counts
' matching keys in BaseFinal to choose between a parameterized INSERT and UPDATE. All migrators
' share the form-level command ComaSQL, the lookup command Comma, Reader, blnExiste, the
' CancelarProceso flag and the progress controls. ComaSQL is pointed at BaseDestino for the read
' and then at BaseFinal for the writes, so every migrator must make that switch itself before
' using it. After each table, CargarTabla adds a row to the summary grid comparing source and
' target counts.
Imports System.Data.SqlClient
Imports System.Text
Imports System.Math

Partial Public Class frmPrincipal
    Inherits System.Windows.Forms.Form

#Region "Variables"

#End Region
#Region "Métodos"

#Region "Genericos"

    ''' <summary>
    ''' Looks up NombreProducto in Productos through BaseFinal and returns it, or an empty string
    ''' when no row matches or the name is empty. It reuses the shared ComaSQL, overwriting its
    ''' Connection and CommandText, so any caller that already prepared ComaSQL must set it up again
    ''' afterwards.
    ''' </summary>
    Public Function GetIdNombreProducto(ByVal IdProducto As String) As String
        Dim sql As New Text.StringBuilder("")
        Dim dap As New SqlDataAdapter
        Dim dtb As DataTable

        With sql
            .Length = 0
            .Append("SELECT NombreProducto ")
            .Append(" FROM Productos ")
            .Append("WHERE IdProducto = @IdProducto")
        End With

        dtb = New DataTable
        ComaSQL.Connection = BaseFinal
        ComaSQL.CommandText = sql.ToString
        ComaSQL.Parameters.Clear()
        ' A null IdProducto is sent as an empty string, so the parameter always carries a value
        ' instead of being treated as not supplied.
        ComaSQL.Parameters.AddWithValue("@IdProducto", If(IdProducto, String.Empty))
        dap.SelectCommand = ComaSQL
        dap.Fill(dtb)
        ComaSQL.Parameters.Clear()

        ' Defaults the result so that every path that finds no usable name returns an empty
        ' string.
        GetIdNombreProducto = String.Empty
        If dtb.Rows.Count > 0 Then
            ' A DBNull name turns into an empty string through ToString, so a null name takes the
            ' same path as a missing row.
            If Not String.IsNullOrEmpty(dtb.Rows(0).Item("NombreProducto").ToString) Then
                GetIdNombreProducto = dtb.Rows(0).Item("NombreProducto").ToString
            End If
        End If
    End Function

    ''' <summary>
    ''' Builds a text timestamp in the form yyyyMMdd HH:mm:ss, with every part zero-padded, so month
    ''' 3 becomes "03" and hour 9 becomes "09". When traerHoraReal is False, the time of fecha is
    ''' ignored and midnight " 00:00:00" is appended instead.
    ''' </summary>
    Protected Function ObtenerFecha(ByVal fecha As DateTime, ByVal traerHoraReal As Boolean) As String
        Dim sql As New Text.StringBuilder("")

        With sql
            .Append(fecha.Year.ToString("0000"))
            .Append(fecha.Month.ToString("00"))
            .Append(fecha.Day.ToString("00"))

            If traerHoraReal Then
                .Append(" ")
                ' DateTime.Hour runs from 0 to 23, so the time part is in 24-hour form.
                .Append(fecha.Hour.ToString("00"))
                .Append(":")
                .Append(fecha.Minute.ToString("00"))
                .Append(":")
                .Append(fecha.Second.ToString("00"))
            Else
                .Append(" 00:00:00")
            End If
        End With

        Return sql.ToString
    End Function

    ''' <summary>
    ''' Adds one summary row to _TablasAMigrar for a migrated table and rebinds dgvTablas to it. The
    ''' target count comes from GetCantidadRegistros(TablaDestino), so it is whatever that table
    ''' holds after the migration, not only the rows written in this run.
    ''' </summary>
    Public Sub CargarTabla(ByVal Tabla As String, ByVal TablaDestino As String, ByVal CantOrigen As Integer)
        Dim RowTablasAMigrar As DataRow = _TablasAMigrar.NewRow
        Dim iCantReg As Integer

        RowTablasAMigrar.Item("TablaOrigen") = Tabla
        RowTablasAMigrar.Item("CantRegOrigen") = CantOrigen

        iCantReg = GetCantidadRegistros(TablaDestino)

        RowTablasAMigrar.Item("CantRegMigrados") = iCantReg

        ' Distintas marks the direction of a mismatch. For example, CantOrigen 10 and iCantReg 8
        ' gives "-", CantOrigen 8 and iCantReg 10 gives "+", and equal counts give an empty
        ' string.
        If CantOrigen <> iCantReg Then
            RowTablasAMigrar.Item("Distintas") = IIf(CantOrigen > iCantReg, "-", "+")
        Else
            RowTablasAMigrar.Item("Distintas") = ""
        End If

        _TablasAMigrar.Rows.Add(RowTablasAMigrar)
        dgvTablas.DataSource = _TablasAMigrar
    End Sub
#End Region

#End Region

    ''' <summary>
    ''' Runs the general migrators in sequence, passing the same TablaActual by reference to each so
    ''' that any change one makes is seen by the next. Localidades comes before Visitantes, whose
    ''' rows carry IdLocalidad. An exception from any migrator, whether a cancellation or a "No"
    ''' answer to the error prompt, escapes this routine and skips all the calls after it.
    ''' </summary>
    Private Sub MigrarSQLGeneral(ByRef TablaActual As Int64)
        MigrarTablaLocalidades(TablaActual)

        MigrarTablaVisitantes(TablaActual)

        MigrarTablaAdicionalesLiquidacion(TablaActual)

        MigrarTablaAreasComunes(TablaActual)

        MigrarTablaTiposInmuebles(TablaActual)

        MigrarTablaSectores(TablaActual)

        MigrarTablaInmuebles(TablaActual)

        MigrarTablaTiposAccesos(TablaActual)

        MigrarTablaMarcasVehiculos(TablaActual)

        MigrarTablaPorterias(TablaActual)

        MigrarTablaPCs(TablaActual)

        MigrarTablaInmueblesAdicionales(TablaActual)

        MigrarTablaMotivosIngreso(TablaActual)

        MigrarTablaNovedadesEstados(TablaActual)

        MigrarTablaNovedades(TablaActual)

        MigrarTablaModelosVehiculos(TablaActual)

        MigrarTablaTareas(TablaActual)

        MigrarTablaCategoriasProveedores(TablaActual)

        MigrarTablaRubrosCompras(TablaActual)

        MigrarTablaCajas(TablaActual)

        MigrarTablaCajasUsuarios(TablaActual)

        MigrarTablaCuentasDeCajas(TablaActual)

        MigrarTablaProveedores(TablaActual)

        MigrarTablaPropietarios(TablaActual)

        MigrarTablaTiposComprobantes(TablaActual)

        MigrarTablaParametros(TablaActual)

    End Sub

    ''' <summary>
    ''' Sports-court reservations and infractions group, run in the listed order under the same
    ''' ByRef counter and the same stop-on-exception behaviour.
    ''' </summary>
    Private Sub MigrarSQLReservasInfracciones(ByRef TablaActual As Int64)
        MigrarTablaTiposCancha(TablaActual)

        MigrarTablaCanchas(TablaActual)

        MigrarTablaTiposInfracciones(TablaActual)

        MigrarTablaInfracciones(TablaActual)

        MigrarTablaTarifaCancha(TablaActual)

        MigrarTablaTurnoCancha(TablaActual)

    End Sub

    ''' <summary>
    ''' Contractor and document group. Personas and the document tables are migrated before
    ''' IngresosEgresos and the VisitasTrabajos tables.
    ''' </summary>
    Private Sub MigrarSQLContratistas(ByRef TablaActual As Int64)
        MigrarTablaTiposDocumentosControl(TablaActual)

        MigrarTablaTiposAccesosDocumentos(TablaActual)

        MigrarTablaPersonas(TablaActual)

        MigrarTablaDocumentosEmpresas(TablaActual)

        MigrarTablaDocumentosEmpresasPersonas(TablaActual)

        MigrarTablaIngresosEgresos(TablaActual)

        MigrarTablaVisitasTrabajos(TablaActual)

        MigrarTablaVisitasTrabajosPersonas(TablaActual)

    End Sub
    ''' <summary>
    ''' Several of these tables (AdicionalesLiquidacion, InmueblesAdicionales, Propietarios,
    ''' Inmuebles) are also in MigrarSQLGeneral. Because each migrator upserts by key, running both
    ''' groups updates rows again rather than inserting them twice, but it does add a second summary
    ''' row per repeated table.
    ''' </summary>
    Private Sub MigrarSQLExpensas(ByRef TablaActual As Int64)
        MigrarTablaAdicionalesLiquidacion(TablaActual)

        MigrarTablaInmueblesAdicionales(TablaActual)

        MigrarTablaPropietarios(TablaActual)

        MigrarTablaInmuebles(TablaActual)

        MigrarTablaInmueblesPropietarios(TablaActual)

        MigrarTablaRubrosConceptos(TablaActual)

        MigrarTablaConceptos(TablaActual)

        MigrarTablaLiquidaciones(TablaActual)

        MigrarTablaLiquidacionesDetalle(TablaActual)

        MigrarTablaExpensas(TablaActual)

        MigrarTablaExpensasAdicionales(TablaActual)

        MigrarTablaExpensasInfracciones(TablaActual)

    End Sub


    ''' <summary>
    ''' Vehiculos is migrated before Accesos and AccesosVisitantes.
    ''' </summary>
    Private Sub MigrarSQLAccesos(ByRef TablaActual As Int64)
        MigrarTablaVehiculos(TablaActual)

        MigrarTablaAccesos(TablaActual)

        MigrarTablaAccesosVisitantes(TablaActual)

    End Sub


    ''' <summary>
    ''' Banks and bank accounts are migrated before cash, cheques and the current-account payment
    ''' tables that follow them.
    ''' </summary>
    Private Sub MigrarSQLCtaCte(ByRef TablaActual As Int64)
        MigrarTablaBancos(TablaActual)

        MigrarTablaCuentasBancarias(TablaActual)

        MigrarTablaCajasDetalle(TablaActual)

        MigrarTablaCheques(TablaActual)

        MigrarTablaLibrosBancos(TablaActual)

        MigrarTablaCuentasCorrientesProp(TablaActual)

        MigrarTablaCtasCtesPropietariosPagos(TablaActual)

        MigrarTablaCtasCtesPropietariosCheques(TablaActual)

    End Sub

    ''' <summary>
    ''' Supplier current-account group, starting with fiscal periods and account movements and then
    ''' products before the tables that link to them.
    ''' </summary>
    Private Sub MigrarSQLCtaCteProv(ByRef TablaActual As Int64)
        MigrarTablaPeriodosFiscales(TablaActual)

        MigrarTablaCuentasMovimientos(TablaActual)

        MigrarTablaRubros(TablaActual)

        MigrarTablaProductos(TablaActual)

        MigrarTablaProductosSucursales(TablaActual)

        MigrarTablaProductosConceptos(TablaActual)

        MigrarTablaCuentasMovimientosConceptos(TablaActual)

        MigrarTablaCuentasMovimientosLiquidaciones(TablaActual)

        MigrarTablaCuentasCorrientesProv(TablaActual)

        MigrarTablaCuentasCorrientesProvPagos(TablaActual)

        MigrarTablaCuentasCorrientesProvCheques(TablaActual)

    End Sub

    ''' <summary>
    ''' Security group. Users, functions and roles come first, then the linking tables
    ''' RolesFunciones, UsuariosRoles and UsuariosAccesos.
    ''' </summary>
    Private Sub MigrarSQLSeguridad(ByRef TablaActual As Int64)
        MigrarTablaUsuarios(TablaActual)

        MigrarTablaUsuariosClaves(TablaActual)

        MigrarTablaFunciones(TablaActual)

        MigrarTablaRoles(TablaActual)

        MigrarTablaRolesFunciones(TablaActual)

        MigrarTablaUsuariosRoles(TablaActual)

        MigrarTablaUsuariosAccesos(TablaActual)

    End Sub

    ''' <summary>
    ''' Proveedores is also migrated in MigrarSQLGeneral, so running both groups updates the same
    ''' rows a second time.
    ''' </summary>
    Private Sub MigrarSQLProv(ByRef TablaActual As Int64)
        MigrarTablaProveedores(TablaActual)

    End Sub

#Region "Migración Sql Server"

    ''' <summary>
    ''' Upserts every row of Localidades, keyed by IdLocalidad, from the source catalog into
    ''' BaseFinal.
    ''' </summary>
    Public Sub MigrarTablaLocalidades(ByRef TablaActual As Int64)
        IndicadorMigracionSQLServer(TablaActual)
        ' The label holds the three-part source name (catalog.dbo.table), and the SELECT below is
        ' built from this label text, so changing the label changes what is read.
        lblTablaActual.Text = txtBaseDestino.Text & ".dbo.Localidades"
        lblTablaDestino.Text = "Localidades"

        Dim sql As New Text.StringBuilder("")
        Dim dap As New SqlDataAdapter
        Dim dtb As DataTable
        Dim i, cantidad As Long

        Dim sSql As String = "SELECT * FROM " & lblTablaActual.Text

        dtb = Nothing
        dtb = New DataTable
        ' The read goes through BaseDestino. The whole table is loaded into memory before any
        ' write starts.
        ComaSQL.Connection = BaseDestino
        ComaSQL.CommandText = sSql
        dap.SelectCommand = ComaSQL
        dap.Fill(dtb)
        ' Lets pending window messages run so the form repaints after the potentially long Fill.
        Application.DoEvents()

        cantidad = dtb.Rows.Count
        ' From here on, every ComaSQL execution writes to BaseFinal. The next migrator switches
        ' the connection back for its own read.
        ComaSQL.Connection = BaseFinal

        ' The loop is 1-based while rows are 0-based, hence i - 1 throughout. An empty table gives
        ' cantidad 0, so the loop body and the percentage division never run.
        For i = 1 To cantidad
            ' Checked once per row. The thrown exception leaves this migrator and, through the
            ' group routine, every later one.
            If CancelarProceso = True Then
                Throw New Exception("Proceso Cancelado por el Usuario")
            End If
            ' "/" is floating division here. For example, row 3 of 8 gives 37.5, Int makes it 37,
            ' and the last row always gives 100.
            prgRegistros.Value = Int((i / cantidad) * 100)
            lblAvanceRegistros.Text = i.ToString & " / " & cantidad
            Application.DoEvents()

            ' The existence check uses its own command on BaseFinal, so ComaSQL's text and
            ' parameters are not disturbed.
            Comma = New SqlCommand("SELECT count(*) FROM Localidades Where IdLocalidad = @IdLocalidad", BaseFinal)
            Comma.Parameters.AddWithValue("@IdLocalidad", dtb.Rows(i - 1).Item("IdLocalidad"))
            Reader = Comma.ExecuteReader
            Reader.Read()

            ' Only a count of exactly 1 selects UPDATE. A count of 0, or any count above 1,
            ' selects the INSERT branch.
            blnExiste = (Reader.GetValue(0) = 1)
            ' The reader must be closed before ComaSQL runs on the same BaseFinal connection,
            ' since a SqlConnection without multiple active result sets allows only one open
            ' reader at a time.
            Reader.Close()
            Reader = Nothing
            Comma = Nothing
            ' Parameters are rebuilt for every row. @IdProvincia is added only when the value is
            ' present, and in that same case the SQL text refers to it; otherwise the text writes
            ' a literal null, so the text never names a parameter that was not added.
            ComaSQL.Parameters.Clear()
            ComaSQL.Parameters.AddWithValue("@IdLocalidad", dtb.Rows(i - 1).Item("IdLocalidad"))
            ' ToString turns a DBNull name into an empty string, so a null NombreLocalidad is
            ' stored as an empty string rather than NULL.
            ComaSQL.Parameters.AddWithValue("@NombreLocalidad", dtb.Rows(i - 1).Item("NombreLocalidad").ToString)
            If Not dtb.Rows(i - 1).Item("IdProvincia") Is DBNull.Value Then
                ComaSQL.Parameters.AddWithValue("@IdProvincia", dtb.Rows(i - 1).Item("IdProvincia").ToString)
            End If
            If Not blnExiste Then
                With sql
                    .Length = 0
                    .Append("INSERT INTO  ")
                    .Append("Localidades  ")
                    .Append("(IdLocalidad, ")
                    .Append("IdProvincia, ")
                    .Append("NombreLocalidad)  ")
                    .Append("VALUES(")
                    .Append("@IdLocalidad, ")

                    If dtb.Rows(i - 1).Item("IdProvincia") Is DBNull.Value Then
                        .Append("null, ")
                    Else
                        .Append("@IdProvincia, ")
                    End If

                    .Append("@NombreLocalidad) ")
                End With
            Else
                ' The UPDATE sets only IdProvincia and NombreLocalidad and never changes the key
                ' it matches on.
                With sql
                    .Length = 0
                    .Append(" UPDATE  ")
                    .Append("Localidades  ")
                    .Append("SET  ")
                    If dtb.Rows(i - 1).Item("IdProvincia") Is DBNull.Value Then
                        .Append("IdProvincia = null, ")
                    Else
                        .Append("IdProvincia = @IdProvincia, ")
                    End If
                    .Append("NombreLocalidad = @NombreLocalidad ")
                    .Append("WHERE ")
                    .Append("idLocalidad = @IdLocalidad")
                End With

            End If

            sSql = sql.ToString
            ' CommandType is reset on every row because ComaSQL is shared and may have been set
            ' differently by other code.
            ComaSQL.CommandType = CommandType.Text
            ComaSQL.CommandText = sSql
            Try
                ComaSQL.ExecuteNonQuery()
            Catch ex As Exception
                If MessageBox.Show("Problemas " & lblTablaActual.Text & ": " & ex.Message & vbCr & sSql & vbCr & vbCr & " ¿ Continua ?", Me.Text, MessageBoxButtons.YesNo, _
                    MessageBoxIcon.Question, MessageBoxDefaultButton.Button1) = Windows.Forms.DialogResult.No Then
                    Throw New Exception(ex.Message)
                End If
            End Try
        Next i
        ' Leaves ComaSQL without this table's parameters for whoever uses it next.
        ComaSQL.Parameters.Clear()

        ' The source count compared here is the number of rows read, including any rows skipped
        ' after an error.
        CargarTabla("Localidades", lblTablaDestino.Text, dtb.Rows.Count)

    End Sub

    ''' <summary>
    ''' Upserts Visitantes into BaseFinal, keyed by the pair TipoDocVisitante and NroDocVisitante
    ''' instead of a single id.
    ''' </summary>
    Public Sub MigrarTablaVisitantes(ByRef TablaActual As Int64)
        IndicadorMigracionSQLServer(TablaActual)
        lblTablaActual.Text = txtBaseDestino.Text & ".dbo.Visitantes"
        lblTablaDestino.Text = "Visitantes"

        Dim sql As New Text.StringBuilder("")
        Dim dap As New SqlDataAdapter
        Dim dtb As DataTable
        Dim i, cantidad As Long

        Dim sSql As String = "SELECT * FROM " & lblTablaActual.Text

        dtb = Nothing
        dtb = New DataTable
        ComaSQL.Connection = BaseDestino
        ComaSQL.CommandText = sSql
        dap.SelectCommand = ComaSQL
        dap.Fill(dtb)
        Application.DoEvents()

        cantidad = dtb.Rows.Count
        ComaSQL.Connection = BaseFinal

        For i = 1 To cantidad
            If CancelarProceso = True Then
                Throw New Exception("Proceso Cancelado por el Usuario")
            End If
            prgRegistros.Value = Int((i / cantidad) * 100)
            lblAvanceRegistros.Text = i.ToString & " / " & cantidad
            Application.DoEvents()

            Comma = New SqlCommand("SELECT count(*) FROM Visitantes Where TipoDocVisitante = @TipoDocVisitante AND NroDocVisitante = @NroDocVisitante", BaseFinal)
            ' TipoDocVisitante is compared as text, while NroDocVisitante is passed with its
            ' original type.
            Comma.Parameters.AddWithValue("@TipoDocVisitante", dtb.Rows(i - 1).Item("TipoDocVisitante").ToString)
            Comma.Parameters.AddWithValue("@NroDocVisitante", dtb.Rows(i - 1).Item("NroDocVisitante"))
            Reader = Comma.ExecuteReader
            Reader.Read()

            blnExiste = (Reader.GetValue(0) = 1)
            Reader.Close()
            Reader = Nothing
            Comma = Nothing
            ComaSQL.Parameters.Clear()
            ComaSQL.Parameters.AddWithValue("@TipoDocVisitante", dtb.Rows(i - 1).Item("TipoDocVisitante").ToString)
            ComaSQL.Parameters.AddWithValue("@NroDocVisitante", dtb.Rows(i - 1).Item("NroDocVisitante"))
            ' Commas are removed from the visitor name before writing, so "A, B" is stored as "A
            ' B".
            ComaSQL.Parameters.AddWithValue("@NombreVisitante", dtb.Rows(i - 1).Item("NombreVisitante").ToString.Replace(",", ""))
            ComaSQL.Parameters.AddWithValue("@Direccion", dtb.Rows(i - 1).Item("Direccion").ToString)
            ComaSQL.Parameters.AddWithValue("@Telefono", dtb.Rows(i - 1).Item("Telefono").ToString)
            ComaSQL.Parameters.AddWithValue("@Celular", dtb.Rows(i - 1).Item("Celular").ToString)
            ComaSQL.Parameters.AddWithValue("@CorreoElectronico", dtb.Rows(i - 1).Item("CorreoElectronico").ToString)
            ' A DBNull date is passed as DBNull.Value and therefore written as NULL, unlike the
            ' text columns, which become empty strings through ToString.
            ComaSQL.Parameters.AddWithValue("@FechaNacimiento", dtb.Rows(i - 1).Item("FechaNacimiento"))
            ComaSQL.Parameters.AddWithValue("@FechaAlta", dtb.Rows(i - 1).Item("FechaAlta"))
            ComaSQL.Parameters.AddWithValue("@Observacion", dtb.Rows(i - 1).Item("Observacion").ToString)
            ComaSQL.Parameters.AddWithValue("@Activo", dtb.Rows(i - 1).Item("Activo").ToString)
            ' Testing ToString for emptiness treats both DBNull and an empty value as "no
            ' locality". That same test decides below whether the SQL uses a literal null or
            ' @IdLocalidad.
            If Not String.IsNullOrEmpty(dtb.Rows(i - 1).Item("IdLocalidad").ToString) Then
                ComaSQL.Parameters.AddWithValue("@IdLocalidad", dtb.Rows(i - 1).Item("IdLocalidad"))
            End If
            If Not blnExiste Then
                With sql
                    .Length = 0
                    .AppendLine("INSERT INTO Visitantes")
                    .AppendLine("   (TipoDocVisitante")
                    .AppendLine("   ,NroDocVisitante")
                    .AppendLine("   ,NombreVisitante")
                    .AppendLine("   ,Direccion")
                    .AppendLine("   ,IdLocalidad")
                    .AppendLine("   ,Telefono")
                    .AppendLine("   ,Celular")
                    .AppendLine("   ,CorreoElectronico")
                    .AppendLine("   ,FechaNacimiento")
                    .AppendLine("   ,FechaAlta")
                    .AppendLine("   ,Observacion")
                    .AppendLine("   ,Activo")
                    .AppendLine(" ) VALUES ( ")
                    .AppendLine("   @TipoDocVisitante")
                    .AppendLine("   ,@NroDocVisitante")
                    .AppendLine("   ,@NombreVisitante")
                    .AppendLine("   ,@Direccion")
                    If String.IsNullOrEmpty(dtb.Rows(i - 1).Item("IdLocalidad").ToString) Then
                        .AppendLine("   ,null")
                    Else
                        .AppendLine("   ,@IdLocalidad")
                    End If
                    .AppendLine("   ,@Telefono")
                    .AppendLine("   ,@Celular")
                    .AppendLine("   ,@CorreoElectronico")
                    .AppendLine("   ,@FechaNacimiento")
                    .AppendLine("   ,@FechaAlta")
                    .AppendLine("   ,@Observacion")
                    ' Append followed by AppendLine(")") only affects line layout. The value list
                    ' stays in the same order as the column list above it.
                    .Append(" ,@Activo")
                    .AppendLine(")")

                End With
            Else
                With sql
                    .Length = 0
                    ' The two document columns form the key, so the UPDATE leaves them unchanged
                    ' and uses them only in WHERE.
                    .AppendLine("UPDATE Visitantes SET ")
                    .AppendLine("   NombreVisitante = @NombreVisitante")
                    .AppendLine("   ,Direccion = @Direccion")
                    If String.IsNullOrEmpty(dtb.Rows(i - 1).Item("IdLocalidad").ToString) Then
                        .AppendLine("   ,IdLocalidad = null")
                    Else
                        .AppendLine("   ,IdLocalidad = @IdLocalidad")
                    End If
                    .AppendLine("   ,Telefono = @Telefono")
                    .AppendLine("   ,Celular = @Celular")
                    .AppendLine("   ,CorreoElectronico = @CorreoElectronico")
                    .AppendLine("   ,FechaNacimiento = @FechaNacimiento")
                    .AppendLine("   ,FechaAlta = @FechaAlta")
                    .AppendLine("   ,Observacion = @Observacion")
                    .AppendLine("   ,Activo = @Activo")
                    .AppendLine(" WHERE TipoDocVisitante = @TipoDocVisitante")
                    .AppendLine("   AND NroDocVisitante = @NroDocVisitante")
                End With
            End If

            sSql = sql.ToString
            ComaSQL.CommandType = CommandType.Text
            ComaSQL.CommandText = sSql
            Try
                ComaSQL.ExecuteNonQuery()
            Catch ex As Exception
                If MessageBox.Show("Problemas " & lblTablaActual.Text & ": " & ex.Message & vbCr & sSql & vbCr & vbCr & " ¿ Continua ?", Me.Text, MessageBoxButtons.YesNo, _
                    MessageBoxIcon.Question, MessageBoxDefaultButton.Button1) = Windows.Forms.DialogResult.No Then
                    Throw New Exception(ex.Message)
                End If
            End Try
        Next i
        ComaSQL.Parameters.Clear()

        CargarTabla("Visitantes", lblTablaDestino.Text, dtb.Rows.Count)

    End Sub

#Region "CtaCte"

    ''' <summary>
    ''' Upserts AdicionalesLiquidacion into BaseFinal, keyed by IdAdicional. CantidadMeses and
    ''' cantidadCuotas are optional and handled the same way as the nullable columns in the other
    ''' migrators.
    ''' </summary>
    Public Sub MigrarTablaAdicionalesLiquidacion(ByRef TablaActual As Int64)
        IndicadorMigracionSQLServer(TablaActual)
        lblTablaActual.Text = txtBaseDestino.Text & ".dbo.AdicionalesLiquidacion"
        lblTablaDestino.Text = "AdicionalesLiquidacion"

        Dim sql As New Text.StringBuilder("")
        Dim dap As New SqlDataAdapter
        Dim dtb As DataTable
        Dim i, cantidad As Long

        Dim sSql As String = "SELECT * FROM " & lblTablaActual.Text

        dtb = Nothing
        dtb = New DataTable
        ComaSQL.Connection = BaseDestino
        ComaSQL.CommandText = sSql
        dap.SelectCommand = ComaSQL
        dap.Fill(dtb)
        Application.DoEvents()

        cantidad = dtb.Rows.Count
        ComaSQL.Connection = BaseFinal

        For i = 1 To cantidad
            If CancelarProceso = True Then
                Throw New Exception("Proceso Cancelado por el Usuario")
            End If
            prgRegistros.Value = Int((i / cantidad) * 100)
            lblAvanceRegistros.Text = i.ToString & " / " & cantidad
            Application.DoEvents()

            Comma = New SqlCommand("SELECT count(*) FROM AdicionalesLiquidacion Where IdAdicional = @IdAdicional", BaseFinal)
            Comma.Parameters.AddWithValue("@IdAdicional", dtb.Rows(i - 1).Item("IdAdicional"))
            Reader = Comma.ExecuteReader
            Reader.Read()

            blnExiste = (Reader.GetValue(0) = 1)
            Reader.Close()
            Reader = Nothing
            Comma = Nothing
            ComaSQL.Parameters.Clear()
            ComaSQL.Parameters.AddWithValue("@IdAdicional", dtb.Rows(i - 1).Item("IdAdicional"))
            ComaSQL.Parameters.AddWithValue("@NombreAdicional", dtb.Rows(i - 1).Item("NombreAdicional").ToString)
            ComaSQL.Parameters.AddWithValue("@Monto", dtb.Rows(i - 1).Item("Monto"))
            ComaSQL.Parameters.AddWithValue("@Activo", dtb.Rows(i - 1).Item("Activo").ToString)
            ComaSQL.Parameters.AddWithValue("@ImprimeVoucher", dtb.Rows(i - 1).Item("ImprimeVoucher").ToString)
            ComaSQL.Parameters.AddWithValue("@ModificaImporte", dtb.Rows(i - 1).Item("ModificaImporte").ToString)
            ' The optional parameters are added only when the source value converts to non-empty
            ' text, which matches the checks used when the SQL text is built.
            If Not String.IsNullOrEmpty(dtb.Rows(i - 1).Item("CantidadMeses").ToString) Then
                ComaSQL.Parameters.AddWithValue("@CantidadMeses", dtb.Rows(i - 1).Item("CantidadMeses"))
            End If
            If Not String.IsNullOrEmpty(dtb.Rows(i - 1).Item("cantidadCuotas").ToString) Then
                ComaSQL.Parameters.AddWithValue("@CantidadCuotas", dtb.Rows(i - 1).Item("cantidadCuotas"))
            End If
            If Not blnExiste Then
                With sql
                    .Length = 0
                    .AppendLine("INSERT INTO AdicionalesLiquidacion ")
                    .AppendLine("  (IdAdicional")
                    .AppendLine("  ,NombreAdicional")
                    .AppendLine("  ,Monto")
                    .AppendLine("  ,Activo")
                    .AppendLine("  ,ImprimeVoucher")
                    .AppendLine("  ,CantidadMeses")
                    .AppendLine("  ,ModificaImporte")
                    .AppendLine("  ,cantidadCuotas")
                    ' cuotaActual is never read from the source row. On INSERT it becomes 0 when a
                    ' number of installments exists and NULL otherwise.
                    .AppendLine("  ,cuotaActual")
                    .AppendLine(") VALUES (")
                    .AppendLine("@IdAdicional, ")
                    .AppendLine("@NombreAdicional, ")
                    .AppendLine("@Monto")
                    ' These pieces are appended without line breaks. The leading commas keep the
                    ' value list valid whatever the branches below choose.
                    .Append(" ,@Activo")
                    .Append(" ,@ImprimeVoucher")
                    If Not String.IsNullOrEmpty(dtb.Rows(i - 1).Item("CantidadMeses").ToString) Then
                        .AppendLine(" ,@CantidadMeses")
                    Else
                        .AppendLine(" , NULL")
                    End If
                    .Append(" ,@ModificaImporte")

                    ' Two values are written here, one for cantidadCuotas and one for cuotaActual,
                    ' so the value list stays aligned with the nine columns above it.
                    If Not String.IsNullOrEmpty(dtb.Rows(i - 1).Item("cantidadCuotas").ToString) Then
                        .AppendLine(" ,@CantidadCuotas")
                        .AppendLine(" ,0")
                    Else
                        .AppendLine(" , NULL")
                        .AppendLine(" , NULL")
                    End If
                    .AppendLine(") ")
                End With
            Else
                With sql
                    .Length = 0
                    .AppendLine("UPDATE AdicionalesLiquidacion SET ")
                    .AppendLine("   NombreAdicional = @NombreAdicional")
                    .AppendLine("  ,Monto = @Monto")
                    .AppendLine("  ,Activo = @Activo")
                    .AppendLine("  ,ImprimeVoucher = @ImprimeVoucher")
                    If Not String.IsNullOrEmpty(dtb.Rows(i - 1).Item("CantidadMeses").ToString) Then
                        .AppendLine("  ,CantidadMeses = @CantidadMeses")
                    Else
                        .AppendLine(" ,CantidadMeses = NULL")
                    End If
                    .AppendLine("  ,ModificaImporte = @ModificaImporte")
                    ' On UPDATE, CuotaActual is set to the installment count, not to 0. For
                    ' example, with cantidadCuotas 12 a new row gets CuotaActual 0, while an
                    ' existing row gets CuotaActual 12.
                    If Not String.IsNullOrEmpty(dtb.Rows(i - 1).Item("cantidadCuotas").ToString) Then
                        .AppendLine("  ,CantidadCuotas = @CantidadCuotas")
                        .AppendLine("  ,CuotaActual = @CantidadCuotas")
                    Else
                        ' With no installment count, both columns are cleared to NULL together.
                        .AppendLine(" ,CantidadCuotas = NULL")
                        .AppendLine(" ,CuotaActual = NULL")
                    End If
                    .AppendLine(" WHERE IdAdicional = @IdAdicional")
                End With
            End If

            sSql = sql.ToString
            ComaSQL.CommandType = CommandType.Text
            ComaSQL.CommandText = sSql
            Try
                ComaSQL.ExecuteNonQuery()
            Catch ex As Exception
                If MessageBox.Show("Problemas " & lblTablaActual.Text & ": " & ex.Message & vbCr & sSql & vbCr & vbCr & " ¿ Continua ?", Me.Text, MessageBoxButtons.YesNo, _
                    MessageBoxIcon.Question, MessageBoxDefaultButton.Button1) = Windows.Forms.DialogResult.No Then
                    Throw New Exception(ex.Message)
                End If
            End Try
        Next i
        ComaSQL.Parameters.Clear()

        ' Records the source row count against what GetCantidadRegistros reports for
        ' AdicionalesLiquidacion after the run.
        CargarTabla("AdicionalesLiquidacion", lblTablaDestino.Text, dtb.Rows.Count)

    End Sub

#End Region


#End Region


End Class
