<Assembly: CollectionBehavior(DisableTestParallelization:=True)>

''' <summary>One test for each job of the window, done as its user does it.</summary>
Public Class TrabajosTests

    ''' <summary>
    ''' These are the exact message box texts the program shows when a migration ends. The tests
    ''' compare Ventana.Mensajes against them.
    ''' </summary>
    Public Const Exito As String = "!!! PROCESO FINALIZADO EXITOSAMENTE !!!"
    Public Const Cancela As String = "!!! PROCESO CANCELA POR ERROR !!!"

    ''' <summary>
    ''' Runs the program in a new application domain based on the test folder, so its static state
    ''' and Application.OpenForms start fresh. Finally unloads the domain even when Arrancar throws.
    ''' </summary>
    Private Shared Function Programa(conSalir As Boolean) As String()
        Dim dominio As AppDomain = AppDomain.CreateDomain("programa", Nothing, AppDomain.CurrentDomain.BaseDirectory, Nothing, False)
        Try
            ' Sonda is created inside the new domain. Because it derives from MarshalByRefObject,
            ' s is a proxy and Arrancar runs in that domain.
            Dim s = CType(dominio.CreateInstanceAndUnwrap(GetType(Sonda).Assembly.FullName, GetType(Sonda).FullName), Sonda)
            Return s.Arrancar(GetType(frmPrincipal).Assembly.Location, conSalir)
        Finally
            AppDomain.Unload(dominio)
        End Try
    End Function

    <Fact>
    Public Sub Arranque_AbreLaVentanaConVersionValoresYControles()
        Dim leido = Programa(False)

        ' leido(0) is the window title, which must end with the program assembly's version.
        Assert.Equal("SICAP - Migración de datos a SIGA " & GetType(frmPrincipal).Assembly.GetName().Version.ToString(), leido(0))
        ' leido(1) to leido(5) are the five connection text boxes, in the order Sonda reads them.
        Assert.Equal({".\SQLEXPRESS", "migrador", "YOUR_PASSWORD", "SICAP", "SICAPv2"}, leido.Skip(1).Take(5))
        ' Module box names arrive sorted by name, not in screen order.
        Assert.Equal("chbGeneral,chbModuloAccesos,chbModuloContratistas,chbModuloCtaCte,chbModuloCtaCteProv,chbModuloExpensas,chbModuloReservasInfracciones,chbModuloSeguridad,chbPersonasHuellas,chbProveedores,chbTipoDocControl", leido(6))
        Assert.Equal("TablaOrigen,CantRegOrigen,CantRegMigrados,Distintas", leido(7))
        ' One flag per button, True when that button has an image.
        Assert.Equal("True,True,True,True", leido(8))
    End Sub

    <Fact>
    Public Sub Salir_CierraLaVentanaYTerminaElPrograma()
        ' The last entry is terminado only if the program thread ended within the 20 second join
        ' after Salir was clicked.
        Assert.Equal("terminado", Programa(True).Last())
    End Sub

    ''' <summary>
    ''' Each module box ticked alone: two rows in each source table it reads, and the grid's rows
    ''' (table|read|in destination|difference) in the order the module migrates them.
    ''' </summary>
    <Theory>
    <InlineData("chbModuloSeguridad", "Usuarios,UsuariosClaves,Funciones,Roles,RolesFunciones,UsuariosRoles,UsuariosAccesos", "")>
    <InlineData("chbGeneral", "Localidades,Visitantes,AdicionalesLiquidacion,AreasComunes,TiposInmuebles,Sectores,Inmuebles,TiposAccesos,MarcasVehiculos,Porterias,PCs,InmueblesAdicionales,MotivosIngreso,NovedadesEstados,Novedades,ModelosVehiculos,Tareas,CategoriasProveedores,RubrosCompras,Cajas,CajasUsuarios,CuentasDeCajas,Proveedores,Propietarios,TiposComprobantes,Parametros", "")>
    <InlineData("chbModuloReservasInfracciones", "TiposCancha,Canchas,TiposInfracciones,Infracciones,TarifaCancha,TurnoCancha", "")>
    <InlineData("chbModuloAccesos", "Vehiculos,Accesos,AccesosVisitantes", "")>
    <InlineData("chbModuloContratistas", "TiposDocumentosControl,TiposAccesosDocumentos,Personas,PersonasHuellas,DocumentosEmpresas,DocumentosEmpresasPersonas,IngresosEgresos,VisitasTrabajos,VisitasTrabajosPersonas", "")>
    <InlineData("chbModuloExpensas", "AdicionalesLiquidacion,InmueblesAdicionales,Propietarios,Inmuebles,InmueblesPropietarios,RubrosConceptos,Conceptos,Liquidaciones,LiquidacionesDetalle,Expensas,ExpensasAdicionales,ExpensasInfracciones", "")>
    <InlineData("chbModuloCtaCte", "Bancos,CuentasBancarias,CajasDetalle,Cheques,LibrosBancos,CtasCtesPropietarios,CtasCtesPropietariosPagos,CtasCtesPropietariosCheques", "")>
    <InlineData("chbModuloCtaCteProv", "PeriodosFiscales,Movimientos,RubrosConceptos,Conceptos,ProductosSucursales,ProductosConceptos,MovimientosConceptos,MovimientosLiquidaciones,CuentasCorrientesProv,CuentasCorrientesProvPagos,CuentasCorrientesProvCheques", "Sucursales")>
    <InlineData("chbProveedores", "Proveedores", "")>
    <InlineData("chbTipoDocControl", "TiposDocumentosControl", "")>
    <InlineData("chbPersonasHuellas", "PersonasHuellas", "")>
    Public Sub IniciarMigracion_CadaModuloMigraSusTablas(modulo As String, tablas As String, otras As String)
        Using s As New Servidor()
            Dim grilla = tablas.Split(","c)
            ' Every table in the grid list plus those in otras gets rows 1 and 2 in the source
            ' catalog. Distinct drops repeats, and ProductosSucursales and ProductosConceptos are
            ' excluded from seeding.
            For Each t In grilla.Concat(otras.Split({","c}, StringSplitOptions.RemoveEmptyEntries)).Except({"ProductosSucursales", "ProductosConceptos"}).Distinct()
                s.Sembrar("SICAP", t, 1, 2)
            Next

            Dim v = Ventana.Migrar(s, modulo)

            ' Two concepts in each of two branches give four rows in ProductosSucursales.
            Assert.Equal({Exito}, v.Mensajes)
            ' Each grid row must read table|2|2| with an empty difference, except
            ' ProductosSucursales, whose expected row is ProductosSucursales|2|4|+.
            Assert.Equal(grilla.Select(Function(t) If(t = "ProductosSucursales", t & "|2|4|+", t & "|2|2|")), v.Filas)
        End Using
    End Sub

    <Fact>
    Public Sub Cancelar_DetieneLaMigracionEntreFilas()
        Using s As New Servidor()
            ' Ten source rows leave room for the cancel click to land mid-run.
            s.Sembrar("SICAP", "Usuarios", 1, 10)

            ' The handler clicks Cancelar from inside the progress label's TextChanged when it
            ' reads 3 / 10, so cancellation arrives between row copies.
            Dim v = Ventana.Usar(s, Sub(w)
                                        AddHandler w.Control(Of Label)("lblAvanceRegistros").TextChanged,
                                            Sub(o, e) If CType(o, Label).Text = "3 / 10" Then w.Clic("btnCancelar")
                                        w.Marcar("chbModuloSeguridad")
                                        w.Clic("btnDatosSQLServer")
                                    End Sub)

            Assert.Equal({"Problemas: Proceso Cancelado por el Usuario", Cancela}, v.Mensajes)
            Assert.Empty(v.Filas)
            ' Exactly three users reach SICAPv2, the rows copied before the cancel took effect.
            Assert.Equal(3, CInt(s.Valor("SICAPv2", "SELECT count(*) FROM Usuarios")))
        End Using
    End Sub

    <Fact>
    Public Sub BorrarDatos_VaciaLasTablasYDejaLaPrimeraPlanillaDeCaja()
        Using s As New Servidor()
            s.Sembrar("SICAPv2", "Usuarios", 1, 2)
            s.Sembrar("SICAPv2", "Clientes", 1, 2)
            ' Through fijos, both Cajas rows get IdSucursal 1 and IdCaja 1, so they share those
            ' values.
            s.Sembrar("SICAPv2", "Cajas", 1, 2, "IdSucursal", 1, "IdCaja", 1)

            ' Respuesta defaults to Yes, so any confirmation box shown is answered Yes.
            Dim v = Ventana.Usar(s, Sub(w) w.Clic("btnBorrarDatos"))

            Assert.Equal({"!!! DATOS BORRADOS EXITOSAMENTE !!!"}, v.Mensajes)
            Assert.Equal(0, CInt(s.Valor("SICAPv2", "SELECT count(*) FROM Usuarios")))
            Assert.Equal(0, CInt(s.Valor("SICAPv2", "SELECT count(*) FROM Clientes")))
            Dim cajas = s.Leer("SICAPv2", "SELECT * FROM Cajas")
            Assert.Equal(1, cajas.Rows.Count)
            ' The single remaining Cajas row must have NumeroPlanilla 1 and PesosSaldoFinal 0.
            Assert.Equal(1, CInt(cajas.Rows(0)("NumeroPlanilla")))
            Assert.Equal(0D, CDec(cajas.Rows(0)("PesosSaldoFinal")))
        End Using
    End Sub

    <Fact>
    Public Sub RefrescarGrilla_VaciaLaGrilla()
        Using s As New Servidor()
            s.Sembrar("SICAP", "Proveedores", 1, 1)
            Dim antes As Integer = 0

            Dim v = Ventana.Usar(s, Sub(w)
                                        w.Marcar("chbProveedores")
                                        w.Clic("btnDatosSQLServer")
                                        ' The count is taken inside the action while the window is
                                        ' still open, because Filas only records the grid as it
                                        ' was at close.
                                        antes = w.Grilla().Count
                                        w.Clic("btnRefrescarGrilla")
                                    End Sub)

            ' One Proveedores row gives one grid row before the refresh and none after it.
            Assert.Equal(1, antes)
            Assert.Empty(v.Filas)
        End Using
    End Sub
End Class
