''' <summary>The rules that the migration jobs rest on, each run through the window.</summary>
Public Class ReglasTests

    <Fact>
    Public Sub TablaComun_MigradaDosVecesActualizaSinDuplicar()
        ' The same module runs twice in one window, and a source row is renamed between the
        ' clicks, so the second run meets rows that are already in the destination.
        Using s As New Servidor()
            s.Sembrar("SICAP", "Usuarios", 1, 2)
            Dim v = Ventana.Usar(s, Sub(w)
                                        w.Marcar("chbModuloSeguridad")
                                        w.Clic("btnDatosSQLServer")
                                        s.Ejecutar("SICAP", "UPDATE Usuarios SET NombreUsuario = 'Cambiado' WHERE IdUsuario = '1'")
                                        w.Clic("btnDatosSQLServer")
                                    End Sub)

            Assert.Equal({TrabajosTests.Exito, TrabajosTests.Exito}, v.Mensajes)
            ' Each run adds its own Usuarios line, and both read 2 and 2 with an empty mark, so
            ' the second run left two destination rows, not four.
            Assert.Equal({"Usuarios|2|2|", "Usuarios|2|2|"}, v.Filas.Where(Function(f) f.StartsWith("Usuarios|")))
            ' The rename made between the runs reaches SICAPv2, so known rows are rewritten rather
            ' than skipped.
            Assert.Equal("Cambiado", s.Valor("SICAPv2", "SELECT NombreUsuario FROM Usuarios WHERE IdUsuario = '1'"))
        End Using
    End Sub

    <Fact>
    Public Sub Propietarios_ActualizaElClienteConocidoYNumeraElNuevo()
        Using s As New Servidor()
            ' Client 7 carries the same document type and number as source owner 1; row 0 below
            ' keeps id 7 yet takes that owner's name.
            s.Sembrar("SICAPv2", "Clientes", 7, 7, "TipoDocCliente", "DNI", "NroDocCliente", 100L)
            s.Sembrar("SICAP", "Propietarios", 1, 1, "TipoDocPropietario", "DNI", "NroDocPropietario", 100L, "NombrePropietario", "Conocido")
            s.Sembrar("SICAP", "Propietarios", 2, 2, "TipoDocPropietario", "DNI", "NroDocPropietario", 200L, "NombrePropietario", "Nuevo", "IdLocalidad", DBNull.Value)

            Ventana.Migrar(s, "chbModuloExpensas")

            Dim clientes = s.Leer("SICAPv2", "SELECT IdCliente, CodigoCliente, NombreCliente, NroDocCliente, IdLocalidad FROM Clientes ORDER BY IdCliente")
            Assert.Equal(2, clientes.Rows.Count)
            Assert.Equal({7, 7, "Conocido", 100L, 1}, clientes.Rows(0).ItemArray)
            ' The new owner gets the number after client 7, so 8 for both id and code, and its
            ' NULL IdLocalidad is stored as 2000.
            Assert.Equal({8, 8, "Nuevo", 200L, 2000}, clientes.Rows(1).ItemArray)
        End Using
    End Sub

    <Fact>
    Public Sub CuentasCorrientesProp_CreaUnClienteADefinirPorPropietario()
        Using s As New Servidor()
            ' Client 4 is the highest existing id, so the client created below must get 5.
            s.Sembrar("SICAPv2", "Clientes", 4, 4)
            s.Sembrar("SICAP", "CtasCtesPropietarios", 1, 2, "TipoDocPropietario", "DNI", "NroDocPropietario", 300L)

            Ventana.Migrar(s, "chbModuloCtaCte")

            Dim nuevo = s.Leer("SICAPv2", "SELECT IdCliente, NombreCliente, TipoDocCliente FROM Clientes WHERE NroDocCliente = 300")
            ' An account owner with no matching client gives a client named A Definir that keeps
            ' the owner's document type; Single() also shows that both account rows for document
            ' 300 made only one client.
            Assert.Equal({5, "A Definir", "DNI"}, nuevo.Rows.Cast(Of DataRow).Single().ItemArray)
            Assert.Equal(2, CInt(s.Valor("SICAPv2", "SELECT count(*) FROM CuentasCorrientes WHERE IdCliente = 5")))
        End Using
    End Sub

    <Fact>
    Public Sub Cheques_OmiteUnoNuevoEnAltaYActualizaElConocido()
        Using s As New Servidor()
            s.Sembrar("SICAPv2", "Cheques", 1, 1, "Titular", "Viejo")
            ' Both source checks are in state ALTA; number 1 already exists in the destination and
            ' number 2 does not.
            s.Sembrar("SICAP", "Cheques", 1, 2, "Titular", "Nuevo", "IdEstadoCheque", "ALTA")

            Dim v = Ventana.Migrar(s, "chbModuloCtaCte")

            ' Two source rows, one destination row and a '-' mark: the new check in ALTA was left
            ' out.
            Assert.Contains("Cheques|2|1|-", v.Filas)
            ' The known check still takes the source's Titular, so ALTA keeps out only checks that
            ' are new.
            Assert.Equal("Nuevo", s.Valor("SICAPv2", "SELECT Titular FROM Cheques WHERE NumeroCheque = 1"))
        End Using
    End Sub

    <Fact>
    Public Sub LibrosBancos_VaciaElDestinoYFirmaElImportePorTipo()
        Using s As New Servidor()
            ' These destination rows must not survive: the table line reports two destination
            ' rows, the same as the two source rows.
            s.Sembrar("SICAPv2", "LibrosBancos", 5, 7)
            s.Sembrar("SICAP", "LibrosBancos", 1, 1, "IdTipoMovimiento", "I", "Importe", -150D)
            s.Sembrar("SICAP", "LibrosBancos", 2, 2, "IdTipoMovimiento", "E", "Importe", 150D)

            Dim v = Ventana.Migrar(s, "chbModuloCtaCte")

            Assert.Contains("LibrosBancos|2|2|", v.Filas)
            Dim importes = s.Leer("SICAPv2", "SELECT Importe FROM LibrosBancos ORDER BY NumeroMovimiento").Rows.Cast(Of DataRow).Select(Function(r) CDec(r(0)))
            Assert.Equal({150D, -150D}, importes)
        End Using
    End Sub

    <Fact>
    Public Sub CargarTabla_MarcaMasCuandoElDestinoTieneMasFilas()
        Using s As New Servidor()
            s.Sembrar("SICAPv2", "Bancos", 9, 9)
            s.Sembrar("SICAP", "Bancos", 1, 2, "DebitoDirecto", False)

            Dim v = Ventana.Migrar(s, "chbModuloCtaCte")

            ' The destination ends with three rows, the one seeded there plus the two copied, one
            ' more than the source, hence '+'; Cheques shows '-' when it ends with fewer.
            Assert.Contains("Bancos|2|3|+", v.Filas)
        End Using
    End Sub

    <Fact>
    Public Sub Iniciar_ConUnCatalogoQueNoAbreNoMigraNada()
        Using s As New Servidor()
            s.Sembrar("SICAP", "Proveedores", 1, 1)
            ' With a wrong password the destination connection fails, and that single message is
            ' all the run shows.
            Dim claveMala = Ventana.Usar(s, Sub(w)
                                                w.Escribir("txtClave", "otra")
                                                w.Marcar("chbProveedores")
                                                w.Clic("btnDatosSQLServer")
                                            End Sub)
            ' A catalog that does not exist fails to open; once it is set back in the same window,
            ' a second click must finish the migration.
            Dim catalogoMalo = Ventana.Usar(s, Sub(w)
                                                   w.Escribir("txtBaseFinal", "NoExiste")
                                                   w.Marcar("chbProveedores")
                                                   w.Clic("btnDatosSQLServer")
                                                   ' Checked between the clicks: the failed attempt
                                                   ' wrote no supplier.
                                                   Assert.Equal(0, CInt(s.Valor("SICAPv2", "SELECT count(*) FROM Proveedores")))
                                                   w.Escribir("txtBaseFinal", "SICAPv2")
                                                   w.Clic("btnDatosSQLServer")
                                               End Sub)

            Assert.StartsWith("Imposible abrir conexion Destino", claveMala.Mensajes.Single())
            Assert.Contains("Login failed for user 'migrador'", claveMala.Mensajes.Single())
            Assert.StartsWith("Imposible abrir conexion Final", catalogoMalo.Mensajes(0))
            Assert.Contains("NoExiste", catalogoMalo.Mensajes(0))
            Assert.Equal(TrabajosTests.Exito, catalogoMalo.Mensajes.Last())
            Assert.Equal(1, CInt(s.Valor("SICAPv2", "SELECT count(*) FROM Proveedores")))
        End Using
    End Sub

    ''' <summary>A source value that is NULL stays NULL in the destination, in every module.</summary>
    <Fact>
    Public Sub ValorNulo_LlegaNuloAlDestino()
        Using s As New Servidor()
            ' Each row puts NULL into one column of a different source table, spread over the
            ' modules ticked below.
            s.Sembrar("SICAP", "Localidades", 1, 1, "IdProvincia", DBNull.Value)
            s.Sembrar("SICAP", "Visitantes", 1, 1, "FechaNacimiento", DBNull.Value)
            s.Sembrar("SICAP", "CtasCtesPropietariosPagos", 1, 1, "FechaVencimiento", DBNull.Value)
            s.Sembrar("SICAP", "Cheques", 1, 1, "FechaCobro", DBNull.Value)
            s.Sembrar("SICAP", "CuentasCorrientesProvPagos", 1, 1, "FechaVencimiento", DBNull.Value)
            s.Sembrar("SICAP", "MovimientosLiquidaciones", 1, 1, "FechaLiquidacion", DBNull.Value)

            Dim v = Ventana.Usar(s, Sub(w)
                                        w.Marcar("chbGeneral")
                                        w.Marcar("chbModuloCtaCte")
                                        w.Marcar("chbModuloCtaCteProv")
                                        w.Clic("btnDatosSQLServer")
                                    End Sub)

            ' Entries line up with the seeded rows, and two tables arrive under other names:
            ' CtasCtesPropietariosPagos as CuentasCorrientesPagos and MovimientosLiquidaciones as
            ' ComprasLiquidaciones.
            Dim columnas = {"IdProvincia FROM Localidades", "FechaNacimiento FROM Visitantes", "FechaVencimiento FROM CuentasCorrientesPagos",
                "FechaCobro FROM Cheques", "FechaVencimiento FROM CuentasCorrientesProvPagos", "FechaLiquidacion FROM ComprasLiquidaciones"}
            Assert.Equal({TrabajosTests.Exito}, v.Mensajes)
            ' Both sides become 'column=value' text so that a failure names the column; each value
            ' read back must print as nothing, as DBNull's ToString does.
            Assert.Equal(columnas.Select(Function(c) c & "="), columnas.Select(Function(c) c & "=" & s.Valor("SICAPv2", "SELECT " & c).ToString()))
        End Using
    End Sub

    <Fact>
    Public Sub Conceptos_SoloElGravadoLlevaAlicuota()
        Using s As New Servidor()
            s.Sembrar("SICAP", "Conceptos", 1, 1, "EsNoGravado", True)
            s.Sembrar("SICAP", "Conceptos", 2, 2, "EsNoGravado", False)

            Ventana.Migrar(s, "chbModuloCtaCteProv")

            Dim alicuotas = s.Leer("SICAPv2", "SELECT Alicuota FROM Productos ORDER BY IdProducto").Rows.Cast(Of DataRow).Select(Function(r) CDec(r(0)))
            ' The untaxed concept 1 gets Alicuota 0 and the taxed concept 2 gets 21, each stored
            ' as a row of Productos.
            Assert.Equal({0D, 21D}, alicuotas)
        End Using
    End Sub

    ''' <summary>Without its Tareas table the destination's delete batch fails.</summary>
    <Fact>
    Public Sub BorrarDatos_SiFallaLoAvisaYPuedeReintentar()
        Using s As New Servidor()
            s.Ejecutar("SICAPv2", "DROP TABLE Tareas")

            Dim v = Ventana.Usar(s, Sub(w)
                                        w.Clic("btnBorrarDatos")
                                        w.Clic("btnBorrarDatos")
                                    End Sub)

            ' There is one failure message per click, each naming Tareas, so a failed delete
            ' leaves the button usable for a retry.
            Assert.Equal(2, v.Mensajes.Count)
            Assert.All(v.Mensajes, Sub(m)
                                       Assert.StartsWith("Problemas: ", m)
                                       Assert.Contains("Tareas", m)
                                   End Sub)
        End Using
    End Sub

    ''' <summary>A LibrosBancos row without IdSucursal makes its INSERT fail.</summary>
    <Theory>
    <InlineData(DialogResult.Yes, 1)>
    <InlineData(DialogResult.No, 0)>
    Public Sub FilaConProblemas_SiSeOmiteYSigueNoTerminaConElError(respuesta As DialogResult, filas As Integer)
        Using s As New Servidor()
            s.Sembrar("SICAP", "LibrosBancos", 1, 1, "IdSucursal", DBNull.Value)
            s.Sembrar("SICAP", "LibrosBancos", 2, 2)

            ' The InlineData answer is the reply to the Continua question that the failing row
            ' raises.
            Dim v = Ventana.Migrar(s, "chbModuloCtaCte", respuesta)

            Assert.StartsWith("Problemas SICAP.dbo.LibrosBancos: ", v.Mensajes(0))
            Assert.EndsWith(" ¿ Continua ?", v.Mensajes(0))
            If respuesta = DialogResult.Yes Then
                Assert.Equal(TrabajosTests.Exito, v.Mensajes.Last())
                ' Yes skips only the failing row: two source rows, one destination row, mark '-'.
                Assert.Contains("LibrosBancos|2|1|-", v.Filas)
            Else
                ' No becomes a general failure followed by the cancel message, and no table line
                ' is reported.
                Assert.StartsWith("Problemas: ", v.Mensajes(1))
                Assert.Equal({TrabajosTests.Cancela}, v.Mensajes.Skip(2))
                Assert.Empty(v.Filas)
            End If
            Assert.Equal(filas, CInt(s.Valor("SICAPv2", "SELECT count(*) FROM LibrosBancos")))
        End Using
    End Sub
End Class
