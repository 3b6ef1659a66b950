Public Interface INSLoadSave
End Interface
