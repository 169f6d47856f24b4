''' <summary>
''' What the mobile schema editor (CEDettaglioMobile) edits; stored as so_schemesmo.schemetype.
''' Base: a named schema of the table; Normale: the table's own field layout (so_fields);
''' TEMPLATE: the layout of a template database.
''' </summary>
Friend Enum TipoVisualizzazione
    Base = 0
    Normale = 1
    TEMPLATE = 2
End Enum
