''' <summary>
''' Values count up from 0 in order; inserting a member renumbers the rest.
''' </summary>
Friend Enum FFEdgeCommand As Byte
    Metadaten
    ImportExport
    Kategorisierung
    Schriftkopf
    Massstab
    SaveAs
    AutoUpdate
    OpenDraft
    SaveCopyAs
    ReserveFileName
    Pruefung
    Freigabe
    Revision
    inDB
    FFViewer
    debug
    über
    Hilfe
    FitView
End Enum
