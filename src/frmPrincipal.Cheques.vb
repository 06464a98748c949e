' Migrates check data from the source database (BaseDestino) into the final one (BaseFinal), one
' table per method, using the class's shared command, reader and connection fields. Each method
' follows the same order. It reports the current table through IndicadorMigracionSQLServer, fills
' a DataTable from the source with ComaSQL, then repoints ComaSQL at BaseFinal and writes each row
' with SQL built as text. Each loop iteration checks CancelarProceso, updates the progress bar and
' yields to the UI. A failing statement asks the user whether to continue. At the end, CargarTabla
' records the number of source rows read.
Imports System.Data.SqlClient
Imports System.Text

Partial Public Class frmPrincipal
    Inherits System.Windows.Forms.Form

    'Conexiones con SQL Server

    'Manejador de conexiones

    'Diferentes variables

#Region "Migrar Tablas"


    ''' <summary>
    ''' Copies the source Cheques rows into BaseFinal. A cheque already there under the same
    ''' five-column key is updated. A new one is inserted, unless its state is ALTA, in which case
    ''' it is skipped.
    ''' </summary>
    Sub MigrarTablaCheques(ByRef TablaActual As Long)
        ' One builder is reused for every row and emptied with Length = 0 before each statement,
        ' so text from the previous row is never carried over.
        Dim SQL As New StringBuilder("")
        Dim da As SqlDataAdapter


        Dim i As Long
        Dim intIdCliente As Long
        Dim intIdProveedor As Long
        Dim TotalRegistros As Long
        Dim SQL_Comando As String = ""
        Dim TablaDatos As DataTable = Nothing

        'Controlamos que tabla que estamos procesando en el Proceso
        IndicadorMigracionSQLServer(TablaActual)

        ' The label doubles as the fully qualified source name for the SELECT and as the table
        ' name shown in error prompts.
        lblTablaActual.Text = Me.txtBaseDestino.Text & ".dbo.Cheques"
        Me.lblTablaDestino.Text = "Cheques"

        da = New SqlDataAdapter
        ' With txtBaseDestino holding Origen, this reads SELECT * FROM Origen.dbo.Cheques, so the
        ' source database is chosen entirely by that text box.
        SQL_Comando = "SELECT * FROM " & lblTablaActual.Text
        TablaDatos = Nothing
        TablaDatos = New DataTable
        ' The shared ComaSQL first points at the source, and Fill loads every source row into
        ' memory before any write to BaseFinal starts.
        ComaSQL.Connection = BaseDestino
        ComaSQL.CommandText = SQL_Comando
        da.SelectCommand = ComaSQL
        da.Fill(TablaDatos)
        System.Windows.Forms.Application.DoEvents()

        ' With zero rows the loop below never runs, so the progress division by TotalRegistros is
        ' never reached.
        TotalRegistros = TablaDatos.Rows.Count

        ' The same command object is reused for writes, so this switch has to come after Fill;
        ' every INSERT and UPDATE below goes to BaseFinal.
        ComaSQL.Connection = BaseFinal

        'Bucle que realiza el barrido de los datos
        For i = 1 To TotalRegistros
            'Me fijo  Si se apreto el boton de Cancelar
            If Me.CancelarProceso Then
                ' Cancelling ends the method by exception, and rows already written to BaseFinal
                ' stay as they are.
                Throw New Exception("Proceso Cancelado por el Usuario")
            End If
            'Mostramos la barra de progreso
            Me.prgRegistros.Value = Int(i / TotalRegistros * 100)
            'Mostramos el numero de Registros
            Me.lblAvanceRegistros.Text = i.ToString() & " / " & TotalRegistros
            ' The bar shows Int(i / TotalRegistros * 100), so row 3 of 8 shows 37 and the last row
            ' shows 100. DoEvents lets the form repaint and lets a cancel click set
            ' CancelarProceso before the next row.
            System.Windows.Forms.Application.DoEvents()

            ' Existence is tested in BaseFinal on IdSucursal, NumeroCheque, IdBanco,
            ' IdBancoSucursal and IdLocalidad. IdSucursal is sent quoted, with apostrophes
            ' doubled; the other four are placed raw as numbers.
            Comma = New SqlCommand("SELECT count(*) FROM Cheques Where IdSucursal = '" & TablaDatos.Rows(i - 1).Item("IdSucursal").ToString().Replace("'", "''") & "' AND NumeroCheque = " & TablaDatos.Rows(i - 1).Item("NumeroCheque").ToString() & " AND IdBanco = " & TablaDatos.Rows(i - 1).Item("IdBanco").ToString() & " AND IdBancoSucursal = " & TablaDatos.Rows(i - 1).Item("IdBancoSucursal").ToString() & " AND IdLocalidad = " & TablaDatos.Rows(i - 1).Item("IdLocalidad").ToString(), BaseFinal)
            ' Comma and Reader are class-level fields, so they are released after each check
            ' rather than kept between rows.
            Reader = Comma.ExecuteReader()
            Reader.Read()

            ' Only a count of exactly 1 counts as existing, so 0 or several matching rows both
            ' take the insert path. The reader is closed before ComaSQL runs on the same BaseFinal
            ' connection, because SqlClient allows one open reader per connection unless MARS is
            ' enabled.
            blnExiste = (Reader.GetValue(0) = 1)
            Reader.Close()

            Reader = Nothing
            Comma = Nothing

            If Not blnExiste Then 'Si no existe lo creo
                ' A new cheque whose state is ALTA leaves SQL empty, and the empty-string check at
                ' execution skips it; a cheque that already exists is updated whatever its state.
                If Not (TablaDatos.Rows(i - 1).Item("IdEstadoCheque").ToString() = "ALTA") Then
                    With SQL
                        .Length = 0
                        .Append("INSERT INTO Cheques")

                        .Append("           (IdSucursal")
                        .Append("           ,NumeroCheque")
                        .Append("           ,IdBanco")
                        .Append("           ,IdBancoSucursal")
                        .Append("           ,idLocalidad")
                        .Append("           ,FechaEmision")
                        .Append("           ,FechaCobro")
                        .Append("           ,Titular")
                        .Append("           ,Importe")

                        .Append("           ,IdCajaIngreso")
                        .Append("           ,NroPlanillaIngreso")
                        .Append("           ,NroMovimientoIngreso")
                        .Append("           ,IdCajaEgreso")
                        .Append("           ,NroPlanillaEgreso")
                        .Append("           ,NroMovimientoEgreso")

                        .Append("           ,EsPropio")
                        .Append("           ,IdCuentaBancaria")
                        .Append("           ,IdEstadoCheque")
                        .Append("           ,IdEstadoChequeAnt")
                        .Append("           ,IdCliente")
                        .Append("           ,IdProveedor")
                        .Append("           ,Cuit")
                        .Append(" ) VALUES ( ")

                        ' Values follow the column list above in the same order. Key and amount
                        ' columns are written unquoted, so the source must hold plain numbers
                        ' there.
                        .AppendFormat("           {0}", TablaDatos.Rows(i - 1).Item("IdSucursal").ToString())
                        .AppendFormat("           ,{0}", TablaDatos.Rows(i - 1).Item("NumeroCheque").ToString())
                        .AppendFormat("           ,{0}", TablaDatos.Rows(i - 1).Item("IdBanco").ToString())
                        .AppendFormat("           ,{0}", TablaDatos.Rows(i - 1).Item("IdBancoSucursal").ToString())
                        .AppendFormat("           ,{0}", TablaDatos.Rows(i - 1).Item("idLocalidad").ToString())
                        ' DBNull converts to an empty string, which becomes SQL null. Otherwise
                        ' the text goes through CDate and ObtenerFecha and is written inside
                        ' quotes.
                        If String.IsNullOrEmpty(TablaDatos.Rows(i - 1).Item("FechaEmision").ToString()) Then
                            .Append("           ,null")
                        Else
                            .AppendFormat("           ,'{0}'", ObtenerFecha(CDate(TablaDatos.Rows(i - 1).Item("FechaEmision").ToString()), False))
                        End If
                        If String.IsNullOrEmpty(TablaDatos.Rows(i - 1).Item("FechaCobro").ToString()) Then
                            .Append("           ,null")
                        Else
                            .AppendFormat("           ,'{0}'", ObtenerFecha(CDate(TablaDatos.Rows(i - 1).Item("FechaCobro").ToString()), False))
                        End If
                        ' Apostrophes are doubled, so O'Neil is written as 'O''Neil'.
                        .AppendFormat("           ,'{0}'", TablaDatos.Rows(i - 1).Item("Titular").ToString().Replace("'", "''"))
                        .AppendFormat("           ,{0}", TablaDatos.Rows(i - 1).Item("Importe").ToString())

                'Lógica de inserción de las planillas de CAJA en las que el documento fue ingresado en caja
                ' ========================================================================================================================
                        If Not String.IsNullOrEmpty(TablaDatos.Rows(i - 1).Item("NroPlanillaIngreso").ToString()) Then

                            ' Whether NroPlanillaIngreso is present decides all three income
                            ' columns together: when it is empty, IdCajaIngreso and
                            ' NroMovimientoIngreso are written as NULL even if they hold values.
                            .AppendFormat("           ,{0}", TablaDatos.Rows(i - 1).Item("IdCajaIngreso").ToString())
                            .AppendFormat("           ,{0}", TablaDatos.Rows(i - 1).Item("NroPlanillaIngreso").ToString())
                            .AppendFormat("           ,{0}", TablaDatos.Rows(i - 1).Item("NroMovimientoIngreso").ToString())

                        Else
                            .AppendFormat("           ,NULL")
                            .AppendFormat("           ,NULL")
                            .AppendFormat("           ,NULL")


                        End If
                ' ========================================================================================================================

                'Lógica de inserción de los datos de egreso del documento

                ' ========================================================================================================================

                        If Not String.IsNullOrEmpty(TablaDatos.Rows(i - 1).Item("NroPlanillaEgreso").ToString()) Then

                            ' The outgoing-cash columns follow the same rule, keyed only on
                            ' NroPlanillaEgreso.
                            .AppendFormat("           ,{0}", TablaDatos.Rows(i - 1).Item("IdCajaEgreso").ToString())
                            .AppendFormat("           ,{0}", TablaDatos.Rows(i - 1).Item("NroPlanillaEgreso").ToString())
                            .AppendFormat("           ,{0}", TablaDatos.Rows(i - 1).Item("NroMovimientoEgreso").ToString())

                        Else

                            .AppendFormat("           ,NULL")
                            .AppendFormat("           ,NULL")
                            .AppendFormat("           ,NULL")

                        End If

                 ' ========================================================================================================================

                        If Boolean.Parse(TablaDatos.Rows(i - 1).Item("EsPropio").ToString()) Then

                            ' An own cheque writes 1 plus its IdCuentaBancaria; otherwise 0 and a
                            ' NULL account. Boolean.Parse accepts only True or False text, so an
                            ' empty EsPropio throws here, outside the Try, and ends the method
                            ' without a prompt.
                            .AppendFormat("           ,{0}", 1)
                            .AppendFormat("           ,{0}", TablaDatos.Rows(i - 1).Item("IdCuentaBancaria").ToString())

                        Else
                            .AppendFormat("           ,{0}", 0)
                            .AppendFormat("           ,NULL")

                        End If

                        .AppendFormat("           ,'{0}'", TablaDatos.Rows(i - 1).Item("IdEstadoCheque").ToString().Replace("'", "''"))
                        .AppendFormat("           ,'{0}'", TablaDatos.Rows(i - 1).Item("IdEstadoChequeAnt").ToString().Replace("'", "''"))
                        If Not String.IsNullOrEmpty(TablaDatos.Rows(i - 1).Item("NroDocPropietario").ToString()) Then
                            ' On insert, IdCliente depends only on the owner's document number
                            ' being present; the update branch ties it to the income planilla
                            ' instead.
                            intIdCliente = GetIdClientexPropietario(TablaDatos.Rows(i - 1).Item("TipoDocPropietario").ToString(), TablaDatos.Rows(i - 1).Item("NroDocPropietario").ToString())
                            .AppendFormat("           ,{0}", intIdCliente)
                        Else
                            .AppendFormat("           ,NULL")
                        End If
                        If Not String.IsNullOrEmpty(TablaDatos.Rows(i - 1).Item("NroDocProveedor").ToString()) Then
                            ' The supplier id comes from the Long returned by GetIdProveedor for
                            ' the supplier's document type and number, and is written unquoted.
                            intIdProveedor = GetIdProveedor(TablaDatos.Rows(i - 1).Item("TipoDocProveedor").ToString(), TablaDatos.Rows(i - 1).Item("NroDocProveedor").ToString())
                            .AppendFormat("           ,{0}", intIdProveedor)
                        Else
                            .AppendFormat("           ,NULL")
                        End If
                        If Not String.IsNullOrEmpty(TablaDatos.Rows(i - 1).Item("Cuit").ToString()) Then
                            ' Cuit is stored as quoted text, or NULL when the source value is
                            ' empty.
                            .AppendFormat("           ,'{0}'", TablaDatos.Rows(i - 1).Item("Cuit").ToString().Replace("'", "''"))
                        Else
                            .AppendFormat("           ,NULL")
                        End If
                        .Append(")")
                    End With
                Else
                    ' Clearing here keeps an ALTA row from re-running the previous row's
                    ' statement.
                    With SQL
                        .Length = 0 'inicializa la sentencia
                    End With
                End If
            Else
                ' The update rewrites every non-key column from the source, and the five key
                ' columns are used only in the WHERE clause.
                With SQL
                    .Length = 0 'inicializa la sentencia
                    .AppendLine("UPDATE Cheques")
                    ' Unlike the insert branch, these dates are not checked for empty. CDate on an
                    ' empty value throws before the Try, so the method ends without asking the
                    ' user.
                    .AppendLine("   SET FechaEmision = '" & ObtenerFecha(CDate(TablaDatos.Rows(i - 1).Item("FechaEmision").ToString()), False) & "'")
                    .AppendLine("      ,FechaCobro = '" & ObtenerFecha(CDate(TablaDatos.Rows(i - 1).Item("FechaCobro").ToString()), False) & "'")

                    .AppendLine("      ,Titular = '" & TablaDatos.Rows(i - 1).Item("Titular").ToString().Replace("'", "''") & "'")

                    ' The leading zero turns an empty Cuit into "0", so it parses to 0 and becomes
                    ' NULL; "20123" becomes "020123", which is 20123 and is kept. Text with
                    ' non-digits makes Long.Parse throw.
                    If (Long.Parse("0" & TablaDatos.Rows(i - 1).Item("Cuit").ToString()) > 0) Then
                        .AppendLine("      ,CUIT = '" & TablaDatos.Rows(i - 1).Item("Cuit").ToString().Replace("'", "''") & "'")
                    Else
                        .AppendLine("      ,CUIT = NULL")
                    End If

                    .AppendLine(" ,Importe = " & TablaDatos.Rows(i - 1).Item("Importe").ToString())

                    ' In the update, IdCliente is tied to the income planilla. With no
                    ' NroPlanillaIngreso, IdCliente is set to NULL even when an owner document is
                    ' present.
                    If Not String.IsNullOrEmpty(TablaDatos.Rows(i - 1).Item("NroPlanillaIngreso").ToString()) Then

                        .AppendLine(" ,IdCajaIngreso = " & TablaDatos.Rows(i - 1).Item("IdCajaIngreso").ToString())
                        .AppendLine(" ,NroPlanillaIngreso = " & TablaDatos.Rows(i - 1).Item("NroPlanillaIngreso").ToString())
                        .AppendLine(" ,NroMovimientoIngreso = " & TablaDatos.Rows(i - 1).Item("NroMovimientoIngreso").ToString())

                        If Not String.IsNullOrEmpty(TablaDatos.Rows(i - 1).Item("NroDocPropietario").ToString()) Then
                            intIdCliente = GetIdClientexPropietario(TablaDatos.Rows(i - 1).Item("TipoDocPropietario").ToString(), TablaDatos.Rows(i - 1).Item("NroDocPropietario").ToString())
                            .AppendFormat(" ,IdCliente = {0}", intIdCliente)
                        Else
                            .AppendLine(" ,IdCliente = NULL")
                        End If

                    Else

                        .AppendLine(" ,IdCajaIngreso = NULL")
                        .AppendLine(" ,NroPlanillaIngreso = NULL")
                        .AppendLine(" ,NroMovimientoIngreso = NULL")
                        .AppendLine(" ,IdCliente = NULL")

                    End If

                    ' Likewise, IdProveedor is set only alongside a present NroPlanillaEgreso and
                    ' is cleared otherwise.
                    If Not String.IsNullOrEmpty(TablaDatos.Rows(i - 1).Item("NroPlanillaEgreso").ToString()) Then

                        .AppendFormat(" ,IdCajaEgreso = {0}", TablaDatos.Rows(i - 1).Item("IdCajaEgreso").ToString())
                        .AppendLine(" ,NroPlanillaEgreso = " & TablaDatos.Rows(i - 1).Item("NroPlanillaEgreso").ToString())
                        .AppendLine(" ,NroMovimientoEgreso = " & TablaDatos.Rows(i - 1).Item("NroMovimientoEgreso").ToString())

                        If Not String.IsNullOrEmpty(TablaDatos.Rows(i - 1).Item("NroDocProveedor").ToString()) Then
                            intIdProveedor = GetIdProveedor(TablaDatos.Rows(i - 1).Item("TipoDocProveedor").ToString(), TablaDatos.Rows(i - 1).Item("NroDocProveedor").ToString())
                            .AppendFormat(" ,IdProveedor = {0}", intIdProveedor)

                        Else
                            .AppendLine(" ,IdProveedor = NULL")
                        End If


                    Else

                        .AppendLine(" ,IdCajaEgreso = NULL")
                        .AppendLine(" ,NroPlanillaEgreso = NULL")
                        .AppendLine(" ,NroMovimientoEgreso = NULL")
                        .AppendLine(" ,IdProveedor = NULL")

                    End If
                    'Campos en Comun Siempre
                    .AppendLine(" ,IdEstadoChequeAnt = '" & TablaDatos.Rows(i - 1).Item("IdEstadoChequeAnt").ToString().Replace("'", "''") & "'")
                    .AppendLine(" ,IdEstadoCheque = '" & TablaDatos.Rows(i - 1).Item("IdEstadoCheque").ToString().Replace("'", "''") & "'")
                    'clave
                    .AppendLine(" WHERE IdSucursal = " & TablaDatos.Rows(i - 1).Item("IdSucursal").ToString())
                    ' The WHERE clause uses the same five key columns as the existence check, but
                    ' here IdSucursal is written unquoted.
                    .AppendLine("   AND NumeroCheque = " & TablaDatos.Rows(i - 1).Item("NumeroCheque").ToString())
                    .AppendLine("   AND IdBanco = " & TablaDatos.Rows(i - 1).Item("IdBanco").ToString())
                    .AppendLine("   AND IdBancoSucursal = " & TablaDatos.Rows(i - 1).Item("IdBancoSucursal").ToString())
                    .AppendLine("   AND IdLocalidad = " & TablaDatos.Rows(i - 1).Item("IdLocalidad").ToString())


                End With
            End If

            ' SQL may be empty here, which happens only for new ALTA rows.
            SQL_Comando = SQL.ToString()

            ComaSQL.CommandType = CommandType.Text
            ComaSQL.CommandText = SQL_Comando
            Try
                ' An empty statement is skipped rather than sent to the server.
                If SQL_Comando <> "" Then
                    ComaSQL.ExecuteNonQuery()
                End If
            Catch ex As Exception
                ' Answering Yes moves on to the next row with this one unwritten. Answering No
                ' rethrows with the message only and stops the migration, and rows already written
                ' are kept.
                If MessageBox.Show("Problemas " & lblTablaActual.Text & ": " & ex.Message & vbCr & SQL_Comando & vbCr & vbCr & " ¿ Continua ?", Me.Text, _
                     MessageBoxButtons.YesNo, MessageBoxIcon.Question, MessageBoxDefaultButton.Button1 _
                   ) = Windows.Forms.DialogResult.No Then
                    Throw New Exception(ex.Message)
                End If

            End Try

        Next
        'Grabamos el total de Registros en la Base
        CargarTabla("Cheques", Me.lblTablaDestino.Text, TablaDatos.Rows.Count)
    End Sub

    ''' <summary>
    ''' Rebuilds LibrosBancos in BaseFinal from scratch. All its rows are deleted, then every source
    ''' row is inserted without any existence check.
    ''' </summary>
    Sub MigrarTablaLibrosBancos(ByRef TablaActual As Long)

        Dim i As Long
        Dim TotalRegistros As Long
        Dim SQL_Comando As String = ""
        Dim da As SqlDataAdapter
        Dim SQL As New StringBuilder("")
        Dim TablaDatos As DataTable = Nothing

        'Controlamos que tabla que estamos procesando en el Proceso
        IndicadorMigracionSQLServer(TablaActual)


        lblTablaActual.Text = Me.txtBaseDestino.Text & ".dbo.LibrosBancos"
        Me.lblTablaDestino.Text = "LibrosBancos"

        da = New SqlDataAdapter

        ' The source is read from txtBaseDestino's database, as in the cheque migration.
        SQL_Comando = "SELECT * FROM " & lblTablaActual.Text


        TablaDatos = Nothing
        TablaDatos = New DataTable
        ComaSQL.Connection = BaseDestino
        ComaSQL.CommandText = SQL_Comando
        da.SelectCommand = ComaSQL
        da.Fill(TablaDatos)
        System.Windows.Forms.Application.DoEvents()

        TotalRegistros = TablaDatos.Rows.Count

        ' From here on ComaSQL writes to BaseFinal, so the DELETE below targets the final table
        ' and not the source.
        ComaSQL.Connection = BaseFinal

        'Borramos todos los archivos para no generar duplicados
        SQL_Comando = "DELETE FROM " & lblTablaDestino.Text

        ComaSQL.CommandType = CommandType.Text
        ComaSQL.CommandText = SQL_Comando
        ' The delete runs outside any Try and before the loop. If it fails the method ends at
        ' once; if the loop is cancelled, the table is left partly filled.
        ComaSQL.ExecuteNonQuery()

        'Bucle que realiza el barrido de los datos
        For i = 1 To TotalRegistros
            'Me fijo  Si se apreto el boton de Cancelar
            If Me.CancelarProceso Then
                Throw New Exception("Proceso Cancelado por el Usuario")
            End If
            'Mostramos la barra de progreso
            Me.prgRegistros.Value = Int(i / TotalRegistros * 100)
            'Mostramos el numero de Registros
            Me.lblAvanceRegistros.Text = i.ToString() & " / " & TotalRegistros
            System.Windows.Forms.Application.DoEvents()


            ' The statement is rebuilt for each row, and no path leaves it empty, so every row is
            ' sent.
            SQL.Length = 0
            SQL.AppendLine("INSERT INTO LibrosBancos (")
            SQL.AppendLine("	IdSucursal, ")
            SQL.AppendLine("	IdCuentaBancaria, ")
            SQL.AppendLine("	NumeroMovimiento,  ")
            SQL.AppendLine("	IdCuentaBanco,  ")
            SQL.AppendLine("	IdTipoMovimiento,  ")
            SQL.AppendLine("	Importe,  ")
            SQL.AppendLine("	FechaMovimiento,  ")
            SQL.AppendLine("	NumeroCheque,  ")
            SQL.AppendLine("	IdBancoCheque, ")
            SQL.AppendLine("	IdBancoSucursalCheque, ")
            SQL.AppendLine("	IdLocalidadCheque, ")
            SQL.AppendLine("	FechaAplicado,  ")
            SQL.AppendLine("	Observacion,  ")
            SQL.AppendLine("	Conciliado ")
            SQL.AppendLine(" ,esModificable ")
            SQL.AppendLine(" ,IdPlanCuenta ")
            SQL.AppendLine(" ,IdAsiento ")
            SQL.AppendLine(") Values ( ")
            ' Values follow the column list order; the numeric ids are written unquoted, each
            ' followed by a comma.
            SQL.AppendLine(TablaDatos.Rows(i - 1).Item("IdSucursal").ToString() & ", ")
            SQL.AppendLine(TablaDatos.Rows(i - 1).Item("IdCuentaBancaria").ToString() & ", ")
            SQL.AppendLine(TablaDatos.Rows(i - 1).Item("NumeroMovimiento").ToString() & ", ")
            SQL.AppendLine(TablaDatos.Rows(i - 1).Item("IdCuentaBanco").ToString() & ", ")
            SQL.AppendLine("'" & TablaDatos.Rows(i - 1).Item("IdTipoMovimiento").ToString().Replace("'", "''") & "', ")
            If (TablaDatos.Rows(i - 1).Item("IdTipoMovimiento").ToString() = "I") Then
                SQL.AppendLine(Math.Abs(TablaDatos.Rows(i - 1).Item("Importe")).ToString() & ", ")
            Else
                SQL.AppendLine((Math.Abs(TablaDatos.Rows(i - 1).Item("Importe")) - (Math.Abs(TablaDatos.Rows(i - 1).Item("Importe")) * 2)).ToString() & ", ")
            End If

            ' FechaMovimiento is converted without an empty check, so a null date throws outside
            ' the Try. ObtenerFecha is called with True here, while the cheque migration passes
            ' False.
            SQL.AppendLine("'" & ObtenerFecha(CDate(TablaDatos.Rows(i - 1).Item("FechaMovimiento").ToString()), True) & "',")
            ' The four cheque reference columns are copied together when NumeroCheque is present,
            ' and all become NULL when it is empty.
            If Not String.IsNullOrEmpty(TablaDatos.Rows(i - 1).Item("NumeroCheque").ToString()) Then
                SQL.AppendLine(TablaDatos.Rows(i - 1).Item("NumeroCheque").ToString() & ", ")
                SQL.AppendLine(TablaDatos.Rows(i - 1).Item("IdBancoCheque").ToString() & ", ")
                SQL.AppendLine(TablaDatos.Rows(i - 1).Item("IdBancoSucursalCheque").ToString() & ", ")
                SQL.AppendLine(TablaDatos.Rows(i - 1).Item("IdLocalidadCheque").ToString() & ", ")
            Else
                SQL.AppendLine("NULL, ")
                SQL.AppendLine("NULL, ")
                SQL.AppendLine("NULL, ")
                SQL.AppendLine("NULL, ")
            End If
            SQL.AppendLine("'" & ObtenerFecha(CDate(TablaDatos.Rows(i - 1).Item("FechaAplicado").ToString()), True) & "', ")
            SQL.AppendLine("'" & TablaDatos.Rows(i - 1).Item("Observacion").ToString().Replace("'", "''") & "', ")
            ' CBool reads True/False or numeric text; an empty Conciliado throws before the Try.
            If CBool(TablaDatos.Rows(i - 1).Item("Conciliado").ToString()) Then
                SQL.AppendLine("1 ")
            Else
                SQL.AppendLine("0 ")
            End If
            ' Every migrated movement gets esModificable 'True' and NULL IdPlanCuenta and
            ' IdAsiento, whatever the source holds.
            SQL.AppendLine(" ,'True'")
            SQL.AppendLine(" ,NULL")
            SQL.AppendLine(" ,NULL")
            SQL.AppendLine(" ) ")

            SQL_Comando = SQL.ToString()

            ComaSQL.CommandType = CommandType.Text
            ComaSQL.CommandText = SQL_Comando
            Try
                If SQL_Comando <> "" Then
                    ComaSQL.ExecuteNonQuery()
                End If
            Catch ex As Exception
                ' Same continue-or-stop prompt as for cheques: Yes skips the failing row, No
                ' rethrows and stops.
                If MessageBox.Show("Problemas " & lblTablaActual.Text & ": " & ex.Message & vbCr & SQL_Comando & vbCr & vbCr & " ¿ Continua ?", Me.Text, _
                     MessageBoxButtons.YesNo, MessageBoxIcon.Question, MessageBoxDefaultButton.Button1 _
                   ) = Windows.Forms.DialogResult.No Then
                    Throw New Exception(ex.Message)
                End If

            End Try

        Next
        'Grabamos el total de Registros en la Base
        CargarTabla("LibrosBancos", Me.lblTablaDestino.Text, TablaDatos.Rows.Count)

    End Sub

    ''' <summary>
    ''' Rebuilds CuentasCorrientesCheques, which links comprobantes to cheques. A link is inserted
    ''' only when its comprobante already exists in BaseFinal's CuentasCorrientes, so that table
    ''' must be filled first or every row is skipped.
    ''' </summary>
    Sub MigrarTablaCtasCtesPropietariosCheques(ByRef TablaActual As Long)

        Dim i As Long
        Dim TotalRegistros As Long
        Dim SQL_Comando As String = ""
        Dim da As SqlDataAdapter

        Dim TablaDatos As DataTable = Nothing
        Dim SQL As New StringBuilder("")
        'Controlamos que tabla que estamos procesando en el Proceso
        IndicadorMigracionSQLServer(TablaActual)


        lblTablaActual.Text = Me.txtBaseDestino.Text & ".dbo.CtasCtesPropietariosCheques"
        ' The destination name differs from the source table's name. The DELETE uses this label,
        ' and CargarTabla gets both names.
        Me.lblTablaDestino.Text = "CuentasCorrientesCheques"

        da = New SqlDataAdapter
        SQL_Comando = "SELECT * FROM " & lblTablaActual.Text
        TablaDatos = Nothing
        TablaDatos = New DataTable
        ComaSQL.Connection = BaseDestino
        ComaSQL.CommandText = SQL_Comando
        da.SelectCommand = ComaSQL
        da.Fill(TablaDatos)
        System.Windows.Forms.Application.DoEvents()

        TotalRegistros = TablaDatos.Rows.Count

        ComaSQL.Connection = BaseFinal

        'Borramos todos los archivos para no generar duplicados
        SQL_Comando = "DELETE FROM " & lblTablaDestino.Text

        ComaSQL.CommandType = CommandType.Text
        ComaSQL.CommandText = SQL_Comando
        ' The whole destination table is emptied before the loop, outside any Try, so rows skipped
        ' below are not kept from an earlier run.
        ComaSQL.ExecuteNonQuery()


        'Bucle que realiza el barrido de los datos
        For i = 1 To TotalRegistros
            'Me fijo  Si se apreto el boton de Cancelar
            If Me.CancelarProceso Then
                Throw New Exception("Proceso Cancelado por el Usuario")
            End If
            'Mostramos la barra de progreso
            Me.prgRegistros.Value = Int(i / TotalRegistros * 100)
            'Mostramos el numero de Registros
            Me.lblAvanceRegistros.Text = i.ToString() & " / " & TotalRegistros
            System.Windows.Forms.Application.DoEvents()

            ' The parent comprobante is matched on IdSucursal, IdTipoComprobante, Letra,
            ' CentroEmisor and NumeroComprobante. The two text columns are quoted with apostrophes
            ' doubled.
            Comma = New SqlCommand("SELECT count(*) FROM CuentasCorrientes Where IdSucursal = " & TablaDatos.Rows(i - 1).Item("IdSucursal").ToString() & _
                " AND IdTipoComprobante = '" & TablaDatos.Rows(i - 1).Item("IdTipoComprobante").ToString().Replace("'", "''") & "'" & _
                " AND Letra = '" & TablaDatos.Rows(i - 1).Item("Letra").ToString().Replace("'", "''") & "'" & _
                " AND CentroEmisor = " & TablaDatos.Rows(i - 1).Item("CentroEmisor").ToString() & _
                " AND NumeroComprobante = " & TablaDatos.Rows(i - 1).Item("NumeroComprobante").ToString(), BaseFinal)

            Reader = Comma.ExecuteReader()
            Reader.Read()


            ' As with cheques, only a count of exactly 1 lets the link be inserted; zero or
            ' duplicate comprobantes skip the row.
            blnExiste = (Reader.GetValue(0) = 1)
            Reader.Close()

            Reader = Nothing
            Comma = Nothing

            If blnExiste Then 'Solo si existe el comprobante genero la Instruccion de Insert
                With SQL

                    .Length = 0 'inicializa la sentencia
                    .Append("INSERT INTO CuentasCorrientesCheques")

                    .Append("           (IdSucursal")
                    .Append("           ,IdTipoComprobante")
                    .Append("           ,Letra")
                    .Append("           ,CentroEmisor")
                    .Append("           ,NumeroComprobante")
                    .Append("           ,NumeroCheque")
                    .Append("           ,IdBancoCheque")
                    .Append("           ,IdLocalidadCheque")
                    .Append("           ,IdBancoSucursalCheque")
                    .Append(" )    VALUES")

                    ' IdLocalidadCheque comes before IdBancoSucursalCheque in both the column list
                    ' and the values, so the two lists must be changed together.
                    .AppendFormat("           ({0}", TablaDatos.Rows(i - 1).Item("IdSucursal").ToString())
                    .AppendFormat("           ,'{0}'", TablaDatos.Rows(i - 1).Item("IdTipoComprobante").ToString().Replace("'", "''"))
                    .AppendFormat("           ,'{0}'", TablaDatos.Rows(i - 1).Item("Letra").ToString().Replace("'", "''"))
                    .AppendFormat("           ,{0}", TablaDatos.Rows(i - 1).Item("CentroEmisor").ToString())
                    .AppendFormat("           ,{0}", TablaDatos.Rows(i - 1).Item("NumeroComprobante").ToString())
                    .AppendFormat("           ,{0}", TablaDatos.Rows(i - 1).Item("NumeroCheque").ToString())
                    .AppendFormat("           ,{0}", TablaDatos.Rows(i - 1).Item("IdBancoCheque").ToString())
                    .AppendFormat("           ,{0}", TablaDatos.Rows(i - 1).Item("IdLocalidadCheque").ToString())
                    .AppendFormat("           ,{0}", TablaDatos.Rows(i - 1).Item("IdBancoSucursalCheque").ToString())
                    .Append(")")

                End With
            Else
                ' Clearing SQL makes the empty-string check skip rows whose comprobante is
                ' missing, with no prompt.
                With SQL
                    .Length = 0 'inicializa la sentencia
                End With
            End If

            SQL_Comando = SQL.ToString()

            ComaSQL.CommandType = CommandType.Text
            ComaSQL.CommandText = SQL_Comando
            Try
                If SQL_Comando <> "" Then
                    ComaSQL.ExecuteNonQuery()
                End If
            Catch ex As Exception
                ' A failed insert offers to continue; the count later passed to CargarTabla is
                ' still the number of source rows, including skipped or failed ones.
                If MessageBox.Show("Problemas " & Me.lblTablaActual.Text & ": " & ex.Message & vbCr & SQL_Comando & vbCr & vbCr & " ¿ Continua ?", Me.Text, _
                     MessageBoxButtons.YesNo, MessageBoxIcon.Question, MessageBoxDefaultButton.Button1 _
                   ) = Windows.Forms.DialogResult.No Then
                    Throw New Exception(ex.Message)
                End If

            End Try
        Next
        'Grabamos el total de Registros en la Base
        CargarTabla("CtasCtesPropietariosCheques", Me.lblTablaDestino.Text, TablaDatos.Rows.Count)
    End Sub

#End Region

End Class
