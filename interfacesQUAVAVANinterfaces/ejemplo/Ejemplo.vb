' Plays the system's sync service for the sync clients, and no more:
'   ejemplo <cliente> <trabajo> [clave=valor ...] [valores ...]
' cliente: telrezo | jalvenia | lanvemex | cylanix. clave=valor sets an appSetting for the run.
' The values fill the query's <$n$> (pull jobs) or name the files and document (see README).

Public Module Ejemplo

    Public Sub Main(ByVal args() As String)
        Console.WriteLine(Ejecutar(args))
    End Sub

    ''' <summary>
    ''' When any argument after the first two contains "=", the job runs again in a child AppDomain
    ''' and this call returns "". Otherwise the ERP connection string is stored in gen_config before
    ''' the client is built, because telrezo's constructor reads that parameter, so this order must
    ''' stay.
    ''' </summary>
    Public Function Ejecutar(ByVal ParamArray args() As String) As String
        ' Only arguments from the third on are checked. "a=b=c" sets key "a" to "b=c", since the
        ' value starts after the first "=".
        Dim cambios() As String = args.Skip(2).Where(Function(a) a.Contains("=")).ToArray()
        If cambios.Length > 0 Then
            ' clave=valor: the run goes on in a new AppDomain whose config file has those appSettings.
            Dim xml As XDocument = XDocument.Load(AppDomain.CurrentDomain.SetupInformation.ConfigurationFile)
            For Each cv As String In cambios
                ' First throws when no add element has that key, so only appSettings already
                ' present in the config file can be changed.
                xml.Root.Element("appSettings").Elements("add").First(Function(e) e.@key = cv.Split("="c)(0)).@value = cv.Substring(cv.IndexOf("=") + 1)
            Next
            Dim archivo As String = Path.GetTempFileName()
            xml.Save(archivo)
            Dim dominio As AppDomain = AppDomain.CreateDomain("ejemplo", Nothing, New AppDomainSetup With {.ApplicationBase = AppDomain.CurrentDomain.BaseDirectory, .ConfigurationFile = archivo})
            ' The child run prints its own result through Main. Except also drops repeated
            ' arguments, so two identical values reach the child once.
            dominio.ExecuteAssembly(GetType(Ejemplo).Assembly.Location, args.Except(cambios).ToArray())
            AppDomain.Unload(dominio)
            Return ""
        End If
        Dim ajustes As NameValueCollection = ConfigurationManager.AppSettings
        Dim p() As String = args.Skip(2).ToArray()
        Dim cliente As String = args(0).ToLower(), uid As String = ajustes("licencia")
        ' The ERP's connection string, as the clients read it: gen_config "sincronizacion" (general, 01).
        tablas.f_int_ejecutar("delete from gen_config where config='sincronizacion' and modulo='general' and eid='01'")
        ' cylanix reads the replica connection. Every other client reads conexionERP.
        tablas.f_int_ejecutar("insert into gen_config (uid, eid, modulo, config, valor) values (@p0, '01', 'general', 'sincronizacion', @p1)", uid, ajustes(If(cliente = "cylanix", "conexionReplica", "conexionERP")))
        Dim c As Object = Nothing
        ' An unknown client leaves c as Nothing, and the late-bound calls below then fail.
        Select Case cliente
            Case "telrezo" : c = New ASW.telrezo()
            Case "jalvenia" : c = New UNO.jalvenia()
            Case "lanvemex" : c = New SIIGO.Lanvemex()
            Case "cylanix" : c = New SAP.cylanix("samm")
        End Select
        ' The "log" setting is joined directly to the file name, so it must end with a path
        ' separator.
        Dim q = Function(archivo As String) File.ReadAllText(ajustes("log") & archivo)
        Select Case args(1).ToLower()
            Case "contar"
                ' Prints the count first, then one line per row of the client query, both filled
                ' with the same values.
                Return c.f_int_numeroRegistros(q(ASW.telrezo.STR_NUMEROCLIENTES), p) & vbLf & f_str_tabla(c.f_dtt_datos(q(ASW.telrezo.STR_TRAERCLIENTES), p))
            ' Pull jobs pass "01" for all three eids and return the Boolean result as text.
            Case "clientes" : Return c.f_bln_traerClientes(q(ASW.telrezo.STR_TRAERCLIENTES), p, "01", "01", "01", uid)
            Case "repuestos" : Return c.f_bln_traerRepuestos(q(ASW.telrezo.STR_TRAERREPUESTOS), p, "01", "01", "01", uid)
            Case "precios" : Return c.f_bln_actualizarPrecios(q(ASW.telrezo.STR_ACTUALIZARPRECIOS), p, "01", "01", "01", uid)
            Case "sucursales" : Return c.f_bln_actualizarClientes(q(ASW.telrezo.STR_ACTUALIZARCLIENTES), p, "01", "01", "01", uid)
            Case "facturas" : Return c.f_bln_traerFacturas(q(ASW.telrezo.STR_TRAERFACTURAS), p, "01", "01", "01", uid)
            Case "traslados"
                c.s_extraerInfo()
                ' Reports the checkpoint that s_extraerInfo left stored.
                Return "traslados hasta " & samm_logica.Aplicacion.f_str_parametroGeneral("fechatraslados", "interfaz", "01")
            Case "enviar"
                ' values: datos.xml tipoDatos.xml configuracion.xml [idSamm tablaSamm]
                Dim datos As New DataSet(), tipos As New DataSet(), config As New DataSet()
                datos.ReadXml(p(0)) : tipos.ReadXml(p(1)) : config.ReadXml(p(2))
                ' Creates a subfolder named after the row's syn_tabla.
                If ajustes("carpetaArchivos") <> "" Then Directory.CreateDirectory(ajustes("carpetaArchivos") & config.Tables(0).Rows(0)("syn_tabla"))
                ' The count is taken before the send, so GetRange lists only the DataSets received
                ' during this call. With 2 before and 5 after, items 2 to 4 are shown.
                Dim recibidos As Integer = SAPRecibidos.Count
                c.s_enviarInformacion(datos, tipos, config.Tables(0).Rows(0), clienteSincronizacion.enu_tipoEnvio.insercion)
                Dim r As String = "enviado"
                For Each ds As DataSet In SAPRecibidos.GetRange(recibidos, SAPRecibidos.Count - recibidos)
                    r &= vbLf & "SAP recibió " & ds.DataSetName & ": " & String.Join(", ", From t As DataTable In ds.Tables Select t.TableName & "(" & t.Rows.Count & ")")
                Next
                ' Runs only when both idSamm and tablaSamm are given.
                If p.Length > 4 Then
                    c.s_manejaResultado(CInt(p(3)), p(4))
                    ' Shows the document code, its state code and the newest history entry.
                    r &= vbLf & f_str_tabla(tablas.f_dtt_ejecutarcomando("select d.documento_codigo, e.estadotipodocumento_codigo, h.descripcion from doc_documento d left join doc_estadotipodocumento e on e.id = d.id_estadotipodocumento left join doc_historialestado h on h.id_documento = d.id where d.id = @p0 order by h.id desc limit 1", CInt(p(3))))
                End If
                Return r
            Case "existencias" : Return f_str_tabla(SAP.cylanix.f_dtt_existencias(p(0), p(1), ajustes("conexionReplica")))
            Case "costos" : Return f_str_tabla(SAP.cylanix.f_dtt_costosTraslado(CInt(p(0)), ajustes("conexionReplica")))
        End Select
        Return "trabajo desconocido: " & args(1)
    End Function

    ''' <summary>
    ''' Entries stay in this shared list across calls in the same process.
    ''' </summary>
    Private ReadOnly Property SAPRecibidos As ArrayList
        Get
            Return com.heinsohn.fabricaSW.SAP.Componentes.ProveedorDatos.Modelo.Controlador.Controlador.Recibidos
        End Get
    End Property

    Private Function f_str_tabla(ByVal dtt As DataTable) As String
        ' Each row becomes its fields joined by "|", and rows are joined by line feeds.
        Return String.Join(vbLf, From f As DataRow In dtt.Rows Select String.Join("|", f.ItemArray))
    End Function

End Module
