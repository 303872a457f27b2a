''' <summary>
''' The county products tables: each customer's assigned version, and its county's servers and workstations.
''' </summary>
Public Class ApexProductsProcessor
    Inherits BaseProcessor

    ''' <summary>
    ''' The assigned version for the customer key; Nothing when the key is unknown.
    ''' </summary>
    Public Function GetAssignedDocumentProVersion(customerKey As String) As String
        Return ExecuteScalar(Of String)("SELECT assigned_docupro_version FROM county_customers WHERE customer_key = @customerKey", New With {customerKey})
    End Function

    Public Function GetServerInfo(countyId As Integer) As List(Of CountyServerInfoEntity)
        Return Query(Of CountyServerInfoEntity)("SELECT county_id, server_name, docupro_version, updated_on FROM county_server_info WHERE county_id = @countyId ORDER BY server_name",
                                                New With {countyId})
    End Function

    Public Function GetWorkstationDetails(countyId As Integer) As List(Of CountyWorkstationDetailEntity)
        Return Query(Of CountyWorkstationDetailEntity)("SELECT county_id, workstation_name, docupro_version, os_version, updated_on FROM county_workstation_details " &
                                                       "WHERE county_id = @countyId ORDER BY workstation_name", New With {countyId})
    End Function

End Class
