' Forwards product, server and workstation lookups to an ApexProductsProcessor that is built only
' when the first lookup runs. Unlike the other services it has no connection-string constructor,
' so the processor is always made with its parameterless constructor. All three public functions
' share the one lazily created instance held per service object and return its results unchanged.
Imports System.Collections.Generic
Imports DocuProCommon
Imports DocuProCommon.POCO
Imports DocuProCommon.Criteria
Imports DocuProCommon.Entities
Imports DocuProCommon.Core

Public Class ApexProductsService

#Region "Class Level Variables"
    ''' <summary>
    ''' Created in the constructor but not filled until Value is first read, so constructing the
    ''' service does no processor work.
    ''' </summary>
    Private _apexProductsProcessor As Lazy(Of Processors.ApexProductsProcessor)
#End Region

#Region "Initialization"
    Public Sub New()
        _InitializeProcessors()
    End Sub

    Private Sub _InitializeProcessors()
        _apexProductsProcessor = New Lazy(Of Processors.ApexProductsProcessor)(AddressOf _LoadApexProductsProcessor)
    End Sub

    Private Function _LoadApexProductsProcessor() As Processors.ApexProductsProcessor
        Return New Processors.ApexProductsProcessor()
    End Function
#End Region

#Region "ApexProductsProcessor Methods"
    <Attributes.ExcludeFromCodeCoverage(Enums.ExcludeFromCodeCoverageReasons.ControllerMethod)> _
    Public Function GetAssignedDocumentProVersion(customerKey As String) As String
        Return _apexProductsProcessor.Value.GetAssignedDocumentProVersion(customerKey)
    End Function

    <Attributes.ExcludeFromCodeCoverage(Enums.ExcludeFromCodeCoverageReasons.ControllerMethod)> _
    Public Function GetServerInfo(countyId As Integer) As List(Of CountyServerInfoEntity)
        Return _apexProductsProcessor.Value.GetServerInfo(countyId)
    End Function

    <Attributes.ExcludeFromCodeCoverage(Enums.ExcludeFromCodeCoverageReasons.ControllerMethod)> _
    Public Function GetWorkstationDetails(countyId As Integer) As List(Of CountyWorkstationDetailEntity)
        Return _apexProductsProcessor.Value.GetWorkstationDetails(countyId)
    End Function
#End Region

End Class
