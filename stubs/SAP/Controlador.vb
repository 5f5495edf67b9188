' Stand-in for SAP behind the connector com.heinsohn.fabricaSW.SAP.Componentes.ProveedorDatos.Modelo
' (not served). Sincronizar answers from what it was sent. Table 0 is the key table (its column
' "Valor" holds the document's key):
' - the key has digits: accepted; the new document entry is the number those digits make
'   ("TRS-15" gives 15), answer DocEntry = 15, Codigo = "0", Mensaje = "documento creado";
' - the key has no digits (empty included): refused, answer DocEntry = "", Codigo = "-1",
'   Mensaje = "llave sin número: '<key>'".
' The answer keeps its values in the order given (DocEntry, Codigo, Mensaje), which is the order
' in which cylanix reads Hashtable.Values. Every dataset received is kept in Recibidos.

Namespace com.heinsohn.fabricaSW.SAP.Componentes.ProveedorDatos.Modelo.Controlador

    Public Class Controlador
        Public Shared ReadOnly Recibidos As New ArrayList()

        Public Shared Function Sincronizar(datos As DataSet) As Hashtable
            Recibidos.Add(datos)
            Dim llave As String = datos.Tables(0).Rows(0)("Valor").ToString()
            Dim digitos As String = New String(Array.FindAll(llave.ToCharArray(), AddressOf Char.IsDigit))
            Dim r As New RespuestaOrdenada()
            If digitos = "" Then
                r.Add("DocEntry", "")
                r.Add("Codigo", "-1")
                r.Add("Mensaje", "llave sin número: '" & llave & "'")
            Else
                r.Add("DocEntry", CLng(digitos).ToString())
                r.Add("Codigo", "0")
                r.Add("Mensaje", "documento creado")
            End If
            Return r
        End Function
    End Class

    ''' <summary>A Hashtable whose Values come out in the order they were added.</summary>
    Public Class RespuestaOrdenada
        Inherits Hashtable
        Private ReadOnly orden As New ArrayList()

        Public Overrides Sub Add(key As Object, value As Object)
            MyBase.Add(key, value)
            orden.Add(key)
        End Sub

        Public Overrides ReadOnly Property Values As ICollection
            Get
                Dim v As New ArrayList()
                For Each k In orden
                    v.Add(Me(k))
                Next
                Return v
            End Get
        End Property
    End Class

End Namespace
