''' <summary>
''' Base of the document user controls: the record they show, the parameters their host passes,
''' and the Aceptar event the host handles.
''' </summary>
Public Class Componente
    Inherits UserControl

    Public Event Aceptar As CommandEventHandler

    Public Property a_int_idRegistro() As Integer
        Get
            Return CInt(If(ViewState("a_int_idRegistro"), 0))
        End Get
        Set(ByVal value As Integer)
            ViewState("a_int_idRegistro") = value
        End Set
    End Property

    Public Overridable Sub s_enlazar(ByVal p_id As Integer)
        a_int_idRegistro = p_id
    End Sub

    Public Overridable Sub s_establecerParametro(ByVal p_str As String)
    End Sub

    Protected Overridable Sub OnAceptar(ByVal e As CommandEventArgs)
        RaiseEvent Aceptar(Me, e)
    End Sub
End Class
