Imports Classes
Imports Integration.Fornecedores
Imports System.Data.SqlClient
Imports System.Data.Common
Imports Classes.ModeloDados.HistoricoCartasPorte
Imports Integration.Interfaces
Imports Classes.Dtos.Fornecedores
Imports Classes.Dtos.Envios
Imports Integration.Fornecedores.UPS
Imports Integration.Fornecedores.UPS.UPSProvider.ModeloDados.Request.UploadFile

Partial Public Class bllCartas_Porte
    Inherits bllBase

End Class
