' Copies five tables (Liquidaciones, LiquidacionesDetalle, Bancos, CuentasBancarias and
' CajasDetalle) from the database reached through BaseDestino into the one reached through
' BaseFinal, one row at a time. Each method follows the same path: it reads the whole source table
' into a DataTable, points the shared ComaSQL command at BaseFinal, builds a parameterized INSERT
' in a StringBuilder for each row and runs it, updating the progress bar and label as it goes.
' Liquidaciones clears both liquidation tables first and inserts every row. The bank and cash
' methods instead skip rows whose key is already in the target. MigrarTablaLiquidaciones must run
' before MigrarTablaLiquidacionesDetalle, because it deletes the detail table that the second
' method fills.
Imports System.Data.SqlClient
Imports System.Text

Partial Public Class frmPrincipal
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Replaces the whole Liquidaciones table in BaseFinal with the source rows, and also empties
    ''' LiquidacionesDetalle, so that table has to be refilled afterwards by
    ''' MigrarTablaLiquidacionesDetalle.
    ''' </summary>
    Public Sub MigrarTablaLiquidaciones(ByRef TablaActual As Long)

        ' TablaActual is passed by reference, so any change IndicadorMigracionSQLServer makes to
        ' it reaches the caller.
        IndicadorMigracionSQLServer(TablaActual)

        '-------------------------------------------------------------------------------------------------------
        lblTablaActual.Text = Me.txtBaseDestino.Text & ".dbo.Liquidaciones"
        lblTablaDestino.Text = "Liquidaciones"
        Dim StrComa As New System.Text.StringBuilder("")
        Dim sqlDataAdapter As New SqlClient.SqlDataAdapter
        Dim sSQL As String
        Dim Tabla As DataTable = Nothing
        Dim i As Long
        Dim Total As Long

        Tabla = New Data.DataTable
        sSQL = "SELECT * FROM " & lblTablaActual.Text

        ' ComaSQL is one command object shared by every method here, so its connection, text and
        ' parameters must be set again for each use.
        ComaSQL.Connection = BaseDestino

        ComaSQL.CommandText = sSQL
        ' The adapter opens no command of its own and fills the DataTable through ComaSQL while it
        ' still points at BaseDestino.
        sqlDataAdapter.SelectCommand = ComaSQL
        sqlDataAdapter.Fill(Tabla)

        Application.DoEvents()
        Total = Tabla.Rows.Count

        ' From here on, every statement on ComaSQL runs against BaseFinal; the rows already read
        ' stay in Tabla.
        ComaSQL.Connection = BaseFinal

        ' The detail table is emptied before the header table. Because
        ' MigrarTablaLiquidacionesDetalle deletes nothing, running it before this method would
        ' lose its rows here.
        sSQL = "DELETE FROM LiquidacionesDetalle"
        ComaSQL.CommandType = CommandType.Text
        ComaSQL.CommandText = sSQL
        ComaSQL.ExecuteNonQuery()

        sSQL = "DELETE FROM " & lblTablaDestino.Text
        ComaSQL.CommandType = CommandType.Text
        ComaSQL.CommandText = sSQL
        ComaSQL.ExecuteNonQuery()

        ' Rows are counted from 1, so Tabla.Rows is read at i - 1. With an empty source Total is
        ' 0, the loop never runs and the division below is never reached.
        For i = 1 To Total

            ' Checked before each row's insert, so rows inserted before a cancel stay in BaseFinal
            ' and the exception leaves the method without reaching CargarTabla.
            If CancelarProceso Then Throw New Exception("Proceso Cancelado por el Usuario")

            ' Percentage of rows handled so far, truncated by Int; for example, row 3 of 8 gives
            ' 37.5, shown as 37, and the last row always gives 100.
            prgRegistros.Value = Int((i / Total) * 100)
            Me.lblAvanceRegistros.Text = i.ToString & " / " & Total
            Application.DoEvents()

            With StrComa
                ' The builder is reused for every row, so its length is reset before the next
                ' statement is appended.
                .Length = 0
                .Append("INSERT INTO Liquidaciones ")
                .Append("           (PeriodoLiquidacion")
                .Append("           ,TotalLiquidacion")
                .Append("           ,FechaLiquidacion")
                .Append(") VALUES ")
                .Append(" ( @PeriodoLiquidacion")
                .Append(" ,@TotalLiquidacion")
                .Append(" ,@FechaLiquidacion")
                .Append(")")
            End With
            ' Clears the previous row's parameters, which were added to the same shared command,
            ' so that names do not repeat.
            ComaSQL.Parameters.Clear()
            ComaSQL.Parameters.AddWithValue("@PeriodoLiquidacion", Tabla.Rows(i - 1)("PeriodoLiquidacion"))
            ComaSQL.Parameters.AddWithValue("@TotalLiquidacion", Tabla.Rows(i - 1)("TotalLiquidacion"))
            ComaSQL.Parameters.AddWithValue("@FechaLiquidacion", Tabla.Rows(i - 1)("FechaLiquidacion"))

            sSQL = StrComa.ToString
            ComaSQL.CommandType = CommandType.Text
            ComaSQL.CommandText = sSQL
            Try
                ' The empty-string guard matters in the methods that skip existing rows; here the
                ' text is never empty.
                If sSQL <> "" Then ComaSQL.ExecuteNonQuery()
            Catch ex As Exception
                ' A failed insert does not stop the loop by itself. Yes goes on to the next row,
                ' and No throws a new exception carrying only the message, which ends the method.
                Select Case MessageBox.Show("Problemas " & Me.lblTablaActual.Text & ": " & ex.Message & vbCr & sSQL & vbCr & vbCr & " ¿ Continua ?", Me.Text, MessageBoxButtons.YesNo, MessageBoxIcon.Question, MessageBoxDefaultButton.Button1)
                    Case DialogResult.No
                        Throw New Exception(ex.Message)
                End Select
            End Try

        Next

        ' Receives the row count read from the source, not the number of inserts that succeeded.
        CargarTabla("Liquidaciones", lblTablaDestino.Text, Tabla.Rows.Count)

        '-----------------------------------------------------------------------------------------

    End Sub

    ''' <summary>
    ''' Appends the source LiquidacionesDetalle rows to BaseFinal without deleting or checking for
    ''' existing rows, translating each supplier's document type and number into an IdProveedor on
    ''' the way.
    ''' </summary>
    Public Sub MigrarTablaLiquidacionesDetalle(ByRef TablaActual As Long)

        IndicadorMigracionSQLServer(TablaActual)


        '-------------------------------------------------------------------------------------------------------
        lblTablaActual.Text = Me.txtBaseDestino.Text & ".dbo.LiquidacionesDetalle"
        lblTablaDestino.Text = "LiquidacionesDetalle"
        Dim StrComa As New System.Text.StringBuilder("")
        Dim sqlDataAdapter As New SqlClient.SqlDataAdapter
        Dim sSQL As String
        Dim Tabla As DataTable = Nothing
        Dim i As Long
        Dim Total As Long

        Tabla = New Data.DataTable
        sSQL = "SELECT * FROM " & lblTablaActual.Text

        ComaSQL.Connection = BaseDestino

        ComaSQL.CommandText = sSQL
        sqlDataAdapter.SelectCommand = ComaSQL
        sqlDataAdapter.Fill(Tabla)

        Application.DoEvents()
        Total = Tabla.Rows.Count

        ' No DELETE runs here; the detail table is expected to have been emptied already by
        ' MigrarTablaLiquidaciones.
        ComaSQL.Connection = BaseFinal

        For i = 1 To Total

            If CancelarProceso Then Throw New Exception("Proceso Cancelado por el Usuario")

            prgRegistros.Value = Int((i / Total) * 100)
            Me.lblAvanceRegistros.Text = i.ToString & " / " & Total
            Application.DoEvents()

            With StrComa
                .Length = 0
                ' AppendLine only adds line breaks between the clauses, which SQL Server treats as
                ' whitespace.
                .AppendLine("INSERT INTO LiquidacionesDetalle")
                .AppendLine("           (PeriodoLiquidacion")
                .AppendLine("           ,IdConcepto")
                .AppendLine("           ,IdRubroConcepto")
                .AppendLine("           ,IdProveedor")
                .AppendLine("           ,ImporteConcepto")
                .AppendLine("           ,NombreConcepto")
                .AppendLine("           ,NombreRubroConcepto")
                .AppendLine("           ,NombreProveedor")
                .AppendLine("          ,ImprimeProveedor ")
                .AppendLine(") VALUES ")
                .AppendLine(" ( @PeriodoLiquidacion")
                .AppendLine(" , @IdConcepto")
                .AppendLine(" , @IdRubroConcepto")
                .AppendLine(", @IdProveedor")
                .AppendLine(" , @ImporteConcepto")
                .AppendLine(" , @NombreConcepto")
                .AppendLine(" , @NombreRubroConcepto")
                .AppendLine(" , @NombreProveedor")
                .AppendLine(" , @ImprimeProveedor ")
                .Append(")")
            End With

            ' Runs outside the Try below, so an empty or non-numeric NroDocProveedor makes CLng
            ' throw and leaves the method without the Continue prompt.
            Dim IdProveedor As Long = GetIdProveedor(Tabla.Rows(i - 1)("TipoDocProveedor").ToString, CLng(Tabla.Rows(i - 1)("NroDocProveedor").ToString))

            ComaSQL.Parameters.Clear()
            ComaSQL.Parameters.AddWithValue("@PeriodoLiquidacion", Tabla.Rows(i - 1)("PeriodoLiquidacion"))
            ComaSQL.Parameters.AddWithValue("@IdConcepto", Tabla.Rows(i - 1)("IdConcepto"))
            ComaSQL.Parameters.AddWithValue("@IdRubroConcepto", Tabla.Rows(i - 1)("IdRubroConcepto"))
            ' The source row's document pair is not copied; only the IdProveedor looked up from it
            ' is stored.
            ComaSQL.Parameters.AddWithValue("@IdProveedor", IdProveedor)
            ComaSQL.Parameters.AddWithValue("@ImporteConcepto", Tabla.Rows(i - 1)("ImporteConcepto"))
            ComaSQL.Parameters.AddWithValue("@NombreConcepto", Tabla.Rows(i - 1)("NombreConcepto"))
            ComaSQL.Parameters.AddWithValue("@NombreRubroConcepto", Tabla.Rows(i - 1)("NombreRubroConcepto"))
            ComaSQL.Parameters.AddWithValue("@NombreProveedor", Tabla.Rows(i - 1)("NombreProveedor"))
            ComaSQL.Parameters.AddWithValue("@ImprimeProveedor", Tabla.Rows(i - 1)("ImprimeProveedor"))

            sSQL = StrComa.ToString
            ComaSQL.CommandType = CommandType.Text
            ComaSQL.CommandText = sSQL
            Try
                If sSQL <> "" Then ComaSQL.ExecuteNonQuery()
            Catch ex As Exception
                Select Case MessageBox.Show("Problemas " & Me.lblTablaActual.Text & ": " & ex.Message & vbCr & sSQL & vbCr & vbCr & " ¿ Continua ?", Me.Text, MessageBoxButtons.YesNo, MessageBoxIcon.Question, MessageBoxDefaultButton.Button1)
                    Case DialogResult.No
                        Throw New Exception(ex.Message)
                End Select
            End Try

        Next

        ' The count passed is every source row, including any the user chose to skip after an
        ' insert error.
        CargarTabla("LiquidacionesDetalle", lblTablaDestino.Text, Tabla.Rows.Count)

        '-----------------------------------------------------------------------------------------

    End Sub

    ''' <summary>
    ''' Adds the source Bancos rows to BaseFinal, leaving any IdBanco already present there
    ''' untouched, so it can run more than once without duplicating banks.
    ''' </summary>
    Public Sub MigrarTablaBancos(ByRef TablaActual As Long)

        IndicadorMigracionSQLServer(TablaActual)

        '-------------------------------------------------------------------------------------------------------
        lblTablaActual.Text = Me.txtBaseDestino.Text & ".dbo.Bancos"
        lblTablaDestino.Text = "Bancos"
        Dim StrComa As New System.Text.StringBuilder("")
        Dim sqlDataAdapter As New SqlClient.SqlDataAdapter
        Dim sSQL As String
        Dim Tabla As DataTable = Nothing
        Dim i As Long
        Dim Total As Long

        Tabla = New Data.DataTable
        sSQL = "SELECT * FROM " & lblTablaActual.Text

        ComaSQL.Connection = BaseDestino

        ComaSQL.CommandText = sSQL
        sqlDataAdapter.SelectCommand = ComaSQL
        sqlDataAdapter.Fill(Tabla)

        Application.DoEvents()
        Total = Tabla.Rows.Count

        ' No DELETE runs here: existing target rows are kept, and rows are checked one by one
        ' against them.
        ComaSQL.Connection = BaseFinal

        For i = 1 To Total

            If CancelarProceso Then Throw New Exception("Proceso Cancelado por el Usuario")

            prgRegistros.Value = Int((i / Total) * 100)
            Me.lblAvanceRegistros.Text = i.ToString & " / " & Total
            Application.DoEvents()

            ' A separate command on BaseFinal counts the target rows that already have this
            ' IdBanco.
            Comma = New SqlCommand("SELECT count(*) FROM Bancos Where IdBanco = @IdBanco", BaseFinal)
            Comma.Parameters.AddWithValue("@IdBanco", Tabla.Rows(i - 1)("IdBanco"))
            Reader = Comma.ExecuteReader()
            Reader.Read()
            ' A row counts as existing when the count equals exactly one; blnExiste is a field
            ' shared with the other methods.
            blnExiste = Reader.GetValue(0) = 1
            ' The reader must be closed before ComaSQL runs on the same BaseFinal connection,
            ' since a connection with an open data reader cannot run another command.
            Reader.Close()

            Reader = Nothing
            Comma = Nothing

            ' Only missing banks get an INSERT; for existing ones the builder is left empty and
            ' the shared execute step below does nothing.
            If Not blnExiste Then
                With StrComa
                    .Length = 0
                    .Append("INSERT INTO  ")
                    .Append("Bancos  ")
                    .Append("(IdBanco ")
                    .Append(",NombreBanco ")
                    .Append(",DebitoDirecto ")
                    .Append(",Empresa ")
                    .Append(",Convenio ")
                    .Append(",Servicio )")
                    .Append("VALUES (")
                    .Append("@IdBanco, ")
                    .Append("@NombreBanco,")
                    .Append("@DebitoDirecto,")
                    ' DebitoDirecto is parsed from its text form, so only values that read "True"
                    ' or "False" pass; this also runs outside the Try, so a failed parse ends the
                    ' method.
                    If Boolean.Parse(Tabla.Rows(i - 1)("DebitoDirecto").ToString) Then
                        .Append("@Empresa,")
                        .Append("@Convenio,")
                        .Append("@Servicio)")
                    Else
                        ' Without direct debit, Empresa, Convenio and Servicio are written as NULL
                        ' instead of the source values.
                        .Append("NULL, NULL, NULL)")
                    End If
                End With
                ComaSQL.Parameters.Clear()
                ComaSQL.Parameters.AddWithValue("@IdBanco", Tabla.Rows(i - 1)("IdBanco"))
                ComaSQL.Parameters.AddWithValue("@NombreBanco", Tabla.Rows(i - 1)("NombreBanco"))
                ComaSQL.Parameters.AddWithValue("@DebitoDirecto", Tabla.Rows(i - 1)("DebitoDirecto"))
                ' These three parameters are added even when the NULL branch left them out of the
                ' statement text.
                ComaSQL.Parameters.AddWithValue("@Empresa", Tabla.Rows(i - 1)("Empresa"))
                ComaSQL.Parameters.AddWithValue("@Convenio", Tabla.Rows(i - 1)("Convenio"))
                ComaSQL.Parameters.AddWithValue("@Servicio", Tabla.Rows(i - 1)("Servicio"))
            Else
                ' An empty text is what makes the execute step below skip this row.
                With StrComa
                    .Length = 0
                End With
            End If

            sSQL = StrComa.ToString
            ComaSQL.CommandType = CommandType.Text
            ComaSQL.CommandText = sSQL
            Try
                If sSQL <> "" Then ComaSQL.ExecuteNonQuery()
            Catch ex As Exception
                Select Case MessageBox.Show("Problemas " & Me.lblTablaActual.Text & ": " & ex.Message & vbCr & sSQL & vbCr & vbCr & " ¿ Continua ?", Me.Text, MessageBoxButtons.YesNo, MessageBoxIcon.Question, MessageBoxDefaultButton.Button1)
                    Case DialogResult.No
                        Throw New Exception(ex.Message)
                End Select
            End Try

        Next

        CargarTabla("Bancos", lblTablaDestino.Text, Tabla.Rows.Count)

        '-----------------------------------------------------------------------------------------

    End Sub

    ''' <summary>
    ''' Adds source CuentasBancarias rows whose IdCuentaBancaria is not yet in BaseFinal, using the
    ''' same count-then-insert steps as MigrarTablaBancos.
    ''' </summary>
    Public Sub MigrarTablaCuentasBancarias(ByRef TablaActual As Long)

        IndicadorMigracionSQLServer(TablaActual)

        '-------------------------------------------------------------------------------------------------------
        lblTablaActual.Text = Me.txtBaseDestino.Text & ".dbo.CuentasBancarias"
        lblTablaDestino.Text = "CuentasBancarias"
        Dim StrComa As New System.Text.StringBuilder("")
        Dim sqlDataAdapter As New SqlClient.SqlDataAdapter
        Dim sSQL As String
        Dim Tabla As DataTable = Nothing
        Dim i As Long
        Dim Total As Long

        Tabla = New Data.DataTable
        sSQL = "SELECT * FROM " & lblTablaActual.Text

        ComaSQL.Connection = BaseDestino

        ComaSQL.CommandText = sSQL
        sqlDataAdapter.SelectCommand = ComaSQL
        sqlDataAdapter.Fill(Tabla)

        Application.DoEvents()
        Total = Tabla.Rows.Count

        ComaSQL.Connection = BaseFinal

        For i = 1 To Total

            If CancelarProceso Then Throw New Exception("Proceso Cancelado por el Usuario")

            prgRegistros.Value = Int((i / Total) * 100)
            Me.lblAvanceRegistros.Text = i.ToString & " / " & Total
            Application.DoEvents()

            ' The key checked here is IdCuentaBancaria alone; the count must be exactly one for
            ' the row to be skipped.
            Comma = New SqlCommand("SELECT count(*) FROM CuentasBancarias Where IdCuentaBancaria = @IdCuentaBancaria", BaseFinal)
            Comma.Parameters.AddWithValue("@IdCuentaBancaria", Tabla.Rows(i - 1)("IdCuentaBancaria"))
            Reader = Comma.ExecuteReader()
            Reader.Read()
            blnExiste = Reader.GetValue(0) = 1
            Reader.Close()

            Reader = Nothing
            Comma = Nothing

            If Not blnExiste Then

                With StrComa
                    .Length = 0
                    .AppendLine("INSERT INTO CuentasBancarias(")
                    .AppendLine("   IdCuentaBancaria, ")
                    .AppendLine("   CodigoBancario, ")
                    .AppendLine("   IdCuentaBancariaClase, ")
                    .AppendLine("   TieneChequera, ")
                    .AppendLine("   IdMoneda, ")
                    .AppendLine("   IdBanco, ")
                    .AppendLine("   IdBancoSucursal, ")
                    .AppendLine("   IdLocalidad, ")
                    .AppendLine("   NombreCuenta, ")
                    .AppendLine("   Activo, ")
                    .AppendLine("   IdPlanCuenta, ")
                    .AppendLine("   IdCuentaContable ) ")
                    .AppendLine("  VALUES ( ")
                    .AppendLine("@IdCuentaBancaria, ")
                    .AppendLine("@CodigoBancario, ")
                    .AppendLine("@IdCuentaBancariaClase, ")
                    .AppendLine("@TieneChequera, ")
                    .AppendLine("@IdMoneda, ")
                    .AppendLine("@IdBanco, ")
                    .AppendLine("@IdBancoSucursal, ")
                    .AppendLine("@IdLocalidad, ")
                    .AppendLine("@NombreCuenta, ")
                    .AppendLine("@Activo")
                    ' IdPlanCuenta and IdCuentaContable are not copied; every inserted account
                    ' gets NULL in both.
                    .AppendLine(", NULL")
                    .AppendLine(", NULL")
                    .AppendLine(")")
                End With
                ComaSQL.Parameters.Clear()
                ComaSQL.Parameters.AddWithValue("@IdCuentaBancaria", Tabla.Rows(i - 1)("IdCuentaBancaria"))
                ComaSQL.Parameters.AddWithValue("@CodigoBancario", Tabla.Rows(i - 1)("CodigoBancario"))
                ComaSQL.Parameters.AddWithValue("@IdCuentaBancariaClase", Tabla.Rows(i - 1)("IdCuentaBancariaClase"))
                ComaSQL.Parameters.AddWithValue("@TieneChequera", Tabla.Rows(i - 1)("TieneChequera"))
                ComaSQL.Parameters.AddWithValue("@IdMoneda", Tabla.Rows(i - 1)("IdMoneda"))
                ComaSQL.Parameters.AddWithValue("@IdBanco", Tabla.Rows(i - 1)("IdBanco"))
                ComaSQL.Parameters.AddWithValue("@IdBancoSucursal", Tabla.Rows(i - 1)("IdBancoSucursal"))
                ComaSQL.Parameters.AddWithValue("@IdLocalidad", Tabla.Rows(i - 1)("IdLocalidad"))
                ComaSQL.Parameters.AddWithValue("@NombreCuenta", Tabla.Rows(i - 1)("NombreCuenta"))
                ComaSQL.Parameters.AddWithValue("@Activo", Tabla.Rows(i - 1)("Activo"))
            Else
                ' An existing account leaves the text empty, so no statement runs for it.
                With StrComa
                    .Length = 0
                End With
            End If

            sSQL = StrComa.ToString

            ComaSQL.CommandType = CommandType.Text
            ComaSQL.CommandText = sSQL
            Try
                If sSQL <> "" Then ComaSQL.ExecuteNonQuery()
            Catch ex As Exception
                Select Case MessageBox.Show("Problemas " & Me.lblTablaActual.Text & ": " & ex.Message & vbCr & sSQL & vbCr & vbCr & " ¿ Continua ?", Me.Text, MessageBoxButtons.YesNo, MessageBoxIcon.Question, MessageBoxDefaultButton.Button1)
                    Case DialogResult.No
                        Throw New Exception(ex.Message)
                End Select
            End Try

        Next

        CargarTabla("CuentasBancarias", lblTablaDestino.Text, Tabla.Rows.Count)

        '-----------------------------------------------------------------------------------------

    End Sub

    ''' <summary>
    ''' Adds source CajasDetalle movements to BaseFinal, skipping any already present under the same
    ''' four-part key, and fixes several target columns to constant values.
    ''' </summary>
    Public Sub MigrarTablaCajasDetalle(ByRef TablaActual As Long)

        IndicadorMigracionSQLServer(TablaActual)

        '-------------------------------------------------------------------------------------------------------
        lblTablaActual.Text = Me.txtBaseDestino.Text & ".dbo.CajasDetalle"
        lblTablaDestino.Text = "CajasDetalle"
        Dim StrComa As New System.Text.StringBuilder("")
        Dim sqlDataAdapter As New SqlClient.SqlDataAdapter
        Dim sSQL As String
        Dim Tabla As DataTable = Nothing
        Dim i As Long
        Dim Total As Long

        Tabla = New Data.DataTable
        sSQL = "SELECT * FROM " & lblTablaActual.Text

        ComaSQL.Connection = BaseDestino

        ComaSQL.CommandText = sSQL
        sqlDataAdapter.SelectCommand = ComaSQL
        sqlDataAdapter.Fill(Tabla)

        Application.DoEvents()
        Total = Tabla.Rows.Count

        ComaSQL.Connection = BaseFinal

        For i = 1 To Total

            If CancelarProceso Then Throw New Exception("Proceso Cancelado por el Usuario")

            prgRegistros.Value = Int((i / Total) * 100)
            Me.lblAvanceRegistros.Text = i.ToString & " / " & Total
            Application.DoEvents()

            ' A movement is identified by IdSucursal, IdCaja, NumeroPlanilla and NumeroMovimiento
            ' together, and all four take part in the existence check.
            Comma = New SqlCommand("SELECT count(*) FROM CajasDetalle Where IdSucursal = @IdSucursal AND IdCaja = @IdCaja AND NumeroPlanilla = @NumeroPlanilla AND NumeroMovimiento = @NumeroMovimiento", BaseFinal)
            Comma.Parameters.AddWithValue("@IdSucursal", Tabla.Rows(i - 1)("IdSucursal"))
            Comma.Parameters.AddWithValue("@IdCaja", Tabla.Rows(i - 1)("IdCaja"))
            Comma.Parameters.AddWithValue("@NumeroPlanilla", Tabla.Rows(i - 1)("NumeroPlanilla"))
            Comma.Parameters.AddWithValue("@NumeroMovimiento", Tabla.Rows(i - 1)("NumeroMovimiento"))
            Reader = Comma.ExecuteReader()
            Reader.Read()
            blnExiste = Reader.GetValue(0) = 1
            Reader.Close()

            Reader = Nothing
            Comma = Nothing

            If Not blnExiste Then

                With StrComa

                    .Length = 0
                    .Append("   Insert Into CajasDetalle( ")
                    .Append("       IdSucursal,  ")
                    .Append("       IdCaja, ")
                    .Append("       NumeroPlanilla, ")
                    .Append("       NumeroMovimiento,  ")
                    .Append("       IdCuentaCaja,  ")
                    .Append("       IdTipoMovimiento , ")
                    .Append("       FechaMovimiento , ")
                    .Append("       Observacion,  ")
                    .Append("       ImportePesos,  ")
                    .Append("       ImporteDolares,  ")
                    .Append("       ImporteTickets,  ")
                    .Append("       ImporteCheques,  ")
                    .Append("       importeTarjetas, ")
                    .Append("       importeEuros, ")
                    .Append("       importeBancos, ")
                    .Append("       importeRetenciones, ")
                    .Append("       esModificable, ")
                    .Append("       IdUsuario ,")
                    ' The line breaks from AppendLine fall between tokens, so the statement text
                    ' is unaffected.
                    .AppendLine(" GeneraContabilidad")
                    .Append("   ) Values ( ")
                    '------------------------------------------------------------------------
                    .Append("@IdSucursal, ")
                    .AppendLine("@IdCaja, ")
                    .Append("@NumeroPlanilla, ")
                    .Append("@NumeroMovimiento, ")
                    .Append("@IdCuentaCaja, ")
                    .Append("@IdTipoMovimiento, ")
                    .Append("@FechaMovimiento, ")
                    .Append("@Observacion, ")
                    .Append("@ImportePesos, ")
                    .Append("@ImporteDolares, ")
                    .Append("@ImporteTickets, ")
                    .Append("@ImporteCheques, ")
                    .Append("@importeTarjetas, ")
                    ' importeEuros, importeBancos and importeRetenciones are always inserted as 0,
                    ' whatever the source holds.
                    .Append("0, ")
                    .Append("0, ")
                    .Append("0, ")
                    .Append(" @esModificable, ")
                    .Append(" @IdUsuario, ")
                    ' GeneraContabilidad is written as the text literal 'False' for every inserted
                    ' movement.
                    .Append("'False' ")
                    '------------------------------------------------------------------------
                    .Append(")")
                End With
                ComaSQL.Parameters.Clear()
                ComaSQL.Parameters.AddWithValue("@IdSucursal", Tabla.Rows(i - 1)("IdSucursal"))
                ComaSQL.Parameters.AddWithValue("@IdCaja", Tabla.Rows(i - 1)("IdCaja"))
                ComaSQL.Parameters.AddWithValue("@NumeroPlanilla", Tabla.Rows(i - 1)("NumeroPlanilla"))
                ComaSQL.Parameters.AddWithValue("@NumeroMovimiento", Tabla.Rows(i - 1)("NumeroMovimiento"))
                ComaSQL.Parameters.AddWithValue("@IdCuentaCaja", Tabla.Rows(i - 1)("IdCuentaCaja"))
                ComaSQL.Parameters.AddWithValue("@IdTipoMovimiento", Tabla.Rows(i - 1)("IdTipoMovimiento"))
                ComaSQL.Parameters.AddWithValue("@FechaMovimiento", Tabla.Rows(i - 1)("FechaMovimiento"))
                ComaSQL.Parameters.AddWithValue("@Observacion", Tabla.Rows(i - 1)("Observacion"))
                ComaSQL.Parameters.AddWithValue("@ImportePesos", Tabla.Rows(i - 1)("ImportePesos"))
                ComaSQL.Parameters.AddWithValue("@ImporteDolares", Tabla.Rows(i - 1)("ImporteDolares"))
                ComaSQL.Parameters.AddWithValue("@ImporteTickets", Tabla.Rows(i - 1)("ImporteTickets"))
                ComaSQL.Parameters.AddWithValue("@ImporteCheques", Tabla.Rows(i - 1)("ImporteCheques"))
                ComaSQL.Parameters.AddWithValue("@importeTarjetas", Tabla.Rows(i - 1)("importeTarjetas"))
                ComaSQL.Parameters.AddWithValue("@esModificable", Tabla.Rows(i - 1)("esModificable"))
                ComaSQL.Parameters.AddWithValue("@IdUsuario", Tabla.Rows(i - 1)("IdUsuario"))
            Else
                ' Skipped movements leave the text empty, so the execute step does nothing for
                ' them.
                With StrComa
                    .Length = 0
                End With
            End If
            sSQL = StrComa.ToString
            ComaSQL.CommandType = CommandType.Text
            ComaSQL.CommandText = sSQL
            Try
                If sSQL <> "" Then ComaSQL.ExecuteNonQuery()
            Catch ex As Exception
                Select Case MessageBox.Show("Problemas " & Me.lblTablaActual.Text & ": " & ex.Message & vbCr & sSQL & vbCr & vbCr & " ¿ Continua ?", Me.Text, MessageBoxButtons.YesNo, MessageBoxIcon.Question, MessageBoxDefaultButton.Button1)
                    Case DialogResult.No
                        Throw New Exception(ex.Message)
                End Select
            End Try

        Next

        ' Receives the full source row count, including rows that were skipped because they
        ' already existed.
        CargarTabla("CajasDetalle", lblTablaDestino.Text, Tabla.Rows.Count)

        '-----------------------------------------------------------------------------------------

    End Sub


End Class
