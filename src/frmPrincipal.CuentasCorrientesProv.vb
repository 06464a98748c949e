' Migrates supplier current-account data: each routine reads a whole source table through the
' BaseDestino connection (three-part name built from txtBaseDestino) into a DataTable, then writes
' it row by row into a table on BaseFinal. For each row it resolves the destination supplier id
' with GetIdProveedor from the row's document type and number, builds an INSERT whose values are
' named parameters registered by Parametro on the shared ComaSQL command, and executes it. All
' routines share ComaSQL, the progress controls and the CancelarProceso flag, so the command's
' connection and parameters are reset inside each routine. MigrarTablaCuentasCorrientesProv also
' empties CuentasCorrientesProvPagos and CuentasCorrientesProvCheques, and the routines for those
' two tables delete nothing, so they must run after it or their rows are wiped.
#Region "Imports"

Imports System.Text
Imports System.Data.SqlClient

#End Region ' Imports

Partial Public Class frmPrincipal
    Inherits System.Windows.Forms.Form


#Region "Declaraciones"

#End Region ' Declaraciones

#Region "Tablas"

#Region "Compras"

    ''' <summary>
    ''' Copies every row of MovimientosLiquidaciones into ComprasLiquidaciones, replacing the
    ''' source's supplier document pair with the destination supplier id; TablaActual is passed on
    ''' by reference to IndicadorMigracionSQLServer.
    ''' </summary>
    Public Sub MigrarTablaCuentasMovimientosLiquidaciones(ByRef TablaActual As Long)

        Dim SqlStr As String
        Dim IdProveedor As Long
        Dim _texto As New StringBuilder("")
        Dim Adaptador As New SqlDataAdapter

        Dim i As Long
        Dim TotalRegistros As Long
        Dim Tabla As DataTable

        Call IndicadorMigracionSQLServer(TablaActual)

        ' This label text is also the object name in the SELECT and in error messages, so changing
        ' its format changes the query.
        lblTablaActual.Text = txtBaseDestino.Text & ".dbo." & "MovimientosLiquidaciones"
        lblTablaDestino.Text = "ComprasLiquidaciones"

        SqlStr = "SELECT * FROM " & lblTablaActual.Text
        Tabla = Nothing
        Tabla = New DataTable

        ' ComaSQL is shared, so the Fill must run while it still points at BaseDestino; it is
        ' switched to BaseFinal only after the source is fully loaded.
        ComaSQL.Connection = BaseDestino
        ComaSQL.CommandText = SqlStr

        Adaptador.SelectCommand = ComaSQL
        ' The entire source table is held in memory before any write; with an empty source the
        ' loop never runs, but the destination is still emptied below.
        Adaptador.Fill(Tabla)

        Application.DoEvents()

        TotalRegistros = Tabla.Rows.Count
        ComaSQL.Connection = BaseFinal

        ' No transaction wraps the delete and the inserts, so a cancel or an abort midway leaves
        ' the destination holding only the rows inserted so far.
        SqlStr = "DELETE FROM " & lblTablaDestino.Text
        ComaSQL.CommandType = CommandType.Text
        ComaSQL.CommandText = SqlStr
        ComaSQL.ExecuteNonQuery()

        ' i is 1-based for the progress display; rows are read with index i - 1.
        For i = 1 To TotalRegistros

            ' The flag is checked once per row; the DoEvents calls are what let UI events run
            ' between rows so it can change.
            If CancelarProceso Then
                Throw New Exception("Proceso Cancelado por el Usuario")
            End If

            ' Percentage of rows done, truncated: row 3 of 8 gives Int(37.5) = 37, the last row
            ' gives 100; TotalRegistros is at least 1 inside the loop, so there is no division by
            ' zero.
            prgRegistros.Value = Int(i / TotalRegistros * 100)
            lblAvanceRegistros.Text = i.ToString & " / " & TotalRegistros
            Application.DoEvents()

            ' The document type is trimmed but the number is passed unchanged; a source row
            ' lacking either column makes Item throw ArgumentException.
            IdProveedor = GetIdProveedor(Tabla.Rows(i - 1).Item("TipoDocProveedor").ToString.Trim, Tabla.Rows(i - 1).Item("NroDocProveedor").ToString)

            ' Parametro adds to the command's collection, so without clearing, every row would
            ' pile up another entry under the same names.
            ComaSQL.Parameters.Clear()

            ' The builder is reused across rows; setting Length to 0 discards the previous
            ' statement.
            With _texto
                .Length = 0 : .AppendLine("INSERT INTO ComprasLiquidaciones ")

                .AppendLine("           (IdSucursal")
                .AppendLine("           ,IdTipoComprobante")
                .AppendLine("           ,Letra")
                .AppendLine("           ,CentroEmisor")
                .AppendLine("           ,NumeroComprobante")
                .AppendLine("           ,idProveedor")
                .AppendLine("           ,Orden")
                .AppendLine("           ,IdConcepto")
                .AppendLine("           ,ImporteALiquidar")
                .AppendLine("           ,FechaLiquidacion")
                .AppendLine("           ,Liquidado")
                .AppendLine("           ,PeriodoLiquidacion")

                .AppendLine(") VALUES ")
                ' Parametro registers the value and returns only its name, so the SQL text holds
                ' placeholders while values travel separately; columns passed through ToString
                ' turn DBNull into an empty string instead of NULL.
                .Append(" ( " & Parametro("@IdSucursal", Tabla.Rows(i - 1).Item("IdSucursal")))
                .Append(" , " & Parametro("@IdTipoComprobante", Tabla.Rows(i - 1).Item("IdTipoComprobante").ToString))
                .Append(" , " & Parametro("@Letra", Tabla.Rows(i - 1).Item("Letra").ToString))
                .Append(" , " & Parametro("@CentroEmisor", Tabla.Rows(i - 1).Item("CentroEmisor")))
                .Append(" , " & Parametro("@NumeroComprobante", Tabla.Rows(i - 1).Item("NumeroComprobante")))
                ' The supplier id goes in as a literal, not a parameter; being a Long it can only
                ' contribute digits and a sign.
                .Append(" , " & IdProveedor)
                .Append(" , " & Parametro("@Orden", Tabla.Rows(i - 1).Item("Orden")))
                .Append(" , " & Parametro("@IdConcepto", Tabla.Rows(i - 1).Item("IdConcepto")))
                .Append(" , " & Parametro("@ImporteALiquidar", Tabla.Rows(i - 1).Item("ImporteALiquidar")))
                .Append(" , " & Parametro("@FechaLiquidacion", Tabla.Rows(i - 1).Item("FechaLiquidacion")))
                .Append(" ," & Parametro("@Liquidado", Tabla.Rows(i - 1).Item("Liquidado").ToString))
                .Append(" , " & Parametro("@PeriodoLiquidacion", Tabla.Rows(i - 1).Item("PeriodoLiquidacion").ToString))


                .Append(")")
            End With

            SqlStr = _texto.ToString
            ComaSQL.CommandType = CommandType.Text
            ComaSQL.CommandText = SqlStr

            ' Only the execution is inside the Try; errors while building the statement, such as a
            ' missing column, skip the prompt and end the migration at once.
            Try
                If SqlStr <> "" Then
                    ComaSQL.ExecuteNonQuery()
                End If
            Catch ex As Exception

                ' Yes skips the failed row and continues; No rethrows with only the message,
                ' stopping the migration with earlier inserts kept.
                If MessageBox.Show("Problemas " & lblTablaActual.Text & ": " & ex.Message & vbCr & SqlStr & vbCr & vbCr & " ¿ Continua ?", Text, MessageBoxButtons.YesNo, MessageBoxIcon.Question, MessageBoxDefaultButton.Button1) = Windows.Forms.DialogResult.No Then
                    Throw New Exception(ex.Message)

                End If

            End Try

        Next

        ' The count passed is the number of rows read, which includes any rows the user chose to
        ' skip.
        Call CargarTabla("MovimientosLiquidaciones", lblTablaDestino.Text, Tabla.Rows.Count)

    End Sub

    ''' <summary>
    ''' Same read–resolve–insert flow for voucher headers into CuentasCorrientesProv, with fixed
    ''' values for several columns and marker values identifying migrated rows.
    ''' </summary>
    Public Sub MigrarTablaCuentasCorrientesProv(ByRef TablaActual As Long)

        Dim SqlStr As String
        Dim _texto As New StringBuilder("")
        Dim Adaptador As New SqlDataAdapter

        Dim i As Long
        Dim TotalRegistros As Long
        Dim Tabla As DataTable
        Dim IdProveedor As Long

        Call IndicadorMigracionSQLServer(TablaActual)

        lblTablaActual.Text = txtBaseDestino.Text & ".dbo." & "CuentasCorrientesProv"
        lblTablaDestino.Text = "CuentasCorrientesProv"

        SqlStr = "SELECT * FROM " & lblTablaActual.Text
        Tabla = Nothing
        Tabla = New DataTable

        ComaSQL.Connection = BaseDestino
        ComaSQL.CommandText = SqlStr

        Adaptador.SelectCommand = ComaSQL
        Adaptador.Fill(Tabla)

        Application.DoEvents()

        TotalRegistros = Tabla.Rows.Count
        ComaSQL.Connection = BaseFinal

        ' This is the only place the payments and cheques tables are emptied, so their migration
        ' routines, which insert without deleting, have to run after this one.
        SqlStr = "DELETE FROM CuentasCorrientesProvPagos"
        ComaSQL.CommandType = CommandType.Text
        ComaSQL.CommandText = SqlStr
        ComaSQL.ExecuteNonQuery()

        SqlStr = "DELETE FROM CuentasCorrientesProvCheques"
        ComaSQL.CommandType = CommandType.Text
        ComaSQL.CommandText = SqlStr
        ComaSQL.ExecuteNonQuery()

        SqlStr = "DELETE FROM " & lblTablaDestino.Text
        ComaSQL.CommandType = CommandType.Text
        ComaSQL.CommandText = SqlStr
        ComaSQL.ExecuteNonQuery()


        For i = 1 To TotalRegistros

            If CancelarProceso Then
                Throw New Exception("Proceso Cancelado por el Usuario")
            End If

            prgRegistros.Value = Int(i / TotalRegistros * 100)
            lblAvanceRegistros.Text = i.ToString & " / " & TotalRegistros
            Application.DoEvents()

            IdProveedor = GetIdProveedor(Tabla.Rows(i - 1).Item("TipoDocProveedor").ToString.Trim, Tabla.Rows(i - 1).Item("NroDocProveedor").ToString)

            ComaSQL.Parameters.Clear()

            With _texto
                ' Append rather than AppendLine keeps the column list on one line; the spaces
                ' inside each literal keep the names separated.
                .Length = 0 : .Append("INSERT INTO CuentasCorrientesProv")

                .Append("           (IdSucursal")
                .Append("           ,IdTipoComprobante")
                .Append("           ,Letra")
                .Append("           ,CentroEmisor")
                .Append("           ,NumeroComprobante")
                .Append("           ,Fecha")
                .Append("           ,FechaVencimiento")
                .Append("           ,ImporteTotal")
                .Append("           ,IdProveedor")
                .Append("           ,IdFormasPago")
                .Append("           ,Observacion")
                .Append("           ,Saldo")
                .Append("           ,CantidadCuotas")
                .Append("           ,importePesos")
                .Append("           ,importeDolares")
                .Append("           ,ImporteTickets")
                .Append("           ,importeTransfBancaria")
                .Append("           ,importeCheques")
                .Append("           ,importeEuros")
                .Append("           ,idCuentaBancaria")
                .Append("           ,importeRetenciones")
                .Append("           ,ImporteTarjetas")
                .Append("           ,IdEstadoComprobante")
                .Append("           ,IdUsuario")
                .Append("           ,FechaActualizacion")
                .AppendLine(" ,MetodoGrabacion")
                .AppendLine(" ,IdFuncion")
                .Append(")     VALUES")

                .Append("           (" & Parametro("@IdSucursal", Tabla.Rows(i - 1).Item("IdSucursal")))
                .Append("           ," & Parametro("@IdTipoComprobante", Tabla.Rows(i - 1).Item("IdTipoComprobante").ToString))
                .Append("           ," & Parametro("@Letra", Tabla.Rows(i - 1).Item("Letra").ToString))
                .Append("           ," & Parametro("@CentroEmisor", Tabla.Rows(i - 1).Item("CentroEmisor")))
                .Append("           ," & Parametro("@NumeroComprobante", Tabla.Rows(i - 1).Item("NumeroComprobante")))
                .Append("           ," & Parametro("@Fecha", Tabla.Rows(i - 1).Item("Fecha")))
                ' A null or empty due date is written as the SQL literal null; AppendFormat
                ' without placeholders just appends the text.
                If String.IsNullOrEmpty(Tabla.Rows(i - 1).Item("FechaVencimiento").ToString) Then
                    .AppendFormat("           ,null")
                Else
                    .Append("           ," & Parametro("@FechaVencimiento", Tabla.Rows(i - 1).Item("FechaVencimiento")))
                End If

                .Append("           ," & Parametro("@ImporteTotal", Tabla.Rows(i - 1).Item("ImporteTotal")))
                ' Supplier id inserted as a numeric literal, in the column position of
                ' IdProveedor.
                .AppendFormat("           ,{0}", IdProveedor)
                .Append("           ," & Parametro("@IdFormasPago", Tabla.Rows(i - 1).Item("IdFormasPago")))
                .Append("           ," & Parametro("@Observacion", Tabla.Rows(i - 1).Item("Observacion").ToString))
                .Append("           ," & Parametro("@Saldo", Tabla.Rows(i - 1).Item("Saldo")))
                .Append("           ," & Parametro("@CantidadCuotas", Tabla.Rows(i - 1).Item("CantidadCuotas")))
                .Append("           ," & Parametro("@importePesos", Tabla.Rows(i - 1).Item("importePesos")))
                .Append("           ," & Parametro("@importeDolares", Tabla.Rows(i - 1).Item("importeDolares")))
                .Append("           ," & Parametro("@ImporteTickets", Tabla.Rows(i - 1).Item("ImporteTickets")))
                .Append("           ," & Parametro("@importeTransfBancaria", Tabla.Rows(i - 1).Item("importeTransfBancaria")))
                .Append("           ," & Parametro("@importeCheques", Tabla.Rows(i - 1).Item("importeCheques")))
                ' importeEuros is always 0, whatever the source holds.
                .AppendFormat("           ,0")

                ' A null or empty bank account becomes NULL; otherwise the source value is passed
                ' as a parameter.
                If Not String.IsNullOrEmpty(Tabla.Rows(i - 1).Item("idCuentaBancaria").ToString) Then
                    .Append("           ," & Parametro("@idCuentaBancaria", Tabla.Rows(i - 1).Item("idCuentaBancaria")))
                Else
                    .AppendLine("           ,NULL")
                End If
                ' importeRetenciones is always 0.
                .AppendFormat("           ,0")

                .Append("           ," & Parametro("@ImporteTarjetas", Tabla.Rows(i - 1).Item("ImporteTarjetas")))

                .Append("           ," & Parametro("@IdEstadoComprobante", Tabla.Rows(i - 1).Item("IdEstadoComprobante").ToString))
                .Append("           ," & Parametro("@IdUsuario", Tabla.Rows(i - 1).Item("IdUsuario").ToString))

                ' FechaActualizacion is the migration time, not a source value.
                .AppendFormat("           ,'{0}'", ObtenerFecha(Date.Now, True))

                ' MetodoGrabacion and IdFuncion get the same quoted literals on every migrated
                ' row, marking them as written by this migration.
                .AppendLine(" ,'M'")
                .AppendLine(" ,'MovimientosDeCompras'")

                .Append(")")

            End With

            SqlStr = _texto.ToString
            ComaSQL.CommandType = CommandType.Text
            ComaSQL.CommandText = SqlStr

            Try
                If SqlStr <> "" Then
                    ComaSQL.ExecuteNonQuery()
                End If
            Catch ex As Exception

                ' Same per-row choice as the other routines: Yes skips this header, No stops the
                ' whole run.
                If MessageBox.Show("Problemas " & lblTablaActual.Text & ": " & ex.Message & vbCr & SqlStr & vbCr & vbCr & " ¿ Continua ?", Text, MessageBoxButtons.YesNo, MessageBoxIcon.Question, MessageBoxDefaultButton.Button1) = Windows.Forms.DialogResult.No Then
                    Throw New Exception(ex.Message)

                End If

            End Try

        Next

        ' Reports rows read, not rows inserted.
        Call CargarTabla("CuentasCorrientesProv", lblTablaDestino.Text, Tabla.Rows.Count)

    End Sub

    ''' <summary>
    ''' Copies instalment rows into CuentasCorrientesProvPagos; nothing is deleted here, so running
    ''' it again without first running the header routine inserts every row a second time.
    ''' </summary>
    Public Sub MigrarTablaCuentasCorrientesProvPagos(ByRef TablaActual As Long)

        Dim SqlStr As String
        Dim _texto As New StringBuilder("")
        Dim Adaptador As New SqlDataAdapter

        Dim i As Long
        Dim TotalRegistros As Long
        Dim Tabla As DataTable
        Dim IdProveedor As Long

        Call IndicadorMigracionSQLServer(TablaActual)

        lblTablaActual.Text = txtBaseDestino.Text & ".dbo." & "CuentasCorrientesProvPagos"
        lblTablaDestino.Text = "CuentasCorrientesProvPagos"

        SqlStr = "SELECT * FROM " & lblTablaActual.Text
        Tabla = Nothing
        Tabla = New DataTable

        ComaSQL.Connection = BaseDestino
        ComaSQL.CommandText = SqlStr

        Adaptador.SelectCommand = ComaSQL
        Adaptador.Fill(Tabla)

        Application.DoEvents()

        TotalRegistros = Tabla.Rows.Count
        ComaSQL.Connection = BaseFinal

        ' Same per-row loop; the command is already pointed at BaseFinal above.
        For i = 1 To TotalRegistros

            If CancelarProceso Then
                Throw New Exception("Proceso Cancelado por el Usuario")
            End If

            prgRegistros.Value = Int(i / TotalRegistros * 100)
            lblAvanceRegistros.Text = i.ToString & " / " & TotalRegistros
            Application.DoEvents()

            IdProveedor = GetIdProveedor(Tabla.Rows(i - 1).Item("TipoDocProveedor").ToString.Trim, Tabla.Rows(i - 1).Item("NroDocProveedor").ToString)

            ComaSQL.Parameters.Clear()

            With _texto
                .Length = 0 : .Append("INSERT INTO CuentasCorrientesProvPagos")

                .Append("           (IdSucursal")
                .Append("           ,IdTipoComprobante")
                .Append("           ,Letra")
                .Append("           ,CentroEmisor")
                .Append("           ,NumeroComprobante")
                .Append("           ,CuotaNumero")
                .Append("           ,IdProveedor")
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
                .Append(")     VALUES")


                .Append("           (" & Parametro("@IdSucursal", Tabla.Rows(i - 1).Item("IdSucursal")))
                .Append("           ," & Parametro("@IdTipoComprobante", Tabla.Rows(i - 1).Item("IdTipoComprobante").ToString))
                .Append("           ," & Parametro("@Letra", Tabla.Rows(i - 1).Item("Letra").ToString))
                .Append("           ," & Parametro("@CentroEmisor", Tabla.Rows(i - 1).Item("CentroEmisor")))
                .Append("           ," & Parametro("@NumeroComprobante", Tabla.Rows(i - 1).Item("NumeroComprobante")))

                .Append("           ," & Parametro("@CuotaNumero", Tabla.Rows(i - 1).Item("CuotaNumero")))
                ' Supplier id placed between CuotaNumero and Fecha, matching the column list
                ' order.
                .AppendFormat("           ,{0}", IdProveedor)

                .Append("           ," & Parametro("@Fecha", Tabla.Rows(i - 1).Item("Fecha")))
                ' Unlike the header routine, a DBNull due date goes through Parametro; If(Valor,
                ' DBNull.Value) keeps DBNull as is, so it still reaches the column as NULL.
                .Append("           ," & Parametro("@FechaVencimiento", Tabla.Rows(i - 1).Item("FechaVencimiento")))
                .Append("           ," & Parametro("@ImporteCuota", Tabla.Rows(i - 1).Item("ImporteCuota")))
                .Append("           ," & Parametro("@SaldoCuota", Tabla.Rows(i - 1).Item("SaldoCuota")))
                .Append("           ," & Parametro("@IdFormasPago", Tabla.Rows(i - 1).Item("IdFormasPago")))
                .Append("           ," & Parametro("@Observacion", Tabla.Rows(i - 1).Item("Observacion").ToString))
                ' Each of the five secondary reference columns is checked on its own: a row with
                ' NumeroComprobante2 null but IdTipoComprobante2 set writes null for the number
                ' and a parameter for the type.
                If String.IsNullOrEmpty(Tabla.Rows(i - 1).Item("IdTipoComprobante2").ToString) Then
                    .Append("           ,null")
                Else
                    .Append("           ," & Parametro("@IdTipoComprobante2", Tabla.Rows(i - 1).Item("IdTipoComprobante2").ToString))
                End If

                If String.IsNullOrEmpty(Tabla.Rows(i - 1).Item("NumeroComprobante2").ToString) Then
                    .Append("           ,null")
                Else
                    .Append("           ," & Parametro("@NumeroComprobante2", Tabla.Rows(i - 1).Item("NumeroComprobante2")))
                End If

                If String.IsNullOrEmpty(Tabla.Rows(i - 1).Item("CentroEmisor2").ToString) Then
                    .Append("           ,null")
                Else
                    .Append("           ," & Parametro("@CentroEmisor2", Tabla.Rows(i - 1).Item("CentroEmisor2")))
                End If

                If String.IsNullOrEmpty(Tabla.Rows(i - 1).Item("CuotaNumero2").ToString) Then
                    .Append("           ,null")
                Else
                    .Append("           ," & Parametro("@CuotaNumero2", Tabla.Rows(i - 1).Item("CuotaNumero2")))
                End If

                If String.IsNullOrEmpty(Tabla.Rows(i - 1).Item("Letra2").ToString) Then
                    .Append("           ,null")
                Else
                    .Append("           ," & Parametro("@Letra2", Tabla.Rows(i - 1).Item("Letra2").ToString))
                End If


                ' DescuentoRecargoPorc and DescuentoRecargo are always 0.
                .AppendFormat("           ,0")
                .AppendFormat("           ,0")
                .Append(")")

            End With

            ' The statement always contains text here, so the emptiness check never prevents
            ' execution.
            SqlStr = _texto.ToString
            ComaSQL.CommandType = CommandType.Text
            ComaSQL.CommandText = SqlStr

            Try
                If SqlStr <> "" Then
                    ComaSQL.ExecuteNonQuery()
                End If
            Catch ex As Exception

                ' Yes skips this instalment, No stops the run.
                If MessageBox.Show("Problemas " & lblTablaActual.Text & ": " & ex.Message & vbCr & SqlStr & vbCr & vbCr & " ¿ Continua ?", Text, MessageBoxButtons.YesNo, MessageBoxIcon.Question, MessageBoxDefaultButton.Button1) = Windows.Forms.DialogResult.No Then
                    Throw New Exception(ex.Message)

                End If

            End Try

        Next

        ' Reports rows read from CuentasCorrientesProvPagos to CargarTabla.
        Call CargarTabla("CuentasCorrientesProvPagos", lblTablaDestino.Text, Tabla.Rows.Count)

    End Sub

    ''' <summary>
    ''' Copies cheque rows into CuentasCorrientesProvCheques, each tied to a voucher by branch,
    ''' type, letter, issuing point and number plus the resolved supplier; nothing is deleted here.
    ''' </summary>
    Public Sub MigrarTablaCuentasCorrientesProvCheques(ByRef TablaActual As Long)

        Dim SqlStr As String
        Dim _texto As New StringBuilder("")
        Dim Adaptador As New SqlDataAdapter

        Dim i As Long
        Dim TotalRegistros As Long
        Dim Tabla As DataTable
        Dim IdProveedor As Long

        Call IndicadorMigracionSQLServer(TablaActual)

        lblTablaActual.Text = txtBaseDestino.Text & ".dbo." & "CuentasCorrientesProvCheques"
        lblTablaDestino.Text = "CuentasCorrientesProvCheques"

        SqlStr = "SELECT * FROM " & lblTablaActual.Text
        Tabla = Nothing
        Tabla = New DataTable

        ComaSQL.Connection = BaseDestino
        ComaSQL.CommandText = SqlStr

        Adaptador.SelectCommand = ComaSQL
        Adaptador.Fill(Tabla)

        Application.DoEvents()

        TotalRegistros = Tabla.Rows.Count
        ComaSQL.Connection = BaseFinal

        For i = 1 To TotalRegistros

            If CancelarProceso Then
                Throw New Exception("Proceso Cancelado por el Usuario")
            End If

            prgRegistros.Value = Int(i / TotalRegistros * 100)
            lblAvanceRegistros.Text = i.ToString & " / " & TotalRegistros
            Application.DoEvents()

            IdProveedor = GetIdProveedor(Tabla.Rows(i - 1).Item("TipoDocProveedor").ToString.Trim, Tabla.Rows(i - 1).Item("NroDocProveedor").ToString)

            ComaSQL.Parameters.Clear()

            With _texto
                .Length = 0 : .Append("INSERT INTO CuentasCorrientesProvCheques")

                .Append("           (IdSucursal")
                .Append("           ,IdProveedor")
                .Append("           ,IdTipoComprobante")
                .Append("           ,Letra")
                .Append("           ,CentroEmisor")
                .Append("           ,NumeroComprobante")
                .Append("           ,NumeroCheque")
                .Append("           ,IdBanco")
                .Append("           ,IdBancoSucursal")
                ' The closing parenthesis of the column list is inside this literal, so VALUES
                ' follows directly.
                .Append("           ,IdLocalidad)")
                .Append("     VALUES")
                .Append("           (" & Parametro("@IdSucursal", Tabla.Rows(i - 1).Item("IdSucursal")))
                ' Supplier id is the second value, matching IdProveedor's place in the column
                ' list.
                .AppendFormat("           ,{0}", IdProveedor)
                .Append("           ," & Parametro("@IdTipoComprobante", Tabla.Rows(i - 1).Item("IdTipoComprobante").ToString))
                .Append("           ," & Parametro("@Letra", Tabla.Rows(i - 1).Item("Letra").ToString))
                .Append("           ," & Parametro("@CentroEmisor", Tabla.Rows(i - 1).Item("CentroEmisor")))
                .Append("           ," & Parametro("@NumeroComprobante", Tabla.Rows(i - 1).Item("NumeroComprobante")))
                .Append("           ," & Parametro("@NumeroCheque", Tabla.Rows(i - 1).Item("NumeroCheque")))
                .Append("           ," & Parametro("@IdBanco", Tabla.Rows(i - 1).Item("IdBanco")))
                .Append("           ," & Parametro("@IdBancoSucursal", Tabla.Rows(i - 1).Item("IdBancoSucursal")))
                .Append("           ," & Parametro("@IdLocalidad", Tabla.Rows(i - 1).Item("IdLocalidad")))
                .Append(")")

            End With

            SqlStr = _texto.ToString
            ComaSQL.CommandType = CommandType.Text
            ComaSQL.CommandText = SqlStr

            Try
                If SqlStr <> "" Then
                    ComaSQL.ExecuteNonQuery()
                End If
            Catch ex As Exception

                ' Yes skips this cheque row, No stops the run.
                If MessageBox.Show("Problemas " & lblTablaActual.Text & ": " & ex.Message & vbCr & SqlStr & vbCr & vbCr & " ¿ Continua ?", Text, MessageBoxButtons.YesNo, MessageBoxIcon.Question, MessageBoxDefaultButton.Button1) = Windows.Forms.DialogResult.No Then
                    Throw New Exception(ex.Message)

                End If

            End Try

        Next

        ' Reports rows read from CuentasCorrientesProvCheques to CargarTabla.
        Call CargarTabla("CuentasCorrientesProvCheques", lblTablaDestino.Text, Tabla.Rows.Count)

    End Sub

    ''' <summary>
    ''' Registers a value on the shared ComaSQL under the given name and returns that name for the
    ''' SQL text; Nothing becomes DBNull.Value. AddWithValue infers the SQL type from the .NET type,
    ''' so values passed as strings go as text. Each name may appear once per statement, and callers
    ''' must clear the parameters before building the next one.
    ''' </summary>
    Private Function Parametro(ByVal Nombre As String, ByVal Valor As Object) As String
        ComaSQL.Parameters.AddWithValue(Nombre, If(Valor, DBNull.Value))
        Return Nombre
    End Function

#End Region ' Compras


#End Region ' Tablas

End Class
