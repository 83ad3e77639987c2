' Carries one agent's id, name and display color as plain public fields.
Imports R_Common

Public Class R_AgentDTO
    Public AgentId As String
    Public AgentName As String
    Public Color As System.Drawing.Color
End Class
