Imports SICAP_Migrador.Datos
Imports SICAP_Migrador.Logica
Imports System.Data.SqlClient
Imports System.Text
Imports System.Globalization.CultureInfo
Imports System.Security.Cryptography
Imports System.Data
Partial Public Class frmPrincipal
    Inherits System.Windows.Forms.Form

#Region " Cuentas Corrientes Propietario "

    ''' <summary>
    ''' Copies each row of CtasCtesPropietarios, read from BaseDestino, into CuentasCorrientes on
    ''' BaseFinal. When the owner has no client yet, it creates a placeholder client first. Rows
    ''' whose voucher key already exists in the target are skipped, and nothing is deleted
    ''' beforehand, so a second run inserts nothing new.
    ''' </summary>
    Public Sub MigrarTablaCuentasCorrientesProp(ByRef TablaActual As Int64)
        IndicadorMigracionSQLServer(TablaActual)
        ' The label text doubles as the source table name in the SELECT below. lblTablaDestino is
        ' passed to CargarTabla at the end, so changing what these labels show changes what is
        ' read and reported.
        lblTablaActual.Text = Me.txtBaseDestino.Text & ".dbo.CtasCtesPropietarios"
        lblTablaDestino.Text = "CuentasCorrientes"


        ' Sql is a single builder reused for the client insert, the voucher insert and the empty
        ' skip marker. Every use clears it before appending.
        Dim Sql As New StringBuilder("")


        Dim da As New SqlDataAdapter
        Dim query As String


        Dim RegistrosAProcesar As Int64
        Dim CursorCtasCtesProp As Int64
        Dim IdClientex As Int64
        ' Every row is loaded into memory at once. The loop then reads only from dt1 while the
        ' shared command is reused for the writes.
        query = "SELECT * FROM " & lblTablaActual.Text
        Dim dt1 As DataTable = Nothing
        dt1 = New DataTable

        ' ComaSQL is shared form state. It reads from BaseDestino here and is pointed at BaseFinal
        ' just after the fill, so its Connection must be set again at the start of each call.
        ComaSQL.Connection = BaseDestino
        ComaSQL.CommandText = query
        da.SelectCommand = ComaSQL
        da.Fill(dt1)
        Application.DoEvents()


        ' With zero source rows the loop body never runs. There is then no division by zero in the
        ' progress calculation, and CargarTabla is still called with a count of 0.
        RegistrosAProcesar = dt1.Rows.Count
        ComaSQL.Connection = BaseFinal
        ' The cursor is 1-based to match the "n / total" label, so every row access subtracts one
        ' from it.
        For CursorCtasCtesProp = 1 To RegistrosAProcesar

            ' Cancellation is checked once per row. Rows already inserted stay, because no
            ' transaction wraps the loop.
            If CancelarProceso Then
                Throw New Exception("Proceso Cancelado por el Usuario")
            End If

            'Actualiza la ProgressBar
            prgRegistros.Value = Int(CursorCtasCtesProp / RegistrosAProcesar * 100)

            ' The progress value set just above runs from 1 to 100. For example, row 3 of 8 gives
            ' Int(37.5) = 37.
            lblAvanceRegistros.Text = CursorCtasCtesProp.ToString & " / " & RegistrosAProcesar

            ' Lets pending UI events run, so the labels repaint and a cancel click can set
            ' CancelarProceso before the next row.
            Application.DoEvents()

            'Insertar la Cuenta Corriente

            Comma = New SqlCommand("SELECT count(*) FROM CuentasCorrientes Where IdSucursal = " & dt1.Rows(CursorCtasCtesProp - 1).Item("IdSucursal").ToString & " AND IdTipoComprobante = '" & dt1.Rows(CursorCtasCtesProp - 1).Item("IdTipoComprobante").ToString.Replace("'", "''") & "' AND Letra = '" & dt1.Rows(CursorCtasCtesProp - 1).Item("Letra").ToString.Replace("'", "''") & "' AND CentroEmisor = " & dt1.Rows(CursorCtasCtesProp - 1).Item("CentroEmisor").ToString & " AND NumeroComprobante = " & dt1.Rows(CursorCtasCtesProp - 1).Item("NumeroComprobante").ToString, BaseFinal) 'Genera una nueva consulta
            ' The count query built above runs outside the Try, so any failure here ends the
            ' migration instead of offering to continue. An empty numeric key field, for example,
            ' leaves "IdSucursal = " with no value. Text key columns have their quotes doubled,
            ' and numeric ones are pasted in as plain text.
            Reader = Comma.ExecuteReader() 'Que lee datos de la base.
            Reader.Read() 'Extrae los valores de una tabla.
            ' blnExiste is true only when exactly one target row shares IdSucursal,
            ' IdTipoComprobante, Letra, CentroEmisor and NumeroComprobante. That flag alone
            ' decides whether this row is inserted or skipped.
            blnExiste = Reader.GetValue(0) = 1
            ' The reader must be closed before ComaSQL runs on the same BaseFinal connection. A
            ' connection without multiple active result sets rejects a new command while a reader
            ' is still open.
            Reader.Close() 'Cerramos el Reader (facilita la programación)
            Reader = Nothing 'Se libera memoria del objeto Reader
            Comma = Nothing

            ' OBTENER Y GUARDAR usuario cta cte en SICAP
            IdClientex = GetIdClientexPropietario(dt1.Rows(CursorCtasCtesProp - 1).Item("TipoDocPropietario").ToString().Trim(), CLng(dt1.Rows(CursorCtasCtesProp - 1).Item("NroDocPropietario").ToString()))

            ' The owner lookup just above runs for every row, including rows about to be skipped.
            ' Its CLng conversion throws on an empty or non-numeric NroDocPropietario, and since
            ' it sits outside the Try, that aborts the run. An IdClientex of 0 means no client was
            ' found.
            If Not blnExiste Then
                If IdClientex = 0 Then
                    ' A new client takes the next code after GetCodigoMaximo. For example, a
                    ' return of 41 makes both IdCliente and CodigoCliente 42, and that id is then
                    ' used for this row's voucher.
                    IdClientex = GetCodigoMaximo() + 1
                    With Sql
                        .Length = 0

                        ' Values match the column list by position only, so both lists must change
                        ' together. For example, the 'General' literal lands in IdZonaGeografica,
                        ' and the owner's document fills TipoDocCliente and NroDocCliente near the
                        ' end.
                        .Append("INSERT INTO Clientes ")
                        .Append("(IdCliente,")
                        .Append("CodigoCliente,")
                        .Append("NombreCliente, ")
                        .Append("NombreDeFantasia, ")
                        .Append("Direccion, ")
                        .Append("IdLocalidad, ")
                        .Append("Telefono, ")
                        .Append("FechaNacimiento, ")
                        .Append("NroOperacion, ")
                        .Append("CorreoElectronico, ")
                        .Append("Celular, ")
                        .Append("NombreTrabajo, ")
                        .Append("DireccionTrabajo, ")
                        .Append("TelefonoTrabajo, ")
                        .Append("CorreoTrabajo, ")
                        .Append("IdLocalidadTrabajo, ")
                        .Append("FechaIngresoTrabajo, ")
                        .Append("FechaAlta, ")
                        .Append("SaldoPendiente, ")
                        .Append("IdClienteGarante,")
                        .Append("IdCategoria,  ")
                        .Append("IdCategoriaFiscal, ")
                        .Append("Cuit, ")
                        .Append("TipoDocVendedor, ")
                        .Append("NroDocVendedor, ")
                        .Append("Observacion, ")
                        .Append("idListaPrecios, ")
                        .Append("IdZonaGeografica, ")
                        .Append("LimiteDeCredito, ")
                        .Append("IdSucursalAsociada, ")
                        .Append("DescuentoRecargoPorc, ")
                        .Append("Activo, ")
                        .Append("IdTipoComprobante, ")
                        .Append("IdFormasPago, ")
                        .Append("IdTransportista,")
                        .Append("IngresosBrutos,")
                        .Append("InscriptoIBStaFe,")
                        .Append("LocalIB,")
                        .Append("ConvMultilateralIB,")
                        .Append("NumeroLote,")
                        .Append("IdCaja,")
                        .Append("GeoLocalizacionLat,")
                        .Append("GeoLocalizacionLng,")
                        .Append("IdTipoDeExension,")
                        .Append("AnioExension,")
                        .Append("NroCertExension,")
                        .Append("NroCertPropio,")
                        .Append(" TipoDocCliente, ")
                        .Append(" NroDocCliente,")
                        .Append(" DescuentoRecargoPorc2, ")
                        .Append(" IdClienteCtaCte,")
                        .Append(" PaginaWeb,")
                        .Append(" LimiteDiasVtoFactura,")
                        .Append(" EsResidente,")
                        .Append(" Foto")
                        .Append(") VALUES (")
                        .Append(IdClientex.ToString & ", ")
                        .Append(IdClientex.ToString & ", ")
                        .Append("'A Definir',")
                        .Append("'', ")
                        .Append("'', ")
                        .Append("2000, ")
                        .Append("'', ")
                        .Append("'" & ObtenerFecha(Date.Today, False) & "', ")
                        .Append("'', ")
                        .Append("'', ")
                        .Append("'', ")
                        .Append("'', ")
                        .Append("'', ")
                        .Append("'', ")
                        .Append("'', ")
                        .AppendLine("NULL, ")
                        .Append("'', ")
                        .Append("'" & ObtenerFecha(Date.Today, False) & "', ")
                        .Append("0, ")
                        .Append("null, ")
                        .Append("1, ")
                        .Append("1, ")
                        .Append(" '', ")
                        .Append(" 'COD', ")
                        .Append(" '1', ")
                        .Append(" '', ")
                        .Append("0,")
                        .Append(" 'General', ")
                        .Append("0, ")
                        .AppendLine("NULL, ")
                        .Append("0, ")
                        .Append(" 'False',")
                        .AppendLine("NULL, ")
                        .AppendLine("NULL, ")
                        .AppendLine("NULL, ")
                        .AppendLine("NULL, ")
                        .Append(" 'False',")
                        .Append(" 'False',")
                        .Append(" 'False',")
                        .AppendLine("NULL, ")
                        .AppendLine("NULL,")
                        .AppendLine("NULL,")
                        .AppendLine("NULL,")
                        .AppendLine("NULL,")
                        .AppendLine("NULL,")
                        .AppendLine("NULL, ")
                        .AppendLine("NULL, ")
                        ' The document type is quoted with its quotes doubled. The number is
                        ' written unquoted, which works because CLng has already required numeric
                        ' text for it.
                        .Append("'" & dt1.Rows(CursorCtasCtesProp - 1).Item("TipoDocPropietario").ToString.Replace("'", "''") & "',")
                        .Append("" & dt1.Rows(CursorCtasCtesProp - 1).Item("NroDocPropietario").ToString & ",")
                        .Append("0,")
                        .Append("null, ")
                        .Append("'',")
                        .Append("0,")
                        .Append(" 'False',")
                        .Append(" ''")
                        .Append(")")
                    End With

                    query = Sql.ToString

                    ComaSQL.CommandType = CommandType.Text
                    ComaSQL.CommandText = query
                    ' This insert runs outside the Try below, so a failure here aborts the whole
                    ' run rather than prompting. It also stands on its own, so the client stays
                    ' even if the voucher insert later fails.
                    ComaSQL.ExecuteNonQuery()
                End If

                'Insertar la Cuenta Corriente



                With Sql
                    ' Clearing the builder discards the client statement just executed, so only
                    ' the voucher insert reaches the Try.
                    .Length = 0
                    .Append("INSERT INTO CuentasCorrientes")
                    .Append("           (IdSucursal")
                    .Append("           ,IdTipoComprobante")
                    .Append("           ,Letra")
                    .Append("           ,CentroEmisor")
                    .Append("           ,NumeroComprobante")
                    .Append("           ,Fecha")
                    .Append("           ,FechaVencimiento")
                    .Append("           ,ImporteTotal")
                    .Append("           ,IdCliente")
                    .Append("           ,TipoDocVendedor")
                    .Append("           ,NroDocVendedor")
                    .Append("           ,IdFormasPago")
                    .Append("           ,Observacion")
                    .Append("           ,Saldo")
                    .Append("           ,CantidadCuotas")
                    .Append("           ,importePesos")
                    .Append("           ,importeDolares")
                    .Append("           ,ImporteTickets")
                    .Append("           ,importeTarjetas")
                    .Append("           ,importeCheques")
                    .Append("           ,importeEuros")
                    .Append("           ,importeTransfBancaria")
                    .Append("           ,idCuentaBancaria")
                    .Append("           ,importeRetenciones")
                    .Append("           ,IdUsuario")
                    .Append("           ,IdEstadoComprobante")
                    .Append("           ,FechaActualizacion")
                    .Append("           ,IdClienteCtaCte")
                    .Append("           ,IdCategoria")
                    .Append("           ,SaldoCtaCte")
                    .Append("           ,IdCaja")
                    .Append("           ,NumeroPlanilla")
                    .Append("           ,NumeroMovimiento")
                    .Append("           ,MetodoGrabacion")
                    .Append("           ,IdFuncion")
                    .Append(")     VALUES")
                    ' Each value matches its column by position. Text columns are quoted with
                    ' their quotes doubled, and numeric ones go in unquoted as their ToString
                    ' text.
                    .AppendFormat("           ({0}", dt1.Rows(CursorCtasCtesProp - 1).Item("IdSucursal").ToString())
                    .AppendFormat("           ,'{0}'", dt1.Rows(CursorCtasCtesProp - 1).Item("IdTipoComprobante").ToString().Replace("'", "''"))
                    .AppendFormat("           ,'{0}'", dt1.Rows(CursorCtasCtesProp - 1).Item("Letra").ToString().Replace("'", "''"))
                    .AppendFormat("           ,{0}", dt1.Rows(CursorCtasCtesProp - 1).Item("CentroEmisor").ToString())
                    .AppendFormat("           ,{0}", dt1.Rows(CursorCtasCtesProp - 1).Item("NumeroComprobante").ToString())
                    ' The date is turned into text and parsed back with CDate, both under the
                    ' current culture, before ObtenerFecha formats it. An empty Fecha makes CDate
                    ' throw here, outside the Try, which aborts the run.
                    .AppendFormat("           ,'{0}'", ObtenerFecha(CDate(dt1.Rows(CursorCtasCtesProp - 1).Item("Fecha").ToString()), True))
                    ' A DBNull field's ToString is an empty string, so a missing due date becomes
                    ' a literal null. The same test handles IdCuentaBancaria, IdCaja,
                    ' NumeroPlanilla and NumeroMovimiento.
                    If String.IsNullOrEmpty(dt1.Rows(CursorCtasCtesProp - 1).Item("FechaVencimiento").ToString()) Then
                        .AppendFormat("           ,null")
                    Else
                        .AppendFormat("           ,'{0}'", ObtenerFecha(CDate(dt1.Rows(CursorCtasCtesProp - 1).Item("FechaVencimiento").ToString()), True))
                    End If
                    ' Amounts are written through ToString, so their text follows the current
                    ' culture's number format and goes in unquoted. A DBNull amount leaves an
                    ' empty slot in the value list.
                    .AppendFormat("           ,{0}", dt1.Rows(CursorCtasCtesProp - 1).Item("ImporteTotal").ToString())
                    ' IdCliente and, further down, IdClienteCtaCte both take the client id that
                    ' was found or just created.
                    .AppendFormat("           ,{0}", IdClientex)
                    ' TipoDocVendedor and NroDocVendedor are fixed to the same 'COD' and '1'
                    ' written for a new placeholder client.
                    .Append(" ,'COD'")
                    .Append(" ,'1'")
                    .AppendFormat("           ,{0}", dt1.Rows(CursorCtasCtesProp - 1).Item("IdFormasPago").ToString())
                    .AppendFormat("           ,'{0}'", dt1.Rows(CursorCtasCtesProp - 1).Item("Observacion").ToString().Replace("'", "''"))
                    .AppendFormat("           ,{0}", dt1.Rows(CursorCtasCtesProp - 1).Item("Saldo").ToString())
                    .AppendFormat("           ,{0}", dt1.Rows(CursorCtasCtesProp - 1).Item("CantidadCuotas").ToString())
                    .AppendFormat("           ,{0}", dt1.Rows(CursorCtasCtesProp - 1).Item("ImportePesos").ToString())
                    .AppendFormat("           ,{0}", dt1.Rows(CursorCtasCtesProp - 1).Item("ImporteDolares").ToString())
                    .AppendFormat("           ,{0}", dt1.Rows(CursorCtasCtesProp - 1).Item("ImporteTickets").ToString())
                    .AppendFormat("           ,{0}", dt1.Rows(CursorCtasCtesProp - 1).Item("ImporteTarjetas").ToString())
                    .AppendFormat("           ,{0}", dt1.Rows(CursorCtasCtesProp - 1).Item("ImporteCheques").ToString())
                    ' This literal 0 fills importeEuros. It sits between importeCheques and
                    ' importeTransfBancaria to match the column order.
                    .AppendFormat("           ,0")
                    .AppendFormat("           ,{0}", dt1.Rows(CursorCtasCtesProp - 1).Item("ImporteTransfBancaria").ToString())
                    If Not String.IsNullOrEmpty(dt1.Rows(CursorCtasCtesProp - 1).Item("IdCuentaBancaria").ToString()) Then
                        .AppendFormat("           ,{0}", dt1.Rows(CursorCtasCtesProp - 1).Item("IdCuentaBancaria").ToString())
                    Else
                        .AppendLine("           ,NULL")
                    End If
                    ' From here most values are fixed. importeRetenciones is 0, IdUsuario is
                    ' 'Admin', IdEstadoComprobante is NULL, FechaActualizacion is the migration
                    ' time, IdCategoria is 1 and SaldoCtaCte is NULL.
                    .AppendFormat("           ,0")
                    .AppendFormat("           ,'Admin'")
                    .AppendFormat("           ,NULL")
                    .AppendFormat("           ,'{0}'", ObtenerFecha(Date.Now, True))
                    .AppendFormat("           ,{0}", IdClientex)
                    .AppendFormat("           ,1")
                    .AppendLine("           ,NULL")
                    If Not String.IsNullOrEmpty(dt1.Rows(CursorCtasCtesProp - 1).Item("IdCaja").ToString()) Then
                        .AppendFormat("           ,{0}", dt1.Rows(CursorCtasCtesProp - 1).Item("IdCaja").ToString())
                    Else
                        .AppendLine("           ,NULL")
                    End If
                    If Not String.IsNullOrEmpty(dt1.Rows(CursorCtasCtesProp - 1).Item("NumeroPlanilla").ToString()) Then
                        .AppendFormat("           ,{0}", dt1.Rows(CursorCtasCtesProp - 1).Item("NumeroPlanilla").ToString())
                    Else
                        .AppendLine("           ,NULL")
                    End If
                    If Not String.IsNullOrEmpty(dt1.Rows(CursorCtasCtesProp - 1).Item("NumeroMovimiento").ToString()) Then
                        .AppendFormat("           ,{0}", dt1.Rows(CursorCtasCtesProp - 1).Item("NumeroMovimiento").ToString())
                    Else
                        .AppendLine("           ,NULL")
                    End If
                    ' Every migrated voucher gets MetodoGrabacion 'X' and IdFuncion
                    ' 'GeneracionLiquidacion', whatever the source row holds.
                    .AppendLine("           ,'X'")
                    .AppendLine("           ,'GeneracionLiquidacion'")
                    .Append(")")
                End With
            Else
                With Sql
                    ' Emptying the builder for an existing row makes query empty, so the Try skips
                    ' it. Without this, the previous row's insert text would run again.
                    .Length = 0
                End With

            End If

            query = Sql.ToString

            ComaSQL.CommandType = CommandType.Text
            ComaSQL.CommandText = query

            Try
                ' The empty-string test is what passes over rows that already exist.
                If query <> "" Then ComaSQL.ExecuteNonQuery()
            Catch ex As Exception
                ' Answering Yes skips only this row and goes on with the next one. Answering No
                ' aborts the whole migration and passes on just the message, since the failing SQL
                ' has already been shown.
                If MessageBox.Show("Problemas " & lblTablaActual.Text & ": " & ex.Message & vbCr & query & vbCr & vbCr & " ¿ Continua ?", Me.Text, MessageBoxButtons.YesNo, MessageBoxIcon.Question, MessageBoxDefaultButton.Button1) = Windows.Forms.DialogResult.No Then Throw New Exception(ex.Message)
            End Try


        Next

        ' Runs only after every row has been attempted. The count is the number of source rows,
        ' including rows that were skipped or failed.
        CargarTabla("CtasCtesPropietarios", lblTablaDestino.Text, dt1.Rows.Count)

    End Sub

