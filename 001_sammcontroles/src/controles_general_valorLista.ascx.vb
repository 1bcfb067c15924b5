' User control that keeps catalog numbers in ViewState so they survive postbacks, fills the
' grd_precios grid with price lists for the stored catalog when s_enlazar is called, and raises an
' aceptar event to the hosting page.
Imports samm_logica

Partial Class controles_general_valorLista
    Inherits System.Web.UI.UserControl

    Public Property a_int_Catalogo() As Integer
        Get
            ' Until a value is set, the ViewState entry holds Nothing, which converts to 0.
            Return ViewState("a_int_Catalogo")
        End Get
        Set(ByVal value As Integer)
            ViewState("a_int_Catalogo") = value
        End Set
    End Property

    Public Property a_int_tipoCatalogo() As Integer
        Get
            Return ViewState("a_int_tipoCatalogo")
        End Get
        Set(ByVal value As Integer)
            ViewState("a_int_tipoCatalogo") = value
        End Set
    End Property

    Public Event aceptar As System.EventHandler

    Public Overridable Sub OnAceptar(sender As Object, e As System.EventArgs)
        RaiseEvent aceptar(sender, e)
    End Sub


    Public Sub s_enlazar()
        ' Set a_int_Catalogo before calling this, because the query reads it. Each call rebinds
        ' and replaces the grid's rows.
        grd_precios.DataSource = Catalogo.f_dtt_listasDePrecioXCatalogo( _
                                        Me.a_int_Catalogo, 0, 0)
        grd_precios.DataBind()
    End Sub

End Class
