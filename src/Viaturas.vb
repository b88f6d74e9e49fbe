' Exposes vehicle operations as shared methods that each get the DAL.Viaturas instance through
' GetInstance and forward the call to it, so this class holds no state of its own. Reads and
' vehicle saves or deletions pass through untouched. The methods that record refuelling or vehicle
' use first check every record and throw a plain Exception with a Portuguese message at the first
' bad field. Nothing reaches the data layer unless the whole input passes those checks.
Imports Classes

Public Class Viaturas

    ''' <summary>
    ''' The entity is not checked here, so it goes to the data layer exactly as received.
    ''' </summary>
    Public Shared Sub Gravar(ByVal umaEntidade As Classes.Viatura)
        DAL.Viaturas.GetInstance().Gravar(umaEntidade)
    End Sub

    Public Shared Sub Eliminar(ByVal Matricula As String)
        DAL.Viaturas.GetInstance().Eliminar(Matricula)
    End Sub

    Public Shared Function Ficha(ByVal Matricula As String) As Classes.Viatura
        Return DAL.Viaturas.GetInstance().Ficha(Matricula)
    End Function

    ''' <summary>
    ''' A call with no arguments, or with a Boolean, resolves to this overload and defaults to
    ''' operational vehicles only; passing a String selects the Filial overload below.
    ''' </summary>
    Public Shared Function Lista(Optional ByVal SoOperacionais As Boolean = True) As List(Of Classes.Viatura)
        Return DAL.Viaturas.GetInstance().Lista(SoOperacionais)
    End Function
    Public Shared Function Lista(Filial As String) As List(Of Classes.Viatura)
        Return DAL.Viaturas.GetInstance().Lista(Filial)
    End Function
    ''' <summary>
    ''' Quantity and money fields must be strictly positive, but the AdBlue fields may be zero, for
    ''' refuelling without AdBlue. For example, Litros 40 with LitrosAdBlue 0 passes, while
    ''' LitrosAdBlue -1 throws. Posto must also be above zero. The checks run in order and stop at
    ''' the first failure.
    ''' </summary>
    Public Shared Sub RegistarAbastecimento(registo As Classes.Abastecimento)

        If registo Is Nothing Then Throw New Exception("Registo de abastecimento inválido")
        If String.IsNullOrEmpty(registo.Operador) Then Throw New Exception("Operador do abastecimento inválido")
        If String.IsNullOrEmpty(registo.Viatura) Then Throw New Exception("Viatura do abastecimento inválida")
        If registo.KMs <= 0 Then Throw New Exception("Kms do abastecimento inválidos")
        If registo.Valor <= 0 Then Throw New Exception("Valor do abastecimento inválido")
        If registo.Litros <= 0 Then Throw New Exception("Litros do abastecimento inválido")
        If registo.ValorAdBlue < 0 Then Throw New Exception("Valor AdBlue do abastecimento inválido")
        If registo.LitrosAdBlue < 0 Then Throw New Exception("Litros AdBlue do abastecimento inválido")
        If registo.Posto <= 0 Then Throw New Exception("Posto inválido")

        DAL.Viaturas.GetInstance().RegistarAbastecimento(registo)

    End Sub

    ''' <summary>
    ''' The whole list is checked before the single batch call. If the third of five records has
    ''' Valor 0, the exception leaves the ForEach lambda and nothing from the batch is sent. A null
    ''' or empty list is rejected outright.
    ''' </summary>
    Public Shared Sub RegistarAbastecimentos(lista As List(Of Classes.Abastecimento))

        If lista Is Nothing OrElse lista.Count = 0 Then Throw New Exception("Não existem registos para inserir")

        lista.ForEach(
            Sub(registo)
                If registo Is Nothing Then Throw New Exception("Registo de abastecimento inválido")
                If String.IsNullOrEmpty(registo.Operador) Then Throw New Exception("Operador do abastecimento inválido")
                If String.IsNullOrEmpty(registo.Viatura) Then Throw New Exception("Viatura do abastecimento inválida")
                If registo.KMs <= 0 Then Throw New Exception("Kms do abastecimento inválidos")
                If registo.Valor <= 0 Then Throw New Exception("Valor do abastecimento inválido")
                If registo.Litros <= 0 Then Throw New Exception("Litros do abastecimento inválido")
                If registo.ValorAdBlue < 0 Then Throw New Exception("Valor AdBlue do abastecimento inválido")
                If registo.LitrosAdBlue < 0 Then Throw New Exception("Litros AdBlue do abastecimento inválido")
                If registo.Posto <= 0 Then Throw New Exception("Posto inválido")
            End Sub)

        DAL.Viaturas.GetInstance().RegistarAbastecimentos(lista)
    End Sub

    Public Shared Function ListaPostosAbastecimento() As List(Of Classes.PostoAbastecimento)
        Return DAL.Viaturas.GetInstance.ListaPostosAbastecimento()
    End Function

    ''' <summary>
    ''' Only operator, vehicle and a positive KMs are required for usage records. The error texts
    ''' are the same as in the fuel-record checks.
    ''' </summary>
    Public Shared Sub RegistarUsoViaturas(lista As List(Of Classes.RegistoUsoViatura))
        If lista Is Nothing OrElse lista.Count = 0 Then Throw New Exception("Não existem registos para inserir")
        lista.ForEach(
            Sub(registo)
                If registo Is Nothing Then Throw New Exception("Registo de abastecimento inválido")
                If String.IsNullOrEmpty(registo.Operador) Then Throw New Exception("Operador do abastecimento inválido")
                If String.IsNullOrEmpty(registo.Viatura) Then Throw New Exception("Viatura do abastecimento inválida")
                If registo.KMs <= 0 Then Throw New Exception("Kms do abastecimento inválidos")
            End Sub)
        DAL.Viaturas.GetInstance().RegistarUsoViaturas(lista)
    End Sub

    ''' <summary>
    ''' Dates are forwarded as given, with no check that DataIncial comes before DataFinal.
    ''' </summary>
    Public Shared Function ListaAbastecimentosViatura(Viatura As String, DataIncial As Date, DataFinal As Date) As List(Of Abastecimento)
        Return DAL.Viaturas.GetInstance().ListaAbastecimentosViatura(Viatura, DataIncial, DataFinal)
    End Function

    ''' <summary>
    ''' Same forwarding as above, but filtered by the given Estafeta instead of a single vehicle.
    ''' </summary>
    Public Shared Function ListaAbastecimentosViaturasEstafeta(Estafeta As String, DataIncial As Date, DataFinal As Date) As List(Of Abastecimento)
        Return DAL.Viaturas.GetInstance().ListaAbastecimentosViaturasEstafeta(Estafeta, DataIncial, DataFinal)
    End Function

    Public Shared Function ListaRegistarUsoViatura(Viatura As String, DataIncial As Date, DataFinal As Date) As List(Of RegistoUsoViatura)
        Return DAL.Viaturas.GetInstance().ListaRegistarUsoViatura(Viatura, DataIncial, DataFinal)
    End Function

    Public Shared Function ListaUsoViaturasEstafeta(Estafeta As String, DataIncial As Date, DataFinal As Date) As List(Of RegistoUsoViatura)
        Return DAL.Viaturas.GetInstance().ListaUsoViaturasEstafeta(Estafeta, DataIncial, DataFinal)
    End Function
    ''' <summary>
    ''' Returns whatever list the data layer produces, without filtering or sorting.
    ''' </summary>
    Public Shared Function getTiposManutencao() As List(Of String)
        Return DAL.Viaturas.GetInstance().getTiposManutencao
    End Function

End Class
