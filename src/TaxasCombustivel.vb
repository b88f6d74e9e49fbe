''' <summary>
''' Reads and writes TaxaCombustivel rates through DAL.TaxasCombustivel, organised by date. It can
''' return the rates and the diesel reference for a given date or for the latest date, plus the list
''' of dates held. Inserir stores one date's full set of rates in a single call, together with its
''' reference diesel value and the operator. Eliminar removes a date's set, recording the operator.
''' </summary>
Public Class TaxasCombustivel

    Overloads Shared Function Lista() As Generic.List(Of Classes.TaxaCombustivel)
        Return DAL.TaxasCombustivel.GetInstance.Lista()
    End Function

    Public Overloads Shared Function getUltimasTaxasCombustivelData() As List(Of Classes.TaxaCombustivel)
        Return DAL.TaxasCombustivel.GetInstance.getUltimasTaxasCombustivelData()
    End Function
    ''' <summary>
    ''' A Nothing date falls back to the first day of the current month. For example, a call with
    ''' Nothing on the 17th passes day 1 of the same month and year, at midnight, to the DAL.
    ''' </summary>
    Public Overloads Shared Function getTaxasCombustivelData(Data? As Date) As List(Of Classes.TaxaCombustivel)
        Return DAL.TaxasCombustivel.GetInstance.getTaxasCombustivelData(If(Data, New Date(Date.Now.Year, Date.Now.Month, 1)))
    End Function

    Public Overloads Shared Function getTaxasCombustivelDatas() As List(Of Classes.TaxaCombustivelData)
        Return DAL.TaxasCombustivel.GetInstance.getTaxasCombustivelDatas
    End Function

    Public Overloads Shared Sub Eliminar(Data As Date, Operador As String)
        Call DAL.TaxasCombustivel.GetInstance.Eliminar(Data, Operador)
    End Sub

    Public Overloads Shared Sub Inserir(Data As Date, Taxas As List(Of Classes.TaxaCombustivel), Operador As String, ValorGasoleoReferencia As Decimal)
        Call DAL.TaxasCombustivel.GetInstance.Inserir(Data, Taxas, Operador, ValorGasoleoReferencia)
    End Sub

    Public Overloads Shared Function getTaxasCombustiveleReferenciaGasoleoData(Data As Date) As Classes.TaxasCombustivelGasoleoReferencia
        Return DAL.TaxasCombustivel.GetInstance.getTaxasCombustiveleReferenciaGasoleoData(Data)
    End Function

    Public Overloads Shared Function getUltimasTaxasCombustiveleReferenciaGasoleoData() As Classes.TaxasCombustivelGasoleoReferencia
        Return DAL.TaxasCombustivel.GetInstance.getUltimasTaxasCombustiveleReferenciaGasoleoData()
    End Function

End Class
