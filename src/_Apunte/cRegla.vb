Namespace _Apunte

    ''' <summary>A business rule of the catalogue, run by a process at its moment.</summary>
    <Serializable()> Partial Public Class cRegla
        ''' <summary>When a rule runs while a process advances.</summary>
        Public Enum eMomentoDeEjecucion
            Antes = 1
            AlResponder = 2
            Validar = 3
            DespuesDeValidarFormulario = 4
            AntesDeMandar_eMail_Avance_de_estado = 5
            RolesSiguienteFase = 6
            Destino = 7
            Despues = 8
        End Enum
    End Class
End Namespace
