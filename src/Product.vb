''' <summary>
''' Plain data holder with a Guid id and three public, unvalidated string fields.
''' </summary>
Public Class Product
    Public id As Guid
    Public Κωδικός As String
    Public Τύπος As String
    Public Περιγραφή As String
End Class
