' Interface for a control that is handed an ISavable object through SetDataObject.
Imports DataStorageLibrary

Public Interface IBusinessObjectUC
    Sub SetDataObject(dataobject As ISavable)
End Interface
