''' <summary>
''' Values count up from 0 in order; inserting a member renumbers the rest.
''' </summary>
Friend Enum FFEdgeCommand As Byte
    E_dokEigenschaften ' Metadaten
    E_ExcelImportExport ' ImportExport
    E_klass ' Kategorisierung
    E_Schriftkopf ' Schriftkopf
    E_Scale ' Massstab
    E_3_Namens_Assistant ' SaveAs
    E_austauschen ' AutoUpdate
    E_Child_Dwg_Open ' OpenDraft
    E_3_Namens_Assistant_Kopie ' SaveCopyAs
    E_Dateinamen_reservieren ' ReserveFileName
    E_Pruefung ' Pruefung
    E_ReversibleFreigabe ' Freigabe
    E_revision ' Revision
    E_EigScriptEventHandler ' inDB
    E_FFviewer ' FFViewer
    E_ToggleDebugging ' debug
    E_AboutBox ' über
    E_Hilfe ' Hilfe
    E_FitView ' FitView
End Enum
