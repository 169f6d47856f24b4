''' <summary>
''' A field editor of a record card: its layout, colours, fonts, the field it edits and its value.
''' </summary>
Friend Interface IControlloCampo
    Inherits IControllo

    Property PaginaTab As DevExpress.XtraTab.XtraTabPage
    Sub ImpostaFocus()
    Property ContenitoreScroll As DevExpress.XtraEditors.XtraScrollableControl
    ''' <summary>
    ''' Raised with the edited field, which has the same type as the entries of ElencoCampi, as
    ''' CambioValore below is.
    ''' </summary>
    Event CampoLasciato(Campo As CDati.CCampoControllo)
    Property Visualizzabile As Boolean
    ''' <summary>
    ''' These layout values carry a C suffix, so they are named apart from a control's own Height,
    ''' Width, Top, Left, Anchor, Dock and Visible members.
    ''' </summary>
    Property HeightC As Integer
    Property WidthC As Integer
    Property TopC As Integer
    Property LeftC As Integer
    Property AnchorC As AnchorStyles
    Property Margini As Padding
    Property DockC As DockStyle
    Property ColoreCampo As Color
    Property ColoreEtichetta As Color
    Property ColoreBordo As Color
    Property FontEtichetta As Font
    Property FontCampo As Font
    Property ColoreSfondoCampo As Color
    Property Chiave As String
    Property Bloccato As Boolean
    Event CambioValore(Campo As CDati.CCampoControllo)
    Property Obbligatorio As Boolean
    ''' <summary>
    ''' As the default property, it is read or set as editor(True) without naming it; BloccoMODATT
    ''' goes with every get and set of the value.
    ''' </summary>
    Default Property ValoreCampo(BloccoMODATT As Boolean) As Object
    Property Editabile As Boolean
    Property Campo As CDati.CCampoControllo
    Property ElencoCampi As Dictionary(Of String, CDati.CCampoControllo)
    Property Etichetta As String
    Property VisibleC As Boolean
End Interface
