''' <summary>
''' E-recording vendors and the reasons an e-recorded package is rejected.
''' </summary>
Public Class ERecordingProcessor
    Inherits BaseProcessor

    Public Sub New()
    End Sub

    Public Sub New(connectionString As String)
        MyBase.New(connectionString)
    End Sub

#Region "Vendors"

    Public Function GetEVendorList() As List(Of EVendor)
        Return Query(Of EVendor)("SELECT e_vendor_id, vendor_name, standard_vendor_code FROM e_vendors ORDER BY vendor_name")
    End Function

    ''' <summary>
    ''' The standard vendors, shipped as data: their names and codes.
    ''' </summary>
    Public Function GetStandardEVendorList() As List(Of StringValueComboBoxItem)
        Return Query(Of StringValueComboBoxItem)("SELECT vendor_name AS display_text, vendor_code AS value FROM standard_e_vendors ORDER BY vendor_name")
    End Function

    ''' <summary>
    ''' Adds a new vendor (EVendorId 0) or updates a stored one. With doValidation the name must be
    ''' given and not used by another vendor; otherwise nothing is saved.
    ''' </summary>
    Public Function SaveEVendor(eVendor As EVendor, doValidation As Boolean) As List(Of ValidationItem)
        Dim items As New List(Of ValidationItem)
        If doValidation Then
            If String.IsNullOrWhiteSpace(eVendor.VendorName) Then
                items.Add(New ValidationItem With {.PropertyName = NameOf(eVendor.VendorName), .Message = "A vendor name is required."})
            ElseIf ExecuteScalar(Of Boolean)("SELECT EXISTS (SELECT 1 FROM e_vendors WHERE lower(trim(vendor_name)) = lower(trim(@VendorName)) AND e_vendor_id <> @EVendorId)", eVendor) Then
                items.Add(New ValidationItem With {.PropertyName = NameOf(eVendor.VendorName), .Message = $"The vendor name '{eVendor.VendorName}' is already used."})
            End If
            If items.Count > 0 Then Return items
        End If
        If eVendor.EVendorId = 0 Then
            eVendor.EVendorId = ExecuteScalar(Of Integer)("INSERT INTO e_vendors (vendor_name, standard_vendor_code) VALUES (@VendorName, @StandardVendorCode) RETURNING e_vendor_id", eVendor)
        Else
            Execute("UPDATE e_vendors SET vendor_name = @VendorName, standard_vendor_code = @StandardVendorCode WHERE e_vendor_id = @EVendorId", eVendor)
        End If
        Return items
    End Function

    Public Function DeleteEVendor(eVendorId As Integer) As List(Of ValidationItem)
        Return DeleteUnlessInUse("DELETE FROM e_vendors WHERE e_vendor_id = @eVendorId", New With {eVendorId}, "The vendor is still in use and can't be deleted.")
    End Function

#End Region

#Region "Rejection reasons"

    Public Function GetERejectionReasons(criteria As ERejectionReasonCriteria) As List(Of ERejectionReason)
        Return Query(Of ERejectionReason)("SELECT e_rejection_reason_id, description, is_active FROM e_rejection_reasons WHERE is_active OR NOT @ActiveOnly ORDER BY description", criteria)
    End Function

    ''' <summary>
    ''' Adds a new reason (ERejectionReasonId 0) or updates a stored one. With doValidation the
    ''' description must be given; otherwise nothing is saved.
    ''' </summary>
    Public Function SaveERejectionReason(reason As ERejectionReason, doValidation As Boolean) As List(Of ValidationItem)
        Dim items As New List(Of ValidationItem)
        If doValidation AndAlso String.IsNullOrWhiteSpace(reason.Description) Then
            items.Add(New ValidationItem With {.PropertyName = NameOf(reason.Description), .Message = "A description is required."})
        ElseIf reason.ERejectionReasonId = 0 Then
            reason.ERejectionReasonId = ExecuteScalar(Of Integer)("INSERT INTO e_rejection_reasons (description, is_active) VALUES (@Description, @IsActive) RETURNING e_rejection_reason_id", reason)
        Else
            Execute("UPDATE e_rejection_reasons SET description = @Description, is_active = @IsActive WHERE e_rejection_reason_id = @ERejectionReasonId", reason)
        End If
        Return items
    End Function

    ''' <summary>
    ''' Deletes the reason, or makes it inactive when a rejection still gives it.
    ''' </summary>
    Public Function DeleteERejectionReason(eRejectionReasonId As Integer) As DeleteModelThatCanBeMadeInactiveResult
        If DeleteUnlessInUse("DELETE FROM e_rejection_reasons WHERE e_rejection_reason_id = @eRejectionReasonId", New With {eRejectionReasonId}, String.Empty).Count = 0 Then
            Return New DeleteModelThatCanBeMadeInactiveResult With {.WasDeleted = True}
        End If
        Execute("UPDATE e_rejection_reasons SET is_active = false WHERE e_rejection_reason_id = @eRejectionReasonId", New With {eRejectionReasonId})
        Return New DeleteModelThatCanBeMadeInactiveResult With {.WasMadeInactive = True}
    End Function

#End Region

End Class
