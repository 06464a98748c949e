' Copies product data from a source database into the target tables, one table per routine, as
' steps of a larger migration driven by the main form. Each routine reads a whole source table
' into a DataTable through the shared ComaSQL command on the BaseDestino connection. It then
' points that same command at BaseFinal and writes row by row, updating the progress bar and count
' label and checking CancelarProceso before each row. The three product routines insert only rows
' whose key is not yet present, so a rerun adds only what is missing, while the purchase-line
' routine empties ComprasProductos first and reinserts everything. Every routine uses the source
' IdConcepto as the target IdProducto, so a concept keeps the same number in every table written
' here.
Imports System.Data.SqlClient
Imports System.Text

Partial Public Class frmPrincipal
    Inherits System.Windows.Forms.Form

#Region "Productos"

    ''' <summary>
    ''' Creates one Productos row per row of the source Conceptos table, keyed by the concept's
    ''' IdConcepto, and skips ids already present. Only the id, name, rubro, active flag and tax
    ''' rate come from the source; every other column gets a fixed default written into the SQL
    ''' text.
    ''' </summary>
    Public Sub MigrarTablaProductos(ByRef TablaActual As Long)
        Dim strSQL As String
        Dim dt As DataTable
        Dim Adaptador As SqlDataAdapter
        Dim ScriptSQL As StringBuilder
        Dim R As Long
        Dim MaxRegistros As Long

        Call IndicadorMigracionSQLServer(TablaActual)

        ' The source is addressed by a three-part name built from the text in txtBaseDestino. The
        ' label also serves as the source name in the error prompt further down.
        lblTablaActual.Text = txtBaseDestino.Text & ".dbo.Conceptos"
        lblTablaDestino.Text = "Productos"

        ScriptSQL = New StringBuilder("")

        Adaptador = New SqlDataAdapter

        strSQL = "SELECT * FROM " & lblTablaActual.Text
        dt = Nothing
        dt = New DataTable
        ' ComaSQL is one command object used by every routine here: it reads from BaseDestino, and
        ' only after Fill has finished is it pointed at BaseFinal for the writes.
        ComaSQL.Connection = BaseDestino
        ComaSQL.CommandText = strSQL

        Adaptador.SelectCommand = ComaSQL
        ' Fill loads the whole source table into memory before any write starts, so the row count
        ' used for progress stays fixed for the run.
        Adaptador.Fill(dt)

        Application.DoEvents()
        MaxRegistros = dt.Rows.Count

        ' From here on, every statement on ComaSQL, and each existence check on Comma, runs
        ' against BaseFinal.
        ComaSQL.Connection = BaseFinal

        ' R counts from 1 for the progress display, and rows are read at index R - 1. With zero
        ' source rows the body never runs, so the progress division is never reached with
        ' MaxRegistros = 0.
        For R = 1 To MaxRegistros
            ' Cancellation is only noticed between rows. The exception leaves products already
            ' inserted in place and skips the CargarTabla call at the end.
            If CancelarProceso = True Then
                Throw New Exception("Proceso Cancelado por el Usuario")
            End If

            ' Gives the percentage of rows reached, truncated: row 3 of 8 gives Int(37.5) = 37,
            ' and the last row always gives 100.
            prgRegistros.Value = Int((R / MaxRegistros) * 100)

            lblAvanceRegistros.Text = R.ToString() & " / " & MaxRegistros
            ' Lets the form repaint and process queued input between rows, so the labels keep
            ' updating during a long loop.
            Application.DoEvents()

            ' A fresh command on BaseFinal does the existence check, so the text and parameters
            ' held by ComaSQL are not touched.
            Comma = New SqlCommand("SELECT count(*) FROM Productos Where IdProducto = @IdProducto", BaseFinal)
            Comma.Parameters.AddWithValue("@IdProducto", dt.Rows(R - 1).Item("IdConcepto"))
            Reader = Comma.ExecuteReader
            Reader.Read()
            ' The product counts as already migrated when the count is 1. In that case the Else
            ' branch below leaves the script empty.
            blnExiste = Reader.GetValue(0) = 1

            ' The reader is closed before ComaSQL executes on the same connection. Without
            ' multiple active result sets, a SqlConnection allows only one open reader at a time.
            Reader.Close()
            Reader = Nothing
            Comma = Nothing

            If Not blnExiste Then
                ' The statement is rebuilt for every row. Length = 0 empties whatever the builder
                ' held from the previous row.
                With ScriptSQL
                    .Length = 0
                    .AppendLine("INSERT INTO Productos (")
                    .AppendLine("   IdProducto")
                    .AppendLine("  ,NombreProducto")
                    .AppendLine("  ,Tamano")
                    .AppendLine("  ,IdUnidadDeMedida")
                    .AppendLine("  ,IdMarca")
                    .AppendLine("  ,IdModelo")
                    .AppendLine("  ,IdRubro")
                    .AppendLine("  ,IdSubRubro")
                    .AppendLine("  ,MesesGarantia")
                    .AppendLine("  ,IdTipoImpuesto")
                    .AppendLine("  ,Alicuota")
                    .AppendLine("  ,Alicuota2")
                    .AppendLine("  ,AfectaStock")
                    .AppendLine("  ,Activo")
                    .AppendLine("  ,Lote")
                    .AppendLine("  ,NroSerie")
                    .AppendLine("  ,CodigoDeBarras")
                    .AppendLine("  ,EsServicio")
                    .AppendLine("  ,PublicarEnWeb")
                    .AppendLine("  ,Observacion")
                    .AppendLine("  ,EsCompuesto")
                    .AppendLine("  ,DescontarStockComponentes")
                    .AppendLine("  ,EsDeCompras")
                    .AppendLine("  ,EsDeVentas")
                    .AppendLine("  ,IdMoneda")
                    .AppendLine("  ,CodigoDeBarrasConPrecio")
                    .AppendLine("  ,PermiteModificarDescripcion")
                    .AppendLine("  ,EsAlquilable")
                    .AppendLine("  ,EquipoMarca")
                    .AppendLine("  ,EquipoModelo")
                    .AppendLine("  ,NumeroSerie")
                    .AppendLine("  ,CaractSII")
                    .AppendLine("  ,Anio")
                    .AppendLine("  ,PagaIngresosBrutos")
                    .AppendLine("  ,Embalaje")
                    .AppendLine("  ,Kilos")
                    .AppendLine("  ,IdFormula")
                    .AppendLine("  ,IdProductoMercosur")
                    .AppendLine("  ,IdProductoSecretaria")
                    .AppendLine("  ,publicarListaDePreciosClientes")
                    .AppendLine("  ,facturacionCantidadNegativa")
                    .AppendLine("  ,solicitaEnvase")
                    .AppendLine("  ,alertaDeCaja")
                    .AppendLine("  ,nombreCorto")
                    .AppendLine("  ,EsRetornable")
                    .AppendLine("  ,Orden")
                    .AppendLine("  ,IdProveedor")
                    .AppendLine("  ,CodigoLargoProducto")
                    .AppendLine("  ,ModalidadCodigoDeBarras")
                    .AppendLine("  ,EsObservacion")
                    .AppendLine(" ,UnidHasta1")
                    .AppendLine(" ,UnidHasta2")
                    .AppendLine(" ,UnidHasta3")
                    .AppendLine(" ,UHPorc1")
                    .AppendLine(" ,UHPorc2")
                    .AppendLine(" ,UHPorc3")
                    .AppendLine(" ,PrecioPorEmbalaje")
                    .AppendLine(" ,IdCuentaCompras")
                    .AppendLine(" ,IdCuentaVentas")
                    .AppendLine(" ,ImporteImpuestoInterno")
                    .AppendLine(" ,EsOferta")
                    .AppendLine(" ,IdCuentaComprasSecundaria")
                    .AppendLine(" ,IncluirExpensas")
                    .AppendLine(" ,CalculaPreciosSegunFormula")
                    .AppendLine(" ,PorcImpuestoInterno")
                    .AppendLine(" ,EsCambiable")
                    .AppendLine(" ,EsBonificable")
                    .AppendLine(" ,Alto")
                    .AppendLine(" ,Ancho")
                    .AppendLine(" ,Largo")
                    .AppendLine(" ,DescRecProducto")
                    .AppendLine(" ,UnidHasta4")
                    .AppendLine(" ,UnidHasta5")
                    .AppendLine(" ,UHPorc4")
                    .AppendLine(" ,UHPorc5")
                    .AppendLine(" ,ObservacionCompras")
                    .AppendLine(" ,SolicitaPrecioVentaPorTamano")
                    ' Values are matched to the column list purely by position. Adding, removing
                    ' or reordering a column above needs the same change at the same position
                    ' below. For example, IdMarca gets 1 and IdTipoImpuesto gets 'IVA'. Boolean
                    ' columns get the strings 'True' or 'False', which SQL Server converts to bit.
                    .AppendLine(") VALUES (")
                    .AppendLine("@IdProducto")
                    .AppendLine(",@NombreProducto")
                    .AppendLine(",null")
                    .AppendLine(",null")
                    .AppendLine(",1")
                    .AppendLine(",NULL")
                    .AppendLine(",@IdRubro")
                    .AppendLine(",NULL")
                    .AppendLine(",0 ")
                    .AppendLine(",'IVA'")
                    ' Alicuota is 21 for taxed concepts and 0 when EsNoGravado is true. The flag
                    ' is parsed from its string form. A null value becomes an empty string, which
                    ' makes Boolean.Parse throw outside the Try and ends the routine.
                    If Not Boolean.Parse(dt.Rows(R - 1).Item("EsNoGravado").ToString()) Then
                        .AppendLine(",21")
                    Else
                        .AppendLine(",0")
                    End If
                    .AppendLine(",NULL")
                    .AppendLine(",'False'")
                    .AppendLine(",@Activo")
                    .AppendLine(",'False'")
                    .AppendLine(",'False'")
                    .AppendLine(", NULL")
                    .AppendLine(",'False'")
                    .AppendLine(",'False'")
                    .AppendLine(",''")
                    .AppendLine(",'False'")
                    .AppendLine(",'False'")
                    .AppendLine(",'True'")
                    .AppendLine(",'False'")
                    .AppendLine(",1 ")
                    .AppendLine(",'False'")
                    .AppendLine(",'False'")
                    .AppendLine(",'False'")
                    .AppendLine(",NULL")
                    .AppendLine(",NULL")
                    .AppendLine(",NULL")
                    .AppendLine(",NULL")
                    .AppendLine(",NULL")
                    .AppendLine(",'False'")
                    .AppendLine(",1 ")
                    .AppendLine(",0 ")
                    .AppendLine(",NULL")
                    .AppendLine(", NULL")
                    .AppendLine(", NULL")
                    .AppendLine(",'False'")
                    .AppendLine(",'False'")
                    .AppendLine(",'False'")
                    .AppendLine(",'False'")
                    .AppendLine(",''")
                    .AppendLine(",'False'")
                    .AppendLine(",1 ")
                    .AppendLine(",NULL")
                    .AppendLine(",''")
                    .AppendLine(",NULL ")
                    ' From here the separating commas sit at the end of each line instead of the
                    ' start; the number of values stays the same.
                    .AppendLine(",'False',")
                    .AppendLine("0,")
                    .AppendLine("0,")
                    .AppendLine("0,")
                    .AppendLine("0,")
                    .AppendLine("0,")
                    .AppendLine("0")
                    .AppendLine(",'False'")
                    .AppendLine(",NULL")
                    .AppendLine(",NULL")
                    .AppendLine(",0")
                    .AppendLine(",'NO'")
                    .AppendLine(",NULL")
                    .AppendLine(",'False'")
                    .AppendLine(",'False'")
                    .AppendLine(",0")
                    .AppendLine(",'False'")
                    .AppendLine(",'False'")
                    .AppendLine(",0")
                    .AppendLine(",0")
                    .AppendLine(",0")
                    .AppendLine(",0")
                    .AppendLine(",0")
                    .AppendLine(",0")
                    .AppendLine(",0")
                    .AppendLine(",0")
                    .AppendLine(",'False'")
                    .AppendLine(",'False'")
                    .AppendLine(") ")
                End With
                ' Parameters are reset and refilled only when an insert is built. The four
                ' placeholders are the only values taken from the source row.
                ComaSQL.Parameters.Clear()
                ComaSQL.Parameters.AddWithValue("@IdProducto", dt.Rows(R - 1).Item("IdConcepto"))
                ' Strings.Left keeps at most 60 characters and returns shorter names whole, so a
                ' 75-character concept name is stored as its first 60.
                ComaSQL.Parameters.AddWithValue("@NombreProducto", Strings.Left(dt.Rows(R - 1).Item("NombreConcepto").ToString, 60))
                ComaSQL.Parameters.AddWithValue("@IdRubro", dt.Rows(R - 1).Item("IdRubroConcepto"))
                ComaSQL.Parameters.AddWithValue("@Activo", dt.Rows(R - 1).Item("Activo"))
            Else
                ' An existing product leaves the script empty, which makes the Try below skip
                ' execution; existing rows are never updated.
                With ScriptSQL
                    .Length = 0
                End With
            End If

            strSQL = ScriptSQL.ToString

            ComaSQL.CommandType = CommandType.Text

            ComaSQL.CommandText = strSQL

            ' Insert errors are caught per row. Yes skips that row and continues. No rethrows a
            ' new Exception carrying only the message, which ends the loop and skips CargarTabla.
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

        ' Clearing here keeps this routine's last parameters from being sent with whatever text
        ' the next routine puts on ComaSQL.
        ComaSQL.Parameters.Clear()

        ' Passes the source table name, the target table name and the number of source rows read,
        ' which is not necessarily the number inserted.
        Call CargarTabla("Conceptos", lblTablaDestino.Text, dt.Rows.Count)

    End Sub

    ''' <summary>
    ''' Gives every source concept one ProductosSucursales row for each row of Sucursales, with
    ''' prices and stock set to zero. Pairs that already exist are skipped, so a rerun fills only
    ''' the missing pairs.
    ''' </summary>
    Public Sub MigrarTablaProductosSucursales(ByRef TablaActual As Long)
        Dim strSQL As String
        Dim dt, dtSucursales As DataTable
        Dim Adaptador As SqlDataAdapter
        Dim ScriptSQL As StringBuilder
        Dim R As Long
        Dim MaxRegistros As Long

        Call IndicadorMigracionSQLServer(TablaActual)

        lblTablaActual.Text = txtBaseDestino.Text & ".dbo.Conceptos"
        lblTablaDestino.Text = "ProductosSucursales"

        ScriptSQL = New StringBuilder("")

        Adaptador = New SqlDataAdapter

        strSQL = "SELECT * FROM " & lblTablaActual.Text
        dt = Nothing
        dt = New DataTable
        ComaSQL.Connection = BaseDestino
        ComaSQL.CommandText = strSQL

        Adaptador.SelectCommand = ComaSQL

        Adaptador.Fill(dt)

        Application.DoEvents()

        MaxRegistros = dt.Rows.Count

        ' Sucursales is read on the same BaseDestino connection as the concepts, so the branch
        ' list comes from the source side rather than from BaseFinal.
        strSQL = "SELECT * FROM Sucursales"

        dtSucursales = Nothing
        dtSucursales = New DataTable
        ComaSQL.Connection = BaseDestino
        ComaSQL.CommandText = strSQL

        Adaptador.SelectCommand = ComaSQL

        Adaptador.Fill(dtSucursales)

        ComaSQL.Connection = BaseFinal

        For R = 1 To MaxRegistros
            If CancelarProceso = True Then
                Throw New Exception("Proceso Cancelado por el Usuario")
            End If

            ' Progress advances once per concept, not once per branch pair: with 3 branches, the
            ' bar moves after every 3 checks.
            prgRegistros.Value = Int((R / MaxRegistros) * 100)

            lblAvanceRegistros.Text = R.ToString() & " / " & MaxRegistros
            Application.DoEvents()

            ' The inner loop runs over every branch. With 200 concepts and 3 branches, that means
            ' 600 existence checks and at most 600 inserts. With no branches nothing is written,
            ' though progress still reaches 100.
            For Each RegistroSucursales As DataRow In dtSucursales.Rows

                Comma = New SqlCommand("SELECT count(*) FROM ProductosSucursales Where IdProducto = @IdProducto AND IdSucursal = @IdSucursal", BaseFinal)
                Comma.Parameters.AddWithValue("@IdProducto", dt.Rows(R - 1).Item("IdConcepto"))
                ' The check converts IdSucursal to Integer through its string form, while the
                ' insert below passes the column value as read.
                Comma.Parameters.AddWithValue("@IdSucursal", Integer.Parse(RegistroSucursales.Item("IdSucursal").ToString))
                Reader = Comma.ExecuteReader
                Reader.Read()
                ' As in MigrarTablaProductos, a count of 1 marks the product-branch pair as
                ' already present.
                blnExiste = Reader.GetValue(0) = 1

                Reader.Close()
                Reader = Nothing
                Comma = Nothing

                If Not blnExiste Then
                    With ScriptSQL
                        .Length = 0
                        .AppendLine("INSERT INTO ProductosSucursales")
                        .AppendLine("   (IdProducto, ")
                        .AppendLine("   IdSucursal, ")
                        .AppendLine("   PrecioFabrica, ")
                        .AppendLine("   PrecioCosto, ")
                        .AppendLine("   Stock, ")
                        .AppendLine("   StockInicial, ")
                        .AppendLine("   PuntoDePedido, ")
                        .AppendLine("   StockMinimo, ")
                        .AppendLine("   StockMaximo, ")
                        .AppendLine("   Usuario, ")
                        .AppendLine("   FechaActualizacion, ")
                        .AppendLine("   Ubicacion")
                        .AppendLine(" ,StockDefectuoso")
                        .AppendLine(" ,StockFuturo")
                        .AppendLine(" ,StockFuturoReservado")
                        .AppendLine("   ) ")
                        .AppendLine("   VALUES(")
                        .AppendLine("   @IdProducto")
                        .AppendLine("   ,@IdSucursal")
                        .AppendLine("   ,0")
                        .AppendLine("   ,0")
                        .AppendLine("   ,0")
                        .AppendLine("   ,0")
                        .AppendLine("   ,0")
                        .AppendLine("   ,0")
                        .AppendLine("   ,0")
                        ' Usuario is always 'Admin'. FechaActualizacion is the ObtenerFecha text
                        ' for the current moment, placed inside quotes, so that text must be in a
                        ' form SQL Server accepts for the column. It is taken again for each
                        ' inserted row.
                        .AppendLine("   ,'Admin'")
                        .AppendLine("   ,'" & ObtenerFecha(Date.Now(), True) & "'")
                        .AppendLine("   ,''")
                        .AppendLine("   ,0")
                        .AppendLine("   ,0")
                        .AppendLine("   ,0")
                        .AppendLine("   )")

                    End With
                    ComaSQL.Parameters.Clear()
                    ComaSQL.Parameters.AddWithValue("@IdProducto", dt.Rows(R - 1).Item("IdConcepto"))
                    ComaSQL.Parameters.AddWithValue("@IdSucursal", RegistroSucursales.Item("IdSucursal"))
                Else
                    With ScriptSQL
                        .Length = 0
                    End With
                End If

                ' For a pair that already exists the script is empty, so the Try below does
                ' nothing for that branch.
                strSQL = ScriptSQL.ToString

                ComaSQL.CommandType = CommandType.Text

                ComaSQL.CommandText = strSQL

                Try
                    If strSQL <> "" Then
                        ComaSQL.ExecuteNonQuery()
                    End If
                Catch ex As Exception
                    ' A failure here concerns one concept-branch pair only. Answering Yes moves on
                    ' to the next branch of the same concept.
                    If MessageBox.Show("Problemas " & lblTablaActual.Text & ": " & ex.Message & vbCr & strSQL & vbCr & vbCr & " ¿ Continua ?", Me.Text, MessageBoxButtons.YesNo, MessageBoxIcon.Question, MessageBoxDefaultButton.Button1) = Windows.Forms.DialogResult.No Then
                        Throw New Exception(ex.Message)
                    End If

                End Try
            Next

        Next

        ComaSQL.Parameters.Clear()

        ' The count passed on is the number of concepts, not the number of product-branch rows
        ' written.
        Call CargarTabla("ProductosSucursales", lblTablaDestino.Text, dt.Rows.Count)

    End Sub

    ''' <summary>
    ''' Links each migrated product to the concept it came from. Each ProductosConceptos row has
    ''' IdProducto and IdConcepto both set to the source IdConcepto, and pairs already present are
    ''' skipped.
    ''' </summary>
    Public Sub MigrarTablaProductosConceptos(ByRef TablaActual As Long)
        Dim strSQL As String
        Dim dt As DataTable
        Dim Adaptador As SqlDataAdapter
        Dim ScriptSQL As StringBuilder
        Dim R As Long
        Dim MaxRegistros As Long

        Call IndicadorMigracionSQLServer(TablaActual)

        lblTablaActual.Text = txtBaseDestino.Text & ".dbo.Conceptos"
        lblTablaDestino.Text = "ProductosConceptos"

        ScriptSQL = New StringBuilder("")

        Adaptador = New SqlDataAdapter

        strSQL = "SELECT * FROM " & lblTablaActual.Text
        dt = Nothing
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

            ' Both parameters take the same source value, so the check and the insert both work on
            ' the pair (id, id).
            Comma = New SqlCommand("SELECT count(*) FROM ProductosConceptos Where IdProducto = @IdProducto AND IdConcepto = @IdConcepto", BaseFinal)
            Comma.Parameters.AddWithValue("@IdProducto", dt.Rows(R - 1).Item("IdConcepto"))
            Comma.Parameters.AddWithValue("@IdConcepto", dt.Rows(R - 1).Item("IdConcepto"))
            Reader = Comma.ExecuteReader
            Reader.Read()
            blnExiste = Reader.GetValue(0) = 1

            Reader.Close()
            Reader = Nothing
            Comma = Nothing

            If Not blnExiste Then
                With ScriptSQL
                    .Length = 0
                    .AppendLine("INSERT INTO ProductosConceptos")
                    .AppendLine("   (IdProducto")
                    .AppendLine("   ,IdConcepto")
                    .AppendLine("   ) ")
                    .AppendLine("   VALUES(")
                    .AppendLine("   @IdProducto")
                    .AppendLine("   ,@IdConcepto")
                    .AppendLine("   )")

                End With
                ComaSQL.Parameters.Clear()
                ComaSQL.Parameters.AddWithValue("@IdProducto", dt.Rows(R - 1).Item("IdConcepto"))
                ComaSQL.Parameters.AddWithValue("@IdConcepto", dt.Rows(R - 1).Item("IdConcepto"))
            Else
                With ScriptSQL
                    .Length = 0
                End With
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

        Call CargarTabla("ProductosConceptos", lblTablaDestino.Text, dt.Rows.Count)

    End Sub

    ''' <summary>
    ''' Rebuilds ComprasProductos from the source MovimientosConceptos. The target table is emptied
    ''' first, then every movement row is inserted with no existence check. The supplier id is found
    ''' through GetIdProveedor and the product name through GetIdNombreProducto.
    ''' </summary>
    Public Sub MigrarTablaCuentasMovimientosConceptos(ByRef TablaActual As Long)
        Dim strSQL As String
        Dim dt As DataTable
        Dim Adaptador As SqlDataAdapter
        Dim ScriptSQL As StringBuilder
        Dim R As Long
        Dim MaxRegistros As Long
        Dim IdProveedor As Long

        Call IndicadorMigracionSQLServer(TablaActual)

        lblTablaActual.Text = txtBaseDestino.Text & ".dbo.MovimientosConceptos"
        lblTablaDestino.Text = "ComprasProductos"

        ScriptSQL = New StringBuilder("")

        Adaptador = New SqlDataAdapter

        strSQL = "SELECT * FROM " & lblTablaActual.Text
        dt = Nothing
        dt = New DataTable
        ComaSQL.Connection = BaseDestino
        ComaSQL.CommandText = strSQL

        Adaptador.SelectCommand = ComaSQL
        Adaptador.Fill(dt)

        Application.DoEvents()
        MaxRegistros = dt.Rows.Count

        ComaSQL.Connection = BaseFinal

        ' The DELETE runs before the loop and outside any Try. If it fails, the routine ends
        ' before anything is inserted. A cancel or a No answer later leaves ComprasProductos
        ' holding only the rows inserted so far.
        strSQL = "DELETE FROM " & lblTablaDestino.Text

        ComaSQL.CommandType = CommandType.Text

        ComaSQL.CommandText = strSQL

        ' Removes every row of the target table, not only rows written by an earlier run of this
        ' step.
        ComaSQL.ExecuteNonQuery()

        For R = 1 To MaxRegistros
            If CancelarProceso = True Then
                Throw New Exception("Proceso Cancelado por el Usuario")
            End If

            prgRegistros.Value = Int((R / MaxRegistros) * 100)

            lblAvanceRegistros.Text = R.ToString() & " / " & MaxRegistros
            Application.DoEvents()

            ' Finds the supplier from its trimmed document type and its document number. CLng
            ' throws on empty or non-numeric text. Because this runs outside the Try, that ends
            ' the routine instead of prompting.
            IdProveedor = GetIdProveedor(dt.Rows(R - 1).Item("TipoDocProveedor").ToString().Trim, CLng(dt.Rows(R - 1).Item("NroDocProveedor").ToString()))


            With ScriptSQL
                .Length = 0
                ' Append adds no line break, so every fragment starts with a space or a comma to
                ' keep tokens apart. The three AppendLine calls only add line breaks inside the
                ' column list.
                .Append("INSERT INTO ComprasProductos ")
                .Append("           (IdSucursal")
                .Append("           ,IdTipoComprobante")
                .Append("           ,Letra")
                .Append("           ,CentroEmisor")
                .Append("           ,NumeroComprobante")
                .Append("           ,IdProveedor")
                .Append("           ,Orden")
                .Append("           ,IdProducto")
                .Append("           ,NombreProducto")
                .Append("           ,Cantidad")
                .Append("           ,Precio")
                .Append("           ,DescRecGeneral")
                .Append("           ,DescRecGeneralProducto")
                .Append("           ,DescuentoRecargo")
                .Append("           ,DescuentoRecargoProducto")
                .Append("           ,DescuentoRecargoPorc")
                .Append("           ,PrecioNeto")
                .Append("           ,ImporteTotal")
                .Append("           ,ImporteTotalNeto")
                .Append("           ,PorcentajeIVA")
                .Append("           ,IVA")
                .Append("           ,IdConcepto")
                .Append("            ,PasajeMovimiento")
                .AppendLine("        ,MontoAplicado")
                .AppendLine("        ,MontoSaldo")
                .AppendLine("        ,ProporcionalImp")
                .Append(") VALUES ")
                .Append(" ( @IdSucursal")
                .Append(" , @IdTipoComprobante")
                .Append(" , @Letra")
                .Append(" , @CentroEmisor")
                .Append(" , @NumeroComprobante")
                .Append(" , @IdProveedor")
                .Append(" , @Orden")
                .Append(" , @IdProducto")
                .Append(" ,@NombreProducto")
                .Append(" , @Cantidad")
                .Append(" , @Precio")
                .Append(" , @DescRecGeneral")
                .Append(" , @DescRecGeneralProducto")
                .Append(" , @DescuentoRecargo")
                .Append(" , @DescuentoRecargoProducto")
                .Append(" , @DescuentoRecargoPorc")
                .Append(" , @PrecioNeto")
                .Append(" , @ImporteTotal")
                .Append(" , @ImporteTotalNeto")
                .Append(" ,@PorcentajeIVA ")
                .Append(" ,@IVA")
                .Append(" ,@IdConcepto")
                .Append(" ,@PasajeMovimiento")
                .Append(" ,@MontoAplicado")
                .Append(" ,@MontoSaldo")
                .Append(" ,@ProporcionalImp")
                .Append(")")

            End With
            ' The name is looked up by concept id rather than taken from the movement row. The
            ' lookup uses ComaSQL too, so it runs before this row's parameters are added.
            Dim NombreProducto As String = GetIdNombreProducto(dt.Rows(R - 1).Item("IdConcepto").ToString())
            ' Twenty-six parameters follow, one per placeholder. AddWithValue infers each SQL type
            ' from the DataRow value and sends DBNull source values as NULL.
            ComaSQL.Parameters.Clear()
            ComaSQL.Parameters.AddWithValue("@IdSucursal", dt.Rows(R - 1).Item("IdSucursal"))
            ComaSQL.Parameters.AddWithValue("@IdTipoComprobante", dt.Rows(R - 1).Item("IdTipoComprobante"))
            ComaSQL.Parameters.AddWithValue("@Letra", dt.Rows(R - 1).Item("Letra"))
            ComaSQL.Parameters.AddWithValue("@CentroEmisor", dt.Rows(R - 1).Item("CentroEmisor"))
            ComaSQL.Parameters.AddWithValue("@NumeroComprobante", dt.Rows(R - 1).Item("NumeroComprobante"))
            ComaSQL.Parameters.AddWithValue("@IdProveedor", IdProveedor)
            ComaSQL.Parameters.AddWithValue("@Orden", dt.Rows(R - 1).Item("Orden"))
            ' IdProducto and IdConcepto both receive the movement's IdConcepto, matching the
            ' product ids created by MigrarTablaProductos.
            ComaSQL.Parameters.AddWithValue("@IdProducto", dt.Rows(R - 1).Item("IdConcepto"))
            ComaSQL.Parameters.AddWithValue("@NombreProducto", NombreProducto)
            ComaSQL.Parameters.AddWithValue("@Cantidad", dt.Rows(R - 1).Item("Cantidad"))
            ComaSQL.Parameters.AddWithValue("@Precio", dt.Rows(R - 1).Item("Precio"))
            ComaSQL.Parameters.AddWithValue("@DescRecGeneral", dt.Rows(R - 1).Item("DescRecGeneral"))
            ComaSQL.Parameters.AddWithValue("@DescRecGeneralProducto", dt.Rows(R - 1).Item("DescRecGeneralProducto"))
            ComaSQL.Parameters.AddWithValue("@DescuentoRecargo", dt.Rows(R - 1).Item("DescuentoRecargo"))
            ComaSQL.Parameters.AddWithValue("@DescuentoRecargoProducto", dt.Rows(R - 1).Item("DescuentoRecargoProducto"))
            ComaSQL.Parameters.AddWithValue("@DescuentoRecargoPorc", dt.Rows(R - 1).Item("DescuentoRecargoPorc"))
            ComaSQL.Parameters.AddWithValue("@PrecioNeto", dt.Rows(R - 1).Item("PrecioNeto"))
            ComaSQL.Parameters.AddWithValue("@ImporteTotal", dt.Rows(R - 1).Item("ImporteTotal"))
            ComaSQL.Parameters.AddWithValue("@ImporteTotalNeto", dt.Rows(R - 1).Item("ImporteTotalNeto"))
            ComaSQL.Parameters.AddWithValue("@PorcentajeIVA", dt.Rows(R - 1).Item("porcentajeIVA"))
            ComaSQL.Parameters.AddWithValue("@IVA", dt.Rows(R - 1).Item("IVA"))
            ComaSQL.Parameters.AddWithValue("@IdConcepto", dt.Rows(R - 1).Item("IdConcepto"))
            ComaSQL.Parameters.AddWithValue("@PasajeMovimiento", dt.Rows(R - 1).Item("PasajeMovimiento"))
            ComaSQL.Parameters.AddWithValue("@MontoAplicado", dt.Rows(R - 1).Item("MontoAplicado"))
            ComaSQL.Parameters.AddWithValue("@MontoSaldo", dt.Rows(R - 1).Item("MontoSaldo"))
            ComaSQL.Parameters.AddWithValue("@ProporcionalImp", dt.Rows(R - 1).Item("ProporcionalImp"))

            strSQL = ScriptSQL.ToString

            ComaSQL.CommandType = CommandType.Text

            ComaSQL.CommandText = strSQL

            Try
                ' strSQL is never empty in this routine, so an insert is attempted for every row.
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

        ' Passes the source table name MovimientosConceptos and the number of movement rows read.
        Call CargarTabla("MovimientosConceptos", lblTablaDestino.Text, dt.Rows.Count)

    End Sub

#End Region
End Class
