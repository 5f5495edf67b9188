Namespace capadatos.samm_datos

    ''' <summary>
    ''' Base of every table class. A property a_&lt;type&gt;_&lt;column&gt; maps to the column of the table named as
    ''' the class; a class that inherits another table class (cat_catalogo_repuesto from cat_catalogo) keeps
    ''' its row in its own table under the same id. A property left as Nothing is not written.
    ''' </summary>
    <Serializable()> Public MustInherit Class tablas
        ''' <summary>
        ''' Never mapped to a column by f_lst_propiedades, because it is declared on tablas itself
        ''' and f_lst_niveles stops before tablas; every level table instead reads and writes it as
        ''' "id".
        ''' </summary>
        Public Property a_int_id As Integer
        ''' <summary>
        ''' Filled only from the most general level's row in the loading constructor, or from the
        ''' arguments of a successful f_strInsertar; f_strActualizar never writes it.
        ''' </summary>
        Private m_str_uid As String = ""
        Private m_str_eid As String = ""

        Public Sub New()
        End Sub

        Public Sub New(ByVal p_int_id As Integer, ByVal p_obj_usuario As Object)
            ' An id of zero or less leaves an empty object: a_int_id 0, uid and eid "".
            If p_int_id <= 0 Then Return
            Dim lst_niveles As List(Of Type) = f_lst_niveles()
            For Each tipo As Type In lst_niveles
                ' One query per level, using the class name as the table name, so a
                ' cat_catalogo_repuesto loads from cat_catalogo and then from
                ' cat_catalogo_repuesto.
                Dim dtt As DataTable = f_dtt_ejecutarcomando("select * from " & tipo.Name & " where id=@p0", p_int_id)
                ' A level with no row under this id is skipped, and its properties keep their
                ' defaults; if no level has the row, a_int_id stays 0.
                If dtt.Rows.Count = 0 Then Continue For
                Dim fila As DataRow = dtt.Rows(0)
                a_int_id = p_int_id
                ' uid and eid are read only from the first, most general level's row.
                If tipo Is lst_niveles(0) Then
                    m_str_uid = fila("uid")
                    m_str_eid = fila("eid")
                End If
                For Each prop As PropertyInfo In f_lst_propiedades(tipo)
                    ' Properties whose column the table lacks are left untouched rather than
                    ' failing.
                    If dtt.Columns.Contains(f_str_columna(prop)) Then
                        ' The cell has already passed through f_dtt_ejecutarcomando, so empty
                        ' numeric, text and boolean cells arrive as 0, "" and False before
                        ' Convert.ChangeType runs; Date cells can still arrive empty.
                        prop.SetValue(Me, Convert.ChangeType(fila(f_str_columna(prop)), prop.PropertyType))
                    End If
                Next
            Next
        End Sub

        Public Function f_str_getUid() As String
            Return m_str_uid
        End Function

        Public Function f_str_getEid() As String
            Return m_str_eid
        End Function

        Public Function f_strInsertar(ByVal p_str_uid As String, ByVal p_str_eid As String, ByVal p_obj_transaccion As Object) As String
            Try
                For Each tipo As Type In f_lst_niveles()
                    Dim lst_columnas As New List(Of String)({"uid", "eid"})
                    Dim lst_valores As New List(Of Object)({If(p_str_uid, ""), If(p_str_eid, "")})
                    If a_int_id > 0 Then
                        lst_columnas.Add("id")
                        lst_valores.Add(a_int_id)
                    End If
                    s_columnasConValor(tipo, lst_columnas, lst_valores)
                    Dim lst_parametros As New List(Of String)
                    ' Placeholders @p0..@pn follow the order of lst_valores, which matches
                    ' lst_columnas column for column.
                    For i As Integer = 0 To lst_valores.Count - 1
                        lst_parametros.Add("@p" & i)
                    Next
                    a_int_id = f_dtt_ejecutarcomando("insert into " & tipo.Name & " (" & String.Join(",", lst_columnas) & ") values (" & String.Join(",", lst_parametros) & ") returning id", lst_valores.ToArray()).Rows(0)(0)
                Next
                ' uid and eid are stored only after every level's insert has run. On an exception,
                ' the message is returned and a_int_id may already hold the id of the levels that
                ' were written.
                m_str_uid = If(p_str_uid, "")
                m_str_eid = If(p_str_eid, "")
                Return ""
            Catch ex As Exception
                Return ex.Message
            End Try
        End Function

        Public Function f_strActualizar(ByVal p_obj_transaccion As Object) As String
            Try
                For Each tipo As Type In f_lst_niveles()
                    Dim lst_columnas As New List(Of String)
                    ' The id goes first so that it binds to @p0. Column i then becomes "=@p(i+1)",
                    ' for example "catalogo=@p1,precioventa=@p2 where id=@p0".
                    Dim lst_valores As New List(Of Object)({a_int_id})
                    s_columnasConValor(tipo, lst_columnas, lst_valores)
                    For i As Integer = 0 To lst_columnas.Count - 1
                        lst_columnas(i) &= "=@p" & (i + 1)
                    Next
                    ' A level whose properties all return Nothing issues no update.
                    If lst_columnas.Count > 0 Then
                        f_int_ejecutar("update " & tipo.Name & " set " & String.Join(",", lst_columnas) & " where id=@p0", lst_valores.ToArray())
                    End If
                Next
                Return ""
            Catch ex As Exception
                Return ex.Message
            End Try
        End Function

        Private Sub s_columnasConValor(ByVal p_tipo As Type, ByVal p_lst_columnas As List(Of String), ByVal p_lst_valores As List(Of Object))
            For Each prop As PropertyInfo In f_lst_propiedades(p_tipo)
                ' Integer, Double and Boolean properties box to a value and never to Nothing, so
                ' they are always written, 0 and False included; only reference-typed properties,
                ' such as String or nullable ones, are skipped when left as Nothing.
                If prop.GetValue(Me) IsNot Nothing Then
                    p_lst_columnas.Add(f_str_columna(prop))
                    p_lst_valores.Add(prop.GetValue(Me))
                End If
            Next
        End Sub

        ''' <summary>The table classes from the most general (cat_catalogo) to this one.</summary>
        Private Function f_lst_niveles() As List(Of Type)
            Dim lst As New List(Of Type)
            Dim tipo As Type = Me.GetType()
            ' Walks up the BaseType chain, inserting each type at the front, so
            ' cat_catalogo_repuesto yields [cat_catalogo, cat_catalogo_repuesto]; tablas itself is
            ' excluded.
            While tipo IsNot GetType(tablas)
                lst.Insert(0, tipo)
                tipo = tipo.BaseType
            End While
            Return lst
        End Function

        Private Shared Function f_lst_propiedades(ByVal p_tipo As Type) As PropertyInfo()
            ' DeclaredOnly keeps each level to its own properties, so an inherited property goes
            ' to the parent's table and not to the child's.
            Return Array.FindAll(p_tipo.GetProperties(BindingFlags.Public Or BindingFlags.Instance Or BindingFlags.DeclaredOnly), Function(p) p.Name.StartsWith("a_"))
        End Function

        ''' <summary>a_str_tercero_nit gives tercero_nit; a_int_id_zona gives id_zona.</summary>
        Private Shared Function f_str_columna(ByVal p_prop As PropertyInfo) As String
            ' The search starts at index 2 to skip the underscore after "a". For
            ' a_str_tercero_nit, the next underscore is at 5, giving "tercero_nit". A name with no
            ' second underscore yields -1 + 1 = 0, so the whole name is lowercased.
            Return p_prop.Name.Substring(p_prop.Name.IndexOf("_"c, 2) + 1).ToLower()
        End Function

        Private Shared Function f_cnx_abrir() As Npgsql.NpgsqlConnection
            ' Every call opens its own connection from the "samm" connection string.
            Dim cnx As New Npgsql.NpgsqlConnection(Configuration.ConfigurationManager.ConnectionStrings("samm").ConnectionString)
            cnx.Open()
            Return cnx
        End Function

        Private Shared Function f_cmd_comando(ByVal p_cnx As Npgsql.NpgsqlConnection, ByVal p_str_sql As String, ByVal p_objV_valores() As Object) As Npgsql.NpgsqlCommand
            Dim cmd As New Npgsql.NpgsqlCommand(p_str_sql, p_cnx)
            For i As Integer = 0 To p_objV_valores.Length - 1
                ' The names carry no "@", but they bind to @p0, @p1 in the SQL; a Nothing value is
                ' sent as DBNull.
                cmd.Parameters.AddWithValue("p" & i, If(p_objV_valores(i), DBNull.Value))
            Next
            Return cmd
        End Function

        ''' <summary>
        ''' Runs a query with its values bound as @p0, @p1, ... Empty numeric, text and boolean cells come back as
        ''' 0, "" and False.
        ''' </summary>
        Public Shared Function f_dtt_ejecutarcomando(ByVal p_str_sql As String, ByVal ParamArray p_objV_valores() As Object) As DataTable
            Dim dtt As New DataTable
            Using cnx As Npgsql.NpgsqlConnection = f_cnx_abrir()
                Call New Npgsql.NpgsqlDataAdapter(f_cmd_comando(cnx, p_str_sql, p_objV_valores)).Fill(dtt)
            End Using
            For Each fila As DataRow In dtt.Rows
                For Each columna As DataColumn In dtt.Columns
                    ' Date columns keep DBNull, since there is no neutral date to put in its
                    ' place.
                    If IsDBNull(fila(columna)) AndAlso columna.DataType IsNot GetType(Date) Then
                        ' Convert.ChangeType(0, DataType) yields a zero of the column's own type,
                        ' for example Decimal 0 for a numeric column.
                        fila(columna) = If(columna.DataType Is GetType(String), "", If(columna.DataType Is GetType(Boolean), CObj(False), Convert.ChangeType(0, columna.DataType)))
                    End If
                Next
            Next
            ' Marks the replaced cells as unchanged so the table does not report them as
            ' modifications.
            dtt.AcceptChanges()
            Return dtt
        End Function

        Public Shared Function f_int_ejecutar(ByVal p_str_sql As String, ByVal ParamArray p_objV_valores() As Object) As Integer
            Using cnx As Npgsql.NpgsqlConnection = f_cnx_abrir()
                Return f_cmd_comando(cnx, p_str_sql, p_objV_valores).ExecuteNonQuery()
            End Using
        End Function

        ''' <summary>
        ''' Selects p_str_campos from view_&lt;tabla&gt;. A "top N" at the start of the field list becomes LIMIT N;
        ''' an empty eid selects every company.
        ''' </summary>
        Public Shared Function f_dtt_seleccionar(ByVal p_str_tabla As String, ByVal p_str_filtro As String, ByVal p_str_orden As String, ByVal p_str_campos As String, ByVal p_str_eid As String) As DataTable
            Dim str_limite As String = ""
            ' Only matches when whitespace follows the number: "top 5 id,nombre" gives " limit 5"
            ' and the fields "id,nombre", while "top 5" alone is left as it is.
            Dim mtc_top As Text.RegularExpressions.Match = Text.RegularExpressions.Regex.Match(p_str_campos, "^\s*top\s+(\d+)\s+", Text.RegularExpressions.RegexOptions.IgnoreCase)
            If mtc_top.Success Then
                str_limite = " limit " & mtc_top.Groups(1).Value
                p_str_campos = p_str_campos.Substring(mtc_top.Length)
            End If
            Dim lst_condiciones As New List(Of String)
            ' The parentheses keep an OR inside the filter from escaping the eid condition.
            If p_str_filtro <> "" Then lst_condiciones.Add("(" & p_str_filtro & ")")
            ' VB string comparison treats Nothing as "", so a Nothing eid also selects every
            ' company; the eid is still passed as @p0 whether or not the SQL uses it.
            If p_str_eid <> "" Then lst_condiciones.Add("eid=@p0")
            Dim str_sql As String = "select " & If(p_str_campos = "", "*", p_str_campos) & " from view_" & p_str_tabla
            If lst_condiciones.Count > 0 Then str_sql &= " where " & String.Join(" and ", lst_condiciones)
            If p_str_orden <> "" Then str_sql &= " order by " & p_str_orden
            Dim dtt As DataTable = f_dtt_ejecutarcomando(str_sql & str_limite, p_str_eid)
            dtt.TableName = p_str_tabla
            Return dtt
        End Function
    End Class

End Namespace
