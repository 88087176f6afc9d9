' Lists backup kinds; GoogleDrive carries a readable description attribute.
Namespace Configuration
Public Enum TipoBackup
    Copia
    <System.ComponentModel.Description("Google Drive API")>
    GoogleDrive
End Enum
End Namespace
