''' <summary>
''' Plain data holders with public fields and no behaviour: emp_det carries one user's account
''' fields, with mapped_outlets starting as an empty array, and emp_details pairs a customer_id with
''' a Json.NET JArray of items.
''' </summary>
Public Class emp_det
    Public user_name As String
    Public contact_name As String
    Public mapped_outlets(-1) As Integer
    Public system_access As String
    Public user_email As String
    Public user_gf_role As Int16
    Public user_id As String
    Public user_mobile As String
    Public user_password As String
    Public user_pos_role As String
    Public user_role_id As String
    Public user_status As Char
End Class
Public Class emp_details
    Public customer_id As String
    Public items As Newtonsoft.Json.Linq.JArray
End Class
