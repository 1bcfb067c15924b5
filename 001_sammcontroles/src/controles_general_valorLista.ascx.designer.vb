Option Strict On
Option Explicit On


Partial Public Class controles_general_valorLista

    '''<summary>
    '''Control grd_precios.
    '''</summary>
    '''<remarks>
    '''Campo generado automáticamente.
    '''Para modificarlo, mueva la declaración del campo del archivo del diseñador al archivo de código subyacente.
    '''</remarks>
    Protected WithEvents grd_precios As Global.System.Web.UI.WebControls.GridView
End Class
