Partial Public Class servicios_reporte_rep_indicador

    '''<summary>
    '''ort_firmarReporte1 control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents ort_firmarReporte1 As Global.samm_componentes.servicios_reporte_ort_firmarReporte

    '''<summary>
    '''evaluacionOT control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents evaluacionOT As Global.samm_componentes.controles_doc_inc_evaluaciones

    '''<summary>
    '''Firma1 control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents Firma1 As Global.samm_componentes.servicios_reporte_Firma
End Class
