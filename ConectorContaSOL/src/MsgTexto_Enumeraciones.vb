'-------------------------------------------
'26/sep/2019

Public Module MsgTexto_Enumeraciones

    ''' <summary>
    ''' Members take implicit values from 0 in declaration order, so inserting one mid-list shifts
    ''' every later value; adding new kinds at the end keeps existing values stable.
    ''' </summary>
    Public Enum TipoDeMensaje
        DeseaGuardarCambios
        CarpetaNoExiste
        AvisoPaginasImpresion
        DeseaEliminarLinea
        ErrorEnvioEmail                         ' v. 190808
        ProcesoRealizado
        ProcesoNoRealizado
        EliminarFichaAbierta                ' v. 191012
        EliminarConFichasAbiertas           ' v. 191012
        DeseaCancelarCambios
    End Enum

    ''' <summary>
    ''' Implicit values run from ErrorSistema = 0 to RutaThunderbirdNoAccesible = 8, in declaration
    ''' order.
    ''' </summary>
    Public Enum eErroresCorreo                ' v. 190808
        ErrorSistema
        MensajePersonalizado
        ServidorVacio
        DireccionVacia
        ContraseñaVacia
        PuertoCero
        FirmaNoEncontrada
        RutaThunderbirdVacia
        RutaThunderbirdNoAccesible
    End Enum

End Module
