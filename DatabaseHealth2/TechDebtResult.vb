''' <summary>
''' Plain record of public fields pairing an object's id, type and score with debt details.
''' </summary>
Public Class TechDebtResult
    Public m_object_id As Integer
    Public m_object_type As String
    Public m_score As Integer
    Public m_debtName As String
    Public m_debtMessage As String
    Public m_debtUrl As String
    Public m_debtType As String


End Class
