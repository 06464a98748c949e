Imports System.Data.SqlClient

''' <summary>
''' Starts the stand-in SQL Server of stubs/SqlServer on a free port with a fresh data folder, and
''' reads and writes both catalogs through Mono's SqlClient, as the program does.
''' </summary>
Public Class Servidor
    Implements IDisposable

    Public Const Usuario As String = "migrador"
    Public Const Clave As String = "clave.de.prueba"
    ''' <summary>
    ''' Loopback port chosen by the constructor and passed to the server process. Direccion and
    ''' every connection are built from it.
    ''' </summary>
    Public ReadOnly Puerto As Integer
    Private ReadOnly _proceso As Process
    ''' <summary>
    ''' Temp folder with a fresh GUID in its name for each instance. It is handed to the server as
    ''' its data folder and deleted recursively in Dispose.
    ''' </summary>
    Private ReadOnly _datos As String

    Public Sub New()
        Dim raiz As String = AppDomain.CurrentDomain.BaseDirectory
        ' Walks up from the test binaries' folder until it finds one that holds a stubs folder.
        ' Both the script folder and the server DLL path are built from that root.
        Do Until IO.Directory.Exists(IO.Path.Combine(raiz, "stubs"))
            raiz = IO.Path.GetDirectoryName(raiz.TrimEnd(IO.Path.DirectorySeparatorChar))
        Loop
        ' Binding to port 0 lets the OS choose a free port, which is read back and then released
        ' so the server process can bind it.
        Dim libre As New Net.Sockets.TcpListener(Net.IPAddress.Loopback, 0)
        libre.Start()
        Puerto = CType(libre.LocalEndpoint, Net.IPEndPoint).Port
        libre.Stop()
        _datos = IO.Path.Combine(IO.Path.GetTempPath(), "sicap-" & Guid.NewGuid().ToString("N"))
        Dim dll As String = IO.Path.Combine(raiz, "stubs", "SqlServer", "bin", "Debug", "net10.0", "SqlServer.dll")
        ' The three paths are quoted so folders containing spaces survive as single arguments.
        ' User, password and port are passed unquoted.
        Dim inicio As New ProcessStartInfo("dotnet", String.Format("""{0}"" --scripts ""{1}"" --data ""{2}"" --user {3} --password {4} --port {5}",
            dll, IO.Path.Combine(raiz, "stubs"), _datos, Usuario, Clave, Puerto)) With {
            .UseShellExecute = False, .RedirectStandardOutput = True}
        _proceso = Process.Start(inicio)
        ' Blocks until the server prints a line containing listening, so no caller connects before
        ' it accepts connections. If output ends first, the process has quit and the constructor
        ' throws.
        Do
            Dim linea As String = _proceso.StandardOutput.ReadLine()
            If linea Is Nothing Then Throw New InvalidOperationException("the stand-in SQL Server did not start")
            If linea.Contains("listening") Then Exit Do
        Loop
    End Sub

    Public ReadOnly Property Direccion As String
        Get
            ' The comma separates host and port in a SqlClient data source.
            Return "127.0.0.1," & Puerto
        End Get
    End Property

    Private Function Abrir(catalogo As String) As SqlConnection
        ' Pooling is off, so closing a connection ends it at the server rather than keeping it for
        ' reuse.
        Dim cn As New SqlConnection("Data Source=" & Direccion & ";Initial Catalog=" & catalogo & ";User Id=" & Usuario & ";Password=" & Clave & ";Pooling=false")
        cn.Open()
        Return cn
    End Function

    ''' <summary>Runs a statement whose values are given as name, value pairs.</summary>
    Public Sub Ejecutar(catalogo As String, sql As String, ParamArray valores() As Object)
        Using cn = Abrir(catalogo), cm As New SqlCommand(sql, cn)
            ' valores is read two at a time: valores(i) is the parameter name and valores(i + 1)
            ' its value, so an even count is expected.
            For i As Integer = 0 To valores.Length - 1 Step 2
                cm.Parameters.AddWithValue(CStr(valores(i)), valores(i + 1))
            Next
            cm.ExecuteNonQuery()
        End Using
    End Sub

    Public Function Leer(catalogo As String, sql As String) As DataTable
        Dim dt As New DataTable
        Using cn = Abrir(catalogo), da As New SqlDataAdapter(sql, cn)
            da.Fill(dt)
        End Using
        Return dt
    End Function

    Public Function Valor(catalogo As String, sql As String) As Object
        ' Returns the first column of the first row. An empty result throws.
        Return Leer(catalogo, sql).Rows(0)(0)
    End Function

    ''' <summary>
    ''' Inserts rows desde..hasta into a table, each column getting a value made from the row number
    ''' by its type (so columns of the same name match across tables); fijos are name, value pairs
    ''' that replace those values in every row.
    ''' </summary>
    Public Sub Sembrar(catalogo As String, tabla As String, desde As Integer, hasta As Integer, ParamArray fijos() As Object)
        ' SELECT * is run only to learn the table's columns and their .NET types.
        Dim columnas As DataColumnCollection = Leer(catalogo, "SELECT * FROM " & tabla).Columns
        For n As Integer = desde To hasta
            Dim valores As New List(Of Object)
            For Each c As DataColumn In columnas
                ' Integer columns and any type not listed below keep n itself. For n = 2 the
                ' values are string "2", decimal 21.0, double 3.0, boolean True and long 2.
                Dim v As Object = n
                Select Case Type.GetTypeCode(c.DataType)
                    Case TypeCode.String : v = n.ToString()
                    Case TypeCode.Boolean : v = True
                    ' The day of a fixed month is n, so n above 31 makes the Date constructor
                    ' throw.
                    Case TypeCode.DateTime : v = New Date(2026, 1, n)
                    Case TypeCode.Decimal : v = n * 10.5D
                    Case TypeCode.Double : v = n * 1.5
                    Case TypeCode.Int64 : v = CLng(n)
                End Select
                ' A match counts only at an even index, that is, as a name in fijos, and takes the
                ' next element as its value. Sembrar(..., "IdCaja", 1) puts IdCaja = 1 in every
                ' row.
                Dim i As Integer = Array.IndexOf(fijos, c.ColumnName)
                If i >= 0 AndAlso i Mod 2 = 0 Then v = fijos(i + 1)
                valores.Add("@" & c.ColumnName) : valores.Add(v)
            Next
            Dim nombres = columnas.Cast(Of DataColumn).Select(Function(c) c.ColumnName)
            ' One INSERT is run per row. Parameters are the column names prefixed with @, matching
            ' the pairs built above.
            Ejecutar(catalogo, "INSERT INTO " & tabla & " (" & String.Join(", ", nombres) & ") VALUES (@" & String.Join(", @", nombres) & ")", valores.ToArray())
        Next
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        ' The process is killed, not asked to stop, then waited for so it has exited before its
        ' data folder is deleted.
        If Not _proceso.HasExited Then _proceso.Kill()
        _proceso.WaitForExit()
        _proceso.Dispose()
        ' An IOException from deleting the data folder is ignored, so it does not fail the test.
        Try
            IO.Directory.Delete(_datos, True)
        Catch ex As IO.IOException
        End Try
    End Sub
End Class
