' Stand-in for SOLIDWORKS' interop constants (SolidWorks.Interop.swconst): the values CybeTra uses.
Namespace SolidWorks.Interop.swconst

    Public Enum swDocumentTypes_e
        swDocPART = 1
        swDocASSEMBLY = 2
    End Enum

    Public Enum swUserPreferenceStringValue_e
        swFileLocationsMaterialDatabases = 1
    End Enum

End Namespace
