Namespace Global.Daltenor.Web.Framework

    ''' <summary>
    ''' Base of the data transfer objects that the services take and return.
    ''' </summary>
    Public MustInherit Class BaseDTO
    End Class

    ''' <summary>
    ''' The operations every record service offers.
    ''' </summary>
    Public Interface IBaseSrv
        Function Delete(ByVal dto As BaseDTO) As Integer
        Function Insert(ByVal dto As BaseDTO) As Integer
        Function Update(ByVal dto As BaseDTO) As Integer
        Function RetrieveDTO(ByVal param As String) As BaseDTO
        Function RetrieveDR(ByVal param As String) As IDataReader
        Function RetrieveDS(ByVal param As String) As DataSet
    End Interface

    ''' <summary>
    ''' Base of the record services.
    ''' </summary>
    Public MustInherit Class BaseSrv
    End Class

End Namespace
