' Turns data rows into a DataSet of string tables and passes it to
' Controlador.Controlador.Sincronizar, returning that call's Hashtable. Every DataSet pairs a
' header table (operation, timestamp, key name and value, origin database) with a name/value table
' listing each column of the source row. The dependent variant repeats that pair for a header row
' plus its detail rows and reformats values through f_str_valordato using a type-description
' DataSet. The origin name given to the constructor goes into every header.
Imports com.heinsohn.fabricaSW.SAP.Componentes.ProveedorDatos.Modelo

Namespace SAP
Public Class SincronizacionHeinsohn
    ''' <summary>
    ''' ToString on these members supplies the OperacionRealizada text, so the names "Update", "Add"
    ''' and "Delete" are what gets sent.
    ''' </summary>
    Public Enum enu_tipoSincronizacion
        Update
        Add
        Delete
    End Enum
    Private m_str_nombreBaseDatos As String

    Private Const COL_OPERACIONREALIZADA As String = "OperacionRealizada"
    Private Const COL_FECHAHORA As String = "FechaHora"
    Private Const COL_NOMBRE As String = "Nombre"
    Private Const COL_VALOR As String = "Valor"
    Private Const COL_ORIGENDATOS As String = "OrigenDatos"


    Private Const COL_NOMBRECOLUMNA As String = "NombreColumna"
    Private Const COL_VALORCOLUMNA As String = "ValorColumna"

    Public Sub New(ByVal p_str_nombreBD As String)
        m_str_nombreBaseDatos = p_str_nombreBD
    End Sub

    ''' <summary>
    ''' Builds one header table named p_str_tabla and one data table with a row per column of p_dtr;
    ''' values are copied without any type reformatting.
    ''' </summary>
    Public Function ElaborarDatasetSencillo(ByVal p_enu_tipoSinc As enu_tipoSincronizacion, _
                               ByVal p_dtr As DataRow, _
                               ByVal p_str_tabla As String, _
                               ByVal p_str_nombreCampoLlave As String) As Hashtable

        Dim l_dtt_encabezadoLlave As DataTable = New DataTable()
        Dim l_dta_datasetEnviar As New DataSet
        Dim l_dtr_datos As DataRow
        l_dta_datasetEnviar.DataSetName = p_str_tabla

        l_dtt_encabezadoLlave.TableName = p_str_tabla
        l_dtt_encabezadoLlave.Columns.Add(COL_OPERACIONREALIZADA, System.Type.GetType("System.String"))
        l_dtt_encabezadoLlave.Columns.Add(COL_FECHAHORA, System.Type.GetType("System.String"))
        l_dtt_encabezadoLlave.Columns.Add(COL_NOMBRE, System.Type.GetType("System.String"))
        l_dtt_encabezadoLlave.Columns.Add(COL_VALOR, System.Type.GetType("System.String"))
        l_dtt_encabezadoLlave.Columns.Add(COL_ORIGENDATOS, System.Type.GetType("System.String"))

        'Valores
        l_dtr_datos = l_dtt_encabezadoLlave.NewRow()
        l_dtr_datos.Item(COL_OPERACIONREALIZADA) = p_enu_tipoSinc.ToString()
        ' Local time as fourteen digits, year first with a 24-hour clock.
        l_dtr_datos.Item(COL_FECHAHORA) = Format(Now, "yyyyMMddHHmmss")
        l_dtr_datos.Item(COL_ORIGENDATOS) = m_str_nombreBaseDatos
        l_dtr_datos.Item(COL_NOMBRE) = p_str_nombreCampoLlave

        ' Looked up by column name, so p_str_nombreCampoLlave must be a column of p_dtr's table or
        ' an ArgumentException is thrown.
        l_dtr_datos.Item(COL_VALOR) = p_dtr.Item(p_str_nombreCampoLlave)
        l_dtt_encabezadoLlave.Rows.Add(l_dtr_datos)
        l_dta_datasetEnviar.Tables.Add(l_dtt_encabezadoLlave)

        Dim l_dtt_encabezadoData As DataTable = New DataTable()
        ' For example, table "Clientes" and key "Id" give "Clientes-Id", keeping it distinct from
        ' the header table's name within the DataSet.
        l_dtt_encabezadoData.TableName = p_str_tabla + "-" + p_str_nombreCampoLlave
        l_dtt_encabezadoData.Columns.Add(COL_NOMBRECOLUMNA, System.Type.GetType("System.String"))
        l_dtt_encabezadoData.Columns.Add(COL_VALORCOLUMNA, System.Type.GetType("System.String"))


        For indice As Integer = 0 To p_dtr.Table.Columns.Count - 1

            'Esquema
            l_dtr_datos = l_dtt_encabezadoData.NewRow()
            l_dtr_datos.Item(COL_NOMBRECOLUMNA) = p_dtr.Table.Columns(indice).ColumnName
            ' Values go into String columns, so non-string values are converted on assignment
            ' while DBNull stays DBNull.
            l_dtr_datos.Item(COL_VALORCOLUMNA) = p_dtr.Item(indice)

            l_dtt_encabezadoData.Rows.Add(l_dtr_datos)
        Next
        l_dta_datasetEnviar.Tables.Add(l_dtt_encabezadoData)
        Return Controlador.Controlador.Sincronizar(l_dta_datasetEnviar)
    End Function

    ''' <summary>
    ''' p_dtr(0) is the header row and any later entries are detail rows; each entry adds its own
    ''' header table and data table, all carrying the header's key value.
    ''' </summary>
    Public Function ElaborarDatasetDependiente(ByVal p_enu_tipoSinc As enu_tipoSincronizacion, _
                                      ByVal p_dtr() As DataRow, _
                                      ByVal p_dts_tipoDatos As DataSet, _
                                      ByVal p_str_nombreCampoLlave As String) As Hashtable

        ' Index of the last row, which also equals the number of detail rows; 4 rows give 3. An
        ' empty array fails on p_dtr(0) below.
        Dim l_int_contLocal As Integer = p_dtr.Length - 1
        Dim l_dtt_encabezadoLlave As DataTable
        Dim l_dta_datasetEnviar As New DataSet
        Dim l_dtr_datos As DataRow
        ' Read only from the header row and reused in every header table and as the Encabezado
        ' value of every detail row.
        Dim l_str_valorPK As String = p_dtr(0).Item(p_str_nombreCampoLlave)
        l_dta_datasetEnviar.DataSetName = p_dtr(0).Table.TableName
        'creando cabezeras
        For indice As Integer = 0 To l_int_contLocal

            l_dtt_encabezadoLlave = New DataTable()
            If indice = 0 Then
                l_dtt_encabezadoLlave.TableName = p_dtr(indice).Table.TableName
            Else
                ' The index suffix keeps names unique, since DataSet rejects duplicate table
                ' names; a header from "Doc" with two lines from "Item" gives "Doc", "Item-1",
                ' "Item-2".
                l_dtt_encabezadoLlave.TableName = p_dtr(indice).Table.TableName + "-" + CStr(indice)
            End If

            l_dtt_encabezadoLlave.Columns.Add(COL_OPERACIONREALIZADA, System.Type.GetType("System.String"))
            l_dtt_encabezadoLlave.Columns.Add(COL_FECHAHORA, System.Type.GetType("System.String"))
            l_dtt_encabezadoLlave.Columns.Add(COL_NOMBRE, System.Type.GetType("System.String"))
            l_dtt_encabezadoLlave.Columns.Add(COL_VALOR, System.Type.GetType("System.String"))
            l_dtt_encabezadoLlave.Columns.Add(COL_ORIGENDATOS, System.Type.GetType("System.String"))

            'Valores
            l_dtr_datos = l_dtt_encabezadoLlave.NewRow()
            l_dtr_datos.Item(COL_OPERACIONREALIZADA) = p_enu_tipoSinc.ToString()
            l_dtr_datos.Item(COL_FECHAHORA) = Format(Now, "yyyyMMddHHmmss")
            l_dtr_datos.Item(COL_ORIGENDATOS) = m_str_nombreBaseDatos
            l_dtr_datos.Item(COL_NOMBRE) = p_str_nombreCampoLlave

            l_dtr_datos.Item(COL_VALOR) = l_str_valorPK
            l_dtt_encabezadoLlave.Rows.Add(l_dtr_datos)
            l_dta_datasetEnviar.Tables.Add(l_dtt_encabezadoLlave)

            Dim l_dtt_encabezadoData As DataTable = New DataTable()
            l_dtt_encabezadoData.Columns.Add(COL_NOMBRECOLUMNA, System.Type.GetType("System.String"))
            l_dtt_encabezadoData.Columns.Add(COL_VALORCOLUMNA, System.Type.GetType("System.String"))

            If indice = 0 Then
                ' Continuing that example with key "Id": "Doc-Id", then "Item-Id-1" and
                ' "Item-Id-2".
                l_dtt_encabezadoData.TableName = p_dtr(indice).Table.TableName + "-" + p_str_nombreCampoLlave
            Else
                l_dtt_encabezadoData.TableName = p_dtr(indice).Table.TableName + "-" + p_str_nombreCampoLlave + "-" + CStr(indice)
                ' Only detail data tables get these two columns, which link each line back to its
                ' header.
                l_dtt_encabezadoData.Columns.Add("Encabezado", System.Type.GetType("System.String"))
                l_dtt_encabezadoData.Columns.Add("LineasAfectadas", System.Type.GetType("System.String"))
            End If

            'en cada ciclo llena un encabezado con sus datos
            For k As Integer = 0 To p_dtr(indice).Table.Columns.Count - 1
                'Esquema
                l_dtr_datos = l_dtt_encabezadoData.NewRow()
                l_dtr_datos.Item(COL_NOMBRECOLUMNA) = p_dtr(indice).Table.Columns(k).ColumnName

                ' Type rows come from table 0 of p_dts_tipoDatos for the header and table 1 for
                ' all detail rows, matched where campoReplica equals the column name.
                l_dtr_datos.Item(COL_VALORCOLUMNA) = _
                        f_str_valordato(p_dtr(indice).Item(k), _
                                        p_dts_tipoDatos.Tables.Item(IIf(indice = 0, 0, 1)).Select("campoReplica='" & p_dtr(indice).Table.Columns(k).ColumnName & "'"))

                If indice > 0 Then
                    l_dtr_datos("Encabezado") = l_str_valorPK
                    ' Same count in every detail row: the number of detail rows in this call.
                    l_dtr_datos("LineasAfectadas") = l_int_contLocal
                End If

                l_dtt_encabezadoData.Rows.Add(l_dtr_datos)
            Next

            l_dta_datasetEnviar.Tables.Add(l_dtt_encabezadoData)
        Next

        If l_dta_datasetEnviar.Tables.Count > 0 Then
            Return Controlador.Controlador.Sincronizar(l_dta_datasetEnviar)
        Else
            Throw New Exception("no se envia dataset dependiente por falta de información (posiblemente no hay itemDocumento asociado)")
        End If
    End Function

    ''' <summary>
    ''' Returns the value's text unchanged unless exactly one type row matched; that row can turn
    ''' fourteen-digit date text into yyyy-MM-dd or cut text to its longitud.
    ''' </summary>
    Private Function f_str_valordato(ByVal p_str_valor As Object, ByVal p_dtrV_tipo() As DataRow) As String
        Dim l_str_retorno As String = p_str_valor.ToString
        ' No match or several matches leave the value as plain text.
        If p_dtrV_tipo.Length = 1 Then
            '''///////////////////////////////////////////////////////////////////
            '''/// Validacion de tipo de datos
            '''/// En caso de que venga un dato no correspondiente al manejador (ej. fecha en N-14 del sistema origen)
            '''/// Para que pueda tomar los dato al manejador deseado (String, Int32, etc)
            If p_dtrV_tipo(0).Item("tipodato") = samm_logica.enu_tiposDato.fecha Then 'Los tipo DateTime vienen en formato N14
                ' Date values of any other length pass through unformatted.
                If p_str_valor.ToString.Length = 14 Then
                    ' The substrings are converted implicitly to integers, so non-digit characters
                    ' or an out-of-range month, day or time part throw here.
                    Dim l_datetiempo As DateTime = New DateTime(p_str_valor.ToString.Substring(0, 4), p_str_valor.ToString.Substring(4, 2), p_str_valor.ToString.Substring(6, 2), _
                                                                p_str_valor.ToString.Substring(8, 2), p_str_valor.ToString.Substring(10, 2), p_str_valor.ToString.Substring(12, 2))
                    l_str_retorno = Format(l_datetiempo, "yyyy-MM-dd")
                End If
            ElseIf p_dtrV_tipo(0).Item("tipodato") = samm_logica.enu_tiposDato.cadena Then 'Los tipo String deben venir con la longitud del manejador

                ' For example, longitud 5 turns "ABCDEFG" into "ABCDE"; shorter text is kept as
                ' is.
                If p_str_valor.ToString.Length > p_dtrV_tipo(0).Item("longitud") Then
                    l_str_retorno = p_str_valor.ToString.Substring(0, p_dtrV_tipo(0).Item("longitud"))
                End If
            Else
                'En otro caso, sera enviado el mismo dato
            End If
        End If
        Return l_str_retorno
    End Function
End Class
End Namespace
