Imports System.Data.SqlClient
Imports System.Text

Partial Public Class frmPrincipal
    Inherits System.Windows.Forms.Form

#Region "Tablas con la misma estructura en origen y destino"

    ''' <summary>
    ''' Copies a source table into the destination table of the same name and columns. A row whose
    ''' key (the Claves columns) exists exactly once is updated in its other columns, and any other
    ''' row is inserted with all its columns. A table made only of key columns is only inserted.
    ''' </summary>
    Public Sub MigrarTablaComun(ByRef TablaActual As Int64, ByVal Tabla As String, ByVal ParamArray Claves() As String)
        ' TablaActual is passed by reference, so whatever IndicadorMigracionSQLServer does to it
        ' reaches the caller, which hands the same variable on to each table in turn.
        IndicadorMigracionSQLServer(TablaActual)
        ' The source is read by a three-part name: the catalog typed in txtBaseDestino, then dbo,
        ' then the table. The label holds that name for the SELECT and also for the error prompt.
        lblTablaActual.Text = txtBaseDestino.Text & ".dbo." & Tabla
        lblTablaDestino.Text = Tabla

        Dim sql As New Text.StringBuilder("")
        Dim dap As New SqlDataAdapter
        Dim dtb As DataTable
        Dim i, cantidad As Long

        ' The label was filled just above. Setting it after this line would make the query read
        ' the previous table's name.
        Dim sSql As String = "SELECT * FROM " & lblTablaActual.Text

        dtb = New DataTable
        ' ComaSQL is a shared command. It reads the source through BaseDestino, is switched to
        ' BaseFinal for every write, and keeps its parameter list between uses, which is why that
        ' list is cleared per row and again at the end.
        ComaSQL.Connection = BaseDestino
        ComaSQL.CommandText = sSql
        dap.SelectCommand = ComaSQL
        dap.Fill(dtb)
        ' Lets the form repaint and handle pending input after a possibly long fill, before the
        ' row loop starts.
        Application.DoEvents()

        cantidad = dtb.Rows.Count
        ' From here on every command, the existence count included, runs against BaseFinal.
        ComaSQL.Connection = BaseFinal

        ' The column lists come from the filled table, so each table only names its key.
        Dim sClave As String = ""
        Dim sColumnas As String = ""
        Dim sValores As String = ""
        Dim sSet As String = ""
        ' Example: columns IdRol, IdFuncion and Nombre with keys IdRol and IdFuncion give
        ' sColumnas "IdRol, IdFuncion, Nombre", sValores "@IdRol, @IdFuncion, @Nombre" and sSet
        ' "Nombre = @Nombre". Array.IndexOf compares case-sensitively, so a key spelled in another
        ' case than its column also lands in sSet.
        For Each Columna As DataColumn In dtb.Columns
            sColumnas &= IIf(sColumnas = "", "", ", ") & Columna.ColumnName
            sValores &= IIf(sValores = "", "@", ", @") & Columna.ColumnName
            If Array.IndexOf(Claves, Columna.ColumnName) < 0 Then
                sSet &= IIf(sSet = "", "", ", ") & Columna.ColumnName & " = @" & Columna.ColumnName
            End If
        Next
        ' For the same keys this gives "IdRol = @IdRol AND IdFuncion = @IdFuncion". That one text
        ' serves as the WHERE of both the existence count and the UPDATE, so at least one key must
        ' be passed.
        For Each Clave As String In Claves
            sClave &= IIf(sClave = "", "", " AND ") & Clave & " = @" & Clave
        Next

        ' The counter is 1-based and the loop reads row i - 1. With zero rows the loop never runs,
        ' so the progress division never sees a zero count.
        For i = 1 To cantidad
            ' Checked once per row before anything is written for it. A cancel therefore keeps the
            ' rows already written and stops with an exception that reaches the caller.
            If CancelarProceso = True Then
                Throw New Exception("Proceso Cancelado por el Usuario")
            End If
            ' Percent done, truncated by Int: row 3 of 8 gives Int(37.5) = 37, and the last row
            ' gives 100.
            prgRegistros.Value = Int((i / cantidad) * 100)
            lblAvanceRegistros.Text = i.ToString & " / " & cantidad
            Application.DoEvents()

            ' The count runs on its own command, Comma, so the parameters being built on ComaSQL
            ' are not disturbed. Both commands name the key parameters @ plus the column name.
            Comma = New SqlCommand("SELECT count(*) FROM " & Tabla & " Where " & sClave, BaseFinal)
            For Each Clave As String In Claves
                ' Each key must be a column of the source table, or Item throws outside the Try
                ' and ends this table's migration.
                Comma.Parameters.AddWithValue("@" & Clave, dtb.Rows(i - 1).Item(Clave))
            Next
            Reader = Comma.ExecuteReader
            Reader.Read()

            blnExiste = (Reader.GetValue(0) = 1)
            ' The reader must be closed before ComaSQL executes on the same connection. Without
            ' multiple active result sets, SqlClient refuses a second command while a reader is
            ' open.
            Reader.Close()
            Reader = Nothing
            Comma = Nothing
            ' The list is rebuilt for each row with every column, so it fits both statement
            ' shapes: the INSERT uses all of them, and the UPDATE uses the keys in WHERE and the
            ' rest in SET.
            ComaSQL.Parameters.Clear()
            For Each Columna As DataColumn In dtb.Columns
                ComaSQL.Parameters.AddWithValue("@" & Columna.ColumnName, dtb.Rows(i - 1).Item(Columna))
            Next

            ' Reset so the previous row's statement is not reused. When the row exists and sSet is
            ' empty, the text stays empty and the execute below is skipped.
            sql.Length = 0
            If Not blnExiste Then
                sql.Append("INSERT INTO " & Tabla & " (" & sColumnas & ") VALUES (" & sValores & ")")
            ElseIf sSet <> "" Then
                sql.Append("UPDATE " & Tabla & " SET " & sSet & " WHERE " & sClave)
            End If

            sSql = sql.ToString
            ComaSQL.CommandType = CommandType.Text
            ComaSQL.CommandText = sSql
            ' A failed statement asks the operator what to do. Yes moves on to the next row. No
            ' throws a new exception carrying only the message, which leaves the loop and skips
            ' CargarTabla.
            Try
                If sSql <> "" Then ComaSQL.ExecuteNonQuery()
            Catch ex As Exception
                If MessageBox.Show("Problemas " & lblTablaActual.Text & ": " & ex.Message & vbCr & sSql & vbCr & vbCr & " ¿ Continua ?", Me.Text, MessageBoxButtons.YesNo, _
                    MessageBoxIcon.Question, MessageBoxDefaultButton.Button1) = Windows.Forms.DialogResult.No Then
                    Throw New Exception(ex.Message)
                End If
            End Try
        Next i
        ' Leaves the shared command without this table's parameters for whichever method uses
        ' ComaSQL next.
        ComaSQL.Parameters.Clear()

        ' Receives the number of source rows read, not the number written, skipped or failed.
        CargarTabla(Tabla, lblTablaDestino.Text, dtb.Rows.Count)

    End Sub

    ''' <summary>
    ''' Personas and then their fingerprints, which the module counts as a table of its own.
    ''' </summary>
    Public Sub MigrarTablaPersonas(ByRef TablaActual As Int64)
        ' Personas is keyed by the document type and number pair, the same pair that begins the
        ' PersonasHuellas key. Both calls share the caller's TablaActual variable.
        MigrarTablaComun(TablaActual, "Personas", "TipoDocPersona", "NroDocPersona")

        MigrarTablaPersonasHuellas(TablaActual)
    End Sub

    Public Sub MigrarTablaUsuarios(ByRef TablaActual As Int64)
        MigrarTablaComun(TablaActual, "Usuarios", "IdUsuario")
    End Sub

    ''' <summary>
    ''' Keyed by IdUsuario alone. A user with exactly one destination row gets it updated from each
    ''' source row in turn, so the last source row wins; a user with two or more rows gets a new row
    ''' inserted.
    ''' </summary>
    Public Sub MigrarTablaUsuariosClaves(ByRef TablaActual As Int64)
        MigrarTablaComun(TablaActual, "UsuariosClaves", "IdUsuario")
    End Sub

    Public Sub MigrarTablaFunciones(ByRef TablaActual As Int64)
        MigrarTablaComun(TablaActual, "Funciones", "IdFuncion")
    End Sub

    Public Sub MigrarTablaRoles(ByRef TablaActual As Int64)
        MigrarTablaComun(TablaActual, "Roles", "IdRol")
    End Sub

    Public Sub MigrarTablaRolesFunciones(ByRef TablaActual As Int64)
        MigrarTablaComun(TablaActual, "RolesFunciones", "IdRol", "IdFuncion")
    End Sub

    Public Sub MigrarTablaUsuariosRoles(ByRef TablaActual As Int64)
        MigrarTablaComun(TablaActual, "UsuariosRoles", "IdUsuario", "IdRol")
    End Sub

    Public Sub MigrarTablaUsuariosAccesos(ByRef TablaActual As Int64)
        ' FechaAccess is part of the key, so accesses are told apart by their date value. Two
        ' source rows with the same user and date end in one updated row.
        MigrarTablaComun(TablaActual, "UsuariosAccesos", "IdUsuario", "FechaAcceso")
    End Sub

    Public Sub MigrarTablaAreasComunes(ByRef TablaActual As Int64)
        MigrarTablaComun(TablaActual, "AreasComunes", "IdAreaComun")
    End Sub

    Public Sub MigrarTablaTiposInmuebles(ByRef TablaActual As Int64)
        MigrarTablaComun(TablaActual, "TiposInmuebles", "IdTipoInmueble")
    End Sub

    Public Sub MigrarTablaSectores(ByRef TablaActual As Int64)
        MigrarTablaComun(TablaActual, "Sectores", "IdSector")
    End Sub

    Public Sub MigrarTablaInmuebles(ByRef TablaActual As Int64)
        MigrarTablaComun(TablaActual, "Inmuebles", "IdInmueble")
    End Sub

    Public Sub MigrarTablaTiposAccesos(ByRef TablaActual As Int64)
        MigrarTablaComun(TablaActual, "TiposAccesos", "IdTipoAcceso")
    End Sub

    Public Sub MigrarTablaMarcasVehiculos(ByRef TablaActual As Int64)
        MigrarTablaComun(TablaActual, "MarcasVehiculos", "IdMarca")
    End Sub

    Public Sub MigrarTablaPorterias(ByRef TablaActual As Int64)
        MigrarTablaComun(TablaActual, "Porterias", "IdPorteria")
    End Sub

    Public Sub MigrarTablaPCs(ByRef TablaActual As Int64)
        MigrarTablaComun(TablaActual, "PCs", "IdPC")
    End Sub

    Public Sub MigrarTablaInmueblesAdicionales(ByRef TablaActual As Int64)
        MigrarTablaComun(TablaActual, "InmueblesAdicionales", "IdInmueble", "IdAdicional")
    End Sub

    Public Sub MigrarTablaMotivosIngreso(ByRef TablaActual As Int64)
        MigrarTablaComun(TablaActual, "MotivosIngreso", "IdMotivoIngreso")
    End Sub

    Public Sub MigrarTablaNovedadesEstados(ByRef TablaActual As Int64)
        MigrarTablaComun(TablaActual, "NovedadesEstados", "IdNovedadEstado")
    End Sub

    Public Sub MigrarTablaNovedades(ByRef TablaActual As Int64)
        MigrarTablaComun(TablaActual, "Novedades", "IdNovedad")
    End Sub

    Public Sub MigrarTablaModelosVehiculos(ByRef TablaActual As Int64)
        MigrarTablaComun(TablaActual, "ModelosVehiculos", "IdMarca", "IdModelo")
    End Sub

    Public Sub MigrarTablaTareas(ByRef TablaActual As Int64)
        MigrarTablaComun(TablaActual, "Tareas", "IdTarea")
    End Sub

    Public Sub MigrarTablaCategoriasProveedores(ByRef TablaActual As Int64)
        MigrarTablaComun(TablaActual, "CategoriasProveedores", "IdCategoriaProveedor")
    End Sub

    Public Sub MigrarTablaRubrosCompras(ByRef TablaActual As Int64)
        MigrarTablaComun(TablaActual, "RubrosCompras", "IdRubroCompra")
    End Sub

    Public Sub MigrarTablaCajas(ByRef TablaActual As Int64)
        ' A cash register row is matched only when branch, register and NumeroPlanilla all agree.
        MigrarTablaComun(TablaActual, "Cajas", "IdSucursal", "IdCaja", "NumeroPlanilla")
    End Sub

    Public Sub MigrarTablaCajasUsuarios(ByRef TablaActual As Int64)
        MigrarTablaComun(TablaActual, "CajasUsuarios", "IdSucursal", "IdCaja", "IdUsuario")
    End Sub

    Public Sub MigrarTablaCuentasDeCajas(ByRef TablaActual As Int64)
        MigrarTablaComun(TablaActual, "CuentasDeCajas", "IdCuentaCaja")
    End Sub

    Public Sub MigrarTablaProveedores(ByRef TablaActual As Int64)
        MigrarTablaComun(TablaActual, "Proveedores", "TipoDocProveedor", "NroDocProveedor")
    End Sub

    Public Sub MigrarTablaTiposComprobantes(ByRef TablaActual As Int64)
        MigrarTablaComun(TablaActual, "TiposComprobantes", "IdTipoComprobante")
    End Sub

    Public Sub MigrarTablaParametros(ByRef TablaActual As Int64)
        MigrarTablaComun(TablaActual, "Parametros", "IdParametro")
    End Sub

    Public Sub MigrarTablaTiposCancha(ByRef TablaActual As Int64)
        MigrarTablaComun(TablaActual, "TiposCancha", "IdTipoCancha")
    End Sub

    Public Sub MigrarTablaCanchas(ByRef TablaActual As Int64)
        MigrarTablaComun(TablaActual, "Canchas", "IdCancha")
    End Sub

    Public Sub MigrarTablaTiposInfracciones(ByRef TablaActual As Int64)
        MigrarTablaComun(TablaActual, "TiposInfracciones", "IdTipoInfraccion")
    End Sub

    Public Sub MigrarTablaInfracciones(ByRef TablaActual As Int64)
        MigrarTablaComun(TablaActual, "Infracciones", "IdInfraccion")
    End Sub

    Public Sub MigrarTablaTarifaCancha(ByRef TablaActual As Int64)
        MigrarTablaComun(TablaActual, "TarifaCancha", "IdTarifa")
    End Sub

    Public Sub MigrarTablaTurnoCancha(ByRef TablaActual As Int64)
        MigrarTablaComun(TablaActual, "TurnoCancha", "IdTurno")
    End Sub

    Public Sub MigrarTablaTiposDocumentosControl(ByRef TablaActual As Int64)
        MigrarTablaComun(TablaActual, "TiposDocumentosControl", "IdTipoDocumentoControl")
    End Sub

    Public Sub MigrarTablaTiposAccesosDocumentos(ByRef TablaActual As Int64)
        MigrarTablaComun(TablaActual, "TiposAccesosDocumentos", "IdTipoAcceso", "IdTipoDocumentoControl")
    End Sub

    Public Sub MigrarTablaDocumentosEmpresas(ByRef TablaActual As Int64)
        MigrarTablaComun(TablaActual, "DocumentosEmpresas", "IdDocumentoEmpresa")
    End Sub

    Public Sub MigrarTablaDocumentosEmpresasPersonas(ByRef TablaActual As Int64)
        MigrarTablaComun(TablaActual, "DocumentosEmpresasPersonas", "IdDocumentoEmpresa", "TipoDocPersona", "NroDocPersona")
    End Sub

    Public Sub MigrarTablaIngresosEgresos(ByRef TablaActual As Int64)
        MigrarTablaComun(TablaActual, "IngresosEgresos", "IdIngresoEgreso")
    End Sub

    Public Sub MigrarTablaVisitasTrabajos(ByRef TablaActual As Int64)
        MigrarTablaComun(TablaActual, "VisitasTrabajos", "IdVisitaTrabajo")
    End Sub

    Public Sub MigrarTablaVisitasTrabajosPersonas(ByRef TablaActual As Int64)
        MigrarTablaComun(TablaActual, "VisitasTrabajosPersonas", "IdVisitaTrabajo", "TipoDocPersona", "NroDocPersona")
    End Sub

    Public Sub MigrarTablaPersonasHuellas(ByRef TablaActual As Int64)
        MigrarTablaComun(TablaActual, "PersonasHuellas", "TipoDocPersona", "NroDocPersona", "NumeroDedo")
    End Sub

    Public Sub MigrarTablaInmueblesPropietarios(ByRef TablaActual As Int64)
        MigrarTablaComun(TablaActual, "InmueblesPropietarios", "IdInmueble", "TipoDocPropietario", "NroDocPropietario")
    End Sub

    Public Sub MigrarTablaRubrosConceptos(ByRef TablaActual As Int64)
        MigrarTablaComun(TablaActual, "RubrosConceptos", "IdRubroConcepto")
    End Sub

    Public Sub MigrarTablaConceptos(ByRef TablaActual As Int64)
        MigrarTablaComun(TablaActual, "Conceptos", "IdConcepto")
    End Sub

    Public Sub MigrarTablaExpensas(ByRef TablaActual As Int64)
        MigrarTablaComun(TablaActual, "Expensas", "IdInmueble", "PeriodoLiquidacion")
    End Sub

    Public Sub MigrarTablaExpensasAdicionales(ByRef TablaActual As Int64)
        MigrarTablaComun(TablaActual, "ExpensasAdicionales", "IdInmueble", "PeriodoLiquidacion", "IdAdicional")
    End Sub

    Public Sub MigrarTablaExpensasInfracciones(ByRef TablaActual As Int64)
        MigrarTablaComun(TablaActual, "ExpensasInfracciones", "IdInmueble", "PeriodoLiquidacion", "IdInfraccion")
    End Sub

    Public Sub MigrarTablaVehiculos(ByRef TablaActual As Int64)
        MigrarTablaComun(TablaActual, "Vehiculos", "Patente")
    End Sub

    Public Sub MigrarTablaAccesos(ByRef TablaActual As Int64)
        MigrarTablaComun(TablaActual, "Accesos", "IdAcceso")
    End Sub

    Public Sub MigrarTablaAccesosVisitantes(ByRef TablaActual As Int64)
        MigrarTablaComun(TablaActual, "AccesosVisitantes", "IdAcceso", "TipoDocVisitante", "NroDocVisitante")
    End Sub

    Public Sub MigrarTablaPeriodosFiscales(ByRef TablaActual As Int64)
        MigrarTablaComun(TablaActual, "PeriodosFiscales", "PeriodoFiscal")
    End Sub
#End Region

#Region "Tablas propias"

    ''' <summary>
    ''' Copies the owners into Clientes. An owner found by its document updates its client, and any
    ''' other gets a new client numbered after the highest IdCliente, with the fixed values of the
    ''' placeholder client of MigrarTablaCuentasCorrientesProp where the owner has no value.
    ''' </summary>
    Public Sub MigrarTablaPropietarios(ByRef TablaActual As Int64)
        IndicadorMigracionSQLServer(TablaActual)
        ' Reads Propietarios from the catalog named in txtBaseDestino and writes Clientes through
        ' BaseFinal, using the shared ComaSQL as MigrarTablaComun does.
        lblTablaActual.Text = Me.txtBaseDestino.Text & ".dbo.Propietarios"
        lblTablaDestino.Text = "Clientes"

        Dim Sql As New StringBuilder("")
        Dim da As New SqlDataAdapter
        Dim query As String
        Dim RegistrosAProcesar As Int64
        Dim CursorPropietarios As Int64
        Dim IdClientex As Int64

        query = "SELECT * FROM " & lblTablaActual.Text
        Dim dt1 As New DataTable

        ComaSQL.Connection = BaseDestino
        ComaSQL.CommandText = query
        da.SelectCommand = ComaSQL
        da.Fill(dt1)
        Application.DoEvents()

        RegistrosAProcesar = dt1.Rows.Count
        ComaSQL.Connection = BaseFinal
        ' The counter is 1-based. With no owners the loop is skipped and CargarTabla is told 0.
        For CursorPropietarios = 1 To RegistrosAProcesar

            If CancelarProceso Then
                Throw New Exception("Proceso Cancelado por el Usuario")
            End If

            prgRegistros.Value = Int(CursorPropietarios / RegistrosAProcesar * 100)
            lblAvanceRegistros.Text = CursorPropietarios.ToString & " / " & RegistrosAProcesar
            Application.DoEvents()

            Dim Propietario As DataRow = dt1.Rows(CursorPropietarios - 1)
            ' The document type is trimmed, and the number goes through CLng of its text. A null
            ' or non-numeric number therefore throws here, outside the Try, ending the migration.
            ' A returned 0 is read as "no client has this document".
            IdClientex = GetIdClientexPropietario(Propietario.Item("TipoDocPropietario").ToString().Trim(), CLng(Propietario.Item("NroDocPropietario").ToString()))
            blnExiste = IdClientex <> 0
            ' The next id is asked for again for each new owner, after the previous owner's insert
            ' has run. With a highest IdCliente of 120, three new owners get 121, 122 and 123.
            If Not blnExiste Then IdClientex = GetCodigoMaximo() + 1

            ' Cleared here so the insert-only parameters of an earlier row (@Fecha,
            ' @TipoDocCliente, @NroDocCliente) are not still present when an UPDATE runs.
            ComaSQL.Parameters.Clear()
            ComaSQL.Parameters.AddWithValue("@IdCliente", IdClientex)
            ' Null source values get defaults: "A Definir" for the name, empty text for the
            ' contact fields, 2000 for IdLocalidad and False for Activo. Any non-null value is
            ' passed as it is.
            ComaSQL.Parameters.AddWithValue("@NombreCliente", If(IsDBNull(Propietario.Item("NombrePropietario")), "A Definir", Propietario.Item("NombrePropietario")))
            ComaSQL.Parameters.AddWithValue("@Direccion", If(IsDBNull(Propietario.Item("Direccion")), "", Propietario.Item("Direccion")))
            ComaSQL.Parameters.AddWithValue("@IdLocalidad", If(IsDBNull(Propietario.Item("IdLocalidad")), 2000, Propietario.Item("IdLocalidad")))
            ComaSQL.Parameters.AddWithValue("@Telefono", If(IsDBNull(Propietario.Item("Telefono")), "", Propietario.Item("Telefono")))
            ComaSQL.Parameters.AddWithValue("@Celular", If(IsDBNull(Propietario.Item("Celular")), "", Propietario.Item("Celular")))
            ComaSQL.Parameters.AddWithValue("@CorreoElectronico", If(IsDBNull(Propietario.Item("CorreoElectronico")), "", Propietario.Item("CorreoElectronico")))
            ComaSQL.Parameters.AddWithValue("@Activo", If(IsDBNull(Propietario.Item("Activo")), False, Propietario.Item("Activo")))

            With Sql
                .Length = 0
                ' An update rewrites only the name, address, locality, phones, mail and Activo.
                ' The document, the dates and the fixed values set at insert stay as they were.
                If blnExiste Then
                    .Append("UPDATE Clientes SET NombreCliente = @NombreCliente, Direccion = @Direccion, IdLocalidad = @IdLocalidad, ")
                    .Append("Telefono = @Telefono, Celular = @Celular, CorreoElectronico = @CorreoElectronico, Activo = @Activo ")
                    .Append("WHERE IdCliente = @IdCliente")
                Else
                    ' Today's date fills both FechaNacimiento and FechaAlta of a new client.
                    ComaSQL.Parameters.AddWithValue("@Fecha", Date.Today)
                    ComaSQL.Parameters.AddWithValue("@TipoDocCliente", Propietario.Item("TipoDocPropietario").ToString)
                    ComaSQL.Parameters.AddWithValue("@NroDocCliente", Propietario.Item("NroDocPropietario"))
                    ' The VALUES list below matches this column list by position. A column added
                    ' or moved in one must be added or moved at the same place in the other.
                    ' @IdCliente fills both IdCliente and CodigoCliente.
                    .Append("INSERT INTO Clientes (IdCliente, CodigoCliente, NombreCliente, NombreDeFantasia, Direccion, IdLocalidad, Telefono, ")
                    .Append("FechaNacimiento, NroOperacion, CorreoElectronico, Celular, NombreTrabajo, DireccionTrabajo, TelefonoTrabajo, ")
                    .Append("CorreoTrabajo, IdLocalidadTrabajo, FechaIngresoTrabajo, FechaAlta, SaldoPendiente, IdClienteGarante, IdCategoria, ")
                    .Append("IdCategoriaFiscal, Cuit, TipoDocVendedor, NroDocVendedor, Observacion, idListaPrecios, IdZonaGeografica, ")
                    .Append("LimiteDeCredito, IdSucursalAsociada, DescuentoRecargoPorc, Activo, IdTipoComprobante, IdFormasPago, ")
                    .Append("IdTransportista, IngresosBrutos, InscriptoIBStaFe, LocalIB, ConvMultilateralIB, NumeroLote, IdCaja, ")
                    .Append("GeoLocalizacionLat, GeoLocalizacionLng, IdTipoDeExension, AnioExension, NroCertExension, NroCertPropio, ")
                    .Append("TipoDocCliente, NroDocCliente, DescuentoRecargoPorc2, IdClienteCtaCte, PaginaWeb, LimiteDiasVtoFactura, ")
                    .Append("EsResidente, Foto")
                    .Append(") VALUES (")
                    .Append("@IdCliente, @IdCliente, @NombreCliente, '', @Direccion, @IdLocalidad, @Telefono, ")
                    .Append("@Fecha, '', @CorreoElectronico, @Celular, '', '', '', ")
                    .Append("'', NULL, '', @Fecha, 0, NULL, 1, ")
                    .Append("1, '', 'COD', '1', '', 0, 'General', ")
                    .Append("0, NULL, 0, @Activo, NULL, NULL, ")
                    .Append("NULL, NULL, 'False', 'False', 'False', NULL, NULL, ")
                    .Append("NULL, NULL, NULL, NULL, NULL, NULL, ")
                    .Append("@TipoDocCliente, @NroDocCliente, 0, NULL, '', 0, ")
                    .Append("'False', '')")
                End If
            End With

            query = Sql.ToString
            ComaSQL.CommandType = CommandType.Text
            ComaSQL.CommandText = query

            ' Same Yes/No prompt as in MigrarTablaComun. Unlike there, a statement always runs,
            ' since each branch builds one.
            Try
                ComaSQL.ExecuteNonQuery()
            Catch ex As Exception
                If MessageBox.Show("Problemas " & lblTablaActual.Text & ": " & ex.Message & vbCr & query & vbCr & vbCr & " ¿ Continua ?", Me.Text, MessageBoxButtons.YesNo, MessageBoxIcon.Question, MessageBoxDefaultButton.Button1) = Windows.Forms.DialogResult.No Then Throw New Exception(ex.Message)
            End Try

        Next
        ComaSQL.Parameters.Clear()

        ' Reported under the source name Propietarios, with the count of owners read.
        CargarTabla("Propietarios", lblTablaDestino.Text, dt1.Rows.Count)

    End Sub

    ''' <summary>
    ''' Rebuilds Compras from the source Movimientos, with the supplier id found by its document in
    ''' place of the document. The purchase lines and settlements are emptied first and reloaded by
    ''' MigrarTablaCuentasMovimientosConceptos and MigrarTablaCuentasMovimientosLiquidaciones.
    ''' </summary>
    Public Sub MigrarTablaCuentasMovimientos(ByRef TablaActual As Long)

        Dim SqlStr As String
        Dim Adaptador As New SqlDataAdapter

        Dim i As Long
        Dim TotalRegistros As Long
        Dim Tabla As DataTable
        Dim IdProveedor As Long

        Call IndicadorMigracionSQLServer(TablaActual)

        ' The source is Movimientos in the catalog named in txtBaseDestino. Its rows become
        ' Compras in BaseFinal.
        lblTablaActual.Text = txtBaseDestino.Text & ".dbo." & "Movimientos"
        lblTablaDestino.Text = "Compras"

        SqlStr = "SELECT * FROM " & lblTablaActual.Text
        Tabla = New DataTable

        ComaSQL.Connection = BaseDestino
        ComaSQL.CommandText = SqlStr

        Adaptador.SelectCommand = ComaSQL
        Adaptador.Fill(Tabla)

        Application.DoEvents()

        TotalRegistros = Tabla.Rows.Count
        ComaSQL.Connection = BaseFinal

        ' Purchase lines and settlements are deleted before Compras itself, so rows that refer to
        ' a purchase go first. These deletes run outside any Try, so a failure ends the method
        ' before any row is copied. SqlStr is reused as the loop variable and overwritten per row
        ' below.
        For Each SqlStr In New String() {"DELETE FROM ComprasProductos", "DELETE FROM ComprasLiquidaciones", "DELETE FROM " & lblTablaDestino.Text}
            ComaSQL.CommandType = CommandType.Text
            ComaSQL.CommandText = SqlStr
            ComaSQL.ExecuteNonQuery()
        Next

        ' Every source row is inserted without an existence check, because Compras was emptied
        ' above. A duplicate key in the source fails on its own row and goes through the prompt.
        For i = 1 To TotalRegistros

            If CancelarProceso Then
                Throw New Exception("Proceso Cancelado por el Usuario")
            End If

            prgRegistros.Value = Int(i / TotalRegistros * 100)
            lblAvanceRegistros.Text = i.ToString & " / " & TotalRegistros
            Application.DoEvents()

            ' Looked up by the trimmed document type and the text of the number. The resulting id
            ' is written into the statement text as a literal, not as a parameter.
            IdProveedor = GetIdProveedor(Tabla.Rows(i - 1).Item("TipoDocProveedor").ToString.Trim, Tabla.Rows(i - 1).Item("NroDocProveedor").ToString)

            ComaSQL.Parameters.Clear()

            ' Example: source columns A, TipoDocProveedor, NroDocProveedor and B give "INSERT INTO
            ' Compras (IdProveedor, A, B) VALUES (id, x, y)", where x and y are the texts
            ' Parametro returns for @A and @B with this row's values. Every other source column
            ' must exist in Compras under the same name.
            Dim sColumnas As String = "IdProveedor"
            Dim sValores As String = IdProveedor.ToString
            For Each Columna As DataColumn In Tabla.Columns
                If Columna.ColumnName <> "TipoDocProveedor" AndAlso Columna.ColumnName <> "NroDocProveedor" Then
                    sColumnas &= ", " & Columna.ColumnName
                    sValores &= ", " & Parametro("@" & Columna.ColumnName, Tabla.Rows(i - 1).Item(Columna))
                End If
            Next

            SqlStr = "INSERT INTO Compras (" & sColumnas & ") VALUES (" & sValores & ")"
            ComaSQL.CommandType = CommandType.Text
            ComaSQL.CommandText = SqlStr

            Try
                ComaSQL.ExecuteNonQuery()
            Catch ex As Exception

                If MessageBox.Show("Problemas " & lblTablaActual.Text & ": " & ex.Message & vbCr & SqlStr & vbCr & vbCr & " ¿ Continua ?", Text, MessageBoxButtons.YesNo, MessageBoxIcon.Question, MessageBoxDefaultButton.Button1) = Windows.Forms.DialogResult.No Then
                    Throw New Exception(ex.Message)

                End If

            End Try

        Next
        ComaSQL.Parameters.Clear()

        ' Reported under the source name Movimientos, with the number of rows read.
        Call CargarTabla("Movimientos", lblTablaDestino.Text, Tabla.Rows.Count)

    End Sub

    ''' <summary>
    ''' Adds each source RubroConcepto missing from Rubros, with the same id and name, so that
    ''' Productos.IdRubro (the IdRubroConcepto of its concept) finds its rubro.
    ''' </summary>
    Public Sub MigrarTablaRubros(ByRef TablaActual As Long)
        Dim strSQL As String
        Dim dt As DataTable
        Dim Adaptador As SqlDataAdapter
        Dim ScriptSQL As StringBuilder
        Dim R As Long
        Dim MaxRegistros As Long

        Call IndicadorMigracionSQLServer(TablaActual)

        ' RubrosConceptos is read from the source catalog. Each row's IdRubroConcepto becomes
        ' IdRubro and its NombreRubroConcepto becomes NombreRubro.
        lblTablaActual.Text = txtBaseDestino.Text & ".dbo.RubrosConceptos"
        lblTablaDestino.Text = "Rubros"

        ScriptSQL = New StringBuilder("")

        Adaptador = New SqlDataAdapter

        strSQL = "SELECT * FROM " & lblTablaActual.Text
        dt = New DataTable
        ComaSQL.Connection = BaseDestino
        ComaSQL.CommandText = strSQL

        Adaptador.SelectCommand = ComaSQL
        Adaptador.Fill(dt)

        Application.DoEvents()
        MaxRegistros = dt.Rows.Count

        ComaSQL.Connection = BaseFinal

        For R = 1 To MaxRegistros
            If CancelarProceso = True Then
                Throw New Exception("Proceso Cancelado por el Usuario")
            End If

            prgRegistros.Value = Int((R / MaxRegistros) * 100)

            lblAvanceRegistros.Text = R.ToString() & " / " & MaxRegistros
            Application.DoEvents()

            ' A separate command checks for the rubro. Its reader is closed before ComaSQL runs on
            ' the same connection.
            Comma = New SqlCommand("SELECT count(*) FROM Rubros Where IdRubro = @IdRubro", BaseFinal)
            Comma.Parameters.AddWithValue("@IdRubro", dt.Rows(R - 1).Item("IdRubroConcepto"))
            Reader = Comma.ExecuteReader
            Reader.Read()
            ' Only a count of exactly 1 counts as present. A present rubro is never updated, so it
            ' keeps its name even when the concept's name differs.
            blnExiste = Reader.GetValue(0) = 1

            Reader.Close()
            Reader = Nothing
            Comma = Nothing

            ScriptSQL.Length = 0
            ' Parameters are set only when inserting. For a present rubro the text stays empty and
            ' the execute below is skipped, so leftover parameters on ComaSQL are never sent.
            If Not blnExiste Then
                ScriptSQL.Append("INSERT INTO Rubros (IdRubro, NombreRubro) VALUES (@IdRubro, @NombreRubro)")
                ComaSQL.Parameters.Clear()
                ComaSQL.Parameters.AddWithValue("@IdRubro", dt.Rows(R - 1).Item("IdRubroConcepto"))
                ComaSQL.Parameters.AddWithValue("@NombreRubro", dt.Rows(R - 1).Item("NombreRubroConcepto"))
            End If

            strSQL = ScriptSQL.ToString

            ComaSQL.CommandType = CommandType.Text

            ComaSQL.CommandText = strSQL

            Try
                If strSQL <> "" Then
                    ComaSQL.ExecuteNonQuery()
                End If
            Catch ex As Exception
                If MessageBox.Show("Problemas " & lblTablaActual.Text & ": " & ex.Message & vbCr & strSQL & vbCr & vbCr & " ¿ Continua ?", Me.Text, MessageBoxButtons.YesNo, MessageBoxIcon.Question, MessageBoxDefaultButton.Button1) = Windows.Forms.DialogResult.No Then
                    Throw New Exception(ex.Message)
                End If

            End Try

        Next

        ComaSQL.Parameters.Clear()

        ' Reported under RubrosConceptos, with the count of source rows read.
        Call CargarTabla("RubrosConceptos", lblTablaDestino.Text, dt.Rows.Count)

    End Sub

#End Region

End Class
