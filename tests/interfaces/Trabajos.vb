' The sync clients' jobs, run as the example (the sync service) runs them, on the example's input.
<Assembly: CollectionBehavior(DisableTestParallelization:=True)>

''' <summary>
''' Tests run one at a time because they share the working folder, the salida folder, both databases
''' and Controlador.Recibidos.
''' </summary>
Public Class Trabajos
    ''' <summary>
    ''' Input files are read relative to the test binaries' folder, which the constructor makes
    ''' current.
    ''' </summary>
    Const ENT As String = "entrada/"

    ''' <summary>
    ''' xUnit builds a new instance for each test. Every test therefore starts with salida removed,
    ''' samm and the ERP reloaded from their scripts, and nothing recorded by Controlador.
    ''' </summary>
    Public Sub New()
        ' Must come first: without it, entrada/ and salida/ would resolve against whatever folder
        ' the runner started in.
        Directory.SetCurrentDirectory(AppDomain.CurrentDomain.BaseDirectory)
        If Directory.Exists("salida") Then Directory.Delete("salida", True)
        ' samm is loaded through the data layer and the ERP through conexionReplica, so each test
        ' sees the same rows.
        tablas.f_int_ejecutar(File.ReadAllText(ENT & "samm.sql"))
        Erp(File.ReadAllText(ENT & "erp.sql"))
        Controlador.Recibidos.Clear()
    End Sub

    ''' <summary>
    ''' Runs one job of the example with command-line style arguments and gives back its text
    ''' output.
    ''' </summary>
    Shared Function Ej(ByVal ParamArray a() As String) As String
        Return Ejemplo.Ejecutar(a)
    End Function

    Shared Function Samm(ByVal sql As String, ByVal ParamArray v() As Object) As DataTable
        Return tablas.f_dtt_ejecutarcomando(sql, v)
    End Function

    ''' <summary>First cell of a samm query, as text.</summary>
    Shared Function Uno(ByVal sql As String, ByVal ParamArray v() As Object) As String
        ' Throws when the query returns no rows; a null cell becomes an empty string.
        Return Samm(sql, v).Rows(0)(0).ToString()
    End Function

    Shared Function Erp(ByVal sql As String) As DataTable
        Dim t As New DataTable
        ' The replica is reached through Npgsql directly, not through the data layer. Fill opens
        ' and closes the connection itself, so statements without results, such as the updates
        ' below, also run here and give an empty table.
        Using c As New Npgsql.NpgsqlConnection(Configuration.ConfigurationManager.AppSettings("conexionReplica"))
            Call New Npgsql.NpgsqlDataAdapter(sql, c).Fill(t)
        End Using
        Return t
    End Function

    ''' <summary>The exception of the job, run while samm refuses catalogue rows with code R200.</summary>
    Shared Function Rechazando(ByVal ParamArray a() As String) As Exception
        ' "not valid" makes PostgreSQL skip the check on existing rows, so only rows the job
        ' writes with code R200 fail.
        Samm("alter table cat_catalogo add constraint rechazo check (catalogo_codigo <> 'R200') not valid")
        Try
            ' Record.Exception gives Nothing when the job does not throw, which is why callers
            ' read the message through ?.
            Return Record.Exception(Sub() Ej(a))
        Finally
            ' The constraint is dropped whether or not the job throws, so a later run in the same
            ' test can write R200.
            Samm("alter table cat_catalogo drop constraint rechazo")
        End Try
    End Function

    ''' <summary>A copy of an input file with one text replaced, as a temporary file.</summary>
    Shared Function Cambiado(ByVal archivo As String, ByVal texto As String, ByVal nuevo As String) As String
        ' GetTempFileName creates the file and returns an absolute path, so callers pass it
        ' without the ENT prefix.
        Dim copia As String = Path.GetTempFileName()
        ' Replace changes every occurrence of texto, not only the first.
        File.WriteAllText(copia, File.ReadAllText(ENT & archivo).Replace(texto, nuevo))
        Return copia
    End Function

    Shared Function Filas(ByVal t As DataTable) As String
        ' Rows are joined by ';' and fields by '|'; a DBNull field prints as an empty string.
        Return String.Join(";", From f As DataRow In t.Rows Select String.Join("|", f.ItemArray))
    End Function

    Shared Function Enviar(ByVal cliente As String, ByVal datos As String, ByVal tipos As String, ByVal config As String, ByVal ParamArray mas() As String) As String
        ' Arguments: client, the verb enviar, the three files under entrada, then any extra
        ' arguments as given.
        Return Ej({cliente, "enviar", ENT & datos, ENT & tipos, ENT & config}.Concat(mas).ToArray())
    End Function

    <Fact> Sub telrezo_lee_filas_del_ERP()
        ' contar answers with the row count, then one line per row with its fields joined by '|'.
        Assert.Equal("2" & vbLf & "S001|TALLER NORTE|CALLE 1 # 2-3|900100||ANA PEREZ|6011111|A" & vbLf & "S002|TALLER SUR|CARRERA 9 # 8-7|900100||LUIS GOMEZ|6012222|A", Ej("telrezo", "contar", "20240101"))
    End Sub

    <Fact> Sub telrezo_trae_clientes_y_sucursales()
        Assert.Equal("True", Ej("telrezo", "clientes", "20230101"))
        ' The tests find the job's rows by uid '0000-ejemplo'.
        Assert.Equal("900100|1|A;800200|2|B", Filas(Samm("select tercero_codigo, id_estadotercero, clasificacion from ter_tercero where uid='0000-ejemplo' order by id")))
        Assert.Equal("S001-TALLER NORTE|900100|6011111;S002-TALLER SUR|900100|6012222;S003-FLOTA ANDINA|800200|No Aplica", Filas(Samm("select sucursal, ter_tercero_tercero_nit, telefono from view_ter_sucursal where uid='0000-ejemplo' order by id")))
        ' The job moves fechaclientes to today; only its first 8 characters are compared.
        Assert.Equal(Now.ToString("yyyyMMdd"), Aplicacion.f_str_parametroGeneral("fechaclientes", "interfaz", "01").Substring(0, 8))
        ' A second run with the same date must not duplicate branches, so the count stays 3.
        Ej("telrezo", "clientes", "20230101")
        Assert.Equal("3", Uno("select count(*) from ter_sucursal where uid='0000-ejemplo'"))
    End Sub

    <Fact> Sub telrezo_trae_repuestos_y_actividades()
        ' a row that samm refuses stops the job with its error, and the date does not move
        Assert.Contains("f_bln_traerRepuestos", Rechazando("telrezo", "repuestos", "20240101")?.Message)
        Assert.Equal("", Aplicacion.f_str_parametroGeneral("fecharepuestos", "interfaz", "01"))
        ' With the constraint gone, the same run succeeds and R200 is written too.
        Assert.Equal("True", Ej("telrezo", "repuestos", "20240101"))
        Assert.Equal("A300|5|80|True|9001;R100|3|40|False|9001;R200|3|30|False|9001;R400|3|12.25|True|0", Filas(Samm("select catalogo_codigo, id_subtipocatalogo, precioventa, esnacional, id_familia from cat_catalogo where uid='0000-ejemplo' order by catalogo_codigo")))
        Assert.Equal("R200|9001|False;R400|0|True", Filas(Samm("select c.catalogo_codigo, r.id_marca, r.vigente from cat_catalogo_repuesto r join cat_catalogo c on c.id=r.id where r.id<>9001 and r.uid='0000-ejemplo' order by 1")))
        Assert.Equal("CAMBIO DE ACEITE", Uno("select catalogo_actividad from cat_catalogo_actividad where uid='0000-ejemplo'"))
    End Sub

    <Fact> Sub telrezo_actualiza_precios()
        Assert.Equal("True", Ej("telrezo", "precios", "20240101"))
        Assert.Equal("45.5|True|FILTRO DE ACEITE|True", Filas(Samm("select c.precioventa, c.esnacional, r.catalogo_repuesto, r.vigente from cat_catalogo c join cat_catalogo_repuesto r on r.id=c.id where c.id=9001")))
        Assert.Equal("1", Uno("select count(*) from cat_catalogo where uid='0000-ejemplo'"))
    End Sub

    <Fact> Sub telrezo_actualiza_sucursales()
        Ej("telrezo", "clientes", "20230101")
        ' The ERP rows change after the first load. sucursales must carry S002's new address and
        ' phone over and leave S001 as it was.
        Erp("update srona set naadr2 = 'CALLE 50' where nanum = 'S002'; update sronf set nfphno = '6019999' where nfnum = 'S002'")
        Assert.Equal("True", Ej("telrezo", "sucursales", "20240101"))
        Assert.Equal("CALLE 1 # 2-3|6011111;CALLE 50|6019999", Filas(Samm("select direccion, telefono from ter_sucursal where uid='0000-ejemplo' and sucursal_codigo in ('S001','S002') order by id")))
    End Sub

    <Fact> Sub telrezo_trae_facturas()
        Assert.Equal("True", Ej("telrezo", "facturas", "20240101"))
        Assert.Equal("10", Uno("select costoplaneado from doc_itemdocumento where id=9001"))
        Assert.Equal("FAC|F0001", Filas(Samm("select e.estadotipodocumento_codigo, h.descripcion from doc_documento d join doc_estadotipodocumento e on e.id=d.id_estadotipodocumento join doc_historialestado h on h.id_documento=d.id where d.id=9001")))
    End Sub

    <Fact> Sub telrezo_trae_traslados()
        ' Called without a date, the job reports the point it ran up to, today at 09:30:15.
        Assert.Equal("traslados hasta " & Now.ToString("yyyyMMdd") & "093015", Ej("telrezo", "traslados"))
        ' OT item: +2 and +30 from RQS2, -1 and -15 from DVS3; RQS77 matches no item
        Assert.Equal("9001|1|15|9001;9002|2|30|9001;9003|1|15|0", Filas(Samm("select id, cantidadejecutado, costoplaneado, id_bodega from doc_itemdocumento where id in (9001,9002,9003) order by id")))
    End Sub

    <Fact> Sub telrezo_envia_al_ERP_o_a_INSASW()
        Enviar("telrezo", "telrezo/datos.xml", "telrezo/tipoDatos.xml", "telrezo/configuracion.xml")
        Dim lineas() As String = File.ReadAllLines("salida/INSASW.txt")
        ' Without extra arguments the send goes to salida/INSASW.txt and not to the ERP, as the
        ' empty srobsa below shows.
        Assert.Equal(6, lineas.Length)
        ' excepcionesDetallePedido: the OLOQTY 0 line is dropped, OLLIN6 x 10, decimal commas become dots
        Assert.Equal("INSERT INTO SROBSP (OLCORN,OLPRDC,OLOQTY,OLLIN6,OLSALP,OLDCPR,OLCOSP,OLQT15) values ('OTS1','R200','2','30','31','12.75','1.25','1.5')", lineas(3))
        ' integer type keeps 8 characters; quotes are doubled
        Assert.Equal("INSERT INTO SROBSA (OACORN,OACUNO,OADATE) values ('OTS1','S001','20240115')", lineas(1))
        Assert.Contains("'cambiar el filtro de O''Brien'", lineas(2))
        Assert.Equal(0, Erp("select * from srobsa").Rows.Count)
        ' carpetaArchivos= with an empty value sends the same data to the ERP tables instead of
        ' the file.
        Enviar("telrezo", "telrezo/datos.xml", "telrezo/tipoDatos.xml", "telrezo/configuracion.xml", "carpetaArchivos=")
        Assert.Equal("R100|10|45.5000;R200|30|31.0000", Filas(Erp("select olprdc, ollin6, olsalp from srobsp where ollin6 > 0 order by olprdc")))
        Assert.Equal("OTS1|S001|20240115;OTS1|S001|20240115", Filas(Erp("select * from srobsa")))
        ' The file still has six lines, so the ERP send wrote nothing to it.
        Assert.Equal(6, File.ReadAllLines("salida/INSASW.txt").Length)
        ' an integer-typed value shorter than 8 characters is sent whole
        Ej("telrezo", "enviar", ENT & "telrezo/datos.xml", Cambiado("telrezo/tipoDatos.xml", "OLOQTY</campoReplica><tipodato>0", "OLOQTY</campoReplica><tipodato>1"), ENT & "telrezo/configuracion.xml")
        ' Index 6 is the seventh line, past the six lines that were there before this send.
        Assert.Contains("values ('OTS1','R100','4','10',", File.ReadAllLines("salida/INSASW.txt")(6))
    End Sub

    <Fact> Sub jalvenia_lee_filas_por_ODBC()
        Assert.StartsWith("3" & vbLf & "S001|TALLER NORTE|", Ej("jalvenia", "contar", "20231101"))
        ' With date 20240106 no row qualifies; only the count 0 and a line feed come back.
        Assert.Equal("0" & vbLf, Ej("jalvenia", "contar", "20240106"))
    End Sub

    <Fact> Sub jalvenia_trae_clientes()
        ' a blank fixed-width status is empty: inactive
        Erp("update srona set nastat = ' ' where nanum = 'S001'")
        Assert.Equal("True", Ej("jalvenia", "clientes", "20240101"))
        ' S002 has the NIT of S001, so it is not created again
        Assert.Equal("900100|TALLER NORTE|2", Filas(Samm("select tercero_nit, tercero, id_estadotercero from ter_tercero where uid='0000-ejemplo'")))
        ' telrezo's check compared only the first 8 characters; here the stored value must be 14
        ' characters long.
        Assert.Equal(14, Aplicacion.f_str_parametroGeneral("fechaclientes", "interfaz", "01").Length)
    End Sub

    <Fact> Sub jalvenia_trae_repuestos()
        Assert.Contains("f_bln_traerRepuestos", Rechazando("jalvenia", "repuestos", "20240101")?.Message)
        Assert.Equal("", Aplicacion.f_str_parametroGeneral("fecharepuestos", "interfaz", "01"))
        Assert.Equal("True", Ej("jalvenia", "repuestos", "20240101"))
        ' These are the same parts as telrezo's load, but every one lands under subtype 3.
        Assert.Equal("A300|3|80|9001;R100|3|40|9001;R200|3|30|9001;R400|3|12.25|0", Filas(Samm("select catalogo_codigo, id_subtipocatalogo, precioventa, id_familia from cat_catalogo where uid='0000-ejemplo' order by 1")))
    End Sub

    <Fact> Sub jalvenia_escribe_la_exportacion_de_ancho_fijo()
        Enviar("jalvenia", "jalvenia/datos.xml", "jalvenia/tipoDatos.xml", "jalvenia/configuracion.xml")
        ' text padded right, decimals "45,5" -> 45 + 50 zero-padded left, longer text cut; file named after the key
        Assert.Equal({"OTS1      20240115900100      R100      0000400000000004550",
                      "OTS1      20240115900100      R200-AIRE-0000200000000003112"}, File.ReadAllLines("salida/uno/OTS1RVSA.RI"))
    End Sub

    <Fact> Sub lanvemex_escribe_los_impuestos_en_XML()
        Enviar("lanvemex", "lanvemex/datos.xml", "lanvemex/tipoDatos.xml", "lanvemex/configuracion.xml")
        Dim ds As New DataSet
        ' The job writes Cotizacion.xml under salida/siigo; read back, the file must give a single
        ' table, impuestos.
        ds.ReadXml("salida/siigo/Cotizacion.xml")
        Assert.Equal("IVA19|262|49.78|900100|2024-01-15;ICA|262|2.52|900100|2024-01-15", Filas(ds.Tables("impuestos")))
        Assert.Equal(1, ds.Tables.Count)
    End Sub

    <Fact> Sub cylanix_envia_a_SAP()
        ' yyyyMMddHHmmss sorts as text in time order, so InRange can compare strings:
        ' 20240115093015 lies between 20240115093014 and 20240115093016.
        Dim antes As String = Now.ToString("yyyyMMddHHmmss")
        Assert.Equal("enviado" & vbLf & "SAP recibió OCRD: OCRD(1), OCRD-CardCode(3)", Enviar("cylanix", "cylanix/sencillo.xml", "cylanix/tipoSencillo.xml", "cylanix/configSencillo.xml"))
        ' Recibidos holds the DataSets in the order they were sent. ToTable(False, ...) keeps just
        ' three columns, duplicate rows included.
        Assert.Equal("Add|CardCode|C900100", Filas(CType(Controlador.Recibidos(0), DataSet).Tables(0).DefaultView.ToTable(False, "OperacionRealizada", "Nombre", "Valor")))
        Enviar("cylanix", "cylanix/traslado.xml", "cylanix/tipoDatos.xml", "cylanix/configuracion.xml")
        ' The second DataSet, from the transfer send.
        Dim ds As DataSet = Controlador.Recibidos(1)
        ' f_str_valordato: an N14 date becomes yyyy-MM-dd, text is cut to its longitud; the line without itemcode is dropped
        Assert.Equal("DocNum|4;DocDate|2024-01-15;Comments|traslado de la requi", Filas(ds.Tables("OWTR-DocNum")))
        Assert.Equal("itemcode|R100|4|1;quantity|2|4|1", Filas(ds.Tables("WTR1-DocNum-1")))
        ' the key tables' FechaHora has the 24-hour time of the send
        For Each t As DataTable In {CType(Controlador.Recibidos(0), DataSet).Tables(0), ds.Tables("OWTR"), ds.Tables("WTR1-1")}
            ' FechaHora must lie between the time taken before the first send and now.
            Assert.InRange(CStr(t.Rows(0)("FechaHora")), antes, Now.ToString("yyyyMMddHHmmss"))
        Next
    End Sub

    <Fact> Sub cylanix_parte_el_cargo_en_repuestos_y_mano_de_obra()
        Dim r As String = Enviar("cylanix", "cylanix/cargo.xml", "cylanix/tipoDatos.xml", "cylanix/configuracion.xml")
        Assert.EndsWith("SAP recibió OIGE: OIGE(1), OIGE-DocNum(3), lineas-1(1), lineas-DocNum-1(3), lineas-2(1), lineas-DocNum-2(3)" & vbLf & "SAP recibió OINV: OINV(1), OINV-DocNum(3), lineas-1(1), lineas-DocNum-1(3)", r)
        ' The OIGE lines carry R100 and R200; the OINV line carries A300.
        Assert.Equal("R100;R200", String.Join(";", From t As DataTable In CType(Controlador.Recibidos(0), DataSet).Tables Where t.TableName.StartsWith("lineas-DocNum") Select t.Rows(0)("ValorColumna")))
        Assert.Equal("A300", CType(Controlador.Recibidos(1), DataSet).Tables("lineas-DocNum-1").Rows(0)("ValorColumna"))
        ' a second detail table is split under the same two targets
        Dim cargo As New DataSet()
        ' Builds a variant of cargo.xml with a table mano holding one row, itemcode A310, and
        ' writes it to a temporary file.
        cargo.ReadXml(ENT & "cylanix/cargo.xml")
        cargo.Tables.Add("mano").Columns.Add("itemcode")
        cargo.Tables("mano").Rows.Add("A310")
        Dim archivo As String = Path.GetTempFileName()
        cargo.WriteXml(archivo)
        ' mano goes to OINV as mano-1 and mano-DocNum-1, one row each.
        Assert.EndsWith("SAP recibió OINV: OINV(1), OINV-DocNum(3), mano-1(1), mano-DocNum-1(1)", Ej("cylanix", "enviar", archivo, ENT & "cylanix/tipoDatos.xml", ENT & "cylanix/configuracion.xml"))
    End Sub

    <Fact> Sub cylanix_maneja_la_respuesta_de_SAP()
        ' traslado: closed, SAP's entry as code, SAP's costs of entry 4 added to the OT item the transfer comes from
        Assert.EndsWith("4|CER|#Cierre de traslado por envío a SAP: 4", Enviar("cylanix", "cylanix/traslado.xml", "cylanix/tipoDatos.xml", "cylanix/configuracion.xml", "9004", "doc_documento.traslado"))
        ' 9001 gets 25, which equals 2 × 12.5, the R100 line of the costs of entry 4 read in
        ' cylanix_costos_del_traslado. 9002 and 9004 stay at 0.
        Assert.Equal("9001|25;9002|0;9004|0", Filas(Samm("select id, costoejecutado from doc_itemdocumento where id in (9001,9002,9004) order by id")))
        ' refused (empty first part): NOE with SAP's message; then accepted: APR
        Assert.EndsWith("|NOE|#fallo envío SAP: llave sin número: ''", Enviar("cylanix", "cylanix/rechazo.xml", "cylanix/tipoDatos.xml", "cylanix/configuracion.xml", "9005", "doc_documento.cotizacion"))
        Assert.EndsWith("5|APR|#Envío de orden a SAP: 5", Enviar("cylanix", "cylanix/cotizacion.xml", "cylanix/tipoDatos.xml", "cylanix/configuracion.xml", "9005", "doc_documento.cotizacion"))
    End Sub

    <Fact> Sub cylanix_existencias()
        ' The answer is part|warehouse followed by four quantities with six decimals.
        Assert.Equal("R100|B01|10.000000|3.000000|2.000000|7.000000", Ej("cylanix", "existencias", "R100", "B01"))
    End Sub

    <Fact> Sub cylanix_costos_del_traslado()
        Assert.Equal("R100|2.000000|12.500000" & vbLf & "R500|1.000000|7.000000", Ej("cylanix", "costos", "4"))
    End Sub

    <Fact> Sub Parametros_de_la_consulta()
        ' <$1$> is not taken inside <$10$>; quotes are doubled by telrezo, not by jalvenia
        Dim q As String = "select count(*) from srona where naname = '<$0$>' or nanum = '<$1$>' or nanum = '<$10$>'"
        ' Stores conexionERP as company 01's "sincronizacion" config after deleting any earlier
        ' row; this runs before the clients are created.
        tablas.f_int_ejecutar("delete from gen_config where config='sincronizacion'; insert into gen_config (eid, modulo, config, valor) values ('01', 'general', 'sincronizacion', @p0)", Configuration.ConfigurationManager.AppSettings("conexionERP"))
        Dim t As New ASW.telrezo(), j As New UNO.jalvenia()
        ' Adds a name with a quote, so the expected 3 rows are S009 by name plus S001 and S002.
        Erp("insert into srona (nanum, naname) values ('S009', 'O''NEIL')")
        Dim v() As String = {"O'NEIL", "S001", "", "", "", "", "", "", "", "", "S002"}
        Assert.Equal(3, t.f_int_numeroRegistros(q, v))
        ' jalvenia does not double quotes, so the value is passed already escaped.
        v(0) = "O''NEIL"
        Assert.Equal(3, j.f_int_numeroRegistros(q, v))
    End Sub
End Class
