''' <summary>
''' Enumerates thirteen lookup kinds, valued zero through twelve in declaration order.
''' </summary>
Public Enum CacheLookup
    PICKLIST
    PICKLISTBUILD
    GETRECORDSETS
    LOADALLSCREENS
    AMOVARS
    MEMOVALUE
    STANDARDBIDDATA
    FORMMODELTYPE
    LOADSPECIALSCREENS
    FILLWARNARRAY
    TABLESCHEMA
    PLANCOPYTYPES
    VARVALUE
End Enum