#End Region

    ''' <summary>
    ''' Copies the installment rows of CtasCtesPropietariosPagos into CuentasCorrientesPagos,
    ''' skipping any whose full key already exists. Unlike the voucher migration, it resolves no
    ''' client and writes no client rows. Nothing is deleted first, so repeated runs add only
    ''' missing installments.
    ''' </summary>
    Public Sub MigrarTablaCtasCtesPropietariosPagos(ByRef TablaActual As Int64)
        IndicadorMigracionSQLServer(TablaActual)
        lblTablaActual.Text = Me.txtBaseDestino.Text & ".dbo.CtasCtesPropietariosPagos"
        lblTablaDestino.Text = "CuentasCorrientesPagos"


        Dim Sql As New StringBuilder("")


        Dim da As New SqlDataAdapter
        Dim query As String


        Dim RegistrosAProcesar As Int64
        Dim CursorCtasCtesProp As Int64
        ' As in the voucher migration, the label text doubles as the source table, and the full
        ' source is loaded into dt1 before any write.
        query = "SELECT * FROM " & lblTablaActual.Text
        Dim dt1 As DataTable = Nothing
        dt1 = New DataTable

        ' ComaSQL must read from BaseDestino for the fill and is then repointed to BaseFinal for
        ' the inserts, because the command is shared with the other migrations.
        ComaSQL.Connection = BaseDestino
        ComaSQL.CommandText = query
        da.SelectCommand = ComaSQL
        da.Fill(dt1)
        Application.DoEvents()


        RegistrosAProcesar = dt1.Rows.Count
        ComaSQL.Connection = BaseFinal
        ' Progress, cancellation and row access follow the same 1-based cursor scheme as the
        ' voucher loop.
        For CursorCtasCtesProp = 1 To RegistrosAProcesar

            If CancelarProceso Then
                Throw New Exception("Proceso Cancelado por el Usuario")
            End If

            'Actualiza la ProgressBar
            prgRegistros.Value = Int(CursorCtasCtesProp / RegistrosAProcesar * 100)

            ' Example: installment 50 of 200 shows "50 / 200" and sets the bar to 25.
            lblAvanceRegistros.Text = CursorCtasCtesProp.ToString & " / " & RegistrosAProcesar

            Application.DoEvents()

            'Insertar la Cuenta Corriente Pago

            Comma = New SqlCommand("SELECT count(*) FROM CuentasCorrientesPagos Where IdSucursal = " & dt1.Rows(CursorCtasCtesProp - 1).Item("IdSucursal").ToString & " AND IdTipoComprobante = '" & dt1.Rows(CursorCtasCtesProp - 1).Item("IdTipoComprobante").ToString.Replace("'", "''") & "' AND Letra = '" & dt1.Rows(CursorCtasCtesProp - 1).Item("Letra").ToString.Replace("'", "''") & "' AND CentroEmisor = " & dt1.Rows(CursorCtasCtesProp - 1).Item("CentroEmisor").ToString & " AND NumeroComprobante = " & dt1.Rows(CursorCtasCtesProp - 1).Item("NumeroComprobante").ToString & " AND CuotaNumero = " & dt1.Rows(CursorCtasCtesProp - 1).Item("CuotaNumero").ToString, BaseFinal) 'Genera una nueva consulta
            ' The key adds CuotaNumero to the voucher key, so each installment is checked on its
            ' own. Installments 1 and 2 of one voucher are two separate target rows. The query
            ' runs outside the Try, so an error here aborts the run.
            Reader = Comma.ExecuteReader() 'Que lee datos de la base.
            Reader.Read() 'Extrae los valores de una tabla.
            ' The row is treated as present only when the count is exactly 1.
            blnExiste = Reader.GetValue(0) = 1
            ' The reader is closed before the insert so the shared BaseFinal connection is free
            ' for ComaSQL.
            Reader.Close() 'Cerramos el Reader (facilita la programación)
            Reader = Nothing 'Se libera memoria del objeto Reader
            Comma = Nothing

            If Not blnExiste Then
                With Sql
                    ' The builder is cleared so that text from the previous row never leaks into
                    ' this statement.
                    .Length = 0
                    .Append("INSERT INTO CuentasCorrientesPagos")
                    .Append("           (IdSucursal")
                    .Append("           ,IdTipoComprobante")
                    .Append("           ,Letra")
                    .Append("           ,CentroEmisor")
                    .Append("           ,NumeroComprobante")
                    .Append("           ,CuotaNumero")
                    .Append("           ,Fecha")
                    .Append("           ,FechaVencimiento")
                    .Append("           ,ImporteCuota")
                    .Append("           ,SaldoCuota")
                    .Append("           ,IdFormasPago")
                    .Append("           ,Observacion")
                    .Append("           ,IdTipoComprobante2")
                    .Append("           ,NumeroComprobante2")
                    .Append("           ,CentroEmisor2")
                    .Append("           ,CuotaNumero2")
                    .Append("           ,Letra2")
                    .Append("           ,DescuentoRecargoPorc")
                    .Append("           ,DescuentoRecargo")
                    ' AppendLine only adds line breaks inside the statement, which SQL Server
                    ' reads as whitespace.
                    .AppendLine(" ,ImporteCapital")
                    .AppendLine(" ,ImporteInteres")
                    .Append(")     VALUES")
                    ' Values follow the column list by position. Text fields have their quotes
                    ' doubled, and numeric fields go in unquoted as their ToString text.
                    .AppendFormat("           ({0}", dt1.Rows(CursorCtasCtesProp - 1).Item("IdSucursal").ToString())
                    .AppendFormat("           ,'{0}'", dt1.Rows(CursorCtasCtesProp - 1).Item("IdTipoComprobante").ToString().Replace("'", "''"))
                    .AppendFormat("           ,'{0}'", dt1.Rows(CursorCtasCtesProp - 1).Item("Letra").ToString().Replace("'", "''"))
                    .AppendFormat("           ,{0}", dt1.Rows(CursorCtasCtesProp - 1).Item("CentroEmisor").ToString())
                    .AppendFormat("           ,{0}", dt1.Rows(CursorCtasCtesProp - 1).Item("NumeroComprobante").ToString())
                    .AppendFormat("           ,{0}", dt1.Rows(CursorCtasCtesProp - 1).Item("CuotaNumero").ToString())
                    ' Fecha goes through text and CDate under the current culture. An empty value
                    ' throws here and aborts the run, because this is outside the Try.
                    .AppendFormat("           ,'{0}'", ObtenerFecha(CDate(dt1.Rows(CursorCtasCtesProp - 1).Item("Fecha").ToString()), True))
                    ' A DBNull due date has an empty ToString, so it is written as a literal null.
                    If String.IsNullOrEmpty(dt1.Rows(CursorCtasCtesProp - 1).Item("FechaVencimiento").ToString()) Then
                        .AppendFormat("           ,null")
                    Else
                        .AppendFormat("           ,'{0}'", ObtenerFecha(CDate(dt1.Rows(CursorCtasCtesProp - 1).Item("FechaVencimiento").ToString()), True))
                    End If
                    ' ImporteCuota and SaldoCuota are written unquoted via ToString, so they
                    ' follow the current culture's number format.
                    .AppendFormat("           ,{0}", dt1.Rows(CursorCtasCtesProp - 1).Item("ImporteCuota").ToString())
                    .AppendFormat("           ,{0}", dt1.Rows(CursorCtasCtesProp - 1).Item("SaldoCuota").ToString())
                    .AppendFormat("           ,{0}", dt1.Rows(CursorCtasCtesProp - 1).Item("IdFormasPago").ToString())
                    .AppendFormat("           ,'{0}'", dt1.Rows(CursorCtasCtesProp - 1).Item("Observacion").ToString().Replace("'", "''"))
                    ' Each second-document field becomes a literal null when it is DBNull or
                    ' empty. Otherwise numeric fields are written unquoted, and text fields are
                    ' quoted with their quotes doubled.
                    If String.IsNullOrEmpty(dt1.Rows(CursorCtasCtesProp - 1).Item("IdTipoComprobante2").ToString()) Then
                        .Append("           ,null")
                    Else
                        .AppendFormat("           ,'{0}'", dt1.Rows(CursorCtasCtesProp - 1).Item("IdTipoComprobante2").ToString().Replace("'", "''"))
                    End If
                    If String.IsNullOrEmpty(dt1.Rows(CursorCtasCtesProp - 1).Item("NumeroComprobante2").ToString()) Then
                        .Append("           ,null")
                    Else
                        .AppendFormat("           ,{0}", dt1.Rows(CursorCtasCtesProp - 1).Item("NumeroComprobante2").ToString())
                    End If
                    If String.IsNullOrEmpty(dt1.Rows(CursorCtasCtesProp - 1).Item("CentroEmisor2").ToString()) Then
                        .Append("           ,null")
                    Else
                        .AppendFormat("           ,{0}", dt1.Rows(CursorCtasCtesProp - 1).Item("CentroEmisor2").ToString())
                    End If
                    If String.IsNullOrEmpty(dt1.Rows(CursorCtasCtesProp - 1).Item("CuotaNumero2").ToString()) Then
                        .Append("           ,null")
                    Else
                        .AppendFormat("           ,{0}", dt1.Rows(CursorCtasCtesProp - 1).Item("CuotaNumero2").ToString())
                    End If
                    If String.IsNullOrEmpty(dt1.Rows(CursorCtasCtesProp - 1).Item("Letra2").ToString()) Then
                        .Append("           ,null")
                    Else
                        .AppendFormat("           ,'{0}'", dt1.Rows(CursorCtasCtesProp - 1).Item("Letra2").ToString().Replace("'", "''"))
                    End If
                    ' The four trailing zeros fill DescuentoRecargoPorc, DescuentoRecargo,
                    ' ImporteCapital and ImporteInteres, whatever the source row holds.
                    .AppendFormat("           ,0")
                    .AppendFormat("           ,0")
                    .AppendFormat("           ,0")
                    .AppendFormat("           ,0")
                    .Append(")")
                End With

            Else

                With Sql
                    ' An empty builder yields an empty query, which the Try treats as "skip this
                    ' installment".
                    .Length = 0
                End With


            End If

            query = Sql.ToString

            ComaSQL.CommandType = CommandType.Text
            ComaSQL.CommandText = query

            Try
                ' Only inserts run inside the Try. The existence check and building the text can
                ' still abort the run.
                If query <> "" Then ComaSQL.ExecuteNonQuery()
            Catch ex As Exception
                ' Yes skips just this installment. No stops the migration with the database
                ' error's message.
                If MessageBox.Show("Problemas " & lblTablaActual.Text & ": " & ex.Message & vbCr & query & vbCr & vbCr & " ¿ Continua ?", Me.Text, MessageBoxButtons.YesNo, MessageBoxIcon.Question, MessageBoxDefaultButton.Button1) = Windows.Forms.DialogResult.No Then Throw New Exception(ex.Message)
            End Try

        Next

        ' Reports the source row count, which includes installments that were skipped or failed.
        Call CargarTabla("CtasCtesPropietariosPagos", lblTablaDestino.Text, dt1.Rows.Count)

    End Sub

End Class
