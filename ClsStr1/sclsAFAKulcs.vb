' Plain data record with no logic, extending sclsBase with five auto-properties.
Imports System.ComponentModel.DataAnnotations

Public Class sclsAFAKulcs
    Inherits sclsBase
    ''' <summary>
    ''' KeyAttribute marks Id as the entity key.
    ''' </summary>
    <Key()>
    Public Property Id As Long
    Public Property TorzsadatVerzioId As Long
    Public Property sAFAID As String
    Public Property dAFAKulcs As Decimal
    Public Property bForditott As Boolean
End Class
