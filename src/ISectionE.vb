''' <summary>
''' A section of the side menu that an external library adds (so_forms rows with formtype -1).
''' </summary>
Friend Interface ISectionE
    Property SectionName As String
    Property TableName As String
    Property GGUID As String
    Property SEED As String
    Property UseAdd As Boolean
    Property LabelAdd As String
    Property N4 As CZenrerex
    Property Panel As Control
    Function Initialize(errore As CZenrerex.CError) As Boolean
    Function Add(errore As CZenrerex.CError) As Boolean
    Function Refresh(errore As CZenrerex.CError) As Boolean
End Interface
