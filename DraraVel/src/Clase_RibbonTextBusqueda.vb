''' <summary>
''' Ribbon host whose control is the search panel that fnc_ControlBusqueda builds for the given
''' cl_Ribbon.
''' </summary>
Public Class Clase_RibbonTextBusqueda
    Inherits C1.Win.C1Ribbon.RibbonControlHost

    Sub New(Clase_Ribbon As cl_Ribbon, ColorText As Color)
        MyBase.New(fnc_ControlBusqueda(Clase_Ribbon, ColorText))

    End Sub

End Class
