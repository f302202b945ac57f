' An available update with its version and update file; JsonIgnore keeps the file out of JSON.
Imports Newtonsoft.Json
Imports LorviLin.Common.FileOrFolder

Namespace Tools.AutoUpdate
Public Interface IUpdate
    ReadOnly Property Version As Version
    <JsonIgnore>
    ReadOnly Property UpdateFile As IFile
End Interface
End Namespace
